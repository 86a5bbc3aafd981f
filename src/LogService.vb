Option Compare Text

''' <summary>
''' Log de configuracion y arranque. Cada linea va al lote local de SyncOutboxService, que la
''' deja en Ruta\Logs.
''' </summary>
Public Class LogService

    Public Shared ReadOnly Property Instance As New LogService()

    Private Sub New()
    End Sub

    Public Sub Log(tipo As TypeDefinitions.LogType, codigo As String, mensaje As String)
        SyncOutboxService.Instance.Encolar($"[{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff}] [{tipo}] {codigo} | {mensaje}")
    End Sub

End Class
