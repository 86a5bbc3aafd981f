Namespace Core.Commands
    ''' <summary>
    ''' Contrato para Handlers que procesan Commands.
    ''' </summary>
    Public Interface ICommandHandler(Of TCommand As ICommand)
        ''' <summary>
        ''' The constraint binds each handler to a single command type implementing ICommand.
        ''' </summary>
        Sub Handle(command As TCommand)
    End Interface
End Namespace
