Option Compare Text

Imports System.Data.OleDb
Imports System.Data

''' <summary>
''' Option Compare Text makes every = and &lt;&gt; string comparison in this file case-insensitive,
''' including the role, permission and user-name checks below.
''' </summary>
Public Class FrmLoginNew
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Usuario_Actual As String = String.Empty
        Dim Rol_Actual As String = String.Empty

        ' Usuario_Actual is always empty here, so this clears the shared Usuario on each open;
        ' Cerrar_Click relies on that to tell a completed login from a cancelled one.
        Usuario = Usuario_Actual
        AplicarColoresTema()
        LlenarCombo()
    End Sub
    Public Sub AplicarColoresTema()
        Me.BackColor = Color_Fondo
        Cerrar.UseVisualStyleBackColor = False
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.UseVisualStyleBackColor = False
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
    End Sub
    Private Sub LlenarCombo()
        ' The loader call takes no query argument; the query is placed in the shared Instruccion
        ' just before it.
        Instruccion = "SELECT Nombre FROM Usuarios WHERE Rol <> 'Basico'"
        Fun_Cargar_Combo_Box(Cmb_Usuario, "Datos", "Nombre")
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        Dim Usuario_Existente As String = Cmb_Usuario.Text
        Dim Pass_Existente As String
        Dim Rol_Existente As String

        Try
            ' OleDb binds parameters by position, so the single ? takes the value added below,
            ' whatever name it is given.
            Instruccion = "SELECT Contraseña, Permisos, Rol FROM Usuarios WHERE Nombre = ?"
            Dim cmd As New OleDbDataAdapter(Instruccion, Conexion_Datos)
            cmd.SelectCommand.Parameters.AddWithValue("@Nombre", Usuario_Existente)
            Dim tabla As New DataTable
            cmd.Fill(tabla)
            ' If no row matches the name, Rows(0) throws and the Catch shows the error instead of
            ' logging in.
            Pass_Existente = tabla.Rows(0)("Contraseña").ToString()
            Rol_Existente = tabla.Rows(0)("Rol").ToString()

            If PasswordHasher.VerifyPassword(Txt_Contraseña.Text, Pass_Existente) Then
                Usuario = Cmb_Usuario.Text

                Ventana_Principal.Txt_Usuario.Text = Usuario
                Ventana_Principal.Txt_Rol.Text = Rol_Existente

                ' Apostrophes are doubled so the name stays one SQL literal, e.g. O'Brien becomes
                ' 'O''Brien'.
                Instruccion = "SELECT * FROM Usuarios WHERE Nombre = '" & Usuario_Existente.Replace("'", "''") & "'"
                Usuario_Permisos = Fun_Cargar_Datos_Multiples("Datos")

                ' Only the Propietario role, matched in any letter case, sees the Usuarios and
                ' Notificaciones menus.
                If Rol_Existente <> "Propietario" Then
                    Ventana_Principal.UsuariosToolStripMenuItem.Visible = False
                    Ventana_Principal.NotificacionesToolStripMenuItem.Visible = False
                Else
                    Ventana_Principal.UsuariosToolStripMenuItem.Visible = True
                    Ventana_Principal.NotificacionesToolStripMenuItem.Visible = True
                End If
                ' Only the exact value "No", in any case, hides the assignments item; any other
                ' value shows it.
                If Usuario_Permisos.Rows(0)("Modificar_Asignaciones") = "No" Then
                    Ventana_Principal.Tsp_Insumos_Asigandos.Visible = False
                Else
                    Ventana_Principal.Tsp_Insumos_Asigandos.Visible = True
                End If
                ' An OK result tells the caller the login succeeded.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MsgBox("Contraseña Incorrecta", MsgBoxStyle.Critical, Nombre_Empresa)
                Txt_Contraseña.Clear()
                Txt_Contraseña.Focus()
            End If
        Catch ex As Exception
            MsgBox("No se pudo iniciar sesión: " & ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
        End Try
    End Sub
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' A non-empty Usuario means a user is signed in, so closing still returns OK; otherwise it
        ' returns Cancel.
        If Usuario <> "" Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    Private Sub Text_Enter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Contraseña.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Marking the key as handled stops the Enter character from reaching the box, and
            ' focus moves on as if Tab were pressed.
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub Cmb_Usuario_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Usuario.KeyDown

        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If

    End Sub

    Private Sub Cmb_Usuario_Leave(sender As Object, e As EventArgs) Handles Cmb_Usuario.Leave
        ' Typed text that matches an item exactly, in any case, is turned into a real selection.
        If Cmb_Usuario.SelectedIndex = -1 Then Cmb_Usuario.SelectedIndex = Cmb_Usuario.FindStringExact(Cmb_Usuario.Text)
        ' Text matching no item is rejected and focus returns, while an empty box may be left.
        If Cmb_Usuario.SelectedIndex = -1 And Cmb_Usuario.Text <> "" Then
            MsgBox("Selecione un Usuario Valido", MsgBoxStyle.Information, Nombre_Empresa)
            Cmb_Usuario.ResetText()
            Cmb_Usuario.Focus()
        End If
    End Sub

End Class
