Option Compare Text

Imports System.IO

Public Class FrmAyuda

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Colors come from shared values at load time and override the designer settings.
        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Ayuda.ForeColor = Color_Label
        Ayuda.BackColor = Color_Form
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Ayuda.Click
        ' El mismo lanzador del menu Ayuda Remota: ruta configurada o Instalador-<Modo>, y aviso si no esta.
        LanzarAyudaRemota()
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' Closes Ventana_Principal, not only this dialog; the dialog first (under Mono the main window does not close while it is shown).
        Me.Close()
        Ventana_Principal.Close()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs)
        Call Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs)
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs)
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs)
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub
End Class
