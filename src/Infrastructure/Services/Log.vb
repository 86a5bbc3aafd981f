''' <summary>
''' Advertencias de una linea para los clientes API. Fuera del namespace Infrastructure.Services
''' para que Log.Warn no se resuelva al Log interno de System.Diagnostics; escribe con FileLogger.
''' </summary>
Public NotInheritable Class Log

    Private Shared ReadOnly _logger As Infrastructure.Services.ILogger = New Infrastructure.Services.FileLogger("Log")

    Public Shared Sub Warn(message As String)
        _logger.Warn("Warn", message)
    End Sub

End Class
