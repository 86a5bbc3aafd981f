Option Compare Binary

Imports System.Security.Cryptography
Imports System.Text

Public Class PasswordHasher

    ' Salted PBKDF2 (SHA-256): "PBKDF2$" + salt + "$" + hash, both in Base64
    Private Const HashPrefix As String = "PBKDF2$"
    ''' <summary>
    ''' HashPassword and VerifyPassword both derive with this count, and stored strings do not
    ''' record it, so changing it makes every existing hash fail verification.
    ''' </summary>
    Private Const Iterations As Integer = 100000
    
    Public Shared Function HashPassword(password As String) As String
        ' Passing a salt size of 16 makes Rfc2898DeriveBytes generate a new random 16-byte salt,
        ' so hashing the same password twice yields different strings.
        Using pbkdf2 As New Rfc2898DeriveBytes(password, 16, Iterations, HashAlgorithmName.SHA256)
            ' A 16-byte salt encodes to 24 Base64 characters and the 32-byte key to 44, giving 7 +
            ' 24 + 1 + 44 = 76 characters; Base64 never contains "$", so the separators stay
            ' unambiguous.
            Return HashPrefix & Convert.ToBase64String(pbkdf2.Salt) & "$" & Convert.ToBase64String(pbkdf2.GetBytes(32))
        End Using
    End Function
    
    Public Shared Function VerifyPassword(password As String, hashedPassword As String) As Boolean
        Try
            ' A password stored before hashing (plain text) is compared as it is
            If hashedPassword Is Nothing OrElse Not hashedPassword.StartsWith(HashPrefix, StringComparison.Ordinal) Then Return String.Equals(password, hashedPassword, StringComparison.Ordinal)
            ' For a well-formed value the split gives "PBKDF2", the salt and the hash at indexes
            ' 0, 1 and 2.
            Dim parts As String() = hashedPassword.Split("$"c)
            Using pbkdf2 As New Rfc2898DeriveBytes(password, Convert.FromBase64String(parts(1)), Iterations, HashAlgorithmName.SHA256)
                Return Convert.ToBase64String(pbkdf2.GetBytes(32)) = parts(2)
            End Using
        Catch ex As Exception
            ' A malformed stored value, such as one with too few "$" parts or bad Base64, counts
            ' as a mismatch instead of raising an error.
            Return False
        End Try
    End Function
    
    Public Shared Function GenerateRandomPassword(Optional length As Integer = 12) As String
        Dim chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789!@#$%^&*"
        Dim stringBuilder As New StringBuilder()
        
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            Dim buffer(3) As Byte
            For i As Integer = 0 To length - 1
                rng.GetBytes(buffer)
                ' Four random bytes form an unsigned 32-bit value, reduced modulo the 70
                ' characters (26 + 26 + 10 + 8) to pick an index.
                stringBuilder.Append(chars(CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(chars.Length))))
            Next
        End Using
        
        Return stringBuilder.ToString()
    End Function
End Class
