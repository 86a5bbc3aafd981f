' Checks for and installs updates through the ClickOnce deployment API and works only when the
' application is network deployed. CanCheck guards both other methods: the check reports problems
' as UpdateCheckResult errors sorted by exception type, while the apply step returns False when
' not deployed and otherwise lets any exception reach the caller. The blocking ClickOnce calls run
' under Task.Run, so the awaiting caller is not held while they contact the server.
Imports System.Deployment.Application
Imports System.Net.NetworkInformation

Public Class ClickOnceUpdateProvider
    Implements IUpdateProvider

    Public Function CanCheck() As Boolean Implements IUpdateProvider.CanCheck
        Try
            Return ApplicationDeployment.IsNetworkDeployed
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Async Function CheckForUpdateAsync() As Task(Of UpdateCheckResult) Implements IUpdateProvider.CheckForUpdateAsync
        If Not CanCheck() Then
            Return UpdateCheckResult.CreateError("Esta aplicación no está instalada con ClickOnce. No se puede comprobar actualizaciones.", Nothing)
        End If

        Try
            Dim current = ApplicationDeployment.CurrentDeployment
            Dim curVer = current.CurrentVersion.ToString()
            ' CheckForUpdate blocks while it contacts the update location, so it runs on a pool
            ' thread; current is captured before the lambda.
            Dim hayUpdate = Await Task.Run(Function() current.CheckForUpdate())

            If hayUpdate Then
                Dim lastVer = current.UpdatedVersion.ToString()
                Return UpdateCheckResult.UpdateAvailable(
                    curVer, lastVer,
                    $"Hay una actualización disponible: {lastVer}", Nothing)
            End If

            Return UpdateCheckResult.NoUpdate(curVer, "Ya tienes la última versión.")

        Catch ex As DeploymentDownloadException
            Return UpdateCheckResult.CreateError(
                $"No se pudo conectar al servidor de actualizaciones. Revisa tu conexión a internet. ({ex.Message})", Nothing)
        Catch ex As InvalidDeploymentException
            Return UpdateCheckResult.CreateError(
                $"La configuración de actualizaciones no es válida. ({ex.Message})", Nothing)
        Catch ex As InvalidOperationException
            ' This branch is taken only when the message contains the word "instancia"; any other
            ' InvalidOperationException gets the generic run-mode message instead.
            If ex.Message IsNot Nothing AndAlso ex.Message.ToLower().Contains("instancia") Then
                Return UpdateCheckResult.CreateError(
                    "Ya hay una actualización aplicada pendiente de activarse. Cierra Callavia completamente y vuelve a abrirlo para usar la nueva versión.", Nothing)
            End If
            Return UpdateCheckResult.CreateError(
                "No se puede comprobar actualizaciones en este modo de ejecución.", Nothing)
        Catch ex As Exception
            Return UpdateCheckResult.CreateError($"Error comprobando actualizaciones: {ex.Message}", Nothing)
        End Try
    End Function

    Public Async Function ApplyUpdateAsync() As Task(Of Boolean) Implements IUpdateProvider.ApplyUpdateAsync
        If Not CanCheck() Then Return False

        Try
            Dim current = ApplicationDeployment.CurrentDeployment
            ' The Catch blocks below rethrow each exception unchanged, so callers such as
            ' ApiUpdateProvider.ApplyUpdateAsync must handle download, trust and deployment
            ' failures themselves.
            Return Await Task.Run(Function() current.Update())

        Catch ex As DeploymentDownloadException
            Throw
        Catch ex As TrustNotGrantedException
            Throw
        Catch ex As InvalidDeploymentException
            Throw
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
