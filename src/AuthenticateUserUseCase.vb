Option Compare Text

Imports System.Security.Cryptography
Imports System.Collections.Concurrent

''' <summary>
''' Caso de uso para autenticación de usuarios
''' Responsabilidad: Coordinar el proceso de autenticación
''' </summary>
Public Class AuthenticateUserUseCase
    ' Singleton pattern
    Private Shared _instance As AuthenticateUserUseCase
    Private Shared ReadOnly _lock As New Object()
    Private Shared ReadOnly _issuedTokens As New ConcurrentDictionary(Of String, DateTime)()

    Public Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As AuthenticateUserUseCase
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New AuthenticateUserUseCase()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Genera un token de sesión simple sin servicios externos
    ''' </summary>
    Private Function GenerateSessionToken() As String
        Try
            ' Generar token usando bytes aleatorios + timestamp
            Dim timestamp = DateTime.Now.Ticks.ToString()
            Dim random = RandomNumberGenerator.Create()
            Dim randomBytes(16) As Byte
            random.GetBytes(randomBytes)

            Dim randomString = Convert.ToBase64String(randomBytes)
            Dim token = randomString & timestamp

            ' Codificar para URL safety
            Return token.Replace("+", "-").Replace("/", "_").Replace("=", "")

        Catch ex As Exception
            ' Fallback simple
            Return Guid.NewGuid().ToString()
        End Try
    End Function

    ''' <summary>
    ''' Valida un token de sesión (versión simplificada)
    ''' </summary>
    Public Function ValidateToken(token As String) As Boolean
        Try
            ' Validación simple: verificar que el token fue emitido y no ha expirado
            If String.IsNullOrEmpty(token) Then Return False
            Dim expiration As DateTime
            Return _issuedTokens.TryGetValue(token, expiration) AndAlso expiration > DateTime.Now
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cierra sesión de usuario (versión simplificada)
    ''' </summary>
    Public Function LogoutAsync(token As String) As Boolean
        Try
            ' Logout simple: solo devolver éxito (sin logs ni servicios externos)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Autentica un usuario con username y contraseña contra la tabla Usuarios
    ''' </summary>
    Public Async Function AuthenticateAsync(request As LoginRequest) As Task(Of LoginResponse)
        Try
            ' Validaciones de entrada
            If Not request.IsValid() Then
                Return LoginResponse.CreateError("Credenciales inválidas")
            End If

            ' Credenciales verificadas por el servicio de autenticación
            If Not DependencyContainer.Instance.IsRegistered(Of IAuthenticationService)() Then DependencyContainer.ConfigureAuthenticationServices()
            Dim auth = Await DependencyContainer.Instance.Resolve(Of IAuthenticationService)().AuthenticateAsync(request.Username, request.Password)
            If auth.IsSuccess Then
                Dim userInfo As New Dictionary(Of String, Object) From {
                    {"Id", auth.User.Id},
                    {"Username", auth.User.Username},
                    {"FullName", auth.User.FullName},
                    {"Email", auth.User.Email},
                    {"Role", auth.User.Role}
                }

                ' Generar token simple
                Dim token = GenerateSessionToken()
                Dim expiration = DateTime.Now.AddHours(8)
                _issuedTokens(token) = expiration

                Return LoginResponse.CreateSuccess(token, userInfo, expiration)
            Else
                Return LoginResponse.CreateError("Usuario o contraseña incorrectos")
            End If

        Catch ex As Exception
            Return LoginResponse.CreateError("Error interno del sistema")
        End Try
    End Function

End Class
