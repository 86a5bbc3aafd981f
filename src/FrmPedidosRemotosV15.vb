' Shows orders that arrive from a remote panel in a paged grid backed by a local SQLite file, lets
' the user change only the status and notes of the selected order, and imports new orders from an
' HTTP sync endpoint. The constructor builds the connection string and creates the tables before
' any query runs, and every later query opens its own short-lived connection from that string.
' LoadPage counts the matching orders, clamps the page, fills the grid with a computed type, total
' and item count, and then refreshes the per-type summary label; selecting a row fills the detail
' fields and lists its line items. The sync button and the order-received event both end by
' reloading the current page. DescargarPedidosAsync, which the polling service also calls, inserts
' each unseen order and its lines in one transaction keyed by the remote id.
Option Compare Text
Imports System.Data.SQLite
Imports System.Text.Json
Imports System.Text
Imports System.IO

Public Class FrmPedidosRemotosV15
    Inherits FrmBaseListadoVisual

    ' === Campos del detalle ===
    Private Txt_SyncId As TextBox
    Private Txt_Fecha As TextBox
    Private Txt_Hora As TextBox
    Private Txt_Operador As TextBox
    ''' <summary>
    ''' Cmb_Estado and Txt_Notas are the only detail controls the user can edit; the others only
    ''' show values read from the selected grid row.
    ''' </summary>
    Private Cmb_Estado As ComboBox
    Private Txt_Notas As TextBox
    Private Txt_Total As TextBox
    Private Txt_Items As TextBox

    ' SQLite DB en la carpeta de la app
    Private ReadOnly _connStr As String

    ' Config API
    Private _apiBaseUrl As String = ""
    ''' <summary>
    ''' Sent as a Bearer token on the sync request; when it is empty, no Authorization header is
    ''' added.
    ''' </summary>
    Private _apiKey As String = ""
    ''' <summary>
    ''' Passed as the businessId query parameter; an empty value or "default" makes the sync stop
    ''' with an error before any request is made.
    ''' </summary>
    Private _businessId As String = ""

    ' Expresiones SQL centralizadas para tipo_texto
    Private Const TIPO_DISPLAY_SQL As String = "CASE WHEN COALESCE(p.tipo,'') = 'llevar' THEN 'Para llevar' WHEN COALESCE(p.tipo,'') = 'domicilio' THEN 'Domicilio' WHEN COALESCE(p.mesa_numero,0) > 0 THEN 'Mesa ' || p.mesa_numero ELSE '—' END"
    ''' <summary>
    ''' Uses the same order of checks as TIPO_DISPLAY_SQL, but it puts every table order into one
    ''' 'Mesa' group and labels the rest 'Sin tipo', so the summary has one entry per kind instead
    ''' of one per table.
    ''' </summary>
    Private Const TIPO_GRUPO_SQL As String = "CASE WHEN COALESCE(p.tipo,'') = 'llevar' THEN 'Para llevar' WHEN COALESCE(p.tipo,'') = 'domicilio' THEN 'Domicilio' WHEN COALESCE(p.mesa_numero,0) > 0 THEN 'Mesa' ELSE 'Sin tipo' END"

    Public Sub New()
        ' The database folder comes from Variables_Generales.Ruta with trailing slashes removed,
        ' and falls back to the application's base directory when Ruta is empty.
        Dim rutaDb As String = Variables_Generales.Ruta
        Dim carpeta As String
        If Not String.IsNullOrEmpty(rutaDb) Then
            carpeta = rutaDb.TrimEnd("\"c, "/"c)
        Else
            carpeta = AppDomain.CurrentDomain.BaseDirectory
        End If
        Dim archivoDb As String = Path.Combine(carpeta, "callavia.db")
        _connStr = $"Data Source={archivoDb};Version=3;"

        ' Asegurar que la BD y las tablas existan
        Try
            ' SQLite creates a missing database file when the connection opens, but it does not
            ' create missing directories, so the folder must exist first.
            If Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)
            Using conn As New Data.SQLite.SQLiteConnection(_connStr)
                conn.Open()
                ' The shared schema is applied first. Both tables below use IF NOT EXISTS, so
                ' opening the form again keeps the data already stored.
                CallaviaSQLiteSchema.ApplySchema(conn)
                Using cmd As New Data.SQLite.SQLiteCommand(conn)
                    ' sync_id holds the remote order id and is UNIQUE, so the same remote order
                    ' cannot be stored twice; the importer also checks for it before inserting.
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS pedidos (
                        id INTEGER PRIMARY KEY AUTOINCREMENT,
                        mesa_numero INTEGER,
                        tipo TEXT,
                        fecha TEXT NOT NULL,
                        hora TEXT,
                        usuario_panel TEXT,
                        estado TEXT DEFAULT 'nuevo',
                        notas TEXT,
                        sync_id TEXT UNIQUE,
                        created_at TEXT DEFAULT (datetime('now','localtime')),
                        updated_at TEXT DEFAULT (datetime('now','localtime'))
                    )"
                    cmd.ExecuteNonQuery()

                    ' Line items point to their order through pedido_id. Order totals are never
                    ' stored; they are always computed from cantidad * precio of these rows.
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS pedido_detalle (
                        id INTEGER PRIMARY KEY AUTOINCREMENT,
                        pedido_id INTEGER NOT NULL REFERENCES pedidos(id) ON DELETE CASCADE,
                        producto_id INTEGER,
                        nombre_producto TEXT,
                        cantidad REAL DEFAULT 1,
                        precio REAL DEFAULT 0,
                        notas TEXT
                    )"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' Las consultas posteriores fallarán y registrarán el error
        End Try

        ' Cargar config de API
        Try
            ' If the configuration service throws, the fields keep their empty initial values, and
            ' SincronizarPedidosDesdeAPI tries to fill them again before it syncs.
            _apiBaseUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "https://api.pedidos-panel.example")
            _apiKey = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            ' When the configuration has no Business_Id, the global
            ' Variables_Generales.Business_Id is used as the default, or an empty string if that
            ' is empty too.
            _businessId = ConfigurationService.Instance.GetConfigValue("Business_Id",
                If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "", Variables_Generales.Business_Id))
        Catch
        End Try
    End Sub

    ' ============================================================
    '   Helpers SQLite
    ' ============================================================
    Private Function SqliteScalar(sql As String) As Object
        ' Each helper opens and disposes its own connection, so no connection state is shared
        ' between calls. ExecuteScalar returns the first column of the first row, or Nothing when
        ' there are no rows.
        Using conn As New Data.SQLite.SQLiteConnection(_connStr)
            conn.Open()
            Using cmd As New Data.SQLite.SQLiteCommand(sql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Sub SqliteNonQuery(sql As String)
        Using conn As New Data.SQLite.SQLiteConnection(_connStr)
            conn.Open()
            Using cmd As New Data.SQLite.SQLiteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The DataTable is filled completely and the connection is closed before binding, so the grid
    ''' holds a detached copy. Column setup is applied again after every fill in LoadPage.
    ''' </summary>
    Private Sub SqliteFillGrid(grid As DataGridView, sql As String)
        Dim dt As New DataTable()
        Using conn As New Data.SQLite.SQLiteConnection(_connStr)
            conn.Open()
            Using da As New Data.SQLite.SQLiteDataAdapter(sql, conn)
                da.Fill(dt)
            End Using
        End Using
        grid.DataSource = dt
    End Sub

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Pedidos desde Panel"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "pedido"
    End Function

    ' ============================================================
    '   Campos del detalle (solo lectura salvo estado y notas)
    ' ============================================================

    Protected Overrides Sub ConfigurarCamposDetalle()
        Txt_SyncId = AgregarCampoTexto("Orden ID:")
        Txt_Fecha = AgregarCampoTexto("Fecha:")
        Txt_Hora = AgregarCampoTexto("Hora:")
        Txt_Operador = AgregarCampoTexto("Operador:")
        Cmb_Estado = AgregarCampoCombo("Estado:")
        Txt_Total = AgregarCampoTexto("Total:")
        Txt_Items = AgregarCampoTexto("Detalle:")
        Txt_Notas = AgregarCampoTexto("Notas:")

        ' Items del combo de estados
        Cmb_Estado.Items.AddRange({"nuevo", "en_proceso", "completado", "cancelado"})

        ' Deshabilitar campos que no debe editar
        Txt_SyncId.ReadOnly = True
        ' Values set on import cannot be edited here; SetCamposDetalleHabilitados never changes
        ' these fields.
        Txt_Fecha.ReadOnly = True
        Txt_Hora.ReadOnly = True
        Txt_Operador.ReadOnly = True
        Txt_Total.ReadOnly = True
        Txt_Items.ReadOnly = True

        ' Hacer el campo de items multilínea y más alto
        Txt_Items.Multiline = True
        Txt_Items.ScrollBars = ScrollBars.Vertical
        ' The multiline box is 120 pixels high, so its table row gets an absolute height of 130
        ' below to leave room for the margins.
        Txt_Items.Height = 120

        ' Asegurar que la fila del campo Detalle use altura absoluta suficiente
        If tblDetalle IsNot Nothing Then
            ' The row index is looked up from the control itself, and the range check skips the
            ' resize when the control does not sit in a valid row.
            Dim rowIndex As Integer = tblDetalle.GetRow(Txt_Items)
            If rowIndex >= 0 AndAlso rowIndex < tblDetalle.RowCount Then
                tblDetalle.RowStyles(rowIndex).SizeType = SizeType.Absolute
                tblDetalle.RowStyles(rowIndex).Height = 130
            End If
        End If

    End Sub

    ' Actualiza lblTotal con agrupación por tipo (usa todos los pedidos, no solo la página actual)
    Private Sub ActualizarTotalesPorTipo(whereClause As String)
        Try
            ' The label may not exist yet, for example before the base layout is built, so the
            ' method returns without querying.
            If lblTotal Is Nothing Then Return

            ' The inner subquery sums each order's lines, and its COALESCE gives 0 for orders with
            ' no lines. The outer SUM then adds those values per group. For example, two table
            ' orders worth 10000 and 5000 plus one takeaway order with no lines give "Mesa: 2 ($
            ' 15.000)" and "Para llevar: 1 ($ 0)", with the separator depending on the current
            ' culture. Groups are sorted alphabetically.
            Dim sql As String = $"SELECT {TIPO_GRUPO_SQL} AS grupo, COUNT(*) AS n, COALESCE(SUM((SELECT COALESCE(SUM(cantidad * precio),0) FROM pedido_detalle WHERE pedido_id = p.id)),0) AS monto " &
                                $"FROM pedidos p{whereClause} GROUP BY grupo ORDER BY grupo"

            Dim grupos As New List(Of String)()
            Dim cantTotal As Integer = 0

            Using conn As New Data.SQLite.SQLiteConnection(_connStr)
                conn.Open()
                Using cmd As New Data.SQLite.SQLiteCommand(sql, conn)
                    Using rdr = cmd.ExecuteReader()
                        While rdr.Read()
                            Dim grupo As String = Convert.ToString(rdr.GetValue(0))
                            Dim n As Integer = Convert.ToInt32(rdr.GetValue(1))
                            Dim monto As Decimal = Convert.ToDecimal(rdr.GetValue(2))
                            cantTotal += n
                            grupos.Add($"{grupo}: {n} ({Format(monto, "$ #,##0")})")
                        End While
                    End Using
                End Using
            End Using

            ' A filter that matches nothing returns no groups.
            If grupos.Count = 0 Then
                lblTotal.Text = "Sin pedidos"
            Else
                lblTotal.Text = $"{cantTotal} pedidos  |  " & String.Join("   ·   ", grupos)
            End If
        Catch ex As Exception
            ' On error the label keeps its previous text and the failure is only logged.
            If _logger IsNot Nothing Then _logger.LogError("ActualizarTotalesPorTipo", ex, Nothing)
        End Try
    End Sub

    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Hidden columns stay in the bound table because CargarDatosDesdeFila and SaveItem still
        ' read id, notas and sync_id from the row.
        If ListaItems.Columns.Contains("id") Then ListaItems.Columns("id").Visible = False
        If ListaItems.Columns.Contains("notas") Then ListaItems.Columns("notas").Visible = False
        If ListaItems.Columns.Contains("sync_id") Then ListaItems.Columns("sync_id").Visible = False
        If ListaItems.Columns.Contains("created_at") Then ListaItems.Columns("created_at").Visible = False
        If ListaItems.Columns.Contains("updated_at") Then ListaItems.Columns("updated_at").Visible = False
        If ListaItems.Columns.Contains("mesa_numero") Then ListaItems.Columns("mesa_numero").Visible = False

        ' Columna 'tipo_texto' (alias calculado en el SELECT) - Mostrar como "Tipo"
        If ListaItems.Columns.Contains("tipo_texto") Then
            ListaItems.Columns("tipo_texto").HeaderText = "Tipo"
            ListaItems.Columns("tipo_texto").Width = 110
            ' Math.Min keeps DisplayIndex within range when the grid has fewer than three columns.
            ListaItems.Columns("tipo_texto").DisplayIndex = Math.Min(2, ListaItems.Columns.Count - 1)
        End If

        If ListaItems.Columns.Contains("fecha") Then
            ListaItems.Columns("fecha").HeaderText = "Fecha"
            ListaItems.Columns("fecha").Width = 90
        End If

        If ListaItems.Columns.Contains("hora") Then
            ListaItems.Columns("hora").HeaderText = "Hora"
            ListaItems.Columns("hora").Width = 80
        End If

        If ListaItems.Columns.Contains("usuario_panel") Then
            ListaItems.Columns("usuario_panel").HeaderText = "Operador"
            ListaItems.Columns("usuario_panel").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If

        If ListaItems.Columns.Contains("estado") Then
            ListaItems.Columns("estado").HeaderText = "Estado"
            ListaItems.Columns("estado").Width = 90
        End If

        If ListaItems.Columns.Contains("total") Then
            ListaItems.Columns("total").HeaderText = "Total"
            ListaItems.Columns("total").Width = 80
        End If

        If ListaItems.Columns.Contains("items_count") Then
            ListaItems.Columns("items_count").HeaderText = "Items"
            ListaItems.Columns("items_count").Width = 50
        End If
    End Sub

    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        If row Is Nothing Then Return

        ' Evitar valores nulos en las celdas
        Txt_SyncId.Text = If(row.Cells("sync_id")?.Value?.ToString(), "")
        Txt_Fecha.Text = If(row.Cells("fecha")?.Value?.ToString(), "")
        Txt_Hora.Text = If(row.Cells("hora")?.Value?.ToString(), "")
        Txt_Operador.Text = If(row.Cells("usuario_panel")?.Value?.ToString(), "")
        ' A missing status shows as "nuevo", the same default the pedidos table uses.
        Cmb_Estado.Text = If(row.Cells("estado")?.Value?.ToString(), "nuevo")
        Txt_Notas.Text = If(row.Cells("notas")?.Value?.ToString(), "")

        ' Total calculado en el query
        Dim totalVal = row.Cells("total").Value
        ' N0 rounds to whole units, so 12345.6 shows as $12,346 (the separator depends on the
        ' culture). A NULL total shows $0.
        Txt_Total.Text = If(totalVal IsNot Nothing AndAlso Not IsDBNull(totalVal), $"${CDbl(totalVal):N0}", "$0")

        ' Cargar detalle de items
        Dim pedidoId As Integer = CInt(row.Cells("id").Value)
        Try
            Dim dtDetalle As New DataTable()
            Using conn As New Data.SQLite.SQLiteConnection(_connStr)
                conn.Open()
                ' Line items are read again from the database on every selection. The subtotal is
                ' rounded in SQL so each line shows a whole amount.
                Using da As New Data.SQLite.SQLiteDataAdapter($"SELECT nombre_producto, cantidad, precio, ROUND(cantidad*precio,0) AS subtotal FROM pedido_detalle WHERE pedido_id = {pedidoId}", conn)
                    da.Fill(dtDetalle)
                End Using
            End Using
            Dim sb As New StringBuilder()
            For Each dRow As DataRow In dtDetalle.Rows
                ' A line with cantidad 2 and precio 3500 appears as "2x <name> - $7,000".
                sb.AppendLine($"{dRow("cantidad")}x {dRow("nombre_producto")} - ${CDbl(dRow("subtotal")):N0}")
            Next
            ' TrimEnd removes the newline after the last line; an order with no lines shows "(sin
            ' items)".
            Txt_Items.Text = If(sb.Length > 0, sb.ToString().TrimEnd(), "(sin items)")
        Catch
            ' Any database error leaves the other detail fields filled and shows this marker in
            ' the items box.
            Txt_Items.Text = "(error cargando items)"
        End Try
    End Sub

    ''' <summary>
    ''' Status is the only required field, because only status and notes are ever saved.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(Cmb_Estado.Text) Then
            Return "Seleccione un estado"
        End If
        Return String.Empty
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
        Txt_SyncId.Text = ""
        Txt_Fecha.Text = ""
        Txt_Hora.Text = ""
        Txt_Operador.Text = ""
        Txt_Notas.Text = ""
        Txt_Total.Text = ""
        Txt_Items.Text = ""
        ' Resets the status to the first entry, "nuevo".
        If Cmb_Estado.Items.Count > 0 Then Cmb_Estado.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Only status and notes follow edit mode; the other fields were made read-only in
    ''' ConfigurarCamposDetalle and stay that way.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        Cmb_Estado.Enabled = habilitado
        Txt_Notas.ReadOnly = Not habilitado
    End Sub

    ' ============================================================
    '   Carga de datos
    ' ============================================================

    Protected Overrides Function GetTotalItems() As Integer
        ' This filter must stay identical to the WHERE clause built in LoadPage, or the page count
        ' will not match the rows shown.
        Try
            Dim sql As String = "SELECT COUNT(*) FROM pedidos p"
            If Not String.IsNullOrWhiteSpace(_searchFilter) Then
                ' Single quotes are doubled so the search text stays inside the SQL string
                ' literal.
                Dim f = _searchFilter.Replace("'", "''")
                ' The filter matches operator, status, remote id or the displayed type text, so
                ' "mesa" matches "Mesa 4" (SQLite LIKE ignores case for ASCII letters).
                sql &= $" WHERE usuario_panel LIKE '%{f}%' OR estado LIKE '%{f}%' OR sync_id LIKE '%{f}%'" &
                       $" OR {TIPO_DISPLAY_SQL} LIKE '%{f}%'"
            End If
            Dim result = SqliteScalar(sql)
            ' A query that returns nothing, or any error, gives 0.
            If result IsNot Nothing Then Return CInt(result)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' The count is taken first so the requested page can be clamped against the new page
            ' total before the offset is computed.
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            If page < 1 Then page = 1
            If page > _totalPages Then page = _totalPages
            _pageIndex = page

            Dim whereClause As String = ""
            If Not String.IsNullOrWhiteSpace(_searchFilter) Then
                Dim f = _searchFilter.Replace("'", "''")
                whereClause = $" WHERE usuario_panel LIKE '%{f}%' OR estado LIKE '%{f}%' OR sync_id LIKE '%{f}%'" &
                             $" OR {TIPO_DISPLAY_SQL} LIKE '%{f}%'"
            End If

            ' For example, page 3 with a page size of 20 gives offset 40.
            Dim offset As Integer = (_pageIndex - 1) * _pageSize
            ' Newest orders come first. The total and the line count are correlated subqueries
            ' evaluated per order, so an order with no lines shows 0 for both.
            Dim sql As String =
                "SELECT p.id, p.sync_id, p.fecha, p.hora, p.usuario_panel, p.estado, p.notas, p.mesa_numero, " &
                $"{TIPO_DISPLAY_SQL} AS tipo_texto, " &
                "COALESCE((SELECT SUM(cantidad * precio) FROM pedido_detalle WHERE pedido_id = p.id), 0) AS total, " &
                "COALESCE((SELECT COUNT(*) FROM pedido_detalle WHERE pedido_id = p.id), 0) AS items_count " &
                $"FROM pedidos p{whereClause} ORDER BY p.created_at DESC LIMIT {_pageSize} OFFSET {offset}"
            ' The grid fill and the column setup run together inside the callback, so each new
            ' data source gets its headers and widths before the page is shown.
            CargarPaginaSinParpadeo(Sub()
                                        SqliteFillGrid(Me.ListaItems, sql)
                                        ConfigurarColumnasGrid()
                                    End Sub)
            ActualizarPaginacion()
            ' The same WHERE clause is passed without LIMIT, so the summary covers every matching
            ' order, not only this page.
            ActualizarTotalesPorTipo(whereClause)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, $"page={page}")
        End Try
    End Sub

    ''' <summary>
    ''' Only the rows on the current page are searched; if the id is not there, the detail fields
    ''' are left unchanged.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        Try
            For Each row As DataGridViewRow In ListaItems.Rows
                Dim idValue As Integer
                If row.Cells("id")?.Value IsNot Nothing AndAlso
                   Integer.TryParse(row.Cells("id").Value.ToString(), idValue) AndAlso
                   idValue = itemId Then
                    CargarDatosDesdeFila(row)
                    Exit For
                End If
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadItemDetails", ex, Nothing)
        End Try
    End Sub

    ' ============================================================
    '   Persistencia — solo actualiza estado y notas en la BD
    ' ============================================================

    Protected Overrides Function SaveItem() As Integer
        Try
            ' -1 tells the caller that nothing was saved.
            If Not ValidateCurrentRow(ListaItems) Then Return -1
            Dim row = ListaItems.CurrentRow
            If row.Cells("id") Is Nothing OrElse row.Cells("id").Value Is Nothing Then Return -1
            Dim id As Integer = CInt(row.Cells("id").Value)
            ' Quotes are doubled for the same reason as in the search filter, because the values
            ' are placed directly in the SQL text.
            Dim estado As String = Cmb_Estado.Text.Trim().Replace("'", "''")
            Dim notas As String = Txt_Notas.Text.Trim().Replace("'", "''")
            ' Only status, notes and updated_at change; date, time, operator, table and lines keep
            ' the values set on import.
            SqliteNonQuery($"UPDATE pedidos SET estado = '{estado}', notas = '{notas}', updated_at = datetime('now','localtime') WHERE id = {id}")
            Return id
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Remote orders stay in the database; the button that would call this is hidden on load.
    ''' </summary>
    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' Los pedidos remotos no se eliminan desde aquí
        MessageBox.Show("Los pedidos remotos no se pueden eliminar.", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on BtnSincronizar_Click attaches as soon as the
    ''' button is assigned in the Load handler.
    ''' </summary>
    Private WithEvents BtnSincronizar As Button

    Private Sub FrmPedidosRemotosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        ' Orders are only created by sync, so new and delete are hidden, and saving is relabelled
        ' as an update.
        If BtnNuevo IsNot Nothing Then BtnNuevo.Visible = False
        If BtnEliminar IsNot Nothing Then BtnEliminar.Visible = False
        If BtnGuardar IsNot Nothing Then BtnGuardar.Text = "Actualizar"

        BtnSincronizar = New Button()
        BtnSincronizar.Text = "Sincronizar"
        BtnSincronizar.Size = BtnGuardar?.Size
        BtnSincronizar.Margin = New Padding(4, 0, 0, 0)
        ' The sync button is added to the same container as the save button, with the same size.
        BtnGuardar?.Parent?.Controls.Add(BtnSincronizar)

        ' Cargar pagina 1 en vista lista (no forzar EnterEditMode)
        _pageIndex = 1
        ' Loads the first page and shows view mode without entering edit mode.
        LoadPage(1)
        EnterViewMode()
        ' After the form is shown, it subscribes to the service's new-order event. OnFormClosing
        ' removes this handler so the service does not keep calling a closed form.
        MostrarFormularioBase()

        ' Auto-refresh de la lista cuando llegue una orden nueva
        AddHandler RemoteOrderService.Instance.NewOrderReceived, AddressOf OnNuevaOrdenRecibida
    End Sub

    ' Helpers para parsear JsonElement de forma segura (evitan que GetString()
    ' o GetInt32() lancen InvalidOperationException cuando el JSON trae unexpected types)
    Private Shared Function GetJsonStr(el As JsonElement, prop As String, def As String) As String
        ' Returns the default when the property is missing or is not a JSON string, for example a
        ' number or null.
        Dim v As JsonElement = Nothing
        If el.TryGetProperty(prop, v) AndAlso v.ValueKind = JsonValueKind.String Then Return v.GetString()
        Return def
    End Function

    Private Shared Function GetJsonInt(el As JsonElement, prop As String, def As Integer) As Integer
        Dim v As JsonElement = Nothing
        ' Returns the default when the property is missing or is not a JSON number.
        If el.TryGetProperty(prop, v) AndAlso v.ValueKind = JsonValueKind.Number Then Return v.GetInt32()
        Return def
    End Function

    ' Lee el número de mesa del panel web. El panel envía "mesa" como integer o string.
    Private Shared Function LeerMesaDelPanel(el As JsonElement) As Integer
        ' A missing property gives 0. The string "7" gives 7, a string that is not an integer
        ' gives 0, and the number 7 gives 7.
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty("mesa", v) Then Return 0
        Select Case v.ValueKind
            Case JsonValueKind.String
                Dim s As String = v.GetString()
                Dim n As Integer
                If Integer.TryParse(s, n) Then Return n
                Return 0
            Case JsonValueKind.Number
                Return v.GetInt32()
            Case Else
                Return 0
        End Select
    End Function

    ' Determina el tipo canónico del pedido (mesa/llevar) usando número de mesa
    ' y el flag para_llevar. El flag tiene prioridad sobre el número de mesa.
    Private Shared Function ResolverTipoPedido(mesaNum As Integer, paraLlevar As Boolean) As String
        ' For example, table 4 with para_llevar true gives "llevar", table 4 alone gives "mesa",
        ' and table 0 with no flag gives "".
        If paraLlevar Then Return "llevar"
        If mesaNum > 0 Then Return "mesa"
        Return ""
    End Function

    ''' <summary>
    ''' Accepts JSON true/false, or strings that Boolean.TryParse reads without regard to case, such
    ''' as "True" or "false". Values such as 1 or "si" fall back to the default.
    ''' </summary>
    Private Shared Function GetJsonBool(el As JsonElement, prop As String, def As Boolean) As Boolean
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        Select Case v.ValueKind
            Case JsonValueKind.True : Return True
            Case JsonValueKind.False : Return False
            Case JsonValueKind.String
                Dim b As Boolean
                If Boolean.TryParse(v.GetString(), b) Then Return b
                Return def
            Case Else : Return def
        End Select
    End Function

    ''' <summary>
    ''' Integer and decimal JSON numbers are both accepted; any other kind gives the default.
    ''' </summary>
    Private Shared Function GetJsonDbl(el As JsonElement, prop As String, def As Double) As Double
        Dim v As JsonElement = Nothing
        If el.TryGetProperty(prop, v) AndAlso v.ValueKind = JsonValueKind.Number Then Return v.GetDouble()
        Return def
    End Function

    ' ============================================================
    '   Evento: nueva orden recibida en tiempo real
    ' ============================================================
    Private Sub OnNuevaOrdenRecibida(pedido As RemoteOrderService.PedidoRemoto)
        ' Invoke runs the reload on the UI thread and blocks the calling thread until it finishes.
        ' The form is checked again inside, because it may be closed between the first check and
        ' the call.
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
            Me.Invoke(Sub()
                          If Not Me.IsDisposed Then LoadPage(_pageIndex)
                      End Sub)
        Catch
        End Try
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Try
            ' Failures are ignored so the form always reaches the base closing logic.
            RemoveHandler RemoteOrderService.Instance.NewOrderReceived, AddressOf OnNuevaOrdenRecibida
        Catch
        End Try
        MyBase.OnFormClosing(e)
    End Sub

    Private Async Sub BtnSincronizar_Click(sender As Object, e As EventArgs) Handles BtnSincronizar.Click
        ' The button stays disabled until the Finally block, so a second click cannot start an
        ' overlapping sync.
        BtnSincronizar.Enabled = False
        BtnSincronizar.Text = "Sincronizando..."
        Try
            ' After the Await, execution returns on the UI thread, so LoadPage and the message
            ' boxes run there.
            Dim total As Integer = Await SincronizarPedidosDesdeAPI()
            LoadPage(_pageIndex)
            If total > 0 Then
                MessageBox.Show($"{total} pedido(s) nuevos sincronizados.", "Sincronizacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("No hay pedidos nuevos.", "Sincronizacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Shows the URL and business id in use, and only whether a token is set, never the
            ' token itself.
            MessageBox.Show($"Error al sincronizar: {ex.Message}" & vbCrLf & vbCrLf & $"API: {_apiBaseUrl}" & vbCrLf & $"Business: {_businessId}" & vbCrLf & $"Token: {If(String.IsNullOrEmpty(_apiKey), "NO", "SI")}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSincronizar.Text = "Sincronizar"
            BtnSincronizar.Enabled = True
        End Try
    End Sub

    Private Async Function SincronizarPedidosDesdeAPI() As Task(Of Integer)
        ' Recargar config si no se cargó al inicio
        If String.IsNullOrEmpty(_apiBaseUrl) Then
            Try
                _apiBaseUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "https://api.pedidos-panel.example")
            Catch
            End Try
        End If
        ' Option Compare Text makes these comparisons ignore case, so "Default" or "principal"
        ' also count as not set.
        If String.IsNullOrEmpty(_businessId) OrElse _businessId = "default" Then
            ' The global Business_Id is used unless it is empty or "Principal"; in that case the
            ' configuration value is used.
            _businessId = If(Not String.IsNullOrEmpty(Variables_Generales.Business_Id) AndAlso Variables_Generales.Business_Id <> "Principal", Variables_Generales.Business_Id, ConfigurationService.Instance.GetConfigValue("Business_Id", ""))
        End If

        If String.IsNullOrEmpty(_apiBaseUrl) Then
            Throw New InvalidOperationException($"API URL no configurada. Modo: {Variables_Generales.API_MODE}")
        End If
        If String.IsNullOrEmpty(_businessId) OrElse _businessId = "default" Then
            Throw New InvalidOperationException("Business ID no configurado. Ve a Config Desarrollo > Conexion, o configura Business_Id en la BD.")
        End If
        ' The form's own connection string is passed, so imports go to the same file the grid
        ' reads.
        Return Await DescargarPedidosAsync(_apiBaseUrl, _apiKey, _businessId, _connStr)
    End Function

    ' Tambien la usa RemoteOrderService en cada poll; nuevos recibe el id local de cada pedido importado.
    Friend Shared Async Function DescargarPedidosAsync(apiBaseUrl As String, apiKey As String, businessId As String, connStr As String, Optional nuevos As List(Of Long) = Nothing) As Task(Of Integer)
        ' Shared and parameterised, so the polling service can call it without a form instance.
        Dim json As String
        Using httpClient As New Net.Http.HttpClient()
            ' A request that takes longer than 15 seconds throws, and the caller handles it like
            ' any other failure.
            httpClient.Timeout = TimeSpan.FromSeconds(15)
            If Not String.IsNullOrEmpty(apiKey) Then
                httpClient.DefaultRequestHeaders.Add("Authorization", $"Bearer {apiKey}")
            End If

            ' A single request fetches at most 50 orders.
            Dim url As String = $"{apiBaseUrl.TrimEnd("/"c)}/api/sync/ordenes?businessId={businessId}&pageSize=50"
            Dim response As Net.Http.HttpResponseMessage = Await httpClient.GetAsync(url)
            If Not response.IsSuccessStatusCode Then
                ' A non-success status throws with the status code and the response body, and
                ' nothing is imported.
                Throw New Exception($"HTTP {CInt(response.StatusCode)}: {Await response.Content.ReadAsStringAsync()}")
            End If

            json = Await response.Content.ReadAsStringAsync()
        End Using

        Dim importados As Integer = 0

        ' The expected shape is data.items[], where each item has a rowId and a data object
        ' holding the order. If data or items is missing, the result is 0.
        Using doc As JsonDocument = JsonDocument.Parse(json)
            Dim data As JsonElement = Nothing
            If Not doc.RootElement.TryGetProperty("data", data) Then Return 0
            Dim items As JsonElement = Nothing
            If Not data.TryGetProperty("items", items) Then Return 0

            Using conn As New SQLiteConnection(connStr)
                conn.Open()
                For Each elem As JsonElement In items.EnumerateArray()
                    Dim orden As JsonElement = Nothing
                    If Not elem.TryGetProperty("data", orden) Then Continue For

                    ' The order's own id is used when present; otherwise the item's rowId is used.
                    ' Items with neither are skipped.
                    Dim syncId As String = GetJsonStr(orden, "id", GetJsonStr(elem, "rowId", ""))
                    If String.IsNullOrEmpty(syncId) Then Continue For

                    ' Verificar si ya existe
                    Using chk As New SQLiteCommand("SELECT COUNT(*) FROM pedidos WHERE sync_id = @s", conn)
                        chk.Parameters.AddWithValue("@s", syncId)
                        ' Orders already stored are skipped, so polls that return the same 50
                        ' orders again import only the new ones.
                        If CInt(chk.ExecuteScalar()) > 0 Then Continue For
                    End Using

                    ' Insertar pedido y detalle en transacción
                    Using tx = conn.BeginTransaction()
                        Try
                            ' The table number and the takeaway flag decide the stored tipo; the
                            ' panel never sends 'domicilio' through this path.
                            Dim mesaNum As Integer = LeerMesaDelPanel(orden)
                            Dim paraLlevar As Boolean = GetJsonBool(orden, "para_llevar", False)
                            Dim tipoPedido As String = ResolverTipoPedido(mesaNum, paraLlevar)
                            ' Insertar pedido principal
                            Using cmd As New SQLiteCommand("INSERT INTO pedidos (mesa_numero, tipo, fecha, hora, usuario_panel, estado, notas, sync_id) VALUES (@mesa, @tipo, @fecha, @hora, @usuario, @estado, @notas, @sid)", conn, tx)
                                cmd.Parameters.AddWithValue("@mesa", mesaNum)
                                cmd.Parameters.AddWithValue("@tipo", tipoPedido)
                                ' Missing fields get defaults: today's local date in yyyy-MM-dd
                                ' form, an empty time, operator and notes, and status "nuevo".
                                cmd.Parameters.AddWithValue("@fecha", GetJsonStr(orden, "fecha", DateTime.Now.ToString("yyyy-MM-dd")))
                                cmd.Parameters.AddWithValue("@hora", GetJsonStr(orden, "hora", ""))
                                cmd.Parameters.AddWithValue("@usuario", GetJsonStr(orden, "usuario_panel", ""))
                                cmd.Parameters.AddWithValue("@estado", GetJsonStr(orden, "estado", "nuevo"))
                                cmd.Parameters.AddWithValue("@notas", GetJsonStr(orden, "notas", ""))
                                cmd.Parameters.AddWithValue("@sid", syncId)
                                cmd.ExecuteNonQuery()
                            End Using

                            ' Obtener último ID insertado
                            Dim pedidoId As Long
                            ' last_insert_rowid on this same connection returns the id of the
                            ' order just inserted, which links its lines.
                            Using lastIdCmd As New SQLiteCommand("SELECT last_insert_rowid()", conn, tx)
                                pedidoId = CLng(lastIdCmd.ExecuteScalar())
                            End Using

                            ' Insertar detalle
                            Dim detalle As JsonElement = Nothing
                            ' The detail array is optional; an order without it is stored with no
                            ' lines and shows a total of 0.
                            If orden.TryGetProperty("detalle", detalle) AndAlso detalle.ValueKind = JsonValueKind.Array Then
                                For Each item As JsonElement In detalle.EnumerateArray()
                                    Using itm As New SQLiteCommand("INSERT INTO pedido_detalle (pedido_id, producto_id, nombre_producto, cantidad, precio, notas) VALUES (@pid, @prod, @nombre, @cant, @precio, @notas)", conn, tx)
                                        itm.Parameters.AddWithValue("@pid", pedidoId)
                                        itm.Parameters.AddWithValue("@prod", GetJsonInt(item, "producto_id", 0))
                                        itm.Parameters.AddWithValue("@nombre", GetJsonStr(item, "nombre_producto", ""))
                                        ' A line with no cantidad counts as 1, and a line with no
                                        ' precio counts as 0.
                                        itm.Parameters.AddWithValue("@cant", GetJsonDbl(item, "cantidad", 1))
                                        itm.Parameters.AddWithValue("@precio", GetJsonDbl(item, "precio", 0))
                                        itm.Parameters.AddWithValue("@notas", GetJsonStr(item, "notas", ""))
                                        itm.ExecuteNonQuery()
                                    End Using
                                Next
                            End If

                            ' The counter and the id list grow only after a successful commit.
                            tx.Commit()
                            importados += 1
                            nuevos?.Add(pedidoId)
                        Catch
                            ' The failed order's partial rows are rolled back and the error is
                            ' rethrown, which stops the loop. Orders committed before it stay in
                            ' the database, but the caller gets the exception instead of a count.
                            tx.Rollback()
                            Throw
                        End Try
                    End Using
                Next
            End Using
        End Using

        ' Returns the number of orders inserted in this call; orders that were skipped are not
        ' counted.
        Return importados
    End Function

End Class
