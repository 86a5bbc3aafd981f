''' <summary>
''' Lists online orders in the Ordenes grid, which is styled and then filled by
''' Cargar_Tabla_Orden_Online when the form loads; Confirmar hands the current row's Id to
''' Cargar_Orden_Online and then closes the form through Cerrar.
''' </summary>
Public Class FrmConect
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = Color_Fondo
        Fun_Alto_Filas(Ordenes)
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form


        Cargar_Tabla_Orden_Online()
    End Sub


    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        If Ordenes.Rows.Count > 0 Then
            ' Only runs with at least one row, since CurrentRow is read; the grid needs a column
            ' named "Id", and MultiSelect is off so one order is loaded.
            Cargar_Orden_Online(Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Id").Value)
            ' Closing goes through Cerrar's handler, so Close and Dispose stay in one place, and
            ' it runs only after Cargar_Orden_Online returns.
            Cerrar.PerformClick()
        End If
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Close()
        Dispose()
    End Sub


#Region "Eventos de Buen Orden"

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs)
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs)
        ' Unlike the other helpers here, this one receives the form itself.
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs)
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs)
        Fun_Cmb_Leave(sender, e, "")
    End Sub

#End Region

End Class
