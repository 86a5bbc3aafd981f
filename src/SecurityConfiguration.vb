''' <summary>
''' Settable security options with defaults: lockout after 5 failed attempts for 30 minutes,
''' 480-minute sessions, 8-character passwords, 90-day expiry, audit on, two-factor off.
''' </summary>
Public Class SecurityConfiguration
    Public Property MaxFailedAttempts As Integer = 5
    Public Property LockoutDurationMinutes As Integer = 30
    Public Property SessionTimeoutMinutes As Integer = 480
    Public Property PasswordMinLength As Integer = 8
    Public Property RequireSpecialCharacters As Boolean = True
    Public Property PasswordExpirationDays As Integer = 90
    Public Property EnableTwoFactor As Boolean = False
    Public Property EnableAuditLog As Boolean = True
End Class
