Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Try
                ' Construye ProductInfo a partir de último paso + primera línea del stack
                Dim pi As String = "Excepcion no controlada"
                ' Failures while building the summary are ignored, so the report still opens with
                ' the text built so far.
                Try
                    If e.Exception.StackTrace IsNot Nothing Then
                        ' Only the first stack frame is used; Trim drops the carriage return left
                        ' by splitting on line feed.
                        Dim firstFrame As String = e.Exception.StackTrace.Split(ControlChars.Lf)(0).Trim()
                        ' A 300-character frame keeps its first 120; an empty one keeps the
                        ' default text.
                        If firstFrame.Length > 0 Then pi = firstFrame.Substring(0, Math.Min(120, firstFrame.Length))
                    End If
                    If Not String.IsNullOrEmpty(VARIABLES_GENERALES.Carga_Incial_UltimoPaso) Then
                        pi = pi & " | Ultimo paso: " & VARIABLES_GENERALES.Carga_Incial_UltimoPaso
                    End If
                Catch
                End Try

                Using frm As New FrmErrorReport(e.Exception, pi)
                    frm.ShowDialog()
                    ' The application keeps running only if the user chose to continue.
                    e.ExitApplication = Not frm.UsuarioContinuar
                End Using
            Catch exReport As Exception
                ' If the report itself fails, the application exits.
                e.ExitApplication = True
            End Try
        End Sub

    End Class

End Namespace
