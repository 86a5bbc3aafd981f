' Collects a reason for opening the cash drawer, or for cancelling an invoice, and passes it to
' Notificacion_Accion. The shared Respuesta array both chooses the mode on load and carries the
' outcome back: its first slot becomes "Apertura Cajon" unless it held "Modificacion Factura", and
' Cerrar sets it to "No". Option Compare Text makes the string tests case-insensitive.
Option Compare Text
Imports System.Windows.Forms
Public Class FrmApertura_Cajon

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color_Fondo
        Me.Cerrar.ForeColor = Color_Label
        Me.Cerrar.BackColor = Color_Form
        Me.Confirmar.ForeColor = Color_Label
        Me.Confirmar.BackColor = Color_Form
        Me.Label1.BackColor = Color_Form
        Me.Label2.BackColor = Color_Form
        Me.Label1.ForeColor = Color_Label
        Me.Label2.ForeColor = Color_Label

        ' Only "Modificacion Factura" selects cancellation mode; any other value is overwritten,
        ' so Confirmar reports a drawer opening.
        If Respuesta(0) <> "Modificacion Factura" Then
            Me.Cmb_Tipo.Items.Add("Cambio")
            Me.Cmb_Tipo.Items.Add("Arqueo")
            Me.Cmb_Tipo.Items.Add("Otro")
            Respuesta(0) = "Apertura Cajon"
            Exit Sub
        Else
            Anulacion_Factura()
        End If

    End Sub

    Private Sub Anulacion_Factura()

        Me.Text = "Anulacion Factura"
        Me.Cmb_Tipo.Items.Add("Anulacion")
        Me.Cmb_Tipo.Text = "Anulacion"
        ' The type is fixed to "Anulacion", and the detail box is shown so a reason can be typed.
        Me.Cmb_Tipo.Enabled = False
        Me.Txt_Detalle.Visible = True
        Me.Label2.Visible = True
        Me.Txt_Detalle.Focus()

    End Sub

    Private Sub Cmb_Tipo_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        ' Typed text that is not in the list passes this check, because it is not empty even
        ' though SelectedIndex is -1.
        If Me.Cmb_Tipo.SelectedIndex = -1 And Me.Cmb_Tipo.Text = "" Then
            MsgBox("Selecione una opcion valida", MsgBoxStyle.Information, Nombre_Empresa)
            Me.Cmb_Tipo.ResetText()
            Me.Cmb_Tipo.Focus()
            Exit Sub
        End If
        If Me.Cmb_Tipo.Text = "Otro" Then
            Me.Txt_Detalle.Visible = True
            Me.Label2.Visible = True
            Me.Txt_Detalle.Focus()
            Exit Sub
        End If
        ' Clearing the detail box stops text typed under "Otro" from being sent with another type.
        Me.Txt_Detalle.Visible = False
        Me.Txt_Detalle.ResetText()
        Me.Label2.Visible = False
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click

        Dim Tipo As String = Me.Cmb_Tipo.Text
        Dim Detalle As String = Me.Txt_Detalle.Text

        ' The action name is Respuesta(0), which is either "Apertura Cajon" or "Modificacion
        ' Factura" after load.
        Notificacion_Accion(CStr(Respuesta(0)), Tipo, Detalle, "", "", "", "", Nothing, Nothing, Nothing)

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click

        ' Setting "No" and clearing the other slots tells the caller that nothing was confirmed.
        Respuesta(0) = "No"
        Respuesta(1) = Nothing
        Respuesta(2) = Nothing
        Respuesta(3) = Nothing
        Me.Close()
        Me.Dispose()

    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Detalle.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Detalle.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(ByVal sender As Object, e As KeyEventArgs) Handles Cmb_Tipo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
End Class
