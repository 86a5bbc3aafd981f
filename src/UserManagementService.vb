Imports System.ComponentModel

''' <summary>
''' Servicio para manejo de usuarios y permisos
''' </summary>
Public Class UserManagementService
    ''' <summary>
    ''' Single shared instance, created lazily by Instance with a double check under _lock.
    ''' </summary>
    Private Shared _instance As UserManagementService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As UserManagementService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New UserManagementService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Obtener todos los usuarios
    ''' </summary>
    Public Function GetAllUsers() As List(Of Dictionary(Of String, Object))
        ' Declared outside the Try, so users added before an exception are still returned; the
        ' empty Catch hides the error.
        Dim users As New List(Of Dictionary(Of String, Object))
        Try
            ' Simular datos de usuarios
            For userId As Integer = 1 To 5
                ' Each user is a dictionary; only Id 1 gets Admin, all are active, and CreatedAt
                ' is 10 days times the Id before now, so user 3 was created 30 days ago.
                Dim user As New Dictionary(Of String, Object) From {
                    {"Id", userId},
                    {"Username", $"usuario{userId}"},
                    {"FullName", $"Usuario {userId}"},
                    {"Email", $"usuario{userId}@correo.example"},
                    {"Role", If(userId = 1, "Admin", "User")},
                    {"IsActive", True},
                    {"CreatedAt", DateTime.Now.AddDays(-userId * 10)}
                }
                users.Add(user)
            Next
        Catch ex As Exception
        End Try
        Return users
    End Function

    ''' <summary>
    ''' Crear nuevo usuario
    ''' </summary>
    Public Function CreateUser(username As String, fullName As String,
                              email As String, role As String) As Boolean
        Try
            ' Returns True without reading any argument; nothing is stored.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Actualizar usuario existente
    ''' </summary>
    Public Function UpdateUser(userId As Integer, fullName As String,
                              email As String, role As String) As Boolean
        ' Like CreateUser, this reports success without using userId or the new values.
        Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Eliminar usuario
    ''' </summary>
    Public Function DeleteUser(userId As Integer) As Boolean
        ' Returns True for any userId, including one that does not exist.
        Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cambiar estado de usuario
    ''' </summary>
    Public Function ChangeUserStatus(userId As Integer, isActive As Boolean) As Boolean
        ' Returns True for any userId and either isActive value; no status is changed.
        Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
