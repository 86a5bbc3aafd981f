''' <summary>
''' Holds sessions in a concurrent in-memory dictionary keyed by GUID: CreateSession fills it, and
''' GetSession and InvalidateSession read entries from it. A session is stored only when its token
''' parses as a GUID, and that GUID becomes both the key and the session's Id, so lookups must use
''' the token value. CreateSessionForUser builds a session without storing it, so GetSession will
''' not find it. None of these methods removes entries from the dictionary.
''' </summary>
Public Class SessionRepository
    Implements ISessionRepository

    Private ReadOnly _sesiones As New Concurrent.ConcurrentDictionary(Of Guid, Session)()

    Public Function CreateSession(token As String, sessionInfo As SessionInfo) As Task Implements ISessionRepository.CreateSession
        ' Implementación básica para el sistema de sesiones simple
        Try
            Console.WriteLine($"SessionRepository.CreateSession: Creando sesión para usuario '{sessionInfo.Username}'")
            Dim id As Guid
            ' A token that is not a GUID stores nothing, yet the method still logs the creation
            ' and completes normally; a repeated GUID replaces the earlier session through the
            ' indexer.
            If Guid.TryParse(token, id) Then _sesiones(id) = New Session(sessionInfo.Username, token) With {.Id = id.ToString(), .ExpiresAt = sessionInfo.ExpiresAt}
            Console.WriteLine($"SessionRepository.CreateSession: Sesión creada - Expira: {sessionInfo.ExpiresAt}")
            Return Task.CompletedTask
        Catch ex As Exception
            Console.WriteLine($"SessionRepository.CreateSession: Error - {ex.Message}")
            ' Rethrows the same exception after logging, so callers still see the failure with its
            ' original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Id and Token come from two separate new GUIDs, so they differ; expiry is eight hours after
    ''' StartTime, both in local time.
    ''' </summary>
    Public Function CreateSessionForUser(userId As Guid) As Task(Of Session)
        ' Devuelve una sesión generada en memoria, sin acceso a la BD
        Return Task.FromResult(New Session() With {
            .Id = Guid.NewGuid().ToString(),
            .UserId = userId.ToString(),
            .StartTime = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddHours(8),
            .Status = SessionStatus.Active,
            .Token = Guid.NewGuid().ToString()
        })
    End Function

    Public Function GetSession(sessionId As Guid) As Task(Of Session) Implements ISessionRepository.GetSession
        ' La sesión creada con ese id, o Nothing si no existe
        Dim session As Session = Nothing
        ' On a miss, TryGetValue leaves session as Nothing, and that is what the caller receives.
        _sesiones.TryGetValue(sessionId, session)
        Return Task.FromResult(session)
    End Function

    Public Function InvalidateSession(sessionId As Guid) As Task Implements ISessionRepository.InvalidateSession
        ' Implementación básica para invalidar sesión
        Try
            Console.WriteLine($"SessionRepository.InvalidateSession: Invalidando sesión {sessionId}")
            Dim session As Session = Nothing
            ' An unknown id does nothing and raises no error; for a known id, CloseSession runs on
            ' the stored object, and the entry stays in the dictionary, so GetSession still
            ' returns that object afterwards.
            If _sesiones.TryGetValue(sessionId, session) Then session.CloseSession()
            Return Task.CompletedTask
        Catch ex As Exception
            Console.WriteLine($"SessionRepository.InvalidateSession: Error - {ex.Message}")
            Throw
        End Try
    End Function

    Public Function CleanExpired() As Task Implements ISessionRepository.CleanExpired
        ' Implementación básica para limpiar sesiones expiradas
        Try
            Console.WriteLine("SessionRepository.CleanExpired: Limpiando sesiones expiradas")
            Return Task.CompletedTask
        Catch ex As Exception
            Console.WriteLine($"SessionRepository.CleanExpired: Error - {ex.Message}")
            Throw
        End Try
    End Function

    Public Function GetActiveSessionsByUser(userId As Guid) As Task(Of IEnumerable(Of Session))
        ' Implementación básica para el sistema actual
        Return Task.FromResult(New List(Of Session)().AsEnumerable())
    End Function

End Class
