Imports System.Threading.Tasks

Namespace Infrastructure.Services
    ''' <summary>
    ''' Interface para el servicio de logging de errores
    ''' </summary>
    Public Interface IErrorLogger
        ''' <summary>
        ''' Registra un error de forma asincrónica
        ''' </summary>
        Function LogErrorAsync(errorType As String, message As String, stackTrace As String, Optional context As String = "", Optional innerException As Exception = Nothing, Optional taskId As String = "") As Task(Of Long)

        ''' <summary>
        ''' Registra un error de forma sincrónica (para contextos críticos)
        ''' </summary>
        Function LogError(errorType As String, message As String, stackTrace As String, Optional context As String = "", Optional innerException As Exception = Nothing, Optional taskId As String = "") As Long

        ''' <summary>
        ''' Verifica si el servicio está disponible
        ''' </summary>
        Function IsAvailable() As Boolean
    End Interface
End Namespace
