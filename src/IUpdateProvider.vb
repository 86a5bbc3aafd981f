''' <summary>
''' Proveedor de actualizaciones abstracto.
''' Permite mockear la lógica de ClickOnce sin acoplar UI ni reinicio.
''' </summary>
Public Interface IUpdateProvider
    ''' <summary>
    ''' CanCheck is synchronous, unlike the check and apply calls, which return tasks.
    ''' </summary>
    Function CanCheck() As Boolean
    Function CheckForUpdateAsync() As System.Threading.Tasks.Task(Of UpdateCheckResult)
    Function ApplyUpdateAsync() As System.Threading.Tasks.Task(Of Boolean)
End Interface
