Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Entidad Session para manejo de sesiones de usuario
''' </summary>
Public Class Session
    Public Property Id As String

    <Required>
    Public Property UserId As String

    <Required>
    Public Property Token As String

    Public Property StartTime As DateTime
    Public Property ExpiresAt As DateTime
    Public Property LastAccess As DateTime
    Public Property IpAddress As String
    Public Property UserAgent As String
    Public Property Status As SessionStatus

    ''' <summary>
    ''' Constructor por defecto
    ''' </summary>
    Public Sub New()
        Me.Id = Guid.NewGuid().ToString()
        Me.StartTime = DateTime.Now
        Me.LastAccess = DateTime.Now
        Me.Status = SessionStatus.Active
    End Sub

    ''' <summary>
    ''' Constructor con parámetros básicos
    ''' </summary>
    Public Sub New(userId As String, token As String, Optional expiresInMinutes As Integer = SESSION_TIMEOUT_MINUTES)
        Me.New()
        Me.UserId = userId
        Me.Token = token
        Me.ExpiresAt = DateTime.Now.AddMinutes(expiresInMinutes)
    End Sub

    ''' <summary>
    ''' Verifica si la sesión está activa
    ''' </summary>
    Public Function IsActive() As Boolean
    ' Both conditions must hold. A Closed session before ExpiresAt is neither active nor expired.
    Return Me.Status = SessionStatus.Active AndAlso DateTime.Now < ExpiresAt
    End Function

    ''' <summary>
    ''' Verifica si la sesión ha expirado
    ''' </summary>
    Public Function IsExpired() As Boolean
    ' Checks only the clock and ignores Status.
    Return DateTime.Now >= ExpiresAt
    End Function

    ''' <summary>
    ''' Actualiza el último acceso
    ''' </summary>
    Public Sub UpdateLastAccess()
    LastAccess = DateTime.Now
    End Sub

    ''' <summary>
    ''' Extiende la sesión por el tiempo especificado
    ''' </summary>
    Public Sub ExtendSession(minutes As Integer)
        ' Adds to the current ExpiresAt, not to now. A session that expired long ago may still be
        ' expired after extending, and negative minutes shorten it.
        Me.ExpiresAt = Me.ExpiresAt.AddMinutes(minutes)
    End Sub

    ''' <summary>
    ''' Cierra la sesión manualmente
    ''' </summary>
    Public Sub CloseSession()
    Status = SessionStatus.Closed
    End Sub

    ''' <summary>
    ''' Expira la sesión
    ''' </summary>
    Public Sub ExpireSession()
    Status = SessionStatus.Expired
    End Sub

    Public Overrides Function ToString() As String
        Return $"Session {Id} - User: {UserId} - Status: {Status} - Expires: {ExpiresAt:yyyy-MM-dd HH:mm:ss}"
    End Function
End Class
