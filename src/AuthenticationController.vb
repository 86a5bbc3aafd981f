''' <summary>
''' Controlador para manejar las operaciones de autenticación
''' </summary>
Public Class AuthenticationController
    Private ReadOnly _authenticationService As IAuthenticationService
    Private ReadOnly _sessionRepository As ISessionRepository

    ''' <summary>
    ''' Constructor con inyección de dependencias
    ''' </summary>
    Public Sub New(authenticationService As IAuthenticationService, sessionRepository As ISessionRepository)
        _authenticationService = authenticationService
        _sessionRepository = sessionRepository
        Console.WriteLine("AuthenticationController: Constructor inicializado con IAuthenticationService y SessionRepository")
    End Sub

    ''' <summary>
    ''' Método para cerrar sesión
    ''' </summary>
    ''' <param name="sessionId">Identificador de la sesión</param>
    Public Function Logout(sessionId As Guid) As Task
        Try
            Console.WriteLine($"AuthenticationController.Logout: Invalidando sesión {sessionId}")
            Return _sessionRepository.InvalidateSession(sessionId)
        Catch ex As Exception
            Console.WriteLine($"AuthenticationController.Logout: Error - {ex.Message}")
            Return Task.CompletedTask
        End Try
    End Function

    ''' <summary>
    ''' Método para validar sesión
    ''' </summary>
    ''' <param name="sessionId">Identificador de la sesión</param>
    Public Async Function ValidateSession(sessionId As Guid) As Task(Of Boolean)
        Try
            Dim session = Await _sessionRepository.GetSession(sessionId)
            Return session IsNot Nothing AndAlso session.IsActive()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Método para refrescar token
    ''' </summary>
    ''' <param name="sessionId">Identificador de la sesión</param>
    Public Function RefreshToken(sessionId As Guid) As Task(Of String)
        Try
            Return Task.FromResult("new_token_" & sessionId.ToString())
        Catch ex As Exception
            Return Task.FromResult(String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Método para autenticar al usuario
    ''' </summary>
    ''' <param name="username">Nombre de usuario</param>
    ''' <param name="password">Contraseña</param>
    Public Async Function Login(username As String, password As String) As Task(Of AuthenticationResult)
        Try
            Console.WriteLine($"AuthenticationController.Login: Intentando login para usuario '{username}'")
            Dim result = Await _authenticationService.AuthenticateAsync(username, password)

            If result.IsSuccess Then
                Console.WriteLine($"AuthenticationController.Login: Login exitoso para '{username}'")
                ' Crear y guardar la sesión
                If result.SessionToken IsNot Nothing Then
                    Dim sessionInfo As New SessionInfo(username, result.ExpiresAt, "")
                    Await _sessionRepository.CreateSession(result.SessionToken.Value, sessionInfo)
                End If
            Else
                Console.WriteLine($"AuthenticationController.Login: Login fallido - {result.ErrorMessage}")
            End If

            Return result
        Catch ex As Exception
            Console.WriteLine($"AuthenticationController.Login: Error - {ex.Message}")
            Return New AuthenticationResult(AuthenticationErrorCode.DatabaseError, $"Error durante el login: {ex.Message}")
        End Try
    End Function
End Class
