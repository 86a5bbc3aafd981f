' Manages expense records (Egresos) on one form: it lists them by month or by filters, lets the
' user fill in and confirm one record, and edits that record's line items in a second grid backed
' by the callavia.db database. Load styles the controls, fills the concept combos and the main
' grid, and applies the user's permission row before it builds the item grid. After that, each
' selection change in Egresos reloads the matching items through the items service. Module-level
' state (Instruccion, Comando, Conexion_Registros, lector) carries each SQL text and command
' between methods, so every method sets Instruccion just before it runs it. Confirming writes the
' current record, then inserts a new blank one; items are saved cell by cell and checked against
' the record total in a badge label.
Option Compare Text

Imports System.Net.Mail
Imports System.Data.OleDb
Imports System
Imports System.ComponentModel

Public Class FrmEgresos
    Inherits DpiFormBaseOptimized

    ' --- Items de egreso (detalle) ---
    Private _itemsSvc As IEgresoItemsService
    ''' <summary>
    ''' Bound as the DataSource of Detalle_Egresos. Rows the user deletes are removed from this
    ''' list, and new rows come only from BtnAgregarItem_Click, so a list index always equals a grid
    ''' row index.
    ''' </summary>
    Private _items As BindingList(Of EgresoItemDto)
    ''' <summary>
    ''' Egreso whose items are shown; it stays 0 until CargarItemsEgreso runs. While it is 0 or
    ''' less, adding items is refused and the badge asks the user to select an egreso.
    ''' </summary>
    Private _egresoIdActual As Integer
    ''' <summary>
    ''' Both controls are created in InicializarTabDetalle, so they are Nothing if that method fails
    ''' first. ActualizarBadgeReconciliacion checks for that.
    ''' </summary>
    Private _lblReconcile As Label
    Private _btnAgregarItem As Button

    ' Flag para evitar disparos recursivos al cargar / refrescar la grilla de items.
    Private _suspenderEventos As Boolean

    ''' <summary>
    ''' The path is rebuilt from Ruta each time the property is read. Trailing slashes are trimmed
    ''' first, so a Ruta with or without a final backslash gives the same file path.
    ''' </summary>
    Private ReadOnly Property CallaviaDbConnString As String
        Get
            ' La callavia.db de Ruta, la misma que usan V1.5 y los servicios de sincronizacion.
            ' SQLite leaves foreign keys off for each new connection unless asked, so "foreign
            ' keys=true" is what turns on constraint checks for item rows.
            Dim dbPath As String = IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")
            Return $"Data Source={dbPath};Version=3;foreign keys=true;"
        End Get
    End Property

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Runs after InitializeComponent, so the DPI settings act on the designer controls. The
        ' item label and button are created later in InicializarTabDetalle and are placed from the
        ' grid's position at that time.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub

    Private Sub FrmEgresos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Egresos.DefaultCellStyle.SelectionBackColor = Color_Form
        Detalle_Egresos.DefaultCellStyle.SelectionBackColor = Color_Form
        Fun_Alto_Filas(Detalle_Egresos)
        Me.BackColor = Color_Fondo

        ' Month and year start at today, so the first LlenarGrid call lists the current month.
        Nup_Mes.Value = CDec(Date.Now.Month)
        Nup_Año.Value = CDec(Date.Now.Year)

        Agregar.ForeColor = Color_Label
        Agregar.BackColor = Color_Form
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Buscar.ForeColor = Color_Label
        Buscar.BackColor = Color_Form
        Eliminar_Egreso.ForeColor = Color_Label
        Eliminar_Egreso.BackColor = Color_Form_Oscuro
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form
        Label10.BackColor = Color_Form
        Label13.BackColor = Color_Form
        Label14.BackColor = Color_Form
        Label15.BackColor = Color_Form
        Label19.BackColor = Color_Form
        Label20.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label
        Label10.ForeColor = Color_Label
        Label13.ForeColor = Color_Label
        Label14.ForeColor = Color_Label
        Label15.ForeColor = Color_Label
        Label19.ForeColor = Color_Label
        Label20.ForeColor = Color_Label

        Cmb_Pago.Items.Add("Si")
        Cmb_Pago.Items.Add("No")

        Cmb_Metodo.Items.Add("Caja")
        Cmb_Metodo.Items.Add("Externo")
        Cmb_Metodo.Text = "Caja"

        Cmb_Pag_Bus.Items.Add("Si")
        Cmb_Pag_Bus.Items.Add("No")
        Cmb_Met_Bus.Items.Add("Caja")
        Cmb_Met_Bus.Items.Add("Externo")

        ' Both sides are strings, so this is a text comparison of the short time, under Option
        ' Compare Text. When it is true, the record date starts as the previous day.
        If Now.ToShortTimeString < Hora_Arqueo Then
            Dtp_Fecha.Value = DateAdd(DateInterval.Day, -1, Date.Now).ToShortDateString
        End If

        ' LlenarCombo runs first and resets Cmb_Con_Bus to empty text, so the first LlenarGrid
        ' applies no concept filter.
        LlenarCombo()
        LlenarGrid()

        ' Txt_ID still holds what LlenarGrid left here. The enable state is decided before the
        ' MAX(ID) query below overwrites the text.
        If Txt_ID.Text <> " " Then
            Cmb_Concepto.Enabled = True
            Dtp_Fecha.Enabled = True
            Txt_Total.Enabled = True
            Dtp_FechaPago.Enabled = True
            Cmb_Metodo.Enabled = True
            Confirmar.Enabled = True
        Else
            Cmb_Concepto.Enabled = False
            Dtp_Fecha.Enabled = False
            Txt_Total.Enabled = False
            Dtp_FechaPago.Enabled = False
            Cmb_Metodo.Enabled = False
            Confirmar.Enabled = False
        End If

        ' Puts the highest existing ID in Txt_ID. On an empty table MAX gives a null, which
        ' ToString turns into an empty string; InicializarTabDetalle then fails to parse it and
        ' loads no items.
        Instruccion = "SELECT MAX(ID) As ID FROM Egresos"
        Dim Da_ID As New OleDbDataAdapter(Instruccion, Conexion_Registros)
        Dim Dt_ID As New DataTable
        Da_ID.Fill(Dt_ID)
        Txt_ID.Text = Dt_ID.Rows(0).Item("ID").ToString

        ' Each permission column is compared with "No"; any other value leaves the control as it
        ' was. Row 0 of Usuario_Permisos must exist, or this line throws.
        If Usuario_Permisos.Rows(0).Item("Modificar_Egresos") = "No" Then
            Eliminar_Egreso.Enabled = False
            Dtp_Fecha.Enabled = False
        End If

        If Usuario_Permisos.Rows(0).Item("Historial_Egresos") = "No" Then
            Gpb_Busqueda.Enabled = False
        End If

        If Usuario_Permisos.Rows(0).Item("Visualizar_Totales") = "No" Then
            Label20.Visible = False
            Txt_TotalMes.Visible = False
        End If

        Restriccion = "Egresos"
        Restricciones.Restriccion_Version()

        ' Inicializa la grilla de items del egreso.
        Try
            ' Errors while building the item grid are swallowed so the form still opens; the item
            ' grid may then be left unbound, with no badge label.
            InicializarTabDetalle()
        Catch ex As Exception
        End Try

        Cmb_Concepto.Focus()

    End Sub

    ''' <summary>
    ''' Builds one of three queries: a per-concept sum for the chosen month (ranking), the month's
    ''' rows with optional filters, or all rows with optional filters. It then binds the result,
    ''' sums the Total column into Txt_TotalMes and re-marks the row whose ID is in Txt_ID.
    ''' </summary>
    Private Sub LlenarGrid()

        ' The month start is built from the chosen year and month, day 1. Only Month() and Year()
        ' of the result are used afterwards.
        Dim Fecha As Date = New Date(CInt(Nup_Año.Value), CInt(Nup_Mes.Value), 1)
        Dim Pagado As String = Cmb_Pag_Bus.Text
        Dim Metodo As String = Cmb_Met_Bus.Text
        Dim Concepto As String = Cmb_Con_Bus.Text

        Dim Dt_Registros As New DataTable

        ' Ranking mode ignores the Pago, Metodo and Concepto filters and returns only Concepto and
        ' Total columns.
        If Rdb_Ranking.Checked Then
            If Nombre_Pc = "EQUIPO01" Then
                Egresos.MultiSelect = True
            End If
            Instruccion = "SELECT Concepto,SUM(Total) AS Total FROM Egresos "
            ' Month and year go into the text as plain numbers; for month 3 the clause reads
            ' "MONTH(Fecha) = 3 AND YEAR(Fecha) = " followed by the chosen year.
            Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
            Instruccion = Instruccion & " GROUP BY Concepto"
            Instruccion = Instruccion & " ORDER BY Concepto"
        Else
            Instruccion = "SELECT * FROM Egresos "

            ' The month clause already opened WHERE, so each filter is simply appended with AND.
            If Rdb_Mes.Checked Then
                Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
                If Pagado <> "" Then
                    Instruccion = Instruccion & "AND Pago = '" & Texto_Sql(Pagado) & "' "
                End If
                If Metodo <> "" Then
                    Instruccion = Instruccion & "AND Metodo = '" & Texto_Sql(Metodo) & "' "
                End If
                If Concepto <> "" Then
                    Instruccion = Instruccion & "AND Concepto = '" & Texto_Sql(Concepto) & "' "
                End If
            Else
                ' Without the month clause, the first filter present opens WHERE and later ones
                ' test Contains("WHERE") to choose AND. With only Metodo "Caja" chosen, the query
                ' ends in "WHERE  Metodo = 'Caja'".
                If Pagado <> "" Then
                    Instruccion = Instruccion & "WHERE Pago = '" & Texto_Sql(Pagado) & "' "
                End If
                If Metodo <> "" Then
                    If Instruccion.Contains("WHERE") Then
                        Instruccion = Instruccion & " AND "
                    Else
                        Instruccion = Instruccion & " WHERE "
                    End If
                    Instruccion = Instruccion & " Metodo = '" & Texto_Sql(Metodo) & "' "
                End If
                If Concepto <> "" Then
                    If Instruccion.Contains("WHERE") Then
                        Instruccion = Instruccion & " AND "
                    Else
                        Instruccion = Instruccion & " WHERE "
                    End If
                    Instruccion = Instruccion & " Concepto = '" & Texto_Sql(Concepto) & "' "
                End If
            End If
            ' Newest dates first; within one date the higher ID comes first.
            Instruccion = Instruccion & " ORDER BY Fecha DESC, ID DESC"

        End If

        ' Instruccion holds the query just built when Fun_Cargar_Tabla is called.
        Fun_Cargar_Tabla(Egresos, "Registros")

        ' Total and Concepto exist in both query shapes. The other columns exist only in the list
        ' modes, which is why their settings sit behind the ranking check below.
        Egresos.Columns("Total").DefaultCellStyle.Format = "c0"
        Egresos.Columns("Concepto").Width = "200"
        Egresos.Columns("Total").Width = "80"


        ' Garantizar que el orden se aplique tambien en la vista de la tabla
        If Not Rdb_Ranking.Checked AndAlso TypeOf Egresos.DataSource Is DataTable Then
            Try
                CType(Egresos.DataSource, DataTable).DefaultView.Sort = "Fecha DESC, ID DESC"
            Catch ex As Exception
            End Try
        End If

        If Not Rdb_Ranking.Checked Then
            Egresos.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
            Egresos.Columns("Codigo").Visible = False
            Egresos.Columns("Pago").Visible = False
            Egresos.Columns("Usuario").Visible = False
            Egresos.Columns("ID").Width = "40"
            Egresos.Columns("Fecha").Width = "50"
            Egresos.Columns("Metodo").Width = "50"
            Egresos.Columns("Hora").Width = "70"
            Egresos.Columns("Total").Width = "120"

        End If

        Comando.Dispose()

        ' Sums the Total column as Long over every grid row; in ranking mode it adds the
        ' per-concept sums, which gives the same month total. Rows of 1500 and 2500 give 4000,
        ' shown as "$4,000" with the culture's group separator.
        Dim Total As Long
        Dim Total_Reg As Integer = Egresos.Rows.Count
        Total = 0
        Txt_TotalMes.Text = 0

        For I = 0 To Total_Reg - 1
            Total = Total + Egresos.Rows(I).Cells("Total").Value
        Next
        Txt_TotalMes.Text = Total
        Txt_TotalMes.Text = Format(CDec(Txt_TotalMes.Text), "$#,##0")

        ' Ranking rows have no ID column, so the matching row is searched only in the list modes.
        If Rdb_Ranking.Checked <> True Then
            If Txt_ID.Text <> "" Then
                For Each row As DataGridViewRow In Egresos.Rows
                    If row.Cells("ID").Value = Txt_ID.Text Then
                        row.Cells("ID").Selected = True
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the grid's current row into the editing controls, so Egresos.CurrentRow must be set
    ''' before it is called. A record whose Pago is "Si" is locked for editing; any other value
    ''' unlocks it.
    ''' </summary>
    Private Sub LlenarInfo_Egreso()

        Txt_ID.Text = Egresos.Rows(Egresos.CurrentRow.Index).Cells("ID").Value
        Cmb_Concepto.Text = Egresos.Rows(Egresos.CurrentRow.Index).Cells("Concepto").Value.ToString
        Dtp_Fecha.Value = CDate(Egresos.Rows(Egresos.CurrentRow.Index).Cells("Fecha").Value)
        Txt_Total.Text = Egresos.Rows(Egresos.CurrentRow.Index).Cells("Total").Value.ToString
        Txt_Codigo.Text = Convert.ToString(Egresos.Rows(Egresos.CurrentRow.Index).Cells("Codigo").Value)
        Cmb_Pago.Text = Egresos.Rows(Egresos.CurrentRow.Index).Cells("Pago").Value
        Cmb_Metodo.Text = Convert.ToString(Egresos.Rows(Egresos.CurrentRow.Index).Cells("Metodo").Value)


        ' A null or non-date Fecha_Pago makes this assignment throw, and the picker falls back to
        ' the current time.
        Try
            Dtp_FechaPago.Value = Egresos.Rows(Egresos.CurrentRow.Index).Cells("Fecha_Pago").Value
        Catch ex As Exception
            Dtp_FechaPago.Value = Date.Now
        End Try

        ' Turns the raw number into currency text, so 2500 becomes "$2,500".
        Txt_Total.Text = Format(CDec(Txt_Total.Text), "$#,##0")
        Cmb_Producto.ResetText()
        Txt_Cantidad.Clear()

        If Cmb_Pago.Text = "Si" Then
            Cmb_Concepto.Enabled = False
            Dtp_Fecha.Enabled = False
            Txt_Total.Enabled = False
            Dtp_FechaPago.Enabled = False
            Cmb_Metodo.Enabled = False
            Confirmar.Enabled = False
        Else
            Cmb_Concepto.Enabled = True
            Dtp_Fecha.Enabled = True
            Txt_Total.Enabled = True
            Dtp_FechaPago.Enabled = True
            Cmb_Metodo.Enabled = True
            Confirmar.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Each combo gets its own DataTable. If both used one table they would share a position in the
    ''' form's BindingContext, and choosing in one would move the other.
    ''' </summary>
    Private Sub LlenarCombo()


        Instruccion = "SELECT Concepto FROM Rubros"
        Dim Da_Rubros As New OleDbDataAdapter(Instruccion, Conexion_Registros)
        Dim Dt_Rubros As New DataTable
        Da_Rubros.Fill(Dt_Rubros)
        Cmb_Concepto.DataSource = Dt_Rubros
        Cmb_Concepto.DisplayMember = "Concepto"
        Cmb_Concepto.ResetText()

        Instruccion = "SELECT Concepto FROM Rubros"
        Dim Da_Rubros_1 As New OleDbDataAdapter(Instruccion, Conexion_Registros)
        Dim Dt_Rubros_1 As New DataTable
        Da_Rubros_1.Fill(Dt_Rubros_1)
        Cmb_Con_Bus.DataSource = Dt_Rubros_1
        Cmb_Con_Bus.DisplayMember = "Concepto"
        Cmb_Con_Bus.ResetText()

    End Sub

    ''' <summary>
    ''' Writes the editor values into the row whose ID is in Txt_ID and always sets Pago to "Si".
    ''' Once LlenarInfo_Egreso loads that row again, it is locked.
    ''' </summary>
    Private Sub ActualizarGrid()

        Dim ID As String = Txt_ID.Text
        Dim Concepto As String = Cmb_Concepto.Text
        Dim Metodo As String = Cmb_Metodo.Text
        Dim Codigo As String = Txt_Codigo.Text
        Dim Pago As String = "Si"
        Dim Total As String = Txt_Total.Text
        Dim Fecha As String = Dtp_Fecha.Value.ToShortDateString
        Dim Hora As Date = Now.ToShortTimeString


        ' With no ID, a blank record is inserted first through Nuevo_Egreso.
        If ID = "" Then
            Nuevo_Egreso()
            ID = 1
        End If

        Comando.CommandType = CommandType.Text
        Comando.Connection = Conexion_Registros
        Instruccion = "UPDATE Egresos SET "
        Instruccion = Instruccion & "Concepto = ?, "
        Instruccion = Instruccion & "Fecha = ?, "
        Instruccion = Instruccion & "Codigo = ?, "
        Instruccion = Instruccion & "Hora = ?, "
        Instruccion = Instruccion & "Pago = ?, "
        Instruccion = Instruccion & "Metodo = ?, "
        Instruccion = Instruccion & "Total = ? "
        Instruccion = Instruccion & "WHERE ID = " & ID & " "
        Comando.CommandText = Instruccion
        Comando.Parameters.Clear()
        ' OleDb binds ? markers by position and ignores parameter names, so these seven
        ' AddWithValue calls must stay in the same order as the SET list.
        Comando.Parameters.AddWithValue("@Concepto", Concepto)
        Comando.Parameters.AddWithValue("@Fecha", Fecha)
        Comando.Parameters.AddWithValue("@Codigo", Codigo)
        Comando.Parameters.AddWithValue("@Hora", CStr(Hora))
        Comando.Parameters.AddWithValue("@Pago", Pago)
        Comando.Parameters.AddWithValue("@Metodo", Metodo)
        Comando.Parameters.AddWithValue("@Total", Total)
        Comando.ExecuteNonQuery()
        Comando.Parameters.Clear()

    End Sub

    ''' <summary>
    ''' Inserts a placeholder record with the next ID (MAX + 1, or 1 on an empty table), Pago 'No',
    ''' Total 0, Metodo 'Caja' and today's date. It then shows the current month and loads the
    ''' list's current row into the editors. With MAX 41, the string "41" plus 1 gives 42.
    ''' </summary>
    Private Sub Nuevo_Egreso()

        Dim ID As String = 0
        Dim Fecha As String
        Dim Metodo As String
        ' Resets the date to now, which replaces the previous-day default that Load may have set.
        Dtp_Fecha.Value = Now
        Fecha = Dtp_Fecha.Value.ToShortDateString
        Metodo = Cmb_Metodo.Text

        Instruccion = "SELECT MAX(ID) As ID FROM Egresos"
        Dim Da_ID As New OleDbDataAdapter(Instruccion, Conexion_Registros)
        Dim Dt_ID As New DataTable
        Da_ID.Fill(Dt_ID)
        ID = Dt_ID.Rows(0).Item("ID").ToString

        If ID = "" Then
            ID = 1
        Else
            ID = ID + 1
        End If

        Instruccion = "INSERT INTO Egresos (ID, Pago, Fecha, Total, Metodo) VALUES ('" & ID & "', 'No', '" & Fecha & "', 0, 'Caja')"

        Comando.CommandType = CommandType.Text
        Comando.Connection = Conexion_Registros
        Comando.CommandText = Instruccion
        Comando.ExecuteNonQuery()
        Txt_ID.Text = ID
        ' Switches the list to the current month so the new record, dated today, is part of the
        ' grid. With the Fecha DESC, ID DESC order, its highest ID puts it at the top of today's
        ' rows.
        Rdb_Mes.Checked = True
        Nup_Mes.Value = Date.Now.Month
        Nup_Año.Value = Date.Now.Year
        LlenarGrid()

        ' Reads Egresos.CurrentRow, so it must run after LlenarGrid has rebound the grid.
        LlenarInfo_Egreso()

        Cmb_Producto.ResetText()
        Txt_Cantidad.Clear()
        Dtp_Fecha.Focus()

    End Sub

    ''' <summary>
    ''' Adds a "Compra" movement to the Domicilios table on the "Datos" connection. Each value is
    ''' quoted with Texto_Sql, and the concept combo text becomes Detalle.
    ''' </summary>
    Private Sub Nueva_Compra()

        Dim Fecha_Compra As String = Date.Now.ToShortDateString
        Dim Hora_Compra As String = Date.Now.ToShortTimeString
        Dim Concepto As String = "Compra"
        Dim Detalle As String = Cmb_Concepto.Text
        Dim Valor As String = Txt_Total.Text

        Instruccion = "INSERT INTO Domicilios ( Fecha, Hora, Usuario, Concepto, Detalle, Valor) "
        Instruccion = Instruccion & " VALUES ('" & Texto_Sql(Fecha_Compra) & "','" & Texto_Sql(Hora_Compra) & "','" & Texto_Sql(Usuario) & "','" & Texto_Sql(Concepto) & "','" & Texto_Sql(Detalle) & "','" & Texto_Sql(Valor) & "')"

        Fun_Ejecutar_Consulta("Datos")
    End Sub

    ''' <summary>
    ''' Shared, so it uses no form state. A Nothing value throws on Replace.
    ''' </summary>
    Private Shared Function Texto_Sql(ByVal valor As String) As String
        ' Doubles single quotes so the value can sit inside a quoted SQL literal; "Don't" becomes
        ' "Don''t".
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Rejects typed text that matches no list item. For a valid concept, it fetches that concept's
    ''' Codigo from Rubros into Txt_Codigo.
    ''' </summary>
    Private Sub Cmb_Concepto_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cmb_Concepto.Leave

        If Cmb_Concepto.SelectedIndex = -1 And Cmb_Concepto.Text <> "" Then
            MsgBox("Selecione un Concepto Valido", MsgBoxStyle.Information, Nombre_Empresa)
            Cmb_Concepto.ResetText()
            Cmb_Concepto.Focus()
            Exit Sub
        End If

        If Cmb_Concepto.Text <> "" Then

            Try

                Dim ID As String = Txt_ID.Text
                Dim Concepto As String = Cmb_Concepto.Text
                Dim Codigo As String = Txt_Codigo.Text
                Dim Cantidad As String = 0

                Comando.CommandType = CommandType.Text
                Comando.Connection = Conexion_Registros
                'Capturar el Codigo del Producto ingresado en Detalle
                Instruccion = "SELECT Codigo FROM Rubros WHERE Concepto = ?"
                Comando.CommandText = Instruccion
                Comando.Parameters.Clear()
                Comando.Parameters.AddWithValue("@Concepto", Concepto)
                lector = Comando.ExecuteReader()
                Comando.Parameters.Clear()

                ' If no Rubros row matches, Txt_Codigo keeps its previous value. If several match,
                ' the last one read wins.
                If lector.HasRows Then
                    While lector.Read
                        Txt_Codigo.Text = lector.GetValue(0)
                        Codigo = Txt_Codigo.Text
                    End While
                Else
                    lector.Close()
                    Exit Sub
                End If

                lector.Close()

            Catch Ex As Exception
                MsgBox(Ex.ToString, MsgBoxStyle.Information, Nombre_Empresa)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Deletes the record whose ID is in the current row, after a confirmation. Rows with an empty
    ''' Concepto are skipped. The grid is then reloaded.
    ''' </summary>
    Private Sub Eliminar_Egreso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Eliminar_Egreso.Click

        If Egresos.CurrentRow Is Nothing Then Exit Sub

        If Convert.ToString(Egresos.Rows(Egresos.CurrentRow.Index).Cells("Concepto").Value) <> "" Then
            If Egresos.Rows.Count > 0 Then
                If MsgBox("¿Esta seguro que desea eliminar el registro?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa) = MsgBoxResult.Yes Then
                    Dim ID As Integer = Egresos.Rows(Egresos.CurrentRow.Index).Cells("ID").Value
                    Instruccion = "DELETE ID FROM Egresos WHERE ID = " & ID & " "
                    Comando.CommandType = CommandType.Text
                    Comando.Connection = Conexion_Registros
                    Comando.CommandText = Instruccion
                    Comando.ExecuteNonQuery()
                    LlenarGrid()
                End If
            End If
        End If


    End Sub

    Private Sub Buscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buscar.Click
        LlenarGrid()
    End Sub

    ''' <summary>
    ''' A record is saved only with a concept, a Total above 0, and a concept other than "Compra".
    ''' "Compra" with a positive total does nothing here; every other incomplete case shows the
    ''' warning.
    ''' </summary>
    Private Sub Confirmar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Confirmar.Click
        Dim Total As Integer = 0

        If IsNumeric(Txt_Total.Text) Then Total = Txt_Total.Text

        If Cmb_Concepto.Text <> "" And Total > 0 And Cmb_Concepto.Text <> "Compra" Then
            ' The drawer opens only for cash payments. ActualizarGrid must run before
            ' Nuevo_Egreso, which replaces Txt_ID and the editors with the new blank record.
            If Cmb_Metodo.Text = "Caja" Then Abrir_Cajon()
            ActualizarGrid()
            Nuevo_Egreso()
            MsgBox("Egreso registrado correctamente", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)
        Else
            If Cmb_Concepto.Text = "Compra" And Total > 0 Then
            Else
                Cmb_Concepto.Focus()
                MsgBox("Faltan datospor ingresar", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Close then Dispose on the base form; the form cannot be reused afterwards.
    ''' </summary>
    Private Sub Cerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cerrar.Click
        Me.Close()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Txt_Total.KeyPress is also handled by Solo_Numeros_Textos_KeyPress, so both helpers see each
    ''' key press in Txt_Total.
    ''' </summary>
    Private Sub Boton_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Cantidad.KeyPress, Txt_Total.KeyPress, Dtp_FechaPago.KeyPress, Dtp_Fecha.KeyPress, Nup_Mes.KeyPress, Nup_Año.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Boton_Enter_Combo(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cmb_Concepto.KeyDown, Cmb_Metodo.KeyDown, Cmb_Con_Bus.KeyDown, Cmb_Met_Bus.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Solo_Numeros_Textos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Total.KeyPress, Txt_Cantidad.KeyPress
        Fun_Solo_Numeros(sender, e)
    End Sub

    Private Sub Txt_Total_Leave(sender As Object, e As EventArgs) Handles Txt_Total.Leave
        Fun_Formato_Moneda(sender, e, "")
    End Sub

    ''' <summary>
    ''' Cmb_Concepto.Leave is also handled by Cmb_Concepto_Leave. Cmb_Metodo gets an extra check
    ''' that refuses empty text and returns focus to it.
    ''' </summary>
    Private Sub Cmb_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmb_Concepto.Leave, Cmb_Metodo.Leave, Cmb_Met_Bus.Leave
        Fun_Cmb_Leave(sender, e, "Seleccione una opcion valida")

        If sender.Name = Cmb_Metodo.Name And Cmb_Metodo.Text = "" Then
            MsgBox("Seleccione una opcion valida", MsgBoxStyle.Critical, Nombre_Empresa)
            Cmb_Metodo.Focus()
        End If

    End Sub

    Private Sub Flechas_Direccion(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_Total.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    ' ─────────────────────────────────────────────────────────────────────
    ' Items de egreso, editados en la grilla Detalle_Egresos.
    ' ─────────────────────────────────────────────────────────────────────

    ' ─── Inicializacion (llamada desde Load) ───────────────────────────

    Private Sub InicializarTabDetalle()
        ' The service and list are created first, because every item handler and CargarItemsEgreso
        ' reads them.
        _itemsSvc = New EgresoItemsService(CallaviaDbConnString)
        _items = New BindingList(Of EgresoItemDto)()

        ' ── Columnas del DataGridView Detalle_Egresos ──
        Detalle_Egresos.AutoGenerateColumns = False
        ' AutoGenerateColumns is off, so only these four columns appear; each one binds to an
        ' EgresoItemDto property through DataPropertyName.
        Detalle_Egresos.Columns.Clear()
        Detalle_Egresos.ReadOnly = False
        ' Rows can be added only through the button, which keeps _items indexes equal to grid row
        ' indexes.
        Detalle_Egresos.AllowUserToAddRows = False
        Detalle_Egresos.AllowUserToDeleteRows = True
        Detalle_Egresos.MultiSelect = False
        Detalle_Egresos.SelectionMode = DataGridViewSelectionMode.CellSelect
        ' Editing starts as soon as a cell is entered, so one click is enough to type.
        Detalle_Egresos.EditMode = DataGridViewEditMode.EditOnEnter
        Detalle_Egresos.Visible = True

        Dim colConcepto As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "Concepto",
            .HeaderText = "Concepto",
            .Name = "colConcepto",
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .FillWeight = 50
        }
        Dim colCantidad As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "Cantidad",
            .HeaderText = "Cantidad",
            .Name = "colCantidad",
            .Width = 90,
            .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "N2", .Alignment = DataGridViewContentAlignment.MiddleRight}
        }
        Dim colValorUnitario As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "ValorUnitario",
            .HeaderText = "V. Unitario",
            .Name = "colValorUnitario",
            .Width = 110,
            .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight}
        }
        ' Subtotal is read-only because it is recalculated from Cantidad and ValorUnitario in
        ' CellValueChanged.
        Dim colSubtotal As New DataGridViewTextBoxColumn() With {
            .DataPropertyName = "Subtotal",
            .HeaderText = "Subtotal",
            .Name = "colSubtotal",
            .Width = 120,
            .ReadOnly = True,
            .DefaultCellStyle = New DataGridViewCellStyle() With {
                .Format = "C0",
                .Alignment = DataGridViewContentAlignment.MiddleRight,
                .BackColor = Color.WhiteSmoke
            }
        }

        Detalle_Egresos.Columns.AddRange(New DataGridViewColumn() {colConcepto, colCantidad, colValorUnitario, colSubtotal})
        ' Binding to a BindingList makes list adds, replacements and clears show up in the grid.
        Detalle_Egresos.DataSource = _items

        ' ── Wire-up de eventos del DataGridView ──────────────────────────
        AddHandler Detalle_Egresos.CellEndEdit, AddressOf Detalle_Egresos_CellEndEdit
        ' Handlers are attached here rather than with Handles, so the item grid reacts only after
        ' this method has run.
        AddHandler Detalle_Egresos.CellValueChanged, AddressOf Detalle_Egresos_CellValueChanged
        AddHandler Detalle_Egresos.UserDeletingRow, AddressOf Detalle_Egresos_UserDeletingRow
        AddHandler Detalle_Egresos.DataError, AddressOf Detalle_Egresos_DataError

        ' Sincronizar con la grilla principal (Egresos)
        AddHandler Egresos.SelectionChanged, AddressOf Egresos_SelectionChanged_Items

        ' ── Label badge de reconciliacion: se coloca arriba del DataGridView ─
        _lblReconcile = New Label() With {
            .Name = "lblReconcileItems",
            .AutoSize = False,
            .Size = New Size(Detalle_Egresos.Width, 28),
            .Location = New Point(Detalle_Egresos.Location.X, Detalle_Egresos.Location.Y - 32),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Microsoft Sans Serif", 11, FontStyle.Bold),
            .Text = "Sin items",
            .BackColor = Color.FromArgb(254, 243, 199),
            .ForeColor = Color.Black
        }
        ' The label is 28 px high and sits 32 px above the grid, leaving a 4 px gap. The button
        ' created next takes the right 120 px of the same strip and is brought to the front over
        ' it.
        Me.Controls.Add(_lblReconcile)
        _lblReconcile.BringToFront()

        ' ── Boton "+ Agregar item": se ancla al borde derecho superior del Detalle_Egresos ─
        _btnAgregarItem = New Button() With {
            .Name = "btnAgregarItem",
            .Size = New Size(120, 28),
            .Location = New Point(Detalle_Egresos.Location.X + Detalle_Egresos.Width - 120, Detalle_Egresos.Location.Y - 32),
            .Text = "+ Agregar item",
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Color_Form,
            .ForeColor = Color_Label
        }
        AddHandler _btnAgregarItem.Click, AddressOf BtnAgregarItem_Click
        Me.Controls.Add(_btnAgregarItem)
        _btnAgregarItem.BringToFront()

        ' ── Cargar el egreso seleccionado (si existe) ──────────────────────
        Dim egresoIdInicial As Integer
        ' TryParse fails on the empty or non-numeric Txt_ID left by an empty Egresos table, so no
        ' items load then.
        If Integer.TryParse(Txt_ID.Text, egresoIdInicial) AndAlso egresoIdInicial > 0 Then
            CargarItemsEgreso(egresoIdInicial)
        End If
    End Sub

    ''' <summary>
    ''' Reloads items for the ID in the current Egresos row. In ranking mode there is no ID column,
    ''' so the handler exits and the item grid keeps its last egreso.
    ''' </summary>
    Private Sub Egresos_SelectionChanged_Items(sender As Object, e As EventArgs)
        If Egresos Is Nothing OrElse Egresos.CurrentRow Is Nothing Then Exit Sub
        If Not Egresos.Columns.Contains("ID") Then Exit Sub
        Dim valor As Object = Egresos.CurrentRow.Cells("ID").Value
        Dim egresoId As Integer
        If valor IsNot Nothing AndAlso Integer.TryParse(valor.ToString(), egresoId) Then
            CargarItemsEgreso(egresoId)
        End If
    End Sub

    ' ─── Cargar la lista de items desde la BD ─────────────────────────────

    Private Sub CargarItemsEgreso(ByVal egresoId As Integer)
        ' The current egreso is set before loading, so the add button and the badge use it even if
        ' the load throws. The suspend flag keeps the cell handlers quiet while the list is
        ' cleared and refilled.
        _egresoIdActual = egresoId
        _suspenderEventos = True
        Try
            _items.Clear()
            For Each it In _itemsSvc.ListarPorEgreso(egresoId)
                _items.Add(it)
            Next
        Catch ex As Exception
            ' Error no fatal; mostrar grilla vacia.
        Finally
            _suspenderEventos = False
        End Try

        ActualizarBadgeReconciliacion()
    End Sub

    ' ─── Boton "+ Agregar item" ──────────────────────────────────────────

    Private Sub BtnAgregarItem_Click(sender As Object, e As EventArgs)
        ' The permission check comes first, so a user without it never gets the egreso prompt.
        If Not PermisosV15Helper.RequierePermisoV15("Egreso.Items.Editar", True) Then Exit Sub
        If _egresoIdActual <= 0 Then
            MsgBox("Selecciona primero un egreso para agregarle items.", MsgBoxStyle.Information, Nombre_Empresa)
            Exit Sub
        End If

        ' Id Nothing marks a row that is not saved yet. Orden follows the list size, so with 3
        ' items the new one gets 4; the defaults of 1 and 0 already pass the save checks once a
        ' concept is typed.
        Dim nuevo As New EgresoItemDto() With {
            .Id = Nothing,
            .EgresoId = _egresoIdActual,
            .Orden = _items.Count + 1,
            .Concepto = "",
            .Cantidad = 1D,
            .ValorUnitario = 0D
        }
        ' With user row-adding off, the new row is the last one, at index Count - 1.
        _items.Add(nuevo)

        ' Posicionar la edicion en la nueva fila sobre la columna Concepto.
        Detalle_Egresos.CurrentCell = Detalle_Egresos.Rows(_items.Count - 1).Cells("colConcepto")
        Detalle_Egresos.BeginEdit(True)
    End Sub

    ' ─── Recalcular subtotal de forma visual ────────────────────────────

    Private Sub Detalle_Egresos_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' Edits to quantity or unit price recompute the subtotal on the bound item and repaint the
        ' row; other columns are ignored.
        If _suspenderEventos Then Exit Sub
        If e.RowIndex < 0 OrElse e.RowIndex >= _items.Count Then Exit Sub

        Dim colName As String = Detalle_Egresos.Columns(e.ColumnIndex).Name
        If colName = "colCantidad" OrElse colName = "colValorUnitario" Then
            Dim it As EgresoItemDto = _items(e.RowIndex)
            it.Subtotal = it.SubtotalCalculado
            ' No actualizamos _items[] aqui; el binding actualiza visualmente al recalcularse la celda destino.
            Detalle_Egresos.InvalidateRow(e.RowIndex)
        End If
    End Sub

    ' ─── Persistir el item al terminar la edicion de la celda ────────

    Private Sub Detalle_Egresos_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        ' Saves the edited row through the service as soon as a cell edit ends. A row with a blank
        ' concept, a quantity of 0 or less, or a negative price stays in memory only, so a new row
        ' is first saved once its concept is typed.
        If _suspenderEventos Then Exit Sub
        If e.RowIndex < 0 OrElse e.RowIndex >= _items.Count Then Exit Sub

        Dim it As EgresoItemDto = _items(e.RowIndex)
        ' Solo persistimos si los datos minimos son validos.
        If String.IsNullOrWhiteSpace(it.Concepto) OrElse it.Cantidad <= 0 OrElse it.ValorUnitario < 0 Then
            Exit Sub
        End If

        Try
            Dim usuarioId As Integer = ObtenerUsuarioIdActual()
            Dim guardado As EgresoItemDto = _itemsSvc.Guardar(it, usuarioId)
            ' The saved copy returned by Guardar replaces the list entry, so later edits use that
            ' copy. The flag keeps the replacement from running the cell handlers again.
            _suspenderEventos = True
            Try
                _items(e.RowIndex) = guardado
            Finally
                _suspenderEventos = False
            End Try
            Detalle_Egresos.InvalidateRow(e.RowIndex)
            ActualizarBadgeReconciliacion()
        Catch ex As Exception
            MsgBox("No se pudo guardar el item: " & ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
            ' Devolver foco a la celda para que el usuario corrija.
            Dim fila As Integer = e.RowIndex
            Dim col As Integer = e.ColumnIndex
            ' The refocus is deferred with BeginInvoke because the grid does not allow CurrentCell
            ' to change while it is still ending the edit. The row count is checked again because
            ' rows may be gone by then.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 If fila < Detalle_Egresos.Rows.Count Then
                                                     Detalle_Egresos.CurrentCell = Detalle_Egresos.Rows(fila).Cells(col)
                                                     Detalle_Egresos.BeginEdit(True)
                                                 End If
                                             End Sub))
        End Try
    End Sub

    ' ─── Eliminar item (Supr) ───────────────────────────────────────────

    Private Sub Detalle_Egresos_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs)
        ' Rows not yet saved are removed without asking. Saved rows need confirmation and are
        ' deleted through the service first; a failed delete cancels the removal, so the row stays
        ' visible.
        If _suspenderEventos Then Exit Sub
        If e.Row Is Nothing Then Exit Sub
        ' Multi-select esta deshabilitado, pero podria no ser estrictamente cierto
        ' si alguien lo activa. Manejamos el primer row marcado para borrar.
        Dim idxRow As Integer = e.Row.Index
        If idxRow < 0 OrElse idxRow >= _items.Count Then Exit Sub

        Dim it As EgresoItemDto = _items(idxRow)
        If Not it.Id.HasValue Then
            ' Es una fila nueva aun no persistida: dejar que el grid la quite.
            ActualizarBadgeReconciliacion()
            Exit Sub
        End If

        If MsgBox("¿Eliminar el item """ & it.Concepto & """?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Nombre_Empresa) <> MsgBoxResult.Yes Then
            e.Cancel = True
            Exit Sub
        End If

        Try
            ' Reconciliation reads from the database, so the badge reflects the delete no matter
            ' when the grid removes the row.
            _itemsSvc.Eliminar(it.Id.Value, ObtenerUsuarioIdActual())
            ' El item ya fue removido del _items por el grid (la lista es BindingList).
            ActualizarBadgeReconciliacion()
        Catch ex As Exception
            e.Cancel = True
            MsgBox("No se pudo eliminar el item: " & ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
        End Try
    End Sub

    ''' <summary>
    ''' Without this, a value that cannot convert to the bound property type would bring up the
    ''' grid's default error dialog.
    ''' </summary>
    Private Sub Detalle_Egresos_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        ' Suprimir excepciones internas de la grilla (por ej. cancelar edicion con Escape).
        e.ThrowException = False
    End Sub

    ' ─── Badge de reconciliacion ───────────────────────────────────────

    Private Sub ActualizarBadgeReconciliacion()
        ' Shows one of three states for the current egreso. If the service throws, the label keeps
        ' its previous text and color.
        If _lblReconcile Is Nothing Then Exit Sub
        Dim r As ReconciliacionDto
        Try
            If _egresoIdActual <= 0 Then
                _lblReconcile.Text = "Selecciona un egreso"
                _lblReconcile.BackColor = Color.FromArgb(254, 243, 199)
                _lblReconcile.ForeColor = Color.Black
                Exit Sub
            End If
            r = _itemsSvc.Reconciliar(_egresoIdActual)
        Catch ex As Exception
            Exit Sub
        End Try

        Dim textoLbl As String
        Dim bgColor As Color
        Dim fgColor As Color = Color.Black
        ' SinItems is checked first, so an egreso without items never shows as "Cuadra".
        If r.SinItems Then
            textoLbl = "Sin items"
            bgColor = Color.FromArgb(254, 243, 199)   ' amber-100
        ElseIf r.Cuadra Then
            textoLbl = $"Cuadra ({r.SumaItems:C0})"
            bgColor = Color.FromArgb(209, 250, 229)   ' green-100
        Else
            ' The custom format shows the sign on both sides of zero: 500 gives "+500", -500 gives
            ' "-500" and 0 gives "0".
            textoLbl = $"Difiere {r.Diferencia:+#,0;-#,0;0} (items {r.SumaItems:C0} vs total {r.TotalEgreso:C0})"
            bgColor = Color.FromArgb(254, 226, 226)   ' rose-100
        End If
        _lblReconcile.Text = textoLbl
        _lblReconcile.BackColor = bgColor
        _lblReconcile.ForeColor = fgColor
    End Sub

    ' ─── Helper auth: ID del usuario logueado desde Variables_Generales ──

    Private Function ObtenerUsuarioIdActual() As Integer
        ' Returns the ID column of the first permission row. A missing table, an empty table or a
        ' non-integer value gives 0, and that 0 is passed to the service.
        Try
            If Usuario_Permisos IsNot Nothing AndAlso Usuario_Permisos.Rows.Count > 0 Then
                Dim v As Object = Usuario_Permisos.Rows(0)("ID")
                Dim n As Integer
                If v IsNot Nothing AndAlso Integer.TryParse(v.ToString(), n) Then Return n
            End If
        Catch
        End Try
        Return 0
    End Function

End Class
