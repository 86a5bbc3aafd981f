Imports System.Collections.Generic
Imports System.Threading.Tasks

''' <summary>
''' Interfaz para el servicio de seguridad
''' </summary>
Public Interface ISecurityService

    ''' <summary>
    ''' Verifica si un usuario tiene un permiso específico
    ''' </summary>
    Function HasPermission(userId As String, action As String) As Boolean

    ''' <summary>
    ''' Verifica si un usuario tiene un rol específico
    ''' </summary>
    Function HasRole(userId As String, role As String) As Boolean

    ''' <summary>
    ''' Obtiene los permisos de un usuario
    ''' </summary>
    Function GetUserPermissions(userId As String) As List(Of String)

    ''' <summary>
    ''' Obtiene los roles de un usuario
    ''' </summary>
    Function GetUserRoles(userId As String) As List(Of String)

    ''' <summary>
    ''' Asigna un rol a un usuario
    ''' </summary>
    Function AssignRoleAsync(userId As String, role As String) As Task(Of Boolean)

    ''' <summary>
    ''' Remueve un rol a un usuario
    ''' </summary>
    Function RemoveRoleAsync(userId As String, role As String) As Task(Of Boolean)

    ''' <summary>
    ''' Asigna un permiso a un usuario
    ''' </summary>
    Function AssignPermissionAsync(userId As String, permission As String) As Task(Of Boolean)

    ''' <summary>
    ''' Remueve un permiso a un usuario
    ''' </summary>
    Function RemovePermissionAsync(userId As String, permission As String) As Task(Of Boolean)

    ''' <summary>
    ''' Cifra datos
    ''' </summary>
    Function EncryptData(data As String, key As String) As String

    ''' <summary>
    ''' Descifra datos
    ''' </summary>
    Function DecryptData(encryptedData As String, key As String) As String

    ''' <summary>
    ''' Genera una clave de cifrado
    ''' </summary>
    Function GenerateEncryptionKey(length As Integer) As String

    ''' <summary>
    ''' Registra un intento fallido de login
    ''' </summary>
    Function LogFailedLoginAttemptAsync(userId As String, ipAddress As String) As Task(Of Boolean)

    ''' <summary>
    ''' Verifica si un usuario está bloqueado por intentos de login
    ''' </summary>
    Function IsUserBlockedAsync(userId As String) As Task(Of Boolean)

    ''' <summary>
    ''' Desbloquea un usuario
    ''' </summary>
    Function UnblockUserAsync(userId As String) As Task(Of Boolean)

    ''' <summary>
    ''' Obtiene el historial de seguridad de un usuario
    ''' </summary>
    Function GetSecurityHistoryAsync(userId As String) As Task(Of List(Of Dictionary(Of String, Object)))

End Interface
