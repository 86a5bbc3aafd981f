Option Compare Text
Imports System.ComponentModel
''' <summary>
''' Lists users in the Usuarios grid and shows the selected user's permissions as checkboxes in
''' Permisos. Each toggle, insert and delete is written straight back to the Usuarios table. Every
''' query is staged in the shared Instruccion variable before a Fun_ helper runs it, so Instruccion
''' must be assigned just before each call.
''' </summary>
Public Class FrmUsuarios_Legacy
    Inherits DpiFormBaseOptimized
    Dim Modificar_Permiso(6, 1) As String

    Public Sub New()
        InitializeComponent()
        ' Configurar DPI optimizado 
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub

    ''' <summary>
    ''' Colors the form, fills the fixed role list and loads the user grid.
    ''' </summary>
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Colores Alternos

        Me.BackColor = Color_Fondo
        Fun_Alto_Filas(Permisos)
        Fun_Alto_Filas(Detalles)

        'Boton
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Agregar.ForeColor = Color_Label
        Agregar.BackColor = Color_Form
        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        'Box
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form

        'Letras
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label

        Cmb_Rol.Items.Add("Propietario")
        Cmb_Rol.Items.Add("Administrador")
        Cmb_Rol.Items.Add("Caja")
        Cmb_Rol.Items.Add("Basico")
        ' Basico is the default because it is the one role that Agregar_Click accepts without a
        ' password.
        Cmb_Rol.Text = "Basico"
        LlenarGrid()

    End Sub

    Private Sub LlenarGrid()
        Dim Tabla As String = "Datos"
        ' The Contraseña value is loaded but shown only as asterisks by Usuarios_CellFormatting.
        Instruccion = "SELECT ID, Nombre, Rol, Contraseña FROM Usuarios"

        Fun_Cargar_Tabla(Usuarios, Tabla)

        Usuarios.AutoResizeColumns()

        ' Clears the permission list so no user's permissions stay on screen after the user list
        ' is reloaded.
        Permisos.DataSource = Nothing
        Permisos.Rows.Clear()

    End Sub

    Private Sub LlenarGrid_Detalle()
        Dim ds As DataTable
        Dim Tabla As String = "Datos"
        Dim cod_id As String

        ' Needs a current row in Usuarios, so this only runs after a cell in that grid is clicked.
        cod_id = Usuarios.Rows(Usuarios.CurrentRow.Index).Cells("ID").Value

        Permisos.DataSource = Nothing
        Permisos.Rows.Clear()
        Instruccion = "SELECT * FROM Usuarios "
        Instruccion &= " WHERE ID= " & cod_id

        ds = Fun_Cargar_Datos_Multiples(Tabla)

        Dim i As Integer
        Dim Nombre_Permiso As String

        i = 0

        ' Columns from index 6 onward are read as permission columns, each holding 'Si' or another
        ' value that counts as no access.
        For k As Integer = 6 To ds.Columns.Count - 1

            Nombre_Permiso = ds.Columns(k).ColumnName.ToString
            ' Underscores become spaces for display, and Permisos_CellContentClick_1 turns them
            ' back into underscores to rebuild the column name.
            Nombre_Permiso = Nombre_Permiso.Replace("_", " ")

            ' These three permissions are never shown. The next line also hides the assignment
            ' permission whenever Modo_App is not 0.
            If (Nombre_Permiso = "Ajustes Arqueo" Or Nombre_Permiso = "Egresos Inventariados" Or Nombre_Permiso = "Modificar Refrigerios") Then Continue For
            If (Modo_App <> 0 And (Nombre_Permiso = "Modificar Asignaciones" Or Nombre_Permiso = "Modificar Refrigerios")) Then Continue For

            ' i counts added rows apart from k because skipped columns add no row. For example, if
            ' column 7 is skipped, column 8 fills row 1.
            Permisos.Rows.Add()
            Permisos.Rows(i).Cells(0).Value = Nombre_Permiso
            ' Reads the first returned row, so the selected ID must exist in the table.
            If ds.Rows(0).Item(k).ToString = "Si" Then
                Permisos.Rows(i).Cells(1).Value = True
            Else
                Permisos.Rows(i).Cells(1).Value = False

            End If
            i += 1

        Next

        ' Sorting by name means the row order no longer matches the column order of the table.
        Permisos.Sort(Permisos.Columns(0), ListSortDirection.Ascending)

    End Sub

    Private Sub Usuarios_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Usuarios.CellClick
        LlenarGrid_Detalle()


    End Sub

    ''' <summary>
    ''' Saves a single permission change. The Acceso value is read, inverted and written to the
    ''' matching column. The user's full row is then reloaded into Usuario_Permisos.
    ''' </summary>
    Private Sub Permisos_CellContentClick_1(sender As Object, e As DataGridViewCellEventArgs) Handles Permisos.CellContentClick
        If Permisos.RowCount > 0 Then

            Dim cod_id As String
            Dim Permiso As String
            Dim Detalle As String
            Dim Tabla As String = "Datos"
            cod_id = Usuarios.Rows(Usuarios.CurrentRow.Index).Cells("ID").Value
            Permiso = Permisos.Rows(Permisos.CurrentRow.Index).Cells(0).Value
            Detalle = Permisos.Rows(Permisos.CurrentRow.Index).Cells("Acceso").Value

            Permiso = Permiso.Replace(" ", "_")

            ' A click outside the Acceso cell, such as on the permission name, changes nothing.
            If Permisos.Rows(Permisos.CurrentRow.Index).Cells("Acceso").Selected Then

                ' Detalle still holds the checkbox state from before this click, so it is
                ' inverted. For example, "False" becomes 'Si'.
                If Not CBool(Detalle) Then
                    Detalle = "Si"

                Else
                    Detalle = "No"
                End If

            Else
                Exit Sub
            End If

            Instruccion = "UPDATE Usuarios SET "
            ' The displayed name becomes the column name, so "Modificar Productos" updates
            ' Modificar_Productos.
            Instruccion &= Permiso & " = '" & Detalle & "' "
            Instruccion &= "WHERE ID = " & cod_id

            Fun_Ejecutar_Consulta(Tabla)

            Instruccion = "SELECT * FROM Usuarios WHERE ID = " & cod_id & ""
            ' Agregar_Click reads its list of permission columns from Usuario_Permisos.
            Usuario_Permisos = Fun_Cargar_Datos_Multiples(Tabla)

        End If

    End Sub

    ''' <summary>
    ''' Creates a user in two statements: an INSERT of name, role and hashed password, then an
    ''' UPDATE that sets every permission column by role.
    ''' </summary>
    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar.Click
        Dim Tabla As String = "Datos"

        Try
            If Txt_Nombre.Text <> "" And Cmb_Rol.Text <> "" Then

                ' Text is proper-cased and then trimmed, so "  juan perez" becomes "Juan Perez".
                Dim Nombre As String = StrConv(Txt_Nombre.Text, vbProperCase).Trim()
                Dim Rol As String = Cmb_Rol.Text
                Dim Contraseña As String = Txt_Contraseña.Text
                Dim Permiso As String
                ' Every role except Basico needs a password. A Basico user with an empty password
                ' still has that empty text hashed.
                If Rol = "Basico" Or Contraseña <> "" Then
                    Instruccion = "INSERT INTO Usuarios (Nombre, Rol, Contraseña)"
                    Instruccion &= " VALUES ('" & Nombre.Replace("'", "''") & "','" & Rol.Replace("'", "''") & "','" & PasswordHasher.HashPassword(Contraseña) & "')"
                    Fun_Ejecutar_Consulta(Tabla)

                    ' The UPDATE finds the new row by name at the end of the statement, so every
                    ' user with the same name gets these permissions.
                    Instruccion = "UPDATE Usuarios SET "

                    If Rol = "Propietario" Then

                        ' The column names come from Usuario_Permisos from index 6 onward, so it
                        ' must already hold a loaded user row. The last column gets no trailing
                        ' comma. For columns 6 to 8 this gives "A = 'Si', B = 'Si', C = 'Si' ".
                        For i = 6 To Usuario_Permisos.Columns.Count - 1

                            Permiso = Usuario_Permisos.Columns(i).ColumnName.ToString

                            If i = Usuario_Permisos.Columns.Count - 1 Then
                                Instruccion &= Permiso & " = 'Si' "

                            Else
                                Instruccion &= Permiso & " = 'Si', "

                            End If

                        Next

                    ElseIf Rol = "Administrador" Then

                        For i = 6 To Usuario_Permisos.Columns.Count - 1

                            Permiso = Usuario_Permisos.Columns(i).ColumnName.ToString

                            If i = Usuario_Permisos.Columns.Count - 1 Then
                                Instruccion &= Permiso & " = 'Si' "

                            Else

                                ' Administrador gets 'Si' on every column except these two, unless
                                ' one of them is the last column.
                                If Permiso = "Modificar_Productos" Or Permiso = "Visualizar_Totales" Then

                                    Instruccion &= Permiso & " = 'No', "

                                Else
                                    Instruccion &= Permiso & " = 'Si', "

                                End If


                            End If

                        Next


                    Else
                        ' Caja and Basico start with every permission set to 'No'.
                        For i = 6 To Usuario_Permisos.Columns.Count - 1

                            Permiso = Usuario_Permisos.Columns(i).ColumnName.ToString

                            If i = Usuario_Permisos.Columns.Count - 1 Then
                                Instruccion &= Permiso & " = 'No' "

                            Else
                                Instruccion &= Permiso & " = 'No', "
                            End If

                        Next

                    End If

                    Instruccion &= " WHERE Nombre = '" & Nombre.Replace("'", "''") & "'"
                    Fun_Ejecutar_Consulta(Tabla)

                    Txt_Nombre.Clear()
                    Cmb_Rol.ResetText()
                    Txt_Contraseña.Clear()

                    MsgBox("Usuario agregado correctamente", vbOKOnly + MsgBoxStyle.Information, Nombre_Empresa)
                    LlenarGrid()
                    Txt_Nombre.Focus()

                    ' Leaving here skips the missing-data message. That message appears when a
                    ' field is empty or a non-Basico role has no password.
                    Exit Sub
                End If

            End If
19:         MsgBox("Faltan datos por ingresar", vbOKOnly + vbCritical, Nombre_Empresa)
            Txt_Nombre.Focus()
        Catch ex As Exception
            ' Any exception from either statement lands here. If only the UPDATE fails, the row
            ' from the INSERT stays in the table.
            MsgBox("Error en la creacion de Usuario, verifique los datos", vbOKOnly + MsgBoxStyle.Critical, Nombre_Empresa)
            Txt_Nombre.Focus()

        End Try


    End Sub

    ''' <summary>
    ''' Deletes the selected user after confirmation, but refuses when that user is the only
    ''' Propietario.
    ''' </summary>
    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        Dim cod_id As Integer = Usuarios.Rows(Usuarios.CurrentRow.Index).Cells("ID").Value
        Dim Tipo As String
        Dim row As String = ""

        Tipo = Usuarios.Rows(Usuarios.CurrentRow.Index).Cells("Rol").Value

        ' The Propietario count runs on the shared Comando and Conexion_Datos, and Lector is
        ' closed before the DELETE runs.
        Comando.CommandType = CommandType.Text
        Comando.Connection = Conexion_Datos

        Instruccion = "SELECT COUNT(Rol) FROM Usuarios WHERE Rol = 'Propietario'"

        Comando.CommandText = Instruccion

        Lector = Comando.ExecuteReader

        'Coletilla para leer las filas obtenidas
        If Lector.HasRows Then
            While Lector.Read
                ' row keeps the last value read and stays "" when nothing is returned.
                row = Lector.GetValue(0)

            End While
        End If

        Lector.Close()

        If Usuarios.Rows.Count > 0 Then

            ' With one owner the count is 1 and deleting that owner is blocked. With two owners
            ' either one can be removed.
            If row = 1 And Tipo = "Propietario" Then

                MsgBox("No puede eliminar a este Usuario", vbOKOnly + vbCritical, Nombre_Empresa)

            Else
                If MsgBox("¿Esta seguro que desea eliminar el Usuario?", vbYesNo + vbInformation, Nombre_Empresa) = vbYes Then

                    Instruccion = "DELETE FROM Usuarios WHERE ID = " & cod_id & " "

                    Fun_Ejecutar_Consulta("Datos")

                    LlenarGrid()

                End If

            End If

        End If

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click

        Me.Dispose()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Enter works as Tab, moving focus to the next control.
    ''' </summary>
    Private Sub Text_Enter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Nombre.KeyPress, Txt_Contraseña.KeyPress
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If

    End Sub

    Private Sub MiTextBox_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Txt_Contraseña.KeyDown, Txt_Nombre.KeyDown
        ' Saltar al control por arriba con la flecha de arriba
        If e.KeyCode = Keys.Up Then
            ' Up and Down move focus back or forward in tab order, entering nested containers and
            ' wrapping at the ends.
            Me.FindForm().SelectNextControl(sender, False, False, True, True)

            ' Saltar al control por abajo con la flecha de abajo
        ElseIf e.KeyCode = Keys.Down Then
            Me.FindForm().SelectNextControl(sender, True, False, True, True)

        End If
    End Sub

    ''' <summary>
    ''' Enter accepts only an item from the list. Basico disables the password box.
    ''' </summary>
    Private Sub Combo_Enter_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Rol.KeyDown
        If e.KeyCode = Keys.Enter Then

            If Cmb_Rol.SelectedIndex = -1 Then
                MsgBox("Selecione una opcion valida", vbOKOnly + vbInformation, Nombre_Empresa)
                Cmb_Rol.ResetText()
                Cmb_Rol.Focus()

            Else
                If Cmb_Rol.Text = "Basico" Then

                    Txt_Contraseña.Enabled = False

                    SendKeys.Send("{TAB}")

                Else
                    Txt_Contraseña.Enabled = True
                    SendKeys.Send("{TAB}")

                End If

            End If

        End If
    End Sub

    Private Sub Cmb_Rol_Leave(sender As Object, e As EventArgs) Handles Cmb_Rol.Leave
        ' Typed text that is not in the list is cleared. An empty box passes through and enables
        ' the password box.
        If Cmb_Rol.SelectedIndex = -1 And Cmb_Rol.Text <> "" Then
            MsgBox("Selecione un Cliente Valido", vbOKOnly + vbInformation, Nombre_Empresa)
            Cmb_Rol.ResetText()
            Cmb_Rol.Focus()
        Else
            If Cmb_Rol.Text = "Basico" Then
                Txt_Contraseña.Enabled = False

            Else
                Txt_Contraseña.Enabled = True

            End If

        End If
    End Sub

    ''' <summary>
    ''' Masks the password column with one asterisk per character of the stored value. For example,
    ''' a 60-character value shows 60 asterisks.
    ''' </summary>
    Private Sub Usuarios_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Usuarios.CellFormatting
        If e.ColumnIndex <> -1 AndAlso Usuarios.Columns(e.ColumnIndex).Name = "Contraseña" AndAlso e.Value IsNot Nothing Then
            e.Value = New String("*", e.Value.ToString().Length)
        End If
    End Sub

End Class
