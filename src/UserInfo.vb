Imports System.Dynamic

''' <summary>
''' Información del usuario autenticado
''' </summary>
Public Class UserInfo
    ''' <summary>
    ''' Nombre de usuario
    ''' </summary>
    Public Property Username As String

    ''' <summary>
    ''' Nombre completo del usuario
    ''' </summary>
    Public Property FullName As String

    ''' <summary>
    ''' Correo electrónico
    ''' </summary>
    Public Property Email As String

    ''' <summary>
    ''' Rol del usuario
    ''' </summary>
    Public Property Role As String

    ''' <summary>
    ''' Permisos específicos del usuario
    ''' </summary>
    Public Property Permissions As New List(Of String)

    ''' <summary>
    ''' Fecha del último inicio de sesión
    ''' </summary>
    Public Property LastLogin As Date?

    ''' <summary>
    ''' Indica si la cuenta está activa
    ''' </summary>
    Public Property IsActive As Boolean = True

    ''' <summary>
    ''' Fecha de creación de la cuenta
    ''' </summary>
    Public Property CreatedAt As Date = Date.Now

    ''' <summary>
    ''' Fecha de expiración de la contraseña (opcional)
    ''' </summary>
    Public Property PasswordExpiresAt As Date?

End Class
