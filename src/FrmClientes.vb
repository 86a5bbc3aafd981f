' A customer maintenance screen that lists customers in the Clientes grid and lets the user
' search, add, edit in place, delete, or pick one for the Mesa form. Each data step first builds
' SQL text in the shared Instruccion string and then calls a loader or executor with "Datos". The
' Tipo field links the column picker to the search, so a column must be chosen before Buscar
' filters on it. Option Compare Text makes the string comparisons in this file ignore case.
Option Compare Text
Imports System.ComponentModel
Imports System.Drawing.Text
Imports System.Runtime.CompilerServices
Public Class FrmClientes
    Inherits DpiFormBaseOptimized
#Region "Codigo DPI"
    ' ═══════════════════════════════════════════════════════════════════════════════════

    ' CONSTRUCTOR
    ' ═══════════════════════════════════════════════════════════════════════════════════

    Public Sub New()
        InitializeComponent()

        ' DPI setup
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub
#End Region
    ''' <summary>
    ''' Tipo holds a column name (Telefono, ID or Nombre) that is pasted unquoted into SQL, so it
    ''' must only ever come from the Cmb_TCliente list; Dato_Cliente keeps the last searched value.
    ''' </summary>
    Dim Tipo, Dato_Cliente As String

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Colours come from shared settings; Eliminar alone gets the darker background.
        Me.BackColor = Color_Fondo

        'Botones
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form

        Agregar.ForeColor = Color_Label
        Agregar.BackColor = Color_Form

        Buscar.ForeColor = Color_Label
        Buscar.BackColor = Color_Form

        Cmb_TCliente.ForeColor = Color_Label
        Cmb_TCliente.BackColor = Color_Form

        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        'labels
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label

        ' The items are real column names because Tipo is concatenated directly into SELECT and
        ' WHERE; defaulting to "Nombre" gives Tipo a valid value before any search.
        Cmb_TCliente.Items.Add("Telefono")
        Cmb_TCliente.Items.Add("ID")
        Cmb_TCliente.Items.Add("Nombre")
        Cmb_TCliente.Text = "Nombre"
        Tipo = Cmb_TCliente.Text
        LlenarGrid()
        LlenarCombo(Tipo)


    End Sub

    Private Sub LlenarGrid()
        Instruccion = "SELECT * FROM Clientes"
        ' When Modo_App is 19, rows with Estado 'Inactivo' are left out; in any other mode every
        ' customer is listed.
        If Modo_App = 19 Then
            Instruccion += " WHERE Estado <> 'Inactivo'"
        End If
        Fun_Cargar_Tabla(Clientes, "Datos")
        ' ID and Nombre are locked, so in-grid edits can reach only the other columns, and the
        ' UPDATE can use ID as the row key.
        Clientes.Columns("ID").ReadOnly = True
        Clientes.Columns("Nombre").ReadOnly = True
        Clientes.Columns("Fecha_Nacimiento").Visible = False
        Clientes.Sort(Clientes.Columns("Nombre"), System.ComponentModel.ListSortDirection.Ascending)
        Clientes.AutoResizeColumns()

    End Sub

    Private Sub LlenarCombo(Tipo_Cliente As String)
        Instruccion = "SELECT " + Tipo_Cliente + " FROM Clientes"
        Fun_Cargar_Combo_Box(Cmb_Dato, "Datos", Tipo)
    End Sub

    ''' <summary>
    ''' Only an exact list match, case-insensitive here, changes Tipo and reloads Cmb_Dato; any
    ''' other text leaves the previous Tipo in place. Cmb_Leave also handles this same event.
    ''' </summary>
    Private Sub Cmb_TCliente_Leave(sender As Object, e As EventArgs) Handles Cmb_TCliente.Leave
        Fun_Cmb_Leave(sender, e, "Selecione una opción valida")
        If Cmb_TCliente.Text <> "" Then
            Dim Indice As Integer = Cmb_TCliente.FindStringExact(Cmb_TCliente.Text)
            If Indice >= 0 Then
                Tipo = Cmb_TCliente.Items(Indice).ToString()
                LlenarCombo(Tipo)
            End If
        End If
    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        Dato_Cliente = Cmb_Dato.Text
        Instruccion = "SELECT * FROM Clientes"
        ' Quotes in the value are doubled, so O'Brien becomes 'O''Brien'; with Tipo "Telefono" and
        ' value 5551234 the filter is WHERE Telefono = '5551234'.
        Instruccion += " WHERE " + Tipo + " = '" + Dato_Cliente.Replace("'", "''") + "'"

        Fun_Cargar_Tabla(Clientes, "Datos")
        Clientes.Columns("ID").ReadOnly = True
        Clientes.Columns("Nombre").ReadOnly = True
        Clientes.Sort(Clientes.Columns("Nombre"), System.ComponentModel.ListSortDirection.Ascending)
        Clientes.AutoResizeColumns()
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        Dim Nombre, ID, Telefono, Direccion, Anexo, Correo As String
        Dim Fecha As Date
        Try
            ' Nombre, ID, Telefono and Anexo are required; Direccion and Correo may be empty. VB's
            ' And evaluates all four tests.
            If Txt_Nombre.Text <> "" And Txt_Id.Text <> "" And Txt_Telefono.Text <> "" And Txt_Anexo.Text <> "" Then
                ' ProperCase turns "juan perez" into "Juan Perez"; Direccion, Anexo and Correo get
                ' the same treatment.
                Nombre = StrConv(Txt_Nombre.Text, VbStrConv.ProperCase).Trim
                ID = Txt_Id.Text.Trim
                Telefono = Txt_Telefono.Text.Trim
                Direccion = StrConv(Txt_Direccion.Text, VbStrConv.ProperCase).Trim
                Anexo = StrConv(Txt_Anexo.Text, VbStrConv.ProperCase).Trim
                Correo = StrConv(Txt_Correo.Text, VbStrConv.ProperCase).Trim
                Fecha = Dtp_Fecha.Value
                Fecha.ToShortDateString.ToString()
                Nuevo_Cliente(Nombre, ID, Telefono, Direccion, Anexo, Correo)
                Restriccion = "Clientes"
                Restriccion_Version()

                Txt_Nombre.Clear()
                Txt_Id.Clear()
                Txt_Telefono.Clear()
                Txt_Direccion.Clear()
                Txt_Anexo.Clear()
                Txt_Correo.Clear()
                MsgBox("Cliente agregado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                LlenarGrid()
                Txt_Nombre.Focus()
                ' The online copy is sent only on the "Caja" machine, after the local insert has
                ' already succeeded, so a failure here only warns and does not undo the local
                ' record.
                If Pc_Auxiliar = "Caja" Then
                    Try
                        Agregar_Cliente_Online(ID, Nombre, Telefono, Direccion, Anexo, Correo)
                    Catch exOnline As Exception
                        MsgBox("No se pudo enviar el cliente en linea: " & exOnline.Message, MsgBoxStyle.Exclamation, Nombre_Empresa)
                    End Try
                End If

                ' Reselects the new customer in the reloaded grid by comparing each row's id cell
                ' to the entered ID.
                For Each fila As DataGridViewRow In Clientes.Rows
                    If fila.Cells("id").Value = ID Then
                        fila.Selected = True
                        Exit For
                    End If
                Next

            Else
                MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
                Txt_Nombre.Focus()
            End If
        Catch ex As Exception
            MsgBox("No se pudo agregar el cliente: " & ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
            Txt_Nombre.Focus()
            Exit Sub
        End Try
    End Sub

    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar.Click
        ' The key copied to Mesa follows Mesa's own picker: the ID when it shows "ID", otherwise
        ' the phone number.
        If Mesa.Cmb_TCliente.Text = "ID" Then
            Mesa.Cmb_Dato.Text = Clientes.Rows(Clientes.CurrentRow.Index).Cells("ID").Value
        Else
            Mesa.Cmb_Dato.Text = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Telefono").Value
        End If

        Mesa.Txt_Cliente.Text = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Nombre").Value
        ' Convert.ToString turns DBNull into an empty string, so Direccion "Calle 5" with an empty
        ' Anexo gives "Calle 5-".
        Temporal = Convert.ToString(Clientes.Rows(Clientes.CurrentRow.Index).Cells("Direccion").Value) & "-" & Convert.ToString(Clientes.Rows(Clientes.CurrentRow.Index).Cells("Anexo").Value)
        Restriccion = "Ventas-2"
        Restriccion_Version()

        ' Closes through the Cerrar button so the same close-and-dispose path is used.
        Cerrar.PerformClick()
    End Sub

    Private Sub Clientes_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Clientes.CellValueChanged
        ' The value is already in the cell: leaving edit mode keeps the reloads below from committing it again.
        Clientes.CancelEdit()

        ' Answering No reloads the grid from the database, which throws away the edit just made.
        If MsgBox("¿Esta seguro que desea modificar los datos del Cliente?", vbYesNo + MsgBoxStyle.Information, Nombre_Empresa) = MsgBoxResult.Yes Then
            ' Telefono and Id must pass IsNumeric; on failure the reload restores the stored
            ' values.
            If Not IsNumeric(Clientes.Rows(Clientes.CurrentRow.Index).Cells("Telefono").Value) Then
                MsgBox("Estas ingresando un valor no valido", MsgBoxStyle.Critical, Nombre_Empresa)
                LlenarGrid()
                Exit Sub
            Else
                If Not IsNumeric(Clientes.Rows(Clientes.CurrentRow.Index).Cells("Id").Value) Then
                    MsgBox("Estas ingresando un valor no valido", MsgBoxStyle.Critical, Nombre_Empresa)
                    LlenarGrid()
                    Exit Sub
                End If
            End If

            Try
                Dim Nombre, Telefono, id, Direccion, Anexo, Correo As String
                Dim Aux As Integer

                Nombre = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Nombre").Value
                Telefono = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Telefono").Value
                id = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Id").Value
                Direccion = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Direccion").Value
                Anexo = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Anexo").Value
                Correo = Clientes.Rows(Clientes.CurrentRow.Index).Cells("Correo").Value
                ' Aux keeps the row position for reselecting after the reload; since the grid is
                ' re-sorted by Nombre and Nombre is locked, the edited row normally returns to the
                ' same index.
                Aux = Clientes.CurrentRow.Index

                Instruccion = "UPDATE Clientes SET "
                Instruccion += "Nombre = '" & Replace(Nombre, "'", "''") & "', "
                Instruccion += "Telefono = '" & Replace(Telefono, "'", "''") & "', "
                Instruccion += "Direccion = '" & Replace(Direccion, "'", "''") & "', "
                Instruccion += "Anexo = '" & Replace(Anexo, "'", "''") & "', "
                Instruccion += "Correo = '" & Replace(Correo, "'", "''") & "' "
                ' The WHERE uses the ID cell, which is read-only, so it still names the record
                ' that was edited.
                Instruccion += "WHERE ID = '" + Replace(id, "'", "''") + "' "

                Fun_Ejecutar_Consulta("Datos")
                LlenarGrid()

                Clientes.Rows(Aux).Cells("Nombre").Selected = True

                MsgBox("Cliente modificado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
            Catch ex As Exception
                ' Shows the full exception first and then a short message; the reload puts the
                ' grid back to the stored data.
                MsgBox(ex.ToString)
                MsgBox("Estas ingresando un valor no valido", MsgBoxStyle.Critical, Nombre_Empresa)
                LlenarGrid()
            End Try
        Else
            LlenarGrid()
        End If

    End Sub

    ''' <summary>
    ''' While checked, the Id box is disabled and filled from the phone number when Txt_Telefono
    ''' loses focus.
    ''' </summary>
    Private Sub Chk_ID_CheckedChanged(sender As Object, e As EventArgs) Handles Chk_ID.CheckedChanged
        If Chk_ID.Checked Then
            Txt_Id.Enabled = False
        Else
            Txt_Id.Enabled = True
        End If
    End Sub

    Private Sub Chk_Direccion_CheckedChanged(sender As Object, e As EventArgs) Handles Chk_Direccion.CheckedChanged
        If Chk_Direccion.Checked Then
            Txt_Direccion.Enabled = False
        Else
            Txt_Direccion.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the phone into the ID only when Chk_ID is checked, so the ID can mirror the phone
    ''' number.
    ''' </summary>
    Private Sub Txt_Telefono_Leave(sender As Object, e As EventArgs) Handles Txt_Telefono.Leave
        If Chk_ID.Checked Then
            Txt_Id.Text = Txt_Telefono.Text
        End If
    End Sub

    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        Dim Aux As Integer
        Aux = Clientes.CurrentRow.Index
        ' Fun_Eliminar_Dato gets the confirmation text; the grid is reloaded only when
        ' Respuesta(0) is 1.
        Fun_Eliminar_Dato(Clientes, "ID", "Clientes", "ID", "Datos", "¿Esta seguro que desea eliminar el cliente seleccionado?", "Si")
        If Respuesta(0) = 1 Then
            LlenarGrid()
        End If
        ' Reselecting the same index highlights the row that moved into the deleted row's place;
        ' index 0 is skipped.
        If Aux > 0 Then
            Clientes.Rows(Aux).Cells("Id").Selected = True
        End If
        ' Cmb_Dato is refreshed because the deleted customer's value may still be listed there.
        LlenarCombo(Tipo)
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Txt_Telefono and Txt_Id each also have a second KeyPress handler further down, so their keys
    ''' pass through both.
    ''' </summary>
    Private Sub Boton_Enter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Nombre.KeyPress, Txt_Telefono.KeyPress, Txt_Direccion.KeyPress, Txt_Anexo.KeyPress, Txt_Correo.KeyPress, Txt_Id.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Combo_Enter_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_TCliente.KeyDown, Cmb_Dato.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_TCliente.Leave, Cmb_Dato.Leave
        Fun_Cmb_Leave(sender, e, "Selecione un dato valido")
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Nombre.KeyDown, Txt_Telefono.KeyDown, Txt_Direccion.KeyDown, Txt_Anexo.KeyDown, Txt_Correo.KeyDown, Txt_Id.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    ''' <summary>
    ''' Telefono accepts only what Fun_Solo_Numeros lets through, which fits the IsNumeric check
    ''' applied to in-grid edits.
    ''' </summary>
    Private Sub Solo_Numeros_Textos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Telefono.KeyPress
        Fun_Solo_Numeros(sender, e)
    End Sub

    Private Sub Solo_Numeros_Guion_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Id.KeyPress
        ' And binds tighter than Or, so this blocks codes 32–44, 46–47 and 58 and up; control keys
        ' below 32, the hyphen (45) and digits 48–57 pass, e.g. "5" (53) is kept and "." (46) is
        ' dropped.
        If Asc(e.KeyChar) >= 32 And Asc(e.KeyChar) <= 44 Or Asc(e.KeyChar) >= 46 And Asc(e.KeyChar) <= 47 Or Asc(e.KeyChar) >= 58 Then
            e.Handled = True
        End If
    End Sub

End Class
