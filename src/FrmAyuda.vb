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
        Dim Ruta As String = New DirectoryInfo(Variables_Generales.Ruta).Parent.FullName
        Dim NombreCarpeta As String
        Dim Final As Integer

        ' Takes the last 11 characters of Ruta; a length of 30 gives characters 20 to 30. The
        ' match needs the trailing backslash, and Option Compare Text ignores case. A Ruta shorter
        ' than 11 characters makes Mid throw.
        NombreCarpeta = Mid(Variables_Generales.Ruta, Len(Variables_Generales.Ruta) - 10, 11)

        If NombreCarpeta = "Sucursal 1\" Then
            ' For a Sucursal 1 folder, the base goes up one more level.
            Ruta = New DirectoryInfo(Ruta).Parent.FullName
        End If

        Ruta = Ruta + "\Instalador-" + Variables_Generales.Modo_Instalador + "\AyudaRemota.exe"

        ' Shell returns once the process starts, without waiting for it to exit.
        Final = Shell(Ruta, AppWinStyle.NormalFocus)
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' Closes Ventana_Principal, not only this dialog.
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
