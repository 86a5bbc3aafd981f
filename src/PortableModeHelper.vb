' Detects portable mode and reads its version from a portable.version file in the application's
' base directory. Both public methods swallow errors, yielding False or an empty string, and the
' private constructor keeps the class static-only.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.SQLite
Imports System.Runtime.Remoting.Messaging
Imports System.Net.Mail
Imports System.Text.Json
Imports System.IO
Imports System.Deployment.Application

Public NotInheritable Class PortableModeHelper

    Public Const VERSION_FILE As String = "portable.version"

    Private Sub New()
    End Sub

    Public Shared Function EsPortable() As Boolean
        Try
            ' A network-deployed install is never portable, even when the file is present.
            If ApplicationDeployment.IsNetworkDeployed Then Return False
            Return File.Exists(RutaVersionFile())
        Catch
            Return False
        End Try
    End Function

    Public Shared Function VersionPortable() As String
        Try
            Dim ruta = RutaVersionFile()
            If Not File.Exists(ruta) Then Return ""
            Return File.ReadAllText(ruta).Trim()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function RutaVersionFile() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, VERSION_FILE)
    End Function

End Class
