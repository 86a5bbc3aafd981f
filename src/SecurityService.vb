Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Servicio básico de seguridad para el sistema
''' </summary>
Public Class SecurityService

    Private Shared _instance As SecurityService
    Private Shared ReadOnly _lock As New Object()

    ''' <summary>
    ''' Instancia singleton del servicio de seguridad
    ''' </summary>
    Public Shared ReadOnly Property Instance As SecurityService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New SecurityService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Verifica si el usuario tiene permisos para una acción
    ''' </summary>
    ''' <param name="userId">ID del usuario</param>
    ''' <param name="action">Acción a verificar</param>
    ''' <returns>True si tiene permisos</returns>
    Public Function HasPermission(userId As String, action As String) As Boolean
        Try
            ' Solo los permisos que la fila del usuario en Usuarios marca "Si"
            If String.IsNullOrEmpty(userId) Then Return False
            Using da As New OleDb.OleDbDataAdapter("SELECT * FROM Usuarios WHERE Nombre = ?", Conexion_Datos)
                da.SelectCommand.Parameters.AddWithValue("@Nombre", userId)
                Dim permisos As New DataTable
                da.Fill(permisos)
                Return permisos.Rows.Count > 0 AndAlso permisos.Columns.Contains(action) AndAlso String.Equals(permisos.Rows(0)(action).ToString(), "Si", StringComparison.OrdinalIgnoreCase)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Encripta datos sensibles
    ''' </summary>
    ''' <param name="data">Datos a encriptar</param>
    ''' <param name="key">Clave de encriptación</param>
    ''' <returns>Datos encriptados</returns>
    Public Function EncryptData(data As String, key As String) As String
        Try
            ' Implementación básica de cifrado
            Using aesAlg As Aes = Aes.Create()
                aesAlg.Key = Encoding.UTF8.GetBytes(key.PadRight(32).Substring(0, 32))
                aesAlg.IV = New Byte(15) {} ' IV vacío por simplicidad

                Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor()
                    Using ms As New MemoryStream()
                        Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                            Using sw As New StreamWriter(cs)
                                sw.Write(data)
                            End Using
                        End Using
                        Return Convert.ToBase64String(ms.ToArray())
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' En caso de error, propagar la excepción
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Desencripta datos sensibles
    ''' </summary>
    ''' <param name="encryptedData">Datos encriptados</param>
    ''' <param name="key">Clave de encriptación</param>
    ''' <returns>Datos desencriptados</returns>
    Public Function DecryptData(encryptedData As String, key As String) As String
        Try
            Using aesAlg As Aes = Aes.Create()
                aesAlg.Key = Encoding.UTF8.GetBytes(key.PadRight(32).Substring(0, 32))
                aesAlg.IV = New Byte(15) {}

                Using decryptor As ICryptoTransform = aesAlg.CreateDecryptor()
                    Using ms As New MemoryStream(Convert.FromBase64String(encryptedData))
                        Using cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read)
                            Using sr As New StreamReader(cs)
                                Return sr.ReadToEnd()
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' En caso de error, propagar la excepción
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Valida la fortaleza de una contraseña
    ''' </summary>
    ''' <param name="password">Contraseña a validar</param>
    ''' <returns>True si es válida</returns>
    Public Function IsPasswordStrong(password As String) As Boolean
        If String.IsNullOrEmpty(password) OrElse password.Length < 8 Then
            Return False
        End If

        Dim hasUpper As Boolean = password.Any(Function(c) Char.IsUpper(c))
        Dim hasLower As Boolean = password.Any(Function(c) Char.IsLower(c))
        Dim hasDigit As Boolean = password.Any(Function(c) Char.IsDigit(c))
        Dim hasSpecial As Boolean = password.Any(Function(c) Not Char.IsLetterOrDigit(c))

        Return hasUpper AndAlso hasLower AndAlso hasDigit AndAlso hasSpecial
    End Function
End Class
