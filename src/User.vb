Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Modelo de Usuario para Callavia CM
''' </summary>
Public Class User
    Public Property Id As String
    
    <Required>
    Public Property Username As String
    
    Public Property PasswordHash As String
    
    <Required>
    Public Property FullName As String
    
    Public Property Email As String
    
    Public Property Phone As String
    
    Public Property Role As String
    
    Public Property IsActive As Boolean
    
    Public Property CreatedAt As DateTime
    
    Public Property UpdatedAt As DateTime

    Public Property LastLoginAt As DateTime?

    ''' <summary>
    ''' Id is a new GUID string for each instance. CreatedAt and UpdatedAt read the local clock
    ''' separately, so they can differ by a few ticks.
    ''' </summary>
    Public Sub New()
        Me.Id = Guid.NewGuid().ToString()
        Me.IsActive = True
        Me.CreatedAt = DateTime.Now
        Me.UpdatedAt = DateTime.Now
    End Sub

    Public Sub New(username As String, fullName As String, role As String)
        Me.New()
        Me.Username = username
        Me.FullName = fullName
        Me.Role = role
    End Sub

    ''' <summary>
    ''' Verifica si el usuario tiene un rol específico
    ''' </summary>
    Public Function HasRole(role As String) As Boolean
        ' The comparison is ordinal and ignores case. A Nothing Role matches only a Nothing
        ' argument.
        Return String.Equals(Me.Role, role, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Verifica si el usuario está activo
    ''' </summary>
    Public Function IsUserActive() As Boolean
    Return IsActive
    End Function

    ''' <summary>
    ''' Actualiza la fecha de último login
    ''' </summary>
    Public Sub UpdateLastLogin()
    LastLoginAt = DateTime.Now
    UpdatedAt = DateTime.Now
    End Sub

    ''' <summary>
    ''' Returns Nothing when Username has not been set.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Username
    End Function
End Class
