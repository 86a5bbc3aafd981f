''' <summary>
''' Styles itself from shared colors on load, closes on Cerrar, and passes key and focus events of
''' TextBox1 and Cmb_Caja to shared helper routines, so their keyboard handling lives outside this
''' form.
''' </summary>
Public Class FrmControl_Caja
    Private Sub Frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.BackColor = Color_Fondo

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label


    End Sub
    Private Sub Cerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cerrar.Click
        Me.Close()
        ' Dispose after Close means this instance can't be shown again.
        Me.Dispose()
    End Sub

    Private Sub Boton_Enter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' Only this handler passes the form itself as the third argument.
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cmb_Caja.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_Caja.Leave
        ' Passes an empty string where the Enter handlers pass Nothing.
        Fun_Cmb_Leave(sender, e, "")

    End Sub
End Class
