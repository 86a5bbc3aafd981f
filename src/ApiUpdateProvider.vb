' Checks a web API for a newer stable release and compares it with the running version, which
' comes from ClickOnce when network deployed and otherwise from the portable version file.
' CheckForUpdateAsync picks the base URL by mode, fetches and parses the JSON reply, and turns
' every outcome, exceptions included, into an UpdateCheckResult instead of throwing. Installing is
' handed to ClickOnceUpdateProvider. Option Compare Text makes string comparisons here, such as
' the API_MODE check, case-insensitive.
Option Compare Text

Imports System.Deployment.Application
Imports System.Net.Http
Imports System.Text.Json

Public Class ApiUpdateProvider
    Implements IUpdateProvider

    ''' <summary>
    ''' One client is shared by every instance and call; a request running past eight seconds is
    ''' cancelled with an exception that the catch in CheckForUpdateAsync turns into an error
    ''' result.
    ''' </summary>
    Private Shared ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(8)}

    Public Function CanCheck() As Boolean Implements IUpdateProvider.CanCheck
        Return InternetConnectionService.Instance.VerificarYActualizarEstado()
    End Function

    Private Shared Function ObtenerVersionActual() As String
        Try
            If ApplicationDeployment.IsNetworkDeployed Then
                Dim cv = ApplicationDeployment.CurrentDeployment.CurrentVersion
                Return $"{cv.Major}.{cv.Minor}.{cv.Build}.{cv.Revision}"
            Else
                Dim pv = PortableModeHelper.VersionPortable()
                If Not String.IsNullOrWhiteSpace(pv) Then Return pv
            End If
        Catch
        End Try
        Return "0.0.0.0"
    End Function

    Public Async Function CheckForUpdateAsync() As Task(Of UpdateCheckResult) Implements IUpdateProvider.CheckForUpdateAsync

        Try
            Dim url As String
            If Variables_Generales.API_MODE = "Production" Then
                url = "https://api.updates.example"
            Else
                url = Variables_Generales.API_URL_DEVELOPMENT
            End If

            Dim json = Await _http.GetStringAsync(
                $"{url}/api/v1/version/stable?app=callavia_desktop")

            Using doc = JsonDocument.Parse(json)
            Dim versionServidor = doc.RootElement.GetProperty("version").GetString()
            Dim stable = doc.RootElement.GetProperty("stable").GetBoolean()
            Dim releaseNotes = If(doc.RootElement.TryGetProperty("releaseNotes", Nothing),
                             doc.RootElement.GetProperty("releaseNotes").GetString(),
                             Nothing)

            Dim versionActual = ObtenerVersionActual()

            If Not stable Then
                Return UpdateCheckResult.NoUpdate(versionActual,
                    "No hay actualizaciones estables disponibles.")
            End If

            Dim vActual As Version = Nothing
            Dim vServidor As Version = Nothing

            If Version.TryParse(versionActual, vActual) AndAlso
               Version.TryParse(versionServidor, vServidor) Then

                If vServidor > vActual Then
                    Return UpdateCheckResult.UpdateAvailable(
                        versionActual, versionServidor,
                        $"Nueva versión disponible: {versionServidor}{If(releaseNotes IsNot Nothing, " — " & releaseNotes, "")}", Nothing)
                Else
                    Return UpdateCheckResult.NoUpdate(versionActual,
                        $"Ya tienes la última versión estable ({versionActual}).")
                End If
            End If

            Return UpdateCheckResult.CreateError("No se pudo comparar versiones.", Nothing)
            End Using

        Catch ex As Exception
            Return UpdateCheckResult.CreateError($"No se pudo verificar actualizaciones: {ex.Message}", Nothing)
        End Try
    End Function

    Public Async Function ApplyUpdateAsync() As Task(Of Boolean) Implements IUpdateProvider.ApplyUpdateAsync
        Dim clickOnce As New ClickOnceUpdateProvider()
        If Not clickOnce.CanCheck() Then Return False
        Return Await clickOnce.ApplyUpdateAsync()
    End Function
End Class
