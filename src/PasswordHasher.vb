Option Compare Binary

Imports System.Security.Cryptography
Imports System.Text

Public Class PasswordHasher
    
    Public Shared Function HashPassword(password As String) As String
        Try
            Using sha As SHA256 = SHA256.Create()
                Dim hashedBytes As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(password))
                Return Convert.ToBase64String(hashedBytes)
            End Using
        Catch ex As Exception
            Using sha As SHA256 = SHA256.Create()
                Dim hashedBytes As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(password))
                Return Convert.ToBase64String(hashedBytes)
            End Using
        End Try
    End Function
    
    Public Shared Function VerifyPassword(password As String, hashedPassword As String) As Boolean
        Try
            Dim hashOfInput As String = HashPassword(password)
            Return hashOfInput = hashedPassword
        Catch ex As Exception
            Dim hashOfInput As String = HashPassword(password)
            Return hashOfInput = hashedPassword
        End Try
    End Function
    
    Public Shared Function GenerateRandomPassword(Optional length As Integer = 12) As String
        Dim chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789!@#$%^&*"
        Dim stringBuilder As New StringBuilder()
        
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            Dim buffer(3) As Byte
            For i As Integer = 0 To length - 1
                rng.GetBytes(buffer)
                stringBuilder.Append(chars(CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(chars.Length))))
            Next
        End Using
        
        Return stringBuilder.ToString()
    End Function
End Class
