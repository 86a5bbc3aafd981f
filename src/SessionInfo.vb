''' <summary>
''' Records a session's user, IP and expiry, and stamps CreatedAt with local time on construction.
''' IsExpired turns true only after ExpiresAt, so the exact instant still counts as valid.
''' </summary>
Public Class SessionInfo
    Property Username As String
    Property ExpiresAt As DateTime
    Property IPAddress As String
    Property CreatedAt As DateTime

    Public Sub New(username As String, expiresAt As DateTime, ipAddress As String)
        Me.Username = username
        Me.ExpiresAt = expiresAt
        Me.IPAddress = ipAddress
        Me.CreatedAt = DateTime.Now
    End Sub

    Public ReadOnly Property IsExpired As Boolean
        Get
            Return DateTime.Now > ExpiresAt
        End Get
    End Property
End Class
