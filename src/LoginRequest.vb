' Carries login credentials plus client metadata. The StringLength and Required attributes are
' only read by a validator that inspects them, while IsValid just checks that username and
' password are not blank. ToString leaves the password out.
Imports System.ComponentModel.DataAnnotations

Public Class LoginRequest
	<Required>
	<StringLength(50, MinimumLength:=3)>
	Public Property Username As String = String.Empty

	<Required>
	<StringLength(100, MinimumLength:=6)>
	Public Property Password As String = String.Empty

	Public Property RememberMe As Boolean = False

	Public Property IpAddress As String = String.Empty

	Public Property UserAgent As String = String.Empty

	Public Sub New()
	End Sub

	Public Sub New(ByVal username As String, ByVal password As String)
		Me.New()
		Me.Username = username
		Me.Password = password
	End Sub

	''' <summary>
	''' The length limits are not checked here, so a two-character username still passes.
	''' </summary>
	Public Function IsValid() As Boolean
		Return Not String.IsNullOrWhiteSpace(Username) AndAlso
		       Not String.IsNullOrWhiteSpace(Password)
	End Function

	Public Overrides Function ToString() As String
		Return $"LoginRequest: Username={Username}, RememberMe={RememberMe}"
	End Function
End Class
