Namespace Core.Commands
    ''' <summary>
    ''' Contrato de command bus simple.
    ''' Permite enviar comandos de forma asincrónica o sincrónica.
    ''' </summary>
    Public Interface ICommandBus
        ''' <summary>
        ''' Send returns no result; when a value is needed, use SendAndWait instead.
        ''' </summary>
        Sub Send(Of TCommand As ICommand)(command As TCommand)
        ''' <summary>
        ''' TResult appears only in the return type, so callers must state both type arguments.
        ''' </summary>
        Function SendAndWait(Of TCommand As ICommand, TResult)(command As TCommand) As TResult
    End Interface
End Namespace
