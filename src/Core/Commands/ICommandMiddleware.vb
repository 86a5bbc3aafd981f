Namespace Core.Commands
    ''' <summary>
    ''' Middleware para interceptar comandos (validaciones, logging, transacciones).
    ''' </summary>
    Public Interface ICommandMiddleware
        ''' <summary>
        ''' The Boolean is the middleware's only answer before execution; AfterExecute returns
        ''' nothing.
        ''' </summary>
        Function BeforeExecute(command As ICommand) As Boolean
        Sub AfterExecute(command As ICommand, result As CommandResult)
    End Interface
End Namespace
