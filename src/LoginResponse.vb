''' <summary>
''' Holds the outcome of a login. The message-only constructor and CreateError build a failure,
''' while the token constructor and CreateSuccess set Success with the fixed message "Login
''' exitoso", the token, user data and expiry. Because ExpiresAt defaults to DateTime.MinValue, a
''' response built without an expiry counts as expired. IsTokenExpired compares local time and
''' treats the exact expiry instant as expired, and GetTimeRemaining returns zero rather than a
''' negative span once expired.
''' </summary>
Public Class LoginResponse
	Public Property Success As Boolean = False

	Public Property Message As String = String.Empty

	Public Property SessionToken As String = String.Empty

	Public Property User As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()

	Public Property ExpiresAt As DateTime = DateTime.MinValue

	Public Sub New()
	End Sub

	Public Sub New(ByVal sessionToken As String, ByVal user As Dictionary(Of String, Object), ByVal expiresAt As DateTime)
		Me.New()
		Me.Success = True
		Me.Message = "Login exitoso"
		Me.SessionToken = sessionToken
		Me.User = user
		Me.ExpiresAt = expiresAt
	End Sub

	Public Sub New(ByVal message As String)
		Me.New()
		Me.Success = False
		Me.Message = message
	End Sub

	Public Shared Function CreateSuccess(ByVal sessionToken As String, ByVal user As Dictionary(Of String, Object), ByVal expiresAt As DateTime) As LoginResponse
		Return New LoginResponse(sessionToken, user, expiresAt)
	End Function

	Public Shared Function CreateError(ByVal message As String) As LoginResponse
		Return New LoginResponse(message)
	End Function

	Public Function IsTokenExpired() As Boolean
		Return DateTime.Now >= ExpiresAt
	End Function

	Public Function GetTimeRemaining() As TimeSpan
		If IsTokenExpired() Then
			Return TimeSpan.Zero
		End If

		Return ExpiresAt - DateTime.Now
	End Function

	Public Overrides Function ToString() As String
		Return $"LoginResponse: Success={Success}, Message={Message}, ExpiresAt={ExpiresAt:yyyy-MM-dd HH:mm:ss}"
	End Function
End Class
