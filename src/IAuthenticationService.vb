Imports System.Threading.Tasks
Imports System.Collections.Generic

''' <summary>
''' Interfaz para el servicio de autenticación
''' </summary>
Public Interface IAuthenticationService

    ''' <summary>
    ''' Autentica un usuario con credenciales
    ''' </summary>
    Function AuthenticateAsync(username As String, password As String) As Task(Of AuthenticationResult)

    ''' <summary>
    ''' Verifica si un usuario existe
    ''' </summary>
    Function UserExistsAsync(username As String) As Task(Of Boolean)

    ''' <summary>
    ''' Obtiene información de un usuario
    ''' </summary>
    Function GetUserInfoAsync(username As String) As Task(Of UserInfo)

    ''' <summary>
    ''' Registra un intento fallido de login
    ''' </summary>
    Sub LogFailedAttempt(username As String, ipAddress As String)

    ''' <summary>
    ''' Verifica si una cuenta está bloqueada
    ''' </summary>
    Function IsAccountLocked(username As String) As Boolean

    ''' <summary>
    ''' Cambia la contraseña de un usuario
    ''' </summary>
    Function ChangePasswordAsync(username As String, oldPassword As String, newPassword As String) As Task(Of Boolean)

    ''' <summary>
    ''' Obtiene todos los usuarios de la tabla usuarios
    ''' </summary>
    Function GetAllUsersAsync() As Task(Of List(Of String))

    ''' <summary>
    ''' Verifica la estructura de la tabla usuarios
    ''' </summary>
    Function VerifyUsersTableAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Inserta un usuario de prueba
    ''' </summary>
    Function InsertTestUserAsync() As Task(Of Boolean)

End Interface

''' <summary>
''' Códigos de error de autenticación
''' </summary>
Public Enum AuthenticationErrorCode
    ''' <summary>
    ''' Zero is the default of any enum variable or field, so a result whose code is never set
    ''' reads as None, meaning no error.
    ''' </summary>
    None = 0
    InvalidCredentials = 1
    AccountLocked = 2
    AccountExpired = 3
    PasswordExpired = 4
    DatabaseError = 5
    NetworkError = 6
    InvalidSession = 7
    UnauthorizedAccess = 8
    UserCancelled = 9
    AccountDisabled = 10
    ''' <summary>
    ''' Every code has an explicit number, so reordering members does not shift values. New
    ''' codes go after SessionError with the next unused number so existing values keep their
    ''' meaning.
    ''' </summary>
    SessionError = 11
End Enum
