Option Strict On
Option Explicit On


Namespace My

    Partial Friend Class MyApplication

        Private Const PROCESS_PER_MONITOR_DPI_AWARE As Integer = 2
        Private Declare Function SetProcessDpiAwarenessContext Lib "user32.dll" (ByVal value As IntPtr) As Boolean
        Private Declare Function SetProcessDpiAwareness Lib "shcore.dll" (ByVal value As Integer) As Integer
        Private Shared ReadOnly DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE_V2 As IntPtr = New IntPtr(-4)

        Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Try
                If Environment.OSVersion.Version.Major >= 10 Then ' W10/Server2016+
                    SetProcessDpiAwarenessContext(DPI_AWARENESS_CONTEXT_PER_MONITOR_AWARE_V2)
                ElseIf Environment.OSVersion.Version.Major >= 6 Then ' Vista/W7/W8/W8.1/Server2008+
                    SetProcessDpiAwareness(PROCESS_PER_MONITOR_DPI_AWARE)
                End If
            Catch ex As Exception
                ' Fail silently
            End Try
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.Ventana_Principal
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Function OnInitialize(commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            Me.MinimumSplashScreenDisplayTime = 0
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

    End Class


End Namespace
