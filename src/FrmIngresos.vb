Option Compare Text
Option Explicit On
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Net
Imports System.Net.Sockets


Public Class FrmIngresos
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Builds the SQLite connection string for callavia.db inside the Ruta folder. Trailing
    ''' backslashes and forward slashes are trimmed before combining, so a Ruta of "C:\App\" and one
    ''' of "C:\App" both give "C:\App\callavia.db". "foreign keys=true" turns on foreign key
    ''' enforcement for every connection opened with this string.
    ''' </summary>
    Private ReadOnly Property CallaviaDbConnString As String
        Get
            ' La callavia.db de Ruta, la misma que usan V1.5 y los servicios de sincronizacion
            Dim dbPath As String = IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")
            Return $"Data Source={dbPath};Version=3;foreign keys=true;"
        End Get
    End Property

    ''' <summary>
    ''' Payment-method service created by InicializarCambioMetodo. It stays Nothing if its
    ''' construction throws during Load, because Load swallows that exception.
    ''' </summary>
    Private _metodoSvc As IVentaMetodoService

    ''' <summary>
    ''' Created at runtime rather than in the designer. Its Click is wired with AddHandler because
    ''' the field is not declared WithEvents.
    ''' </summary>
    Private _btnCambiarMetodo As Button

    ' Impresión carta
    Private _cartaRenderer As CartaFacturaRenderer = Nothing

    ''' <summary>
    ''' InitializeComponent must run first so the designer controls exist before DpiManager scales
    ''' and resizes them.
    ''' </summary>
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Configuración DPI automática
        ' 144 DPI, tamaño diseño 1800x924, redimensionable=true
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, True)
    End Sub

    ''' <summary>
    ''' Sets up the form in a fixed order: theme colours, filter combos, the start date, the first
    ''' grid load with its detail, permissions, and finally the runtime button. The state combo is
    ''' filled and set to "Todas" before LlenarGrid runs because the query reads Cmb_Est_Bus.Text.
    ''' The user combo is filled after the first load, so that load has no user filter.
    ''' </summary>
    Private Sub FrmIngresos_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = "Ingresos"
        Me.BackColor = Color_Fondo
        PictureBox1.Image = Ventana_Principal.Logo.Image

        Facturas.DefaultCellStyle.SelectionBackColor = Color_Form
        Detalle_Factura.DefaultCellStyle.SelectionBackColor = Color_Form
        Fun_Alto_Filas(Facturas)

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Buscar.ForeColor = Color_Label
        Buscar.BackColor = Color_Form
        Activar_Anular.ForeColor = Color_Label
        Activar_Anular.BackColor = Color_Form
        Imprimir.ForeColor = Color_Label
        Imprimir.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label

        Cmb_Est_Bus.Items.Add("Activa")
        Cmb_Est_Bus.Items.Add("Anulada")
        Cmb_Est_Bus.Items.Add("Credito")
        Cmb_Est_Bus.Items.Add("Transferencia")
        Cmb_Est_Bus.Items.Add("Contado")
        Cmb_Est_Bus.Items.Add("Todas")
        Cmb_Est_Bus.Text = "Todas"

        ' The product filter is bound to Tabla_Sistema and shows its Producto column. ResetText
        ' leaves it blank, so the first search has no product condition.
        Cmb_Producto.DataSource = Tabla_Sistema
        Cmb_Producto.DisplayMember = "Producto"
        Cmb_Producto.ResetText()

        ' Validar la hora con la hora del arqueo
        Dim t_fecha As Date
        Dim t_fecha_text As String

        ' The current time is compared as text against Hora_Arqueo, case-insensitively because of
        ' Option Compare Text. When it sorts before Hora_Arqueo, the start picker is moved back
        ' one day, so the day view opens on yesterday's sales. Otherwise the picker keeps its
        ' current value.
        If Now.ToShortTimeString < Hora_Arqueo Then
            t_fecha_text = DateAdd(DateInterval.Day, -1, Date.Now).ToShortDateString

            ' Going through the short date string and back to Date drops the time of day, leaving
            ' midnight of the previous day.
            t_fecha = CType(t_fecha_text, Date)

            Dtp_Fecha_Inicial.Value = t_fecha
        End If

        LlenarGrid()

        ' Only the day view grouped by invoice selects an ID column. This read therefore expects
        ' that grouping to be the one active on open.
        If Facturas.Rows.Count > 0 Then
            Txt_ID.Text = CStr(Facturas.Rows(Facturas.CurrentRow.Index).Cells("ID").Value)
            LlenarGrid_Detalle()
        End If

        Restriccion = "Ingresos"
        Restricciones.Restriccion_Version()

        ' The user list is read directly through an OleDbDataAdapter on Conexion_Datos instead of
        ' through the Fun_ helpers. ResetText afterwards leaves the combo blank, so no user filter
        ' applies until one is picked.
        Instruccion = "SELECT Nombre FROM Usuarios"

        '// Se carga el objeto dataadapter
        '// Primer Argumento, indica el Objeto que se desea seleccionar los registros de la instruccion
        '// Segundo argumento, indica la conexion a la base de datos
        Dim t_da As New OleDbDataAdapter(Instruccion, Conexion_Datos)

        '// Declaracion de una tabla (Datatable)
        Dim t_ds As New DataTable()

        '// Se llena la informacion, utilizando el metodo FILL del dataadapter
        t_da.Fill(t_ds)

        '// Como resultado, el datagrid bound obtine toda la informacion cargada previamente en el DataTable (T_DS)
        Cmb_Usuario.DataSource = t_ds
        Cmb_Usuario.DisplayMember = "Nombre"
        Cmb_Usuario.ResetText()

        ' Permissions come from the first row of Usuario_Permisos, and a value of "No" removes the
        ' feature. Without Modificar_Facturas the status toggle is disabled. Without
        ' Historial_Facturas the start date and the period group are locked to what was set above.
        ' Without Visualizar_Totales the total and its label are hidden.
        If Usuario_Permisos.Rows(0)("Modificar_Facturas") = "No" Then
            Activar_Anular.Enabled = False
        End If

        If Usuario_Permisos.Rows(0)("Historial_Facturas") = "No" Then
            Dtp_Fecha_Inicial.Enabled = False
            Gpb_Periodo.Enabled = False
        End If

        If Usuario_Permisos.Rows(0)("Visualizar_Totales") = "No" Then
            Label1.Visible = False
            Txt_TotalMes.Visible = False
        End If

        ' Keeps the range end from preceding the start. Dtp_Fecha_Inicial_Leave refreshes this
        ' whenever the start picker loses focus.
        Dtp_Fecha_Final.MinDate = Dtp_Fecha_Inicial.Value

        Restriccion = "Ingresos"
        Restricciones.Restriccion_Version()

        ' Inicializar botón de cambio de método (PCC)
        Try
            ' The change-method button is optional. Any failure here is swallowed, so the form
            ' still opens without that button.
            InicializarCambioMetodo()
        Catch ex As Exception
            ' No bloquear la carga del formulario si falla la inicialización
        End Try
    End Sub

    ''' <summary>
    ''' Builds an aggregated SELECT over Ingresos in the shared Instruccion variable. The query
    ''' depends on the period radio (day, month, range) and the grouping radio (invoice or product),
    ''' and then adds the status, product and user filters. The grid is then loaded, sorted and
    ''' sized, and the visible total is summed from its rows.
    ''' </summary>
    Private Sub LlenarGrid()

        ' The round trip through ToShortDateString strips the time, so date comparisons in the
        ' query see midnight values.
        Dim fecha_inicial As Date = CDate(Dtp_Fecha_Inicial.Value.ToShortDateString)
        Dim fecha_final As Date = CDate(Dtp_Fecha_Final.Value.ToShortDateString)
        Dim total As Int32 = 0
        Dim id As String = CStr(0)
        Dim estado As String = Cmb_Est_Bus.Text
        Dim usuario As String = Cmb_Usuario.Text
        Dim cliente As String = Cmb_Producto.Text
        Dim t_dt As New DataTable
        Dim condicion1 As String = ""
        Dim condicion2 As String = ""
        Dim condicion4 As String = ""
        Dim condicion5 As String = ""
        Dim condicion6 As String = ""

        ' Temporal names the extra column that the day/invoice query selects and groups by.
        Temporal = "Usuario"

        Restriccion = "Ingresos-Clientes"
        Restricciones.Restriccion_Version()

        '// Definicion de la instruccion
        If Rdb_Dia.Checked Then

            ' Day view matches one exact date through the @FechaInicio parameter. The invoice
            ' grouping gives one row per ID with summed Cantidad and Total; the product grouping
            ' gives one row per product.
            condicion1 = " WHERE  Fecha = @FechaInicio "

            If Rdb_Factura.Checked Then
                Instruccion = "SELECT ID, SUM(Cantidad) as Productos, SUM(Total) as Total, Estado, Hora, " & Temporal & " FROM Ingresos "
                condicion6 = " GROUP BY ID, Estado, Hora, " & Temporal
            Else
                Instruccion = "SELECT Producto, SUM(Cantidad) as Cantidad, SUM(Total) as Total FROM Ingresos "
                condicion6 = " GROUP BY Producto"

                ' With a user filter the product grouping also groups by Usuario. The WHERE clause
                ' already limits the rows to that user, so each product still appears once.
                If usuario <> "" Then
                    condicion6 &= ", Usuario "
                End If
            End If

        ElseIf Rdb_Mes.Checked Then

            ' Month view embeds the month and year numbers of the start date as literals, so a
            ' start date in March yields "MONTH(Fecha) = 3". The end date plays no part. The
            ' invoice grouping gives one row per date and status.
            condicion1 = " WHERE  MONTH(Fecha) =  " & Month(fecha_inicial) & " AND YEAR(Fecha) =  " & Year(fecha_inicial) & " "

            If Rdb_Factura.Checked Then
                Instruccion = "SELECT Fecha, Estado, SUM(Cantidad) as Productos, SUM(Total) as Total FROM Ingresos "
                condicion6 = " GROUP BY Fecha, Estado"
            Else
                Instruccion = "SELECT Producto, SUM(Cantidad) as Cantidad, SUM(Total) as Total FROM Ingresos "
                condicion6 = " GROUP BY Producto"
            End If

        ElseIf Rdb_Rango.Checked Then

            ' Range view is inclusive at both ends, through the @FechaInicio and @FechaFinal
            ' parameters.
            condicion1 = " WHERE  Fecha >= @FechaInicio AND Fecha <= @FechaFinal "

            If Rdb_Factura.Checked Then
                Instruccion = "SELECT Fecha, Estado, SUM(Cantidad) as Productos, SUM(Total) as Total FROM Ingresos "
                condicion6 = " GROUP BY Fecha, Estado"
            Else
                Instruccion = "SELECT Producto, SUM(Cantidad) as Cantidad, SUM(Total) as Total FROM Ingresos "
                condicion6 = " GROUP BY Producto"
            End If

        End If

        ' Status filter rules. "Contado" drops Anulada and Credito and keeps every other status. A
        ' specific status is matched exactly, with quotes doubled. "Todas" adds nothing in the
        ' invoice grouping, so annulled invoices still show and are greyed below. In the product
        ' grouping "Todas" excludes annulled lines, so quantities count only live sales.
        If estado = "Contado" Then
            condicion2 = " AND Estado <> 'Anulada' AND Estado <> 'Credito' "
        ElseIf estado <> "Todas" Then
            condicion2 = " AND Estado = '" & Replace(estado, "'", "''") & "' "
        Else
            If Rdb_Factura.Checked = False Then
                condicion2 = " AND Estado <> 'Anulada' "
            End If

        End If

        If cliente <> "" Then
            ' The product combo filters on the Producto column even though its value is held in a
            ' variable named cliente.
            condicion4 = " AND Producto = '" & Replace(cliente, "'", "''") & "' "
        End If

        If usuario <> "" Then
            condicion5 = " AND Usuario = '" & Replace(usuario, "'", "''") & "' "
        End If

        ' Fragment order matters: WHERE comes first, then the AND filters, then GROUP BY last.
        ' Each fragment starts with a space so the concatenation stays valid.
        Instruccion = Instruccion & condicion1 & condicion2 & condicion4 & condicion5 & condicion6

        '// Cargar el grid
        Facturas.DataSource = Fun_Consulta_Fecha_Acotada("Registros", fecha_inicial, fecha_final)

        ' Sorting and formatting look up the SELECT aliases (ID, Hora, Fecha, Cantidad, Producto,
        ' Total), so renaming an alias in the queries breaks these lookups. The day/invoice view
        ' shows the newest ID first with Hora as a 12-hour time. The other invoice views sort by
        ' date. The product views rank by quantity.
        If Rdb_Factura.Checked Then


            If Rdb_Dia.Checked Then
                Facturas.Sort(Facturas.Columns("ID"), System.ComponentModel.ListSortDirection.Descending)

                Facturas.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"
            Else
                Facturas.Sort(Facturas.Columns("Fecha"), System.ComponentModel.ListSortDirection.Descending)
            End If

            Facturas.AutoResizeColumns()

            Facturas.Columns("Total").Width = CInt("100")

        Else

            If Rdb_Dia.Checked Then
                Facturas.Sort(Facturas.Columns("Cantidad"), System.ComponentModel.ListSortDirection.Descending)

                Facturas.AutoResizeColumns()

                Facturas.Columns("Producto").Width = CInt("280")
                Facturas.Columns("Cantidad").Width = CInt("60")
                Facturas.Columns("Total").Width = CInt("100")
            Else
                Facturas.Sort(Facturas.Columns("Cantidad"), System.ComponentModel.ListSortDirection.Descending)

                Facturas.Columns("Producto").Width = CInt("280")
                Facturas.Columns("Cantidad").Width = CInt("60")
                Facturas.Columns("Total").Width = CInt("100")
            End If
        End If

        Comando.Dispose()
        ' The displayed total is cleared before the rows are summed again.
        Txt_TotalMes.Text = CStr(0)

        '// Recorrer las filas del datagridview
        For Each t_row As DataGridViewRow In Facturas.Rows

            If Facturas.Columns.Contains("Estado") Then

                If Cmb_Est_Bus.Text = "Anulada" Then
                    total = CInt(total + t_row.Cells("Total").Value)
                ElseIf Convert.ToString(t_row.Cells("Estado").Value) <> "Anulada" Then
                    total = CInt(total + t_row.Cells("Total").Value)
                End If

                '//Colorear fila de anuladas
                '// Verificar que valores pre establecidos generan la visualizacion anulada:

                If Convert.ToString(t_row.Cells("Estado").Value) = "Anulada" Then

                    t_row.DefaultCellStyle.BackColor = Color.Silver

                Else

                    t_row.DefaultCellStyle.BackColor = Color.White

                End If
            Else
                total = CInt(total + t_row.Cells("Total").Value)
            End If

            '//Recupera la posicion en la grilla y la coloca según el dato en la variable 
            '//de la fila ubicada en la posicion en la grilla anteriormente mencionada

            If Rdb_Factura.Checked AndAlso Rdb_Dia.Checked Then
                If Txt_ID.Text <> "" Then
                    If t_row.Cells("ID").Value = Txt_ID.Text Then
                        t_row.Cells("ID").Selected = True
                    End If
                End If
            End If
        Next

        ' The total is accumulated as an Int32 through CInt and shown without decimals. For
        ' example, 1234567 becomes "$1,234,567", with separators taken from the current culture.
        Txt_TotalMes.Text = Format(CDec(total), "$#,##0")
        Facturas.Columns("Total").DefaultCellStyle.Format = "c0"

    End Sub

    ''' <summary>
    ''' Loads the panel for the invoice in Txt_ID. It reads the client name from Ingresos and the
    ''' phone from Clientes, then the line items into Detalle_Factura. Finally it sets the scope and
    ''' status radios. Txt_ID is concatenated unquoted into the queries, so it must hold a numeric
    ''' ID.
    ''' </summary>
    Private Sub LlenarGrid_Detalle()

        Instruccion = "SELECT Cliente  FROM  Ingresos WHERE ID = " & Txt_ID.Text & ""

        ' The helper receives only a target and a database name. Instruccion therefore has to be
        ' set right before each call, as it is here.
        Fun_Cargar_Dato_Unico(Txt_Cliente, "Registros", "")

        ' With no client on the invoice, the phone is cleared instead of looking up Clientes with
        ' an empty name.
        If Txt_Cliente.Text = "" Then
            Txt_Telefono.Text = ""
        Else

            Instruccion = "SELECT Telefono  FROM  Clientes WHERE Nombre = '" & Replace(Txt_Cliente.Text, "'", "''") & "'"

            Fun_Cargar_Dato_Unico(Txt_Telefono, "Datos", "")
        End If

        Instruccion = "SELECT Producto, Cantidad, Precio, Total, Estado  FROM  Ingresos WHERE ID = " & Txt_ID.Text & ""

        Fun_Cargar_Tabla(Detalle_Factura, "Registros")

        ' Column formats and widths can only be set after Fun_Cargar_Tabla has bound the detail
        ' columns.
        Detalle_Factura.Columns("Precio").DefaultCellStyle.Format = "c0"
        Detalle_Factura.Columns("Total").DefaultCellStyle.Format = "c0"

        Detalle_Factura.Columns("Cantidad").Width = CInt("70")
        Detalle_Factura.Columns("Precio").Width = CInt("100")
        Detalle_Factura.Columns("Total").Width = CInt("130")
        Detalle_Factura.Columns("Estado").Width = CInt("70")
        Detalle_Factura.Columns("Producto").Width = CInt("300")

        Detalle_Factura.Columns("Cantidad").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Detalle_Factura.Columns("Precio").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Detalle_Factura.Columns("Total").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Detalle_Factura.Columns("Estado").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' Two flags track the lines: estado1 is set once an annulled line is seen, and estado2
        ' once a non-annulled line is seen. Both start at 0.
        Dim estado1 As Integer = 0
        Dim estado2 As Integer = 0

        '// Recorrer las filas del datagridview
        For Each t_row As DataGridViewRow In Detalle_Factura.Rows

            '//Colorear fila de anuladas
            '// Verificar que valores pre establecidos generan la visualizacion anulada:

            If Convert.ToString(t_row.Cells("Estado").Value) = "Anulada" Then

                t_row.DefaultCellStyle.BackColor = Color.Silver
                estado1 = 1
            Else

                t_row.DefaultCellStyle.BackColor = Color.White
                estado2 = 1

            End If

            ' This runs on every row, and the outcome after the last row decides. Example: Activa
            ' then Anulada gives flags 0/1 after the first row, so invoice scope is enabled. After
            ' the second row the flags are 1/1, which forces line scope and disables invoice
            ' scope. All-Activa lines end in invoice scope. An empty detail grid leaves the radios
            ' untouched.
            If estado1 = estado2 Then
                Rdb_Est_Producto.Checked = True
                Rdb_Est_Factura.Enabled = False

            Else
                Rdb_Est_Factura.Enabled = True
                Rdb_Est_Factura.Checked = True
            End If
        Next

        'Llamar a la funcion
        Estado_Actual()

    End Sub

    ''' <summary>
    ''' Rows carry an ID only in the day/invoice view, so the detail panel loads only there.
    ''' Exceptions are ignored, for example a click when no current row exists.
    ''' </summary>
    Private Sub Facturas_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles Facturas.CellClick

        Try

            If Rdb_Dia.Checked = True And Rdb_Factura.Checked = True Then

                Txt_ID.Text = CStr(Facturas.Rows(Facturas.CurrentRow.Index).Cells("ID").Value)

                LlenarGrid_Detalle()

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Month rows have no ID, so the kept ID is cleared. The detail grid is unbound so lines from
    ''' the previous invoice are not shown next to the new results.
    ''' </summary>
    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click

        If Rdb_Mes.Checked Then
            Txt_ID.Text = String.Empty
        End If

        Detalle_Factura.DataSource = Nothing

        LlenarGrid()
    End Sub

    ''' <summary>
    ''' Toggles the whole invoice or only the selected line, depending on the scope radio. Both
    ''' grids are then reloaded so colours, totals and radios reflect the new status.
    ''' </summary>
    Private Sub Activar_Anular_Click(sender As Object, e As EventArgs) Handles Activar_Anular.Click

        If Rdb_Est_Factura.Checked Then
            Estado_Factura()
        Else
            Estado_Detalle()
        End If

        LlenarGrid()

        LlenarGrid_Detalle()
    End Sub

    ''' <summary>
    ''' The end date only matters in range view, so it is enabled only there.
    ''' </summary>
    Private Sub Rdb_Periodo_CheckedChanged(sender As Object, e As EventArgs) Handles Rdb_Mes.CheckedChanged, Rdb_Dia.CheckedChanged, Rdb_Rango.CheckedChanged

        If Rdb_Dia.Checked Then
            Dtp_Fecha_Final.Enabled = False
        ElseIf Rdb_Mes.Checked Then
            Dtp_Fecha_Final.Enabled = False
        ElseIf Rdb_Rango.Checked Then
            Dtp_Fecha_Final.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Changing scope re-reads the status from the invoice row or the detail line, whichever the
    ''' scope now points at.
    ''' </summary>
    Private Sub Rdb_Estado_Change(sender As Object, e As EventArgs) Handles Rdb_Est_Producto.CheckedChanged, Rdb_Est_Factura.CheckedChanged
        Estado_Actual()
    End Sub

    ''' <summary>
    ''' Maps the status of the selected invoice row, or of the selected detail line, to the status
    ''' radios. "Credito" and "Multiple" share one radio. Any other value leaves the radios as they
    ''' were. The guard checks only that Facturas has rows.
    ''' </summary>
    Private Sub Estado_Actual()

        If Me.Facturas.RowCount > 0 Then

            Dim estado As String

            If Rdb_Est_Factura.Checked Then

                estado = CStr(Facturas.Rows(Facturas.CurrentRow.Index).Cells("Estado").Value)

            ElseIf Rdb_Est_Producto.Checked Then

                estado = CStr(Detalle_Factura.Rows(Detalle_Factura.CurrentRow.Index).Cells("Estado").Value)

            End If

            If estado = "Activa" Then

                Rdb_Activa.Checked = True

            ElseIf estado = "Transferencia" Then

                Rdb_Transferencia.Checked = True

            ElseIf estado = "Credito" Or estado = "Multiple" Then

                Rdb_Credito_Multiple.Checked = True

            ElseIf estado = "Anulada" Then

                Rdb_Anulada.Checked = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Toggles a whole invoice in the day/invoice view. It reads the invoice date and refuses if
    ''' that date has an Arqueo record. It then decides the new status, adjusts supply stock for
    ''' every detail line, and writes the status to all rows with the ID.
    ''' </summary>
    Private Sub Estado_Factura()

        If Rdb_Dia.Checked = True And Rdb_Factura.Checked = True Then

            Dim ID As Int32 = CInt(Facturas.Rows(Facturas.CurrentRow.Index).Cells("ID").Value)
            Dim estado1 As String = Convert.ToString(Facturas.Rows(Facturas.CurrentRow.Index).Cells("Estado").Value)
            Dim estado2 As String

            ' Verificar que la factura existe y obtener su fecha
            Instruccion = "SELECT Fecha FROM Ingresos "
            Instruccion = Instruccion & " WHERE  ID = " & CStr((ID))

            ' The first element of the returned array is the invoice's Fecha. It is then cleared
            ' and reused as the flag that says an Arqueo exists for that date.
            Dim respuestaFecha = Fun_Cargar_Vector("Registros", 1)

            Dim fecha As Date = CType(respuestaFecha(0).ToString, Date)
            respuestaFecha(0) = ""

            Instruccion = "SELECT Fecha FROM Arqueo "
            Instruccion = Instruccion & " WHERE  Fecha = @FechaInicio "

            '// Si existe un arqueo en la fecha de la factura, se guarda en el vector
            If Fun_Consulta_Fecha("Registros", fecha).Rows.Count > 0 Then
                respuestaFecha(0) = Fun_Consulta_Fecha("Registros", fecha).Rows(0)(0).ToString
            End If

            If respuestaFecha(0) <> "" Then

                MsgBox("Esta factura no puede anularse, ya que ha sido arqueada", MsgBoxStyle.Critical, Nombre_Empresa)

                Exit Sub

            ElseIf estado1 = "Anulada" Then

                estado2 = "Activa"

            ElseIf estado1 = "Activa" Then

                ' Annulling an active invoice goes through FrmApertura_Cajon. The dialog gets its
                ' context in Respuesta(0) to Respuesta(3) and cancels by leaving "No" in
                ' Respuesta(0).
                estado2 = "Anulada"

                Variables_Generales.Respuesta(0) = "Modificacion Factura"
                Variables_Generales.Respuesta(1) = ID
                Variables_Generales.Respuesta(2) = estado1
                Variables_Generales.Respuesta(3) = fecha

                FrmApertura_Cajon.ShowDialog()

                If Variables_Generales.Respuesta(0) = "No" Then
                    Exit Sub
                End If

            ElseIf estado1 = "Transferencia" Then

                ' A transfer invoice can only be annulled, after a Yes/No prompt and the same
                ' dialog. Reactivating it later sets "Activa", never "Transferencia" again.
                If MsgBox("Al anular esta factura no podra volver a ponerse como Transferencia, ¿Desea continuar?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa) = MsgBoxResult.Yes Then

                    estado2 = "Anulada"

                    Variables_Generales.Respuesta(0) = "Modificacion Factura"
                    Variables_Generales.Respuesta(1) = ID
                    Variables_Generales.Respuesta(2) = estado1
                    Variables_Generales.Respuesta(3) = fecha

                    FrmApertura_Cajon.ShowDialog()

                    If Variables_Generales.Respuesta(0) = "No" Then
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

            Else

                ' Credito, Multiple and any other status are refused here.
                MsgBox("Este tipo de factura debe ser Activada/Anulada por la opcion 'Creditos-Pagos Multiples'", MsgBoxStyle.Critical, Nombre_Empresa)
                Exit Sub

            End If

            ' Counts the invoice lines that are a delivery product (name starting "Domicilio") or
            ' carry Nota "Llevar". Exactly one such line (validacion = 1) turns on the extra
            ' Configuracion_Inventario pass below.
            Dim tempPlato As String = "Llevar"
            Instruccion = "SELECT COUNT(Producto) FROM Ingresos"
            Instruccion = Instruccion & " WHERE  ID = " & CStr(ID) & " AND (Producto LIKE 'Domicilio%' OR Nota = '" & tempPlato & "')"
            Dim validacion As Integer = Fun_Verificar_Consulta("Registros")

            ' Stock direction depends on the old status: reactivating (was Anulada) subtracts
            ' supplies, and annulling adds them back. Example: a supply at 0.2 per unit, a line
            ' quantity of 3 and a stock of 50. Annulling writes CInt(50 + 0.6) = 51.
            Dim t_da1 As Object
            '// Recorrer las filas del datagridview para agregar los productos al inventario
            For Each t_row As DataGridViewRow In Detalle_Factura.Rows

                Dim t_producto As String = CStr(t_row.Cells("Producto").Value)

                Try

                    Dim cantidadProductos As Integer = CInt(t_row.Cells("Cantidad").Value)
                    Dim cant_up2 As Integer
                    Dim cant_up As String
                    Dim insumo As String
                    Dim t_dt As New DataTable

                    '----------------------------------
                    If validacion = 1 Then
                        ' The extra pass only covers lines whose name is longer than 8 characters
                        ' and does not contain "Domicilio".
                        If t_producto.Length > 8 Then
                            If Not t_producto.Contains("Domicilio") Then
                                Instruccion = "SELECT Item, Insumo, Cantidad FROM Configuracion_Inventario"
                                Instruccion = Instruccion & " WHERE Item = '" & Replace(t_producto, "'", "''") & "'"
                                '// Recepcion del datatable con la informacion obtenida
                                t_dt = Fun_Cargar_Datos_Multiples("Datos")

                                If t_dt.Rows.Count > 0 Then
                                    For Each t_row1 As DataRow In t_dt.Rows

                                        insumo = CStr(t_row1("Insumo"))
                                        cant_up = CStr(t_row1("Cantidad") * cantidadProductos)

                                        Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "
                                        ' Reads the supply's current stock from the first returned
                                        ' row. A supply with no row throws, which ends the
                                        ' processing of this detail line through the Catch below.
                                        cant_up2 = CInt(Fun_Cargar_Datos_Multiples("Datos").Rows(0)("Inventario"))

                                        If estado1 = "Anulada" Then

                                            cant_up2 = CInt(cant_up2 - CDbl(cant_up))

                                        Else

                                            cant_up2 = CInt(cant_up2 + CDbl(cant_up))

                                        End If

                                        '---------------------------
                                        Variables_Generales.Instruccion = "UPDATE Insumos SET "
                                        Variables_Generales.Instruccion &= "Inventario = " & CStr(cant_up2) & " "
                                        Variables_Generales.Instruccion &= "WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "

                                        Fun_Ejecutar_Consulta("Datos")

                                    Next

                                End If

                            End If
                        End If
                    End If

                    ' This second pass runs for every line regardless of validacion. It uses the
                    ' per-product amounts in Insumos_Asignados.
                    Variables_Generales.Instruccion = "SELECT Insumo, Cantidad FROM Insumos_Asignados WHERE Producto = '" & Replace(t_producto, "'", "''") & "' "

                    '// Recepcion del datatable con la informacion obtenida
                    t_da1 = Fun_Cargar_Datos_Multiples("Datos")

                    For Each t_row1 As DataRow In t_da1.Rows

                        insumo = CStr(t_row1("Insumo"))
                        cant_up = CStr(t_row1("Cantidad") * cantidadProductos)

                        Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "
                        cant_up2 = CInt(Fun_Cargar_Datos_Multiples("Datos").Rows(0)("Inventario"))

                        If estado1 = "Anulada" Then

                            cant_up2 = CInt(cant_up2 - CDbl(cant_up))

                        Else

                            cant_up2 = CInt(cant_up2 + CDbl(cant_up))

                        End If

                        '---------------------------
                        Instruccion = "UPDATE Insumos SET "
                        Instruccion = Instruccion & "Inventario = " & CStr(cant_up2) & " "
                        Instruccion = Instruccion & "WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "

                        Fun_Ejecutar_Consulta("Datos")

                    Next

                Catch ex As Exception

                    ' Errors are per line: they are shown unless Modo_Instalador is "GM", and the
                    ' loop moves on to the next line. The status update after the loop still runs.
                    If Modo_Instalador <> "GM" Then
                        MsgBox(ex.ToString, MsgBoxStyle.Critical, Nombre_Empresa)
                    End If

                End Try
            Next

            ' The new status is written to every row with this ID, including lines that were
            ' individually toggled earlier.
            Instruccion = "UPDATE Ingresos SET "
            Instruccion = Instruccion & "Estado ='" & estado2 & "' "
            Instruccion = Instruccion & "WHERE ID = " & CStr(ID) & " "

            Fun_Ejecutar_Consulta("Registros")

        End If
    End Sub

    ''' <summary>
    ''' Same idea as Estado_Factura but for the selected detail line only. There is no Arqueo check
    ''' and no FrmApertura_Cajon dialog. Stock is adjusted only for that product's assigned
    ''' supplies. The update matches ID, Producto and Precio, so duplicate lines with the same
    ''' product and price change together.
    ''' </summary>
    Private Sub Estado_Detalle()

        If Rdb_Dia.Checked = True And Rdb_Factura.Checked = True Then

            Dim ID As Integer = CInt(Facturas.Rows(Facturas.CurrentRow.Index).Cells("ID").Value)
            Dim Producto As String = CStr(Detalle_Factura.Rows(Detalle_Factura.CurrentRow.Index).Cells("Producto").Value)
            Dim Precio As Int32 = CInt(Detalle_Factura.Rows(Detalle_Factura.CurrentRow.Index).Cells("Precio").Value)
            Dim estado1 As String = Convert.ToString(Detalle_Factura.Rows(Detalle_Factura.CurrentRow.Index).Cells("Estado").Value)
            Dim estado2 As String

            If estado1 = "Anulada" Then

                estado2 = "Activa"

            ElseIf estado1 = "Activa" Then

                estado2 = "Anulada"

            ElseIf estado1 = "Transferencia" Then

                If MsgBox("Al anular esta producto de la factura no podra volver a ponerse como Transferencia, ¿Desea continuar?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa) = MsgBoxResult.Yes Then

                    estado2 = "Anulada"

                Else
                    Exit Sub
                End If

            Else
                MsgBox("Este tipo de factura debe ser Activada/Anulada en su totalidad por la opcion 'Creditos'", MsgBoxStyle.Critical, Nombre_Empresa)
                Exit Sub
            End If

            ' The line quantity multiplies each supply's per-unit amount from Insumos_Asignados.
            Dim cantidadProductos As Integer = CInt(Detalle_Factura.Rows(Detalle_Factura.CurrentRow.Index).Cells("Cantidad").Value)

            Try

                Comando.CommandType = CommandType.Text
                Comando.Connection = Conexion_Datos

                Instruccion = "SELECT Insumo, Cantidad FROM Insumos_Asignados WHERE Producto = '" & Replace(Producto, "'", "''") & "' "
                Dim t_da As Object = Fun_Cargar_Datos_Multiples("Datos")

                For Each t_row As DataRow In t_da.Rows

                    Dim insumo As String = CStr(t_row("Insumo"))
                    Dim cant_up As String = CStr(t_row("Cantidad") * cantidadProductos)
                    Dim cant_up2 As Integer

                    Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "
                    cant_up2 = CInt(Fun_Cargar_Datos_Multiples("Datos").Rows(0)("Inventario"))

                    If estado1 = "Anulada" Then

                        cant_up2 = CInt(cant_up2 - CDbl(cant_up))

                    Else

                        cant_up2 = CInt(cant_up2 + CDbl(cant_up))

                    End If

                    '---------------------------
                    Instruccion = "UPDATE Insumos SET "
                    Instruccion = Instruccion & "Inventario = " & CStr(cant_up2) & " "
                    Instruccion = Instruccion & "WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "

                    Fun_Ejecutar_Consulta("Datos")

                    Dim tempPlato As String = "Llevar"
                    Instruccion = "SELECT COUNT(Producto) FROM Ingresos"
                    Instruccion = Instruccion & " WHERE  ID = " & CStr(ID) & " AND (Producto LIKE 'Domicilio%' OR Nota = '" & tempPlato & "')"
                    Dim validacion As Integer = Fun_Verificar_Consulta("Registros")

                Next

            Catch ex As Exception
                If Modo_Instalador <> "GM" Then
                    MsgBox(ex.ToString, MsgBoxStyle.Critical, Nombre_Empresa)
                End If
            End Try

            ' Runs even if the stock loop threw, so the status can change without the stock being
            ' adjusted.
            Instruccion = "UPDATE Ingresos SET "
            Instruccion = Instruccion & "Estado ='" & estado2 & "' "
            Instruccion = Instruccion & "WHERE ID = " & CStr(ID) & " AND Producto = '" & Replace(Producto, "'", "''") & "' AND Precio = " & CStr(Precio) & " "

            Fun_Ejecutar_Consulta("Registros")

        End If
    End Sub

    ''' <summary>
    ''' Printing needs the day/invoice view and a loaded ID. HojaImpresion then raises BeginPrint
    ''' followed by PrintPage.
    ''' </summary>
    Private Sub Imprimir_Click(sender As Object, e As EventArgs) Handles Imprimir.Click
        If Rdb_Dia.Checked = True And Rdb_Factura.Checked = True Then
            If Txt_ID.Text <> "" Then
                FuncionesImpresion.ImprimirDocumentoSeguro(HojaImpresion, Impresora_Factura, "la factura")

            End If
        End If
    End Sub

    ' El papel Carta va antes de la primera página: Mono hace la hoja con el papel del documento al empezar.
    Private Sub HojaImpresion_BeginPrint(sender As Object, e As PrintEventArgs) Handles HojaImpresion.BeginPrint
        ' PaperSize dimensions are in hundredths of an inch, so 850 by 1100 is the 8.5 by 11 inch
        ' sheet.
        If Formato_Impresion = "Carta" Then HojaImpresion.DefaultPageSettings.PaperSize = New PaperSize("Letter", 850, 1100) ' 8.5 x 11 pulgadas
    End Sub

    ''' <summary>
    ''' Scaling is applied first. Carta format delegates to the renderer and returns. Otherwise the
    ''' page is drawn as an 80mm receipt from the top down, with posicion_texto holding the running
    ''' Y position.
    ''' </summary>
    Private Sub HojaImpresion_PrintPage(sender As Object, e As PrintPageEventArgs) Handles HojaImpresion.PrintPage
        AjustarEscalaHoja(sender, e)

        Try
            ' Si está en formato Carta, usar el renderer v15
            If Formato_Impresion = "Carta" Then
                ImprimirCopiaFacturaCarta(e)
                Return
            End If

            ' Código original para formato POS 80mm
            Dim nombre_Producto As String
            Dim cantidades As Integer
            Dim fila As Integer
            Dim cantidadfilas As Integer
            Dim precios As String
            Dim Totales As String
            Dim efectivos = ""
            Dim cambios = ""
            Dim fuente1 As Font
            Dim posicion_texto = 0
            Dim linea_vector As Object()
            Dim estado As String
            Dim ancho_util As Integer

            Dim t_Fecha As String
            Dim t_hora As String

            ' The printed date comes from the start picker, not from the invoice row. The hour and
            ' status come from the selected row.
            t_Fecha = CStr(Dtp_Fecha_Inicial.Value)
            t_hora = CStr(Facturas.Rows(Facturas.CurrentRow.Index).Cells("Hora").Value)
            estado = CStr(Facturas.Rows(Facturas.CurrentRow.Index).Cells("Estado").Value)

            cantidadfilas = Detalle_Factura.RowCount

            Dim fuente As Font = New Font("Arial", 10, FontStyle.Bold)

            posicion_texto = 0

            ReDim linea_vector(6)

            ancho_util = 0

            Dim formatoCentro = New System.Drawing.StringFormat()
            formatoCentro.Alignment = StringAlignment.Center
            formatoCentro.LineAlignment = StringAlignment.Center
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            formatoCentro.FormatFlags = StringFormatFlags.NoClip

            posicion_texto = posicion_texto + 80

            ' A Limite_Impresion of 21 selects the narrow layout: logo at x 5, thanks line at x
            ' 15, usable width 180. Any other value gives x 45, x 60 and width 245. Only slots 0
            ' and 6 of linea_vector are read. Text starts at y 170, below the logo drawn from y 5
            ' with height 150.
            If Limite_Impresion = 21 Then

                posicion_texto = 170

                linea_vector(0) = 5
                linea_vector(1) = 18
                linea_vector(2) = 39
                linea_vector(3) = 36
                linea_vector(4) = 25
                linea_vector(5) = 32
                linea_vector(6) = 15

                ancho_util = 180

            Else

                posicion_texto = 170

                linea_vector(0) = 45
                linea_vector(1) = 70
                linea_vector(2) = 80
                linea_vector(3) = 81
                linea_vector(4) = 70
                linea_vector(5) = 71
                linea_vector(6) = 60

                ancho_util = 245

            End If

            ' The invoice total from the grid row, formatted for the "Total=" line. For example,
            ' 23500 gives "$23,500".
            Totales = Format(CDec(Facturas.Rows(Facturas.CurrentRow.Index).Cells("Total").Value), "$#,##0")

            '// Se imprime el logo, con una posicion y tamaño determinado por parametros
            '// Los limites corresponden a: posicion Derecha, posicion inferior, tamaño horizontal, tamaño vertical
            e.Graphics.DrawImage(PictureBox1.Image, CInt(linea_vector(0)), 5, 180, 150)

            ' nombre empresa (con control de longitud)
            fuente1 = New Font("Arial", 10, FontStyle.Bold)
            Dim fuenteDato As New Font("Arial", 10, FontStyle.Regular)

            fuente = fuente1
            ' Centered inside a 0 to ancho_util rectangle through formatoCentro.
            e.Graphics.DrawString(Nombre_Empresa.Trim(), fuente1, Brushes.Black, New RectangleF(0, posicion_texto, ancho_util, fuente1.Height), formatoCentro)


            ' NIT / documentacion
            If Not String.IsNullOrWhiteSpace(Nit_Empresa) Then
                ' Each header line that has a value moves down 18. Empty values are skipped
                ' without leaving a gap.
                posicion_texto += 18
                DibujarPrefijoValorCentrado(e.Graphics, "NIT:", Nit_Empresa.Trim(), fuente1, fuenteDato, ancho_util, posicion_texto)
            End If

            ' Teléfono
            If Not String.IsNullOrWhiteSpace(Telefono) Then
                posicion_texto += 18
                DibujarPrefijoValorCentrado(e.Graphics, "Tel:", Telefono.Trim(), fuente1, fuenteDato, ancho_util, posicion_texto)
            End If

            ' ciudad
            If Not String.IsNullOrWhiteSpace(Ciudad_Empresa) Then
                posicion_texto += 18
                e.Graphics.DrawString(Ciudad_Empresa.Trim(), fuenteDato, Brushes.Black, New RectangleF(0, posicion_texto, ancho_util, fuenteDato.Height), formatoCentro)
            End If

            ' direccion  
            If Not String.IsNullOrWhiteSpace(Direccion_Empresa) Then
                posicion_texto += 18
                e.Graphics.DrawString(Direccion_Empresa.Trim(), fuenteDato, Brushes.Black, New RectangleF(0, posicion_texto, ancho_util, fuenteDato.Height), formatoCentro)
            End If

            '// Con dos saltos de linea y la posicion anterior, se construye una nueva posicion (yes)
            posicion_texto += 30

            ' CInt throws on a non-numeric Txt_ID. The Catch at the end reports it.
            ID_Factura = CInt(Txt_ID.Text)

            fuente = New Font("Arial", 6, FontStyle.Bold)

            '// Se escriben los datos de la filia en el printdocument.e.graphics
            '// parametros: Valor, tipografia, color, posicionx, posiciony
            e.Graphics.DrawString("No Responsable de IVA", fuente, Brushes.Black, New RectangleF(0, posicion_texto, ancho_util, fuente.Height), formatoCentro)

            posicion_texto = posicion_texto + 15

            fuente = New Font("Arial", 8, FontStyle.Regular)

            '// Se escriben los datos de la filia en el printdocument.e.graphics
            '// parametros: Valor, tipografia, color, posicionx, posiciony
            e.Graphics.DrawString("Factura #:" & ID_Factura, fuente, Brushes.Black, 5, posicion_texto)

            posicion_texto = posicion_texto + 15

            '// Se escriben los datos de la filia en el printdocument.e.graphics
            '// parametros: Valor, tipografia, color, posicionx, posiciony
            e.Graphics.DrawString("Fecha:" & t_Fecha, fuente, Brushes.Black, 5, posicion_texto)

            '// Se construye una posicion nueva, a partir de la anterior (yes) y con un salto de linea
            '// Como parametro, se manda la posicion inicial, como constante
            posicion_texto = posicion_texto + 20

            Dim fuenteProducto As New Font("Arial", 10, FontStyle.Bold)
            Dim fuenteDetalle As New Font("Arial", 10, FontStyle.Regular)

            ' Ciclo para crear las filas de productos
            For fila = 0 To cantidadfilas - 1

                '// Se construye la cadena con los datos del datagridview (fila y columna)
                '// por indices numericos iniciando desde 0

                nombre_Producto = CStr(Detalle_Factura.Rows(fila).Cells("Producto").Value)
                cantidades = CInt(Detalle_Factura.Rows(fila).Cells("Cantidad").Value)
                precios = CStr(Detalle_Factura.Rows(fila).Cells("Precio").Value)
                ' La linea lleva su propio total; Totales queda con el de la factura para "Total=".
                Dim Total_Linea As String = Format(CDec(Detalle_Factura.Rows(fila).Cells("Total").Value), "$#,##0")

                precios = Format(CDec(precios), "$#,##0")


                ' todo el texto del lado izquierdo
                fuente = fuenteProducto

                '// Se escriben los datos de la filia en el printdocument.e.graphics
                '// parametros: Valor, tipografia, color, posicionx, posiciony
                e.Graphics.DrawString("-" & nombre_Producto, fuente, Brushes.Black, 1, posicion_texto)

                ' todo el texto encima del lado derecho
                fuente = fuenteDetalle

                '// Se escriben los datos de la filia en el printdocument.e.graphics
                '// parametros: Valor, tipografia, color, posicionx, posiciony
                e.Graphics.DrawString(cantidades & "x" & precios & "=" & Total_Linea, fuente, Brushes.Black, 10, posicion_texto + 15)

                '// Se construye una posicion a partir de una anterior sumandole un valor cantidad
                posicion_texto = posicion_texto + 30
            Next

            fuenteProducto.Dispose()
            fuenteDetalle.Dispose()

            posicion_texto = posicion_texto + 10

            ' No tendered amount is read in this method, so "Efectivo" repeats the invoice total
            ' and "Cambio" prints "$0".
            If efectivos = "" Then
                efectivos = Totales
            End If

            If cambios = "" Then
                cambios = "$0"
            End If

            fuente = New Font("Arial", 10, FontStyle.Regular)

            e.Graphics.DrawString("Total= " & Totales, fuente, Brushes.Black, 40, posicion_texto)
            posicion_texto = posicion_texto + 15

            ' Transfer invoices print the total as the transfer amount and have no change line.
            If estado = "Transferencia" Then

                '// Se escriben los datos de la fila en el printdocument.e.graphics
                '// Parámetros: Valor, tipografía, color, posicionx, posiciony
                e.Graphics.DrawString("Transferencia= " & efectivos, fuente, Brushes.Black, 40, posicion_texto)
                posicion_texto = posicion_texto + 15
            Else

                '// Se escriben los datos de la fila en el printdocument.e.graphics
                '// Parámetros: Valor, tipografía, color, posicionx, posiciony
                e.Graphics.DrawString("Efectivo= " & efectivos, fuente, Brushes.Black, 40, posicion_texto)
                posicion_texto = posicion_texto + 15

                '// Se escriben los datos de la fila en el printdocument.e.graphics
                '// Parámetros: Valor, tipografía, color, posicionx, posiciony
                e.Graphics.DrawString("Cambio= " & cambios, fuente, Brushes.Black, 40, posicion_texto)
                posicion_texto = posicion_texto + 20
            End If

            fuente = New Font("Arial", 10, FontStyle.Regular)

            '// Se escriben los datos de la filia en el printdocument.e.graphics
            '// parametros: Valor, tipografia, color, posicionx, posiciony
            e.Graphics.DrawString("¡Gracias por su Compra!", fuente, Brushes.Black, CSng(linea_vector(6)), posicion_texto)

            '// Se construye una posicion a partir de una anterior, cuyo valor se ha ido incrementando
            posicion_texto = posicion_texto + 20

            fuente = New Font("Arial", 5, FontStyle.Regular)

            '// Se escriben los datos de la filia en el printdocument.e.graphics
            '// parametros: Valor, tipografia, color, posicionx, posiciony
            '// No llamar el mensaje: "Factura Impresa por software Callavia Digital" desde una funcion
            '// Ya que se pone como pie de pagina del sistema
            e.Graphics.DrawString("Factura impresa por software Callavia Digital", fuente, Brushes.Black, 8, posicion_texto)

            '// una fila tan invisible que solo sirve para que se pueda cortar
            posicion_texto = posicion_texto + Fun_Extender_Factura()
            fuente = New Font("Arial", 8, FontStyle.Regular)
            e.Graphics.DrawString("_", fuente, Brushes.Black, 8, posicion_texto)

        Catch ex As Exception
            ' Any drawing error is reported, and the page ends with whatever was already drawn.
            MessageBox.Show("ERROR: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' The form is disposed right after closing.
        Me.Close()
        Me.Dispose()
    End Sub
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Dtp_Fecha_Final.KeyPress, Dtp_Fecha_Inicial.KeyPress
        ' Enter (character 13) in a date picker is swallowed and replaced with Tab, so Enter moves
        ' focus to the next control.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub Cmb_Producto_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Est_Bus.KeyDown, Cmb_Producto.KeyDown, Cmb_Usuario.KeyDown
        ' Same Enter-to-Tab move for the filter combos, though here the key press is not marked
        ' handled.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Both the state and the user combo raise this on Leave, but only the state combo is
    ''' validated. Text typed that is not in its list is cleared and focus is returned to it. Empty
    ''' text is allowed.
    ''' </summary>
    Private Sub Cmb_Est_Leave(sender As Object, e As EventArgs) Handles Cmb_Est_Bus.Leave, Cmb_Usuario.Leave

        If Cmb_Est_Bus.SelectedIndex = -1 And Cmb_Est_Bus.Text <> "" Then
            MsgBox("Selecione una opcion valida", MsgBoxStyle.Information, Nombre_Empresa)
            Cmb_Est_Bus.ResetText()
            Cmb_Est_Bus.Focus()
        End If

    End Sub

    Private Sub Rdb_Ranking_CheckedChanged(sender As Object, e As EventArgs) Handles Rdb_Ranking.CheckedChanged
        ' Ranking clears and disables the product and user filters, so LlenarGrid adds no Producto
        ' or Usuario condition.
        If Rdb_Ranking.Checked Then
            Cmb_Producto.ResetText()
            Cmb_Producto.Enabled = False
            Cmb_Usuario.ResetText()
            Cmb_Usuario.Enabled = False
        Else
            Cmb_Producto.Enabled = True
            Cmb_Usuario.Enabled = True
        End If
    End Sub

    Private Sub Dtp_Fecha_Inicial_Leave(sender As Object, e As EventArgs) Handles Dtp_Fecha_Inicial.Leave
        ' Keeps the end picker's MinDate in step with the start date after it is edited.
        Dtp_Fecha_Final.MinDate = Dtp_Fecha_Inicial.Value
    End Sub

#Region "Impresión Carta"

    ''' <summary>
    ''' Imprime una copia de la factura seleccionada en formato Carta (8.5 x 11 pulgadas)
    ''' Usa CartaFacturaRenderer v15 con encabezado profesional
    ''' </summary>
    Private Sub ImprimirCopiaFacturaCarta(e As PrintPageEventArgs)
        ' The renderer is built on the first page of a print job and reused on the following
        ' PrintPage calls, so later pages continue from the same data. It is discarded after the
        ' last page or on error, so the next job reads the current selection again.
        Try
            ' Si el renderer no existe, crearlo con los datos de la factura
            If _cartaRenderer Is Nothing Then
                Dim datos As New FacturaDatos()

                ' Número de factura y fecha desde el grid
                datos.NumeroFactura = Txt_ID.Text
                datos.Fecha = Dtp_Fecha_Inicial.Value.ToShortDateString()

                ' Tomar hora y estado desde la fila seleccionada
                Dim fila = Facturas.Rows(Facturas.CurrentRow.Index)
                ' Fallbacks for empty cells: a missing hour uses the current time, and a missing
                ' status becomes "Efectivo".
                datos.Hora = If(fila.Cells("Hora").Value?.ToString(), DateTime.Now.ToShortTimeString())
                Dim estadoFactura = If(fila.Cells("Estado").Value?.ToString(), "Efectivo")
                datos.Estado = estadoFactura
                ' MetodoPago para el footer del carta: "Activa" equivale a pago en efectivo
                datos.MetodoPago = If(estadoFactura = "Activa" OrElse String.IsNullOrWhiteSpace(estadoFactura), "Efectivo", estadoFactura)

                ' Datos de empresa desde Variables_Generales
                datos.NombreEmpresa = If(Nombre_Empresa, "").Trim()
                datos.Nit = If(Nit_Empresa, "").Trim()
                datos.Telefono = If(Telefono, "").Trim()
                datos.Ciudad = If(Ciudad_Empresa, "").Trim()
                datos.Direccion = If(Direccion_Empresa, "").Trim()

                ' Logo
                datos.LogoImage = If(PictureBox1 IsNot Nothing AndAlso PictureBox1.Image IsNot Nothing, PictureBox1.Image, Nothing)

                ' Datos de cliente desde los campos de texto del form
                datos.ClienteNombre = If(Txt_Cliente IsNot Nothing, Txt_Cliente.Text.Trim(), "")
                datos.ClienteTelefono = If(Txt_Telefono IsNot Nothing, Txt_Telefono.Text.Trim(), "")

                ' Colores del sistema
                datos.ColorPrimario = Color_Form
                datos.ColorSecundario = Color_Form_Oscuro
                datos.ColorTextoHeader = Color_Label

                ' Items desde el detalle
                Dim subtotalCalculado As Decimal = 0
                For Each fila_det As DataGridViewRow In Detalle_Factura.Rows
                    ' Skips the grid's new-row placeholder and rows without a product value.
                    If fila_det.IsNewRow Then Continue For
                    If fila_det.Cells("Producto") Is Nothing OrElse fila_det.Cells("Producto").Value Is Nothing Then Continue For

                    Dim item = New ItemFactura()
                    item.Producto = fila_det.Cells("Producto").Value.ToString()
                    item.Cantidad = ParsearDecimal(fila_det.Cells("Cantidad")?.Value)
                    item.PrecioUnitario = ParsearDecimal(fila_det.Cells("Precio")?.Value)
                    item.Total = ParsearDecimal(fila_det.Cells("Total")?.Value)

                    ' Detectar descuentos (productos cuyo nombre contiene "descuento")
                    item.EsDescuento = item.Producto.ToLower().Contains("descuento")

                    datos.Items.Add(item)
                    subtotalCalculado += item.Total
                Next

                ' Subtotal is the sum of the line totals. Total comes separately from the invoice
                ' row.
                datos.Subtotal = subtotalCalculado
                datos.Total = ParsearDecimal(fila.Cells("Total").Value)

                _cartaRenderer = New CartaFacturaRenderer(datos)
            End If

            ' Imprimir la página
            _cartaRenderer.PrintPage(Nothing, e)

            ' Si no hay más páginas, limpiar el renderer
            If Not e.HasMorePages Then
                _cartaRenderer = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Error al imprimir copia en formato Carta: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
            _cartaRenderer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Convierte un valor a Decimal. Soporta formato de moneda "$ 12,000" o numérico.
    ''' </summary>
    Private Function ParsearDecimal(valor As Object) As Decimal
        ' Nothing and DBNull give 0. "$", commas and periods are all removed, so "$ 12,000"
        ' becomes "12000", which is 12000. A period is dropped too, so "12.5" reads as 125. Text
        ' that still fails to parse gives 0.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return 0
        Dim texto = valor.ToString().Replace("$", "").Replace(",", "").Replace(".", "").Trim()
        Dim resultado As Decimal = 0
        Decimal.TryParse(texto, resultado)
        Return resultado
    End Function
    ''' <summary>
    ''' Draws "prefix " in bold and the value in regular type, centred together on one line. Both
    ''' are measured with GenericTypographic. Example: width 245, prefix 30 and value 80 give a
    ''' start of (245 − 110) / 2 = 67.5, with the value drawn at 97.5. A pair wider than the line
    ''' starts at 0.
    ''' </summary>
    Private Sub DibujarPrefijoValorCentrado(g As Graphics, prefijo As String, valor As String,
                                         fontBold As Font, fontRegular As Font,
                                         longitud As Integer, posicionY As Integer)
        Dim textoCompleto As String = prefijo & " "
        Dim fmt As StringFormat = StringFormat.GenericTypographic

        Dim sizePrefijo As SizeF = g.MeasureString(textoCompleto, fontBold, Integer.MaxValue, fmt)
        Dim sizeValor As SizeF = g.MeasureString(valor, fontRegular, Integer.MaxValue, fmt)

        Dim anchoTotal As Single = sizePrefijo.Width + sizeValor.Width
        Dim inicioX As Single = (longitud - anchoTotal) / 2
        If inicioX < 0 Then inicioX = 0

        g.DrawString(textoCompleto, fontBold, Brushes.Black, inicioX, posicionY, fmt)
        g.DrawString(valor, fontRegular, Brushes.Black, inicioX + sizePrefijo.Width, posicionY, fmt)
    End Sub
#End Region

#Region "Cambio de Medio de Pago"

    ''' <summary>
    ''' Punto de inicialización del cambio de medio de pago.
    ''' </summary>
    Private Sub InicializarCambioMetodo()
        ' The service gets the callavia.db connection string. The button copies Imprimir's font,
        ' width and left edge, sits 2 units below it with a height of 45, and is added to
        ' Imprimir's own parent so it shares that container.
        _metodoSvc = New VentaMetodoService(CallaviaDbConnString)
        _btnCambiarMetodo = New Button() With {
            .Name = "BtnCambiarMetodo",
            .Text = "Cambiar Metodo",
            .Font = Imprimir.Font,
            .FlatStyle = FlatStyle.Flat,
            .Location = New Point(Imprimir.Left, Imprimir.Bottom + 2),
            .Size = New Size(Imprimir.Width, 45),
            .BackColor = Color_Form,
            .ForeColor = Color_Label
        }
        AddHandler _btnCambiarMetodo.Click, AddressOf BtnCambiarMetodo_Click
        Imprimir.Parent.Controls.Add(_btnCambiarMetodo)
    End Sub

    ''' <summary>
    ''' Cambia el medio de pago de la factura seleccionada (venta de mostrador, sin delivery).
    ''' Abre <see cref="FrmCambioMetodo"/> para capturar el método y motivo.
    ''' Persiste vía <see cref="IVentaMetodoService"/>.
    ''' </summary>
    Private Sub BtnCambiarMetodo_Click(sender As Object, e As EventArgs)
        ' The permission check comes first. A False result ends the click without any prompt from
        ' this method.
        If Not PermisosV15Helper.RequierePermisoV15("Factura.CambiarMetodo", True) Then
            Return
        End If

        Dim idVenta As Integer
        ' The sale ID is taken from Txt_ID when it is a positive integer. Otherwise it comes from
        ' the current grid row's ID column. If neither yields an integer, the user is asked to
        ' pick an invoice.
        If Not Integer.TryParse(Txt_ID.Text, idVenta) OrElse idVenta <= 0 Then
            ' Intenta leer desde la grilla el ID de la fila seleccionada
            If Facturas.CurrentRow Is Nothing OrElse Not Facturas.Columns.Contains("ID") Then
                MsgBox("Selecciona una factura primero.", MsgBoxStyle.Information, Nombre_Empresa)
                Return
            End If
            Dim idText = Facturas.CurrentRow.Cells("ID").Value
            If idText Is Nothing OrElse Not Integer.TryParse(idText.ToString(), idVenta) Then
                MsgBox("Selecciona una factura primero.", MsgBoxStyle.Information, Nombre_Empresa)
                Return
            End If
        End If

        ' Método actual: intenta leer de la columna "medio_pago"; fallback a string vacío
        Dim medioActual = ResolverMedioActualDesdeGrid()

        ' Using disposes the dialog. Anything other than OK returns without changes.
        Using frm As New FrmCambioMetodo(idVenta, medioActual)
            If frm.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                Dim req As New CambioMetodoRequestDto With {
                    .VentaId = idVenta,
                    .MetodoNuevo = frm.MetodoSeleccionado,
                    .Motivo = frm.Motivo
                }
                ' Besides the request, the service receives the user ID (0 when it cannot be read)
                ' and the local IPv4 address (Nothing when none is found).
                _metodoSvc.CambiarMetodo(req, ObtenerUsuarioIdActual(), GetIpLocal())
                MsgBox($"Medio de pago cambiado a '{req.MetodoNuevo}' y registrado en auditoria.", MsgBoxStyle.Information, Nombre_Empresa)
                ' Refrescar grid con la venta modificada (nuevo medio visible)
                Try
                    ' The refresh has its own Try, so a refresh error cannot replace the success
                    ' message already shown.
                    LlenarGrid()
                Catch
                End Try
            Catch ex As ArgumentException
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, Nombre_Empresa)
            Catch ex As InvalidOperationException
                MsgBox(ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
            Catch ex As Exception
                MsgBox("Error al cambiar el medio de pago: " & ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Obtiene el método de pago actual de la factura seleccionada, leyendo la grilla
    ''' con fallback a string vacío si la columna no existe.
    ''' </summary>
    Private Function ResolverMedioActualDesdeGrid() As String
        ' Candidate column names are tried in order, and the first one present with a non-null
        ' value wins. Empty text is returned when none applies or when reading fails.
        Try
            If Facturas Is Nothing OrElse Facturas.CurrentRow Is Nothing Then Return String.Empty

            ' Intentar leer una columna de medio de pago si existe en el grid
            Dim colCandidates = New String() {"medio_pago", "Medio_Pago", "MedioPago", "Pago", "medio"}
            For Each colName In colCandidates
                If Facturas.Columns.Contains(colName) Then
                    Dim val = Facturas.CurrentRow.Cells(colName).Value
                    If val IsNot Nothing AndAlso Not IsDBNull(val) Then
                        Return Convert.ToString(val)
                    End If
                End If
            Next

            Return String.Empty
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el ID del usuario actual desde los Usuario_Permisos cargados al iniciar sesión.
    ''' </summary>
    Private Function ObtenerUsuarioIdActual() As Integer
        Try
            ' Reads the ID from the first row of Usuario_Permisos. It returns 0 when the table is
            ' missing or empty, when the value is not an integer, or on any error.
            If Usuario_Permisos IsNot Nothing AndAlso Usuario_Permisos.Rows.Count > 0 Then
                Dim idText = Usuario_Permisos.Rows(0).Item("ID")
                Dim idVal As Integer
                If idText IsNot Nothing AndAlso Integer.TryParse(idText.ToString(), idVal) Then
                    Return idVal
                End If
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Obtiene la IP local del equipo actual.
    ''' </summary>
    Private Shared Function GetIpLocal() As String
        ' Returns the first IPv4 address of the host's DNS entry. It returns Nothing when there is
        ' none or the lookup fails.
        Try
            Dim host = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())
            For Each ip As System.Net.IPAddress In host.AddressList
                If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    Return ip.ToString()
                End If
            Next
        Catch
        End Try
        Return Nothing
    End Function

#End Region

End Class
