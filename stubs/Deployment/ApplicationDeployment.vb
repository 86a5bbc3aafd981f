' Stand-in for System.Deployment.Application (ClickOnce): ApplicationDeployment and the exception types
' Callavia catches. Mono's System.Deployment lacks ApplicationDeployment and ClickOnce can't be had, so
' the program is never network deployed here.
Namespace Global.System.Deployment.Application
    Public NotInheritable Class ApplicationDeployment
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property IsNetworkDeployed As Boolean
            Get
                ' Fixed at false here; the real property is true when the program runs from a
                ' ClickOnce deployment.
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDeployment As ApplicationDeployment
            Get
                Throw New InvalidDeploymentException("La aplicación no se implementó en la red.")
            End Get
        End Property

        Public ReadOnly Property CurrentVersion As Version
            Get
                Return New Version(0, 0, 0, 0)
            End Get
        End Property

        Public ReadOnly Property UpdatedVersion As Version
            Get
                Return CurrentVersion
            End Get
        End Property

        Public Function CheckForUpdate() As Boolean
            ' Never contacts a server here, unlike the real method.
            Return False
        End Function

        Public Function Update() As Boolean
            Return False
        End Function
    End Class

    Public Class DeploymentException
        Inherits SystemException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class DeploymentDownloadException
        Inherits DeploymentException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class InvalidDeploymentException
        Inherits DeploymentException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class TrustNotGrantedException
        Inherits DeploymentException
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
