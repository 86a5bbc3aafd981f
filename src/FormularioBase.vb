Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Base form that, once shown, moves itself back inside its screen's working area when it overflows
''' the right or bottom edge, and shrinks and recenters any dimension larger than that area.
''' </summary>
Public Class FormularioBase
    Inherits Form
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Checked after display, so Screen.FromControl finds the screen the form actually landed
        ' on.
        VerificarTamañoPantalla()
    End Sub
    Private Sub VerificarTamañoPantalla()
        Try
            Dim pantalla As Rectangle = Screen.FromControl(Me).WorkingArea

            If (Me.Right > pantalla.Right OrElse Me.Bottom > pantalla.Bottom) Then
                ' For example, area 0–1920, width 800, left 1500 gives 1120.
                Dim nuevoX As Integer = Math.Max(pantalla.Left, Math.Min(Me.Left, pantalla.Right - Me.Width))
                Dim nuevoY As Integer = Math.Max(pantalla.Top, Math.Min(Me.Top, pantalla.Bottom - Me.Height))
                Me.Location = New Point(nuevoX, nuevoY)

                If Me.Width > pantalla.Width OrElse Me.Height > pantalla.Height Then
                    ' For example, width 2000 on a 1920 area becomes 1824, while a fitting
                    ' dimension stays as it is.
                    Dim nuevoAncho As Integer = Math.Min(Me.Width, CInt(pantalla.Width * 0.95))
                    Dim nuevoAlto As Integer = Math.Min(Me.Height, CInt(pantalla.Height * 0.95))
                    Me.Size = New Size(nuevoAncho, nuevoAlto)
                    Me.StartPosition = FormStartPosition.CenterScreen
                    Me.CenterToScreen()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
