Imports System.Collections.Generic
Imports System.Threading.Tasks

''' <summary>
''' Interfaz para el servicio de gestión de sesiones
''' </summary>
Public Interface ISessionManager

    ''' <summary>
    ''' Crea una nueva sesión
    ''' </summary>
    Function CreateSessionAsync(userId As String, ipAddress As String, userAgent As String) As Task(Of Session)

    ''' <summary>
    ''' Obtiene una sesión por token
    ''' </summary>
    Function GetSessionByTokenAsync(token As String) As Task(Of Session)

    ''' <summary>
    ''' Obtiene las sesiones activas de un usuario
    ''' </summary>
    Function GetActiveSessionsAsync(userId As String) As Task(Of List(Of Session))

    ''' <summary>
    ''' Valida una sesión
    ''' </summary>
    Function ValidateSessionAsync(token As String) As Task(Of Boolean)

    ''' <summary>
    ''' Cierra una sesión
    ''' </summary>
    Function CloseSessionAsync(token As String) As Task(Of Boolean)

    ''' <summary>
    ''' Cierra todas las sesiones de un usuario
    ''' </summary>
    Function CloseAllUserSessionsAsync(userId As String) As Task(Of Boolean)

    ''' <summary>
    ''' Actualiza el último acceso de una sesión
    ''' </summary>
    Function UpdateLastAccessAsync(token As String) As Task(Of Boolean)

    ''' <summary>
    ''' Prolonga el tiempo de vida de la sesión
    ''' </summary>
    Function ExtendSessionAsync(token As String, minutes As Integer) As Task(Of Boolean)

    ''' <summary>
    ''' Limpia las sesiones expiradas
    ''' </summary>
    Function CleanExpiredSessionsAsync() As Task(Of Integer)

    ''' <summary>
    ''' Obtiene estadísticas de sesiones
    ''' </summary>
    Function GetSessionStatisticsAsync() As Task(Of Dictionary(Of String, Integer))

    ''' <summary>
    ''' Genera un token de sesión
    ''' </summary>
    Function GenerateSessionToken() As String

    ''' <summary>
    ''' Verifica si un token ha expirado
    ''' </summary>
    Function IsTokenExpiredAsync(token As String) As Task(Of Boolean)

End Interface
