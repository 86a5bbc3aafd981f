' Maintains the Rubros table. On load it styles the form, offers the types "Fijo" and "Variable",
' and lists all rubros in a grid sorted by concept. Agregar inserts a concept in proper case with
' its type. Eliminar deletes the current row by its hidden ID after confirmation. Both use the
' shared Comando on Conexion_Registros and reload the grid through LlenarGrid. Option Compare Text
' makes the string comparisons here case-insensitive.
Option Compare Text
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class FrmRubros
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' CONSTRUCTOR CONFIGURADO CON DPI OPTIMIZADO
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' CONFIGURAR DPI OPTIMIZADO
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color_Fondo
        Me.Lista_Conceptos.DefaultCellStyle.SelectionBackColor = Color_Form

        Me.Cerrar.ForeColor = Color_Label
        Me.Cerrar.BackColor = Color_Form
        Me.Agregar.ForeColor = Color_Label
        Me.Agregar.BackColor = Color_Form
        Me.Eliminar.ForeColor = Color_Label
        Me.Eliminar.BackColor = Color_Form_Oscuro

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        Cmb_Tipo.Items.Add("Fijo")
        Cmb_Tipo.Items.Add("Variable")
        ' Setting the text to an existing item makes "Variable" the default type for the first
        ' entry.
        Cmb_Tipo.Text = "Variable"

        LlenarGrid()

        Restriccion = "Rubros"
        ' Restriccion is assigned first, so it already holds "Rubros" when Restriccion_Version
        ' runs.
        Restricciones.Restriccion_Version()


    End Sub

    Private Sub LlenarGrid()

        Dim Consulta As String
        Dim Adaptador As OleDb.OleDbDataAdapter
        Dim CA As New DataSet

        ' Each call builds a new DataSet and rebinds the grid, so it can be called after any
        ' insert or delete to show the table's current rows.
        Consulta = "SELECT * FROM Rubros"
        Adaptador = New OleDb.OleDbDataAdapter(Consulta, Conexion_Registros)
        CA.Tables.Add("Tabla_Grid")

        Adaptador.Fill(CA.Tables("Tabla_Grid"))
        Me.Lista_Conceptos.DataSource = CA.Tables("Tabla_Grid")
        ' The ID column is hidden but stays in the bound table, and Eliminar reads it from the
        ' current row.
        Me.Lista_Conceptos.Columns("ID").Visible = False
        Me.Lista_Conceptos.Sort(Me.Lista_Conceptos.Columns("Concepto"), System.ComponentModel.ListSortDirection.Ascending) 'Ordena
        Lista_Conceptos.AutoResizeColumns()

    End Sub

    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar.Click
        Try
            ' Both fields must be non-empty. After a successful insert, Cmb_Tipo.ResetText clears
            ' the type, so it must be chosen again for the next rubro.
            If Txt_Concepto.Text <> "" And Cmb_Tipo.Text <> "" Then
                ' Normalises the concept, so "gastos varios" becomes "Gastos Varios". The result
                ' is written back into the text box before it is read.
                Txt_Concepto.Text = StrConv(Txt_Concepto.Text, VbStrConv.ProperCase)
                Dim Concepto As String = Me.Txt_Concepto.Text
                Dim Tipo_Rubro As String = Me.Cmb_Tipo.Text
                Comando.CommandType = CommandType.Text
                Comando.Connection = Conexion_Registros
                Instruccion = "INSERT INTO Rubros (Concepto, Codigo)"
                ' Single quotes are doubled, so a value like O'Neil ends up as 'O''Neil' inside
                ' the SQL literal. The type is stored in the Codigo column.
                Instruccion = Instruccion & " VALUES ('" & Replace(Concepto, "'", "''") & "','" & Replace(Tipo_Rubro, "'", "''") & "')"
                Comando.CommandText = Instruccion
                Comando.ExecuteNonQuery()
                Txt_Concepto.Clear()
                Cmb_Tipo.ResetText()
                MsgBox("Rubro agregado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                LlenarGrid()
                Txt_Concepto.Focus()
            Else
                MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
                Txt_Concepto.Focus()
            End If

        Catch ex As Exception
            ' The exception's own message is shown, whether it comes from the insert or from
            ' the refresh.
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
            Txt_Concepto.Focus()
        End Try

    End Sub

    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        Dim Codigo As Integer

        If Me.Lista_Conceptos.Rows.Count > 0 AndAlso Lista_Conceptos.CurrentRow IsNot Nothing Then
            ' Reads the hidden ID of the row that has focus, which is the row deleted if the user
            ' confirms.
            Codigo = Lista_Conceptos.Rows(Lista_Conceptos.CurrentRow.Index).Cells("ID").Value
            If MsgBox("¿Esta seguro que desea eliminar el rubro?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa) = MsgBoxResult.Yes Then
                Comando.CommandType = CommandType.Text
                Comando.Connection = Conexion_Registros
                Instruccion = "DELETE ID FROM Rubros WHERE ID = " & Codigo & " "
                Comando.CommandText = Instruccion
                Comando.ExecuteNonQuery()
                LlenarGrid()
            End If

        End If

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub Text_Enter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Concepto.KeyPress
        ' Enter is marked handled so the text box does not process it, and a TAB keystroke moves
        ' focus to the next control.
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub Combo_Enter_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Tipo.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the combo also sends TAB, which triggers the Leave check below.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub Cmb_Rubro_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        ' Text typed into the combo that matches no item leaves SelectedIndex at -1. That text is
        ' cleared and focus returns, so the combo ends up holding one of its items or nothing.
        If Cmb_Tipo.SelectedIndex = -1 And Cmb_Tipo.Text <> "" Then
            MsgBox("Selecione un Rubro Valido", MsgBoxStyle.Information, Nombre_Empresa)
            Cmb_Tipo.ResetText()
            Cmb_Tipo.Focus()
        End If
    End Sub

End Class
