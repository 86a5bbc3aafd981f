Imports System.Threading.Tasks

''' <summary>
''' Interfaz para el repositorio de sesiones
''' </summary>
Public Interface ISessionRepository
    ''' <summary>
    ''' Sessions are created under a token but read and invalidated by Guid ID.
    ''' </summary>
    Function CreateSession(token As String, sessionInfo As SessionInfo) As Task
    Function InvalidateSession(sessionId As Guid) As Task
    Function GetSession(sessionId As Guid) As Task(Of Session)
    Function CleanExpired() As Task
End Interface
