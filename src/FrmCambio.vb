Option Compare Text
Imports System.Windows.Forms
''' <summary>
''' Payment dialog. It reads the sale's client from Respuesta(0) and the total from Total_Factura
''' plus Total_Propina. It recomputes change as the method or cash amount changes. On confirm it
''' writes the result back into Respuesta(0) to (4) for the caller, while Cerrar sets Respuesta(0)
''' to "No" instead.
''' </summary>
Public Class FrmCambio

    ''' <summary>
    ''' Set from Respuesta(0) on load; the Credito branch of Confirmar_Click refuses to proceed when
    ''' it is empty.
    ''' </summary>
    Private Cliente As String
    ''' <summary>
    ''' Amount due in whole units, tip included; every change, transfer and validation figure is
    ''' measured against it.
    ''' </summary>
    Private Total_Pagar As Integer

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color_Fondo
        Me.Cerrar.ForeColor = Color_Label
        Me.Cerrar.BackColor = Color_Form
        Me.Confirmar.ForeColor = Color_Label
        Me.Confirmar.BackColor = Color_Form
        Me.Chk_Factura.ForeColor = Color_Label
        Me.Chk_Factura.BackColor = Color_Form
        For Each Etiqueta As Label In {Label1, Label2, Label3, Label4, Label5}
            Etiqueta.BackColor = Color_Form
            Etiqueta.ForeColor = Color_Label
        Next

        ' Respuesta(0) trae el cliente de la venta; el total a pagar incluye la propina
        Cliente = CStr(Respuesta(0))
        Total_Pagar = Total_Factura + Total_Propina
        ' For example, a total of 42000 shows as "$42,000", using the current culture's group
        ' separator.
        Me.Txt_Total.Text = Format(Total_Pagar, "$#,##0")
        Me.Txt_Efectivo.Clear()
        ' When this changes the index, it raises Cmb_Metodo_SelectedIndexChanged, which sets the
        ' cash and transfer fields' state before the next line computes change.
        Me.Cmb_Metodo.SelectedIndex = 0
        ' Starts from the table form's print-invoice choice, so Confirmar_Click can tell whether
        ' the user changed it here.
        Me.Chk_Factura.Checked = Mesa.Imprimir_Factura.Checked
        Calcular_Cambio()
        Me.ActiveControl = Me.Txt_Efectivo

    End Sub

    Private Sub Cmb_Metodo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Cmb_Metodo.SelectedIndexChanged
        ' Option Compare Text makes these method-name comparisons case-insensitive.
        Dim Multiple As Boolean = Me.Cmb_Metodo.Text = "Multiple"
        Me.Label4.Visible = Multiple
        Me.Txt_Transferencia.Visible = Multiple
        ' Cash can be typed only for Efectivo and Multiple; for other methods the box is cleared
        ' so an old amount does not feed Calcular_Cambio.
        Me.Txt_Efectivo.Enabled = Me.Cmb_Metodo.Text = "Efectivo" Or Multiple
        If Not Me.Txt_Efectivo.Enabled Then Me.Txt_Efectivo.Clear()
        Calcular_Cambio()
    End Sub

    Private Sub Txt_Efectivo_TextChanged(sender As Object, e As EventArgs) Handles Txt_Efectivo.TextChanged
        Calcular_Cambio()
    End Sub

    ' En "Multiple" el efectivo es una parte y el resto va por transferencia
    Private Sub Calcular_Cambio()
        ' Val reads the leading number and stops at the first non-numeric character, so empty text
        ' gives 0; CInt then rounds, and throws if the value is beyond Integer range.
        Dim Efectivo As Integer = CInt(Val(Me.Txt_Efectivo.Text))
        If Me.Cmb_Metodo.Text = "Multiple" Then
            ' For example, with a total of 30000 and 10000 in cash, the transfer shows "$20,000"
            ' and the change "$0"; cash above the total clamps the transfer to 0.
            Me.Txt_Transferencia.Text = Format(Math.Max(Total_Pagar - Efectivo, 0), "$#,##0")
            Me.Txt_Cambio.Text = Format(0, "$#,##0")
        Else
            ' For example, 50000 paid on 42000 shows "$8,000"; cash below the total shows "$0"
            ' rather than a negative amount.
            Me.Txt_Cambio.Text = Format(Math.Max(Efectivo - Total_Pagar, 0), "$#,##0")
        End If
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click

        Dim Efectivo As Integer = CInt(Val(Me.Txt_Efectivo.Text))
        Dim Estado As String
        ' These stay Nothing for Credito, and Cambio also stays Nothing for Transferencia, so
        ' Respuesta(2) and (3) receive Nothing in those cases.
        Dim Pago As Object = Nothing
        Dim Cambio As Object = Nothing

        Select Case Me.Cmb_Metodo.Text
            Case "Efectivo"
                ' An empty cash box counts as exact payment, so change comes out as "$0".
                If Me.Txt_Efectivo.Text = "" Then Efectivo = Total_Pagar
                If Efectivo < Total_Pagar Then
                    MsgBox("El efectivo recibido es menor al total", MsgBoxStyle.Information, Nombre_Empresa)
                    Me.Txt_Efectivo.Focus()
                    Exit Sub
                End If
                Estado = "Activa"
                Pago = Format(Efectivo, "$#,##0")
                Cambio = Format(Efectivo - Total_Pagar, "$#,##0")
            Case "Multiple"
                ' The cash part must be strictly between 0 and the total. For example, with a
                ' total of 30000 only 1 to 29999 is accepted.
                If Efectivo <= 0 Or Efectivo >= Total_Pagar Then
                    MsgBox("Ingrese la parte en efectivo, menor al total", MsgBoxStyle.Information, Nombre_Empresa)
                    Me.Txt_Efectivo.Focus()
                    Exit Sub
                End If
                Estado = "Multiple"
                Pago = Format(Efectivo, "$#,##0")
                ' In this branch "Cambio" carries the transferred part, not change. For example, a
                ' total of 30000 with 10000 in cash stores "$20,000".
                Cambio = Format(Total_Pagar - Efectivo, "$#,##0")
            Case "Credito"
                ' Exit Sub leaves the dialog open with Respuesta untouched, so the user can still
                ' pick another method.
                If Cliente = "" Then
                    MsgBox("Seleccione el cliente para registrar el credito", MsgBoxStyle.Information, Nombre_Empresa)
                    Exit Sub
                End If
                Estado = "Credito"
            ' Catches Transferencia and any other combo text; the full total is recorded as paid.
            Case Else
                Estado = "Transferencia"
                Pago = Format(Total_Pagar, "$#,##0")
        End Select

        ' (0) y (4) el estado de la venta; (2) efectivo o parte en efectivo; (3) cambio o parte por transferencia
        Respuesta(0) = Estado
        Respuesta(2) = Pago
        Respuesta(3) = Cambio
        Respuesta(4) = Estado

        ' (1) guarda la eleccion anterior de la mesa para restaurarla despues de imprimir
        If Me.Chk_Factura.Checked <> Mesa.Imprimir_Factura.Checked Then
            ' For a delivery, Agregar already saved the earlier state in Respuesta(1) before
            ' forcing printing on, so it is not overwritten here.
            If Domicilio <> "Si" Then Respuesta(1) = Mesa.Imprimir_Factura.CheckState
            Mesa.Imprimir_Factura.Checked = Me.Chk_Factura.Checked
        End If

        Me.Close()

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click

        ' "No" tells the caller the payment was cancelled.
        Respuesta(0) = "No"
        Me.Close()

    End Sub

    Private Sub Solo_Numeros(sender As Object, e As KeyPressEventArgs) Handles Txt_Efectivo.KeyPress
        ' Enter confirms the payment; marking it handled keeps the key from reaching the text box.
        If e.KeyChar = Chr(Keys.Enter) Then
            e.Handled = True
            Me.Confirmar.PerformClick()
            Exit Sub
        End If
        Fun_Solo_Numeros(sender, e)
    End Sub

    Private Sub Boton_Enter_Combo(ByVal sender As Object, e As KeyEventArgs) Handles Cmb_Metodo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
End Class
