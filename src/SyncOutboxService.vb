Option Compare Text

Imports System.IO

''' <summary>
''' Lote local de logs por enviar: Ruta\Logs\sync_outbox.pendiente (sobrevive a un cierre antes
''' del envio). El programa no tiene endpoint de logs: enviar los pasa a Ruta\Logs\sync_logs.log.
''' </summary>
Public Class SyncOutboxService

    Public Shared ReadOnly Property Instance As New SyncOutboxService()
    Private ReadOnly _lock As New Object()

    Private Sub New()
    End Sub

    ' Misma carpeta Logs que RemoteInboxSyncService y VentanaPrincipalV15.
    Private Shared Function RutaLogs(archivo As String) As String
        Dim baseDir As String = If(Not String.IsNullOrEmpty(Variables_Generales.Ruta), Variables_Generales.Ruta.TrimEnd("\"c, "/"c), AppDomain.CurrentDomain.BaseDirectory)
        Dim logsDir As String = Path.Combine(baseDir, "Logs")
        If Not Directory.Exists(logsDir) Then Directory.CreateDirectory(logsDir)
        Return Path.Combine(logsDir, archivo)
    End Function

    Public Sub Encolar(linea As String)
        SyncLock _lock
            File.AppendAllText(RutaLogs("sync_outbox.pendiente"), linea & Environment.NewLine)
        End SyncLock
    End Sub

    ''' <summary>Envia lo que quedo en el lote de una sesion anterior.</summary>
    Public Sub VaciarLoteLocal()
        PostSync_Logs()
    End Sub

    Public Sub PostSync_Logs()
        SyncLock _lock
            Dim pendiente As String = RutaLogs("sync_outbox.pendiente")
            If Not File.Exists(pendiente) Then Return
            File.AppendAllText(RutaLogs("sync_logs.log"), File.ReadAllText(pendiente))
            File.Delete(pendiente)
        End SyncLock
    End Sub

End Class
