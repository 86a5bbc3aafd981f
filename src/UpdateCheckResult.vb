''' <summary>
''' Resultado simplificado de la verificación de actualizaciones
''' </summary>
Public Class UpdateCheckResult
    
    ''' <summary>
    ''' Indica si hay una actualización disponible
    ''' </summary>
    Public Property IsUpdateAvailable As Boolean

    ''' <summary>
    ''' Versión actual de la aplicación
    ''' </summary>
    Public Property CurrentVersion As String

    ''' <summary>
    ''' Versión de la actualización disponible (si existe)
    ''' </summary>
    Public Property LatestVersion As String

    ''' <summary>
    ''' Mensaje descriptivo del resultado
    ''' </summary>
    Public Property Message As String

    ''' <summary>
    ''' URL de descarga (si está disponible)
    ''' </summary>
    Public Property DownloadUrl As String

    ''' <summary>
    ''' Crea un resultado cuando no hay actualizaciones disponibles
    ''' </summary>
    ''' <param name="currentVersion">Versión actual</param>
    ''' <param name="message">Mensaje personalizado</param>
    ''' <returns>Resultado con IsUpdateAvailable = False</returns>
    Public Shared Function NoUpdate(currentVersion As String, message As String) As UpdateCheckResult
        ' LatestVersion repeats currentVersion, so callers can show both fields without a null
        ' check.
        Return New UpdateCheckResult() With {
            .IsUpdateAvailable = False,
            .CurrentVersion = currentVersion,
            .LatestVersion = currentVersion,
            .Message = message,
            .DownloadUrl = Nothing
        }
    End Function

    ''' <summary>
    ''' Crea un resultado cuando hay una actualización disponible
    ''' </summary>
    ''' <param name="currentVersion">Versión actual</param>
    ''' <param name="latestVersion">Nueva versión disponible</param>
    ''' <param name="message">Mensaje descriptivo</param>
    ''' <param name="downloadUrl">URL de descarga (opcional)</param>
    ''' <returns>Resultado con IsUpdateAvailable = True</returns>
    Public Shared Function UpdateAvailable(currentVersion As String, latestVersion As String, message As String, Optional downloadUrl As String = Nothing) As UpdateCheckResult
        ' No version comparison is made here. The caller decides that latestVersion is newer.
        Return New UpdateCheckResult() With {
            .IsUpdateAvailable = True,
            .CurrentVersion = currentVersion,
            .LatestVersion = latestVersion,
            .Message = message,
            .DownloadUrl = downloadUrl
        }
    End Function

    ''' <summary>
    ''' Crea un resultado de error
    ''' </summary>
    ''' <param name="message">Mensaje de error</param>
    ''' <param name="currentVersion">Versión actual (opcional)</param>
    ''' <returns>Resultado con IsUpdateAvailable = False</returns>
    Public Shared Function CreateError(message As String, Optional currentVersion As String = Nothing) As UpdateCheckResult
        ' The versions become empty strings rather than Nothing. Like NoUpdate, this has
        ' IsUpdateAvailable False, so an error shows up as an empty LatestVersion plus the
        ' message.
        Return New UpdateCheckResult() With {
            .IsUpdateAvailable = False,
            .CurrentVersion = If(currentVersion, ""),
            .LatestVersion = "",
            .Message = message,
            .DownloadUrl = Nothing
        }
    End Function
End Class
