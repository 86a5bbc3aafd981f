Namespace Infrastructure.Services
    ''' <summary>
    ''' Servicio de logging estándar para acciones y errores.
    ''' </summary>
    Public Interface ILogger
        Sub Info(action As String, message As String)
        Sub Warn(action As String, message As String)
        ''' <summary>
        ''' Only LogError takes an exception; extra is Nothing when omitted.
        ''' </summary>
        Sub LogError(action As String, ex As Exception, Optional extra As String = Nothing)
    End Interface
End Namespace
