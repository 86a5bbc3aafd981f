' Holds an immutable session token value together with its creation and expiry times. Create
' builds a new value by hashing the user id, a tick timestamp and random bytes, while FromValue
' rebuilds a token from stored parts. Expiry checks all compare against DateTime.Now at call time,
' and Extend returns a new instance instead of changing this one. Equality and hashing use only
' the token string, so two tokens with the same value but different dates compare equal.
Option Compare Text
Imports System.Security.Cryptography
Imports System.Text

Public Class SessionToken
    Private ReadOnly _value As String
    Private ReadOnly _createdAt As DateTime
    Private ReadOnly _expiresAt As DateTime
    
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property
    
    Public ReadOnly Property CreatedAt As DateTime
        Get
            Return _createdAt
        End Get
    End Property
    
    Public ReadOnly Property ExpiresAt As DateTime
        Get
            Return _expiresAt
        End Get
    End Property
    
    ''' <summary>
    ''' Private so that instances come only from Create, FromValue or Extend, keeping the three
    ''' fields fixed after construction.
    ''' </summary>
    Private Sub New(value As String, createdAt As DateTime, expiresAt As DateTime)
        _value = value
        _createdAt = createdAt
        _expiresAt = expiresAt
    End Sub
    
    Public Shared Function Create(userId As String, Optional expiresInMinutes As Integer = SESSION_TIMEOUT_MINUTES) As SessionToken
        Dim tokenValue As String = GenerateSecureToken(userId)
        Dim createdAt As DateTime = DateTime.Now
        Dim expiresAt As DateTime = createdAt.AddMinutes(expiresInMinutes)
        
        Return New SessionToken(tokenValue, createdAt, expiresAt)
    End Function
    
    ''' <summary>
    ''' Performs no checks, so an empty or Nothing value is accepted and then makes IsValid return
    ''' False.
    ''' </summary>
    Public Shared Function FromValue(value As String, createdAt As DateTime, expiresAt As DateTime) As SessionToken
        Return New SessionToken(value, createdAt, expiresAt)
    End Function
    
    Public Function IsExpired() As Boolean
        Return DateTime.Now >= _expiresAt
    End Function
    
    Public Function IsValid() As Boolean
        Return Not String.IsNullOrEmpty(_value) AndAlso Not IsExpired()
    End Function
    
    Public Function GetTimeToExpiration() As TimeSpan
        If IsExpired() Then
            Return TimeSpan.Zero
        End If
        ' Expiry is checked first so the result is clamped to zero rather than going negative once
        ' the deadline passes.
        Return _expiresAt - DateTime.Now
    End Function
    
    Public Function Extend(additionalMinutes As Integer) As SessionToken
        ' A negative count shortens the lifetime; the original token keeps its old expiry.
        Dim newExpiresAt As DateTime = _expiresAt.AddMinutes(additionalMinutes)
        Return New SessionToken(_value, _createdAt, newExpiresAt)
    End Function
    
    Private Shared Function GenerateSecureToken(userId As String) As String
        Dim timestamp As String = DateTime.Now.Ticks.ToString()
        Dim randomBytes(32) As Byte
        
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(randomBytes)
        End Using
        
        Dim randomPart As String = Convert.ToBase64String(randomBytes)
        ' The random part makes values unique even for the same user within the same tick.
        Dim combined As String = $"{userId}_{timestamp}_{randomPart}"
        
        Using sha256 As SHA256 = SHA256.Create()
            Dim hashBytes As Byte() = sha256.ComputeHash(Encoding.UTF8.GetBytes(combined))
            ' SHA-256 gives 32 bytes, which encode to 44 Base64 characters ending in one "="; with
            ' padding removed and "+" and "/" swapped for "-" and "_", every token is 43 URL-safe
            ' characters.
            Return Convert.ToBase64String(hashBytes).Replace("+", "-").Replace("/", "_").Replace("=", "")
        End Using
    End Function
    
    Public Overrides Function ToString() As String
        Return _value
    End Function
    
    ''' <summary>
    ''' Compares only the token value. Dates are ignored, and the comparison is ordinal and
    ''' case-sensitive.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not TypeOf obj Is SessionToken Then
            Return False
        End If
        
        Dim other As SessionToken = CType(obj, SessionToken)
        Return String.Equals(_value, other._value, StringComparison.Ordinal)
    End Function
    
    Public Overrides Function GetHashCode() As Integer
        Return _value.GetHashCode()
    End Function
    
    Public Shared Operator =(left As SessionToken, right As SessionToken) As Boolean
        If left Is right Then
            Return True
        End If
        If left Is Nothing OrElse right Is Nothing Then
            Return False
        End If
        ' String.Equals with Ordinal is used because "=" between strings would follow Option
        ' Compare Text and ignore case.
        Return String.Equals(left._value, right._value, StringComparison.Ordinal)
    End Operator
    
    Public Shared Operator <>(left As SessionToken, right As SessionToken) As Boolean
        ' Not binds looser than "=", so this negates the whole comparison, including the
        ' both-Nothing case.
        Return Not left = right
    End Operator
End Class
