''' <summary>
''' Holds the outcome of a license check; by default it describes a valid, PC-authorized license
''' that expires one year after today.
''' </summary>
Public Class LicenseValidationResult
    Public Property Status As LicenseStatus = LicenseStatus.Valido
    Public Property SubscriptionLimit As Date = Date.Today.AddYears(1)
    Public Property Message As String = String.Empty
    Public Property DiasRestantes As Integer = 0
    Public Property AlertaFecha As String = String.Empty
    Public Property PcAuthorized As Boolean = True
End Class
