Option Compare Text

Imports System.Threading
Imports System.Data
Imports System.Text
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Globalization
Imports System.IO

' ================================================================================================
' FORMULARIO: Inventario HUB V1.5
' ----------------------------------------------------------------------------------------
' Usa DataService (SQLite) para todas las consultas.
' Layout:
'   - Listado superior paginado (permite seleccionar el insumo sobre el cual trabajan los tabs)
'   - Panel de detalle con 4 tabs:
'       [Ventas] [Historial] [Daños del mes] [Empaques]
' ================================================================================================

Partial Public Class FrmInventarioHubV15
    Inherits FrmBaseListadoVisual

    ''' <summary>
    ''' Shared by every instance of this form for the life of the process.
    ''' </summary>
    Private Shared _verifRelinkDone As Boolean = False

    ' Estado UI interno
    Private _cmbInsumoMap As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' True while code itself changes Cmb_Insumo.
    ''' </summary>
    Private _supressCmbInsumoSync As Boolean = False
    ''' <summary>
    ''' 0 means no supply is selected. The loaders then return early, except the damage tab, which
    ''' lists every supply.
    ''' </summary>
    Private _selectedInsumoId As Long = 0
    Private _insumosCount As Integer = 0

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ' ================================================================================================
    '  Título / nombre del item para el header
    ' ================================================================================================
    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Inventario"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "insumo"
    End Function

    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    ' ================================================================================================
    '  Construcción del panel de detalle dinámicamente
    '  Estructura:
    '    TabControl con 4 tabs:
    '      Tab 1 (Ventas): selector insumo + 2 date pickers + grilla + footer 4 boxes
    '      Tab 2 (Historial): selector intervalo 2 fechas + grilla kardex read-only
    '      Tab 3 (Daños del mes): selector mes + grilla de daños + footer total del mes
    '      Tab 4 (Empaques): selector mes + grilla diaria + footer del mes
    ' ================================================================================================
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' ConstruirTabHistorial builds the Ventas tab and ConstruirTabKardex the Historial tab.
        ' The call order is the tab order.
        ConstruirTabHistorial()
        ConstruirTabKardex()
        ConstruirTabDanos()
        ConstruirTabEmpaques()
    End Sub

    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Listado top paginado: fila-seleccionable, solo se ve el nombre y el inventario actual del insumo
        ListaItems.ReadOnly = True
        ListaItems.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ListaItems.MultiSelect = False
        ListaItems.RowHeadersVisible = False

        ' Se ocultan los IDs y se conserva la columna N°
        If ListaItems.Columns.Contains("ID") Then
            ListaItems.Columns("ID").Visible = False
        End If
        If ListaItems.Columns.Contains("id") Then
            ListaItems.Columns("id").Visible = False
        End If
        If ListaItems.Columns.Contains("#") Then
            ListaItems.Columns("#").HeaderText = "#"
            ListaItems.Columns("#").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            ListaItems.Columns("#").Width = 50
            ListaItems.Columns("#").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ListaItems.Columns("#").ReadOnly = True
            ListaItems.Columns("#").DisplayIndex = 0
        End If
        If ListaItems.Columns.Contains("Insumo") Then
            ListaItems.Columns("Insumo").HeaderText = "Insumo"
            ListaItems.Columns("Insumo").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ListaItems.Columns("Insumo").FillWeight = 75
            ListaItems.Columns("Insumo").ReadOnly = True
        End If
        If ListaItems.Columns.Contains("Inventario") Then
            ListaItems.Columns("Inventario").HeaderText = "Inventario"
            ListaItems.Columns("Inventario").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ListaItems.Columns("Inventario").FillWeight = 25
            ListaItems.Columns("Inventario").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' At most two decimals, and none for whole numbers: 12 shows '12' and 3.456 shows
            ' '3.46'.
            ListaItems.Columns("Inventario").DefaultCellStyle.Format = "0.##"
            ListaItems.Columns("Inventario").ReadOnly = True
        End If

        ' Ocultar columnas secundarias que no deben verse.
        Dim hideCols() As String = {"Grupo", "Stock", "Costo", "Avaluo", "Fecha_Ingreso", "Inventario_Directo"}
        For Each col As String In hideCols
            If ListaItems.Columns.Contains(col) Then
                ListaItems.Columns(col).Visible = False
            End If
        Next
    End Sub

    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        Try
            If row Is Nothing Then Return
            Dim idVal As Object = Nothing
            If ListaItems.Columns.Contains("id") AndAlso row.Cells("id").Value IsNot Nothing Then
                idVal = row.Cells("id").Value
            ElseIf ListaItems.Columns.Contains("ID") AndAlso row.Cells("ID").Value IsNot Nothing Then
                idVal = row.Cells("ID").Value
            End If
            ' A row without an id leaves the previous supply selected and the tabs unchanged.
            If idVal Is Nothing OrElse IsDBNull(idVal) Then Return
            _selectedInsumoId = Convert.ToInt64(idVal)

            ' Sincronizo el combo insumo con la selección del grid
            Dim nombreInsumo As String = ""
            If ListaItems.Columns.Contains("Insumo") AndAlso row.Cells("Insumo").Value IsNot Nothing Then
                nombreInsumo = row.Cells("Insumo").Value.ToString()
            End If
            If Cmb_Insumo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(nombreInsumo) Then
                ' The combo lists only active supplies with a non-blank name. When the row's name
                ' is missing from it, the combo keeps its previous item.
                If Cmb_Insumo.Items.Contains(nombreInsumo) Then
                    ' The flag stops Cmb_Insumo_SelectedIndexChanged from reloading the same
                    ' supply a second time while the combo is moved to match the grid.
                    _supressCmbInsumoSync = True
                    Try
                        Cmb_Insumo.SelectedItem = nombreInsumo
                    Finally
                        _supressCmbInsumoSync = False
                    End Try
                End If
            End If

            ' Recargo los tabs con el nuevo insumo seleccionado (el kardex usa las fechas de su propio tab)
            CargarHistorial(_selectedInsumoId, RangoVentasIni(), RangoVentasFin())
            CargarKardex(_selectedInsumoId)
            ' The damage tab filters on _selectedInsumoId, so it must load after that field is
            ' set.
            CargarTabDanos()
        Catch ex As Exception
        End Try
    End Sub

    ' Rangos por pestaña: cada una consulta/visualiza su propio intervalo (lo inician la fecha del día).
    ' Ventas/Consumo se anclan al momento de la VENTA (fecha de la venta).
    ' Entradas/Salidas se anclan al ingreso del movimiento.
    Private Function RangoVentasIni() As Date
        ' These fallbacks cover calls made before the tabs exist.
        If Dtp_Fecha Is Nothing Then Return Date.Now.Date
        Return Dtp_Fecha.Value.Date
    End Function
    Private Function RangoVentasFin() As Date
        If Dtp_FechaFin Is Nothing Then Return Date.Now.Date
        Return Dtp_FechaFin.Value.Date
    End Function
    Private Function RangoHistIni() As Date
        ' The five-day default matches the initial value of Dtp_HistDesde.
        If Dtp_HistDesde Is Nothing Then Return Date.Now.Date.AddDays(-5)
        Return Dtp_HistDesde.Value.Date
    End Function
    Private Function RangoHistFin() As Date
        If Dtp_HistHasta Is Nothing Then Return Date.Now.Date
        Return Dtp_HistHasta.Value.Date
    End Function

    Protected Overrides Function ValidarCamposRequeridos() As String
        Return String.Empty
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
        ' Limpiamos la grilla historial y los labels de footer
        Try
            If Grid_Historial IsNot Nothing Then
                Grid_Historial.DataSource = Nothing
                Grid_Historial.Columns.Clear()
            End If
            If LblEntradasValor IsNot Nothing Then LblEntradasValor.Text = "0"
            If LblSalidasValor IsNot Nothing Then LblSalidasValor.Text = "0"
            If LblConsumoValor IsNot Nothing Then LblConsumoValor.Text = "0"
            ' '-' is the no-data text, the same one CargarHistorial uses.
            If LblServicioValor IsNot Nothing Then LblServicioValor.Text = "-"
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        ' No hay controles de edición: los tabs son de sólo lectura. No-op para cumplir la interfaz base.
    End Sub

    ' ================================================================================================
    '  Paginación / consultas al listado superior
    '  - GetTotalItems cuenta los insumos (filtrados por TxtBuscar si hay texto)
    '  - LoadPage usa COALESCE(inventario, 0) para mostrar un valor numérico defensivo
    ' ================================================================================================
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim whereClause As String = ""
            If TxtBuscar IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtBuscar.Text) Then
                ' Single quotes are doubled for the SQL literal. % and _ typed in the search box
                ' still act as LIKE wildcards.
                whereClause = "WHERE Insumo LIKE '%" & TxtBuscar.Text.Replace("'", "''") & "%'"
            End If
            Dim countObj = DataService.ExecuteScalar("SELECT COUNT(*) FROM Insumos " & whereClause)
            If countObj IsNot Nothing AndAlso Not IsDBNull(countObj) Then
                Return Convert.ToInt32(countObj)
            End If
        Catch ex As Exception

        End Try
        ' Any failure or NULL count returns 0.
        Return 0
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' The total is recomputed on each load so the clamp below uses the current search
            ' filter.
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            If page < 1 Then page = 1
            ' With no results _totalPages is 0 and the page stays 1.
            If page > _totalPages AndAlso _totalPages > 0 Then page = _totalPages
            _pageIndex = page

            Dim whereClause As String = ""
            If TxtBuscar IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtBuscar.Text) Then
                ' This filter must stay equal to the one in GetTotalItems, or the pager and the
                ' rows disagree.
                whereClause = " WHERE Insumo LIKE '%" & TxtBuscar.Text.Replace("'", "''") & "%'"
            End If
            ' El inventario debe ser siempre un valor numérico (nunca vacío),
            ' por eso usamos COALESCE sobre la columna inventario
            Dim selectCols As String = "ID, Insumo, COALESCE(Inventario, 0) AS Inventario"
            Dim paginatedSql As String = BuildPagedQuery(selectCols, "Insumos", whereClause, "Insumo", _pageIndex, _pageSize)
            Dim dtData As DataTable = DataService.ExecuteQuery(paginatedSql)
            If dtData IsNot Nothing Then
                If Not dtData.Columns.Contains("#") Then
                    Dim colFila As New DataColumn("#", GetType(Integer))
                    dtData.Columns.Add(colFila)
                    colFila.SetOrdinal(0)
                    ' Numbering continues across pages: page 3 with 20 rows per page starts at 41.
                    Dim startRow As Integer = (_pageIndex - 1) * _pageSize
                    For i As Integer = 0 To dtData.Rows.Count - 1
                        dtData.Rows(i)("#") = startRow + i + 1
                    Next
                End If

                ' Clearing DataSource before setting the new table makes AutoGenerateColumns
                ' rebuild the columns from it. ConfigurarColumnasGrid is then applied again to the
                ' rebuilt columns within the same call.
                CargarPaginaSinParpadeo(Sub()
                    ListaItems.AutoGenerateColumns = True
                    ListaItems.DataSource = Nothing
                    ListaItems.DataSource = dtData
                    ConfigurarColumnasGrid()
                End Sub)
            Else
                ' Telemetría: si la query devolvió Nothing, el DataService tal vez está caído
                ' silenciosamente o se cayó la conexión.
                LogHubError("LoadPage-ExecuteQuery-Null", Nothing,
                    String.Format("_totalItems={0} pero ExecuteQuery devolvio Nothing. SQL: {1}",
                                  _totalItems, paginatedSql))
            End If
            ' The pager and the valuation footer are refreshed even when the query returned
            ' Nothing.
            ActualizarPaginacion()
            ActualizarTotalAvaluoFooter()

            ' V1.5: Refresco el combo Insumo y, si hay al menos 1 fila, la selecciono y disparo la carga del detalle
            PopulateCmbInsumoFromGrid()
            ' The first row's detail is loaded directly rather than waiting for a selection event.
            If ListaItems.Rows.Count > 0 Then
                ListaItems.Rows(0).Selected = True
                CargarDatosDesdeFila(ListaItems.Rows(0))
            ElseIf _totalItems > 0 Then
                ' Inconsistencia: el count dijo "hay N insumos" pero la grilla salió vacía tras el binding.
                LogHubError("LoadPage-EmptyAfterFix", Nothing,
                    String.Format("_totalItems={0} pero ListaItems.Rows.Count=0 tras DataSource binding. SQL: {1}",
                                  _totalItems, paginatedSql))
            End If
        Catch ex As Exception
            ' Captura amplia: cualquier excepción dentro de LoadPage se registra en el log.
            LogHubError("LoadPage", ex, String.Format("page={0}", page))
        End Try
    End Sub

    ' ─── V1.5: Diagnóstico inline ──────────────────────────────────────────────
    ' Nunca muestra una alerta al usuario final — solo escribe a un log file que se
    ' puede recoger cuando se reporta una falla en producción.
    ' Path preferido: %APPDATA%\CallaviaCM\hub_diagnostico.log. Si no es escribible
    ' (permisos read-only, lock, etc.) hace fallback a Path.GetTempPath. Si tampoco
    ' puede escribirse, fallback a %USERPROFILE%\Desktop\CallaviaCM_hub_diagnostico.log.
    Private Sub LogHubError(ByVal scope As String, ByVal ex As Exception, ByVal contextInfo As String)
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(String.Format("---- {0:yyyy-MM-dd HH:mm:ss.fff} | scope={1} ----", DateTime.Now, scope))
        sb.AppendLine(String.Format("contextInfo: {0}", contextInfo))
        If ex IsNot Nothing Then
            sb.AppendLine(String.Format("exception: {0}: {1}", ex.GetType().Name, ex.Message))
            If ex.StackTrace IsNot Nothing Then sb.AppendLine(String.Format("stack: {0}", ex.StackTrace))
        End If
        ' A row count of -1 means ListaItems did not exist.
        sb.AppendLine(String.Format("_pageSize={0} _totalItems={1} _pageIndex={2} ListaItems.Rows.Count={3} UseSQLite={4}",
                                    _pageSize, _totalItems, _pageIndex,
                                    If(ListaItems IsNot Nothing, ListaItems.Rows.Count, -1),
                                    V15DataServiceFactory.UseSQLite))
        sb.AppendLine()
        Dim logText As String = sb.ToString
        ' Path candidates en orden de preferencia
        Dim paths As String() = {
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CallaviaCM", "hub_diagnostico.log"),
            IO.Path.Combine(IO.Path.GetTempPath(), "CallaviaCM_hub_diagnostico.log"),
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "CallaviaCM_hub_diagnostico.log")
        }
        ' Paths are tried in order and the first successful append ends the loop. If every path
        ' fails, nothing is written and no exception leaves this method.
        For Each fp As String In paths
            Try
                Dim dir As String = IO.Path.GetDirectoryName(fp)
                If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then
                    Directory.CreateDirectory(dir)
                End If
                IO.File.AppendAllText(fp, logText)
                Exit For
            Catch
                Continue For
            End Try
        Next
    End Sub

    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        Try
            For Each r As DataGridViewRow In ListaItems.Rows
                Dim idVal As Object = If(ListaItems.Columns.Contains("id"), r.Cells("id").Value, r.Cells("ID").Value)
                Dim parsedId As Integer
                ' An id that does not fit an Integer never matches itemId.
                If idVal IsNot Nothing AndAlso Not IsDBNull(idVal) AndAlso Integer.TryParse(idVal.ToString(), parsedId) AndAlso parsedId = itemId Then
                    CargarDatosDesdeFila(r)
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Function SaveItem() As Integer
        ' Inventario en V1.5 NO guarda insumos: sólo actualiza vía verificación.
        ' No-op para evitar cualquier reapertura accidental del botón Guardar/Nuevo.
        Return -1
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' Inventario NO borra insumos: el borrado sale de la sección Insumos.
        ' No-op.
    End Sub

    ' ================================================================================================
    '  TAB 1: VENTAS (consumo por producto, según receta)
    ' ================================================================================================
    Private Sub ConstruirTabHistorial()
        Dim tab As New TabPage("Ventas")
        tab.Padding = New Padding(8)
        tab.BackColor = Color.White

        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 1
        layout.RowCount = 3
        layout.CellBorderStyle = TableLayoutPanelCellBorderStyle.None
        layout.Padding = New Padding(0)
        layout.BackColor = Color.White
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))   ' Insumo + date pickers (sobre la grilla)
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))   ' Grilla historial
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 60))   ' Footer: ENTRADAS / SALIDAS / CONSUMO / VENTAS POR SERVICIO

        ' --- V1.5: Insumo + filtros de fecha sobre la grilla ---
        Dim pnlInsumoYFechas As New Panel
        pnlInsumoYFechas.Dock = DockStyle.Fill
        pnlInsumoYFechas.BackColor = Color.White

        ' --- V1.5: Insumo alineado a la izquierda ---
        Dim lblInsumo As New Label
        lblInsumo.Text = "Insumo:"
        lblInsumo.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblInsumo.AutoSize = True
        lblInsumo.Location = New Point(4, 12)
        lblInsumo.TextAlign = ContentAlignment.MiddleLeft
        lblInsumo.Tag = "Titulo Control"

        Cmb_Insumo = New ComboBox
        Cmb_Insumo.DropDownStyle = ComboBoxStyle.DropDownList
        Cmb_Insumo.Font = New Font("Segoe UI", 9.5)
        Cmb_Insumo.Location = New Point(lblInsumo.Right + 8, 8)
        Cmb_Insumo.Size = New Size(280, 28)
        AddHandler Cmb_Insumo.SelectedIndexChanged, AddressOf Cmb_Insumo_SelectedIndexChanged
        pnlInsumoYFechas.Controls.Add(lblInsumo)
        pnlInsumoYFechas.Controls.Add(Cmb_Insumo)

        ' --- V1.5: Filtros de fecha Desde / Hasta ---
        Dim lblDesde As New Label
        lblDesde.Text = "Desde:"
        lblDesde.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblDesde.AutoSize = True
        lblDesde.Location = New Point(Cmb_Insumo.Right + 16, 12)
        lblDesde.TextAlign = ContentAlignment.MiddleLeft
        lblDesde.Tag = "Titulo Control"

        Dtp_Fecha = New DateTimePicker
        Dtp_Fecha.Format = DateTimePickerFormat.Short
        Dtp_Fecha.Font = New Font("Segoe UI", 9.5)
        Dtp_Fecha.Location = New Point(lblDesde.Right + 8, 8)
        Dtp_Fecha.Size = New Size(130, 28)
        Dtp_Fecha.Value = DateTime.Now
        AddHandler Dtp_Fecha.ValueChanged, AddressOf Dtp_Fecha_ValueChanged
        pnlInsumoYFechas.Controls.Add(lblDesde)
        pnlInsumoYFechas.Controls.Add(Dtp_Fecha)

        Dim lblHasta As New Label
        lblHasta.Text = "Hasta:"
        lblHasta.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblHasta.AutoSize = True
        lblHasta.Location = New Point(Dtp_Fecha.Right + 12, 12)
        lblHasta.TextAlign = ContentAlignment.MiddleLeft
        lblHasta.Tag = "Titulo Control"

        Dtp_FechaFin = New DateTimePicker
        Dtp_FechaFin.Format = DateTimePickerFormat.Short
        Dtp_FechaFin.Font = New Font("Segoe UI", 9.5)
        Dtp_FechaFin.Location = New Point(lblHasta.Right + 8, 8)
        Dtp_FechaFin.Size = New Size(130, 28)
        Dtp_FechaFin.Value = DateTime.Now
        AddHandler Dtp_FechaFin.ValueChanged, AddressOf Dtp_Fecha_ValueChanged
        pnlInsumoYFechas.Controls.Add(lblHasta)
        pnlInsumoYFechas.Controls.Add(Dtp_FechaFin)

        layout.Controls.Add(pnlInsumoYFechas, 0, 0)

        Grid_Historial = New DataGridView
        Grid_Historial.Dock = DockStyle.Fill
        Grid_Historial.AllowUserToAddRows = False
        Grid_Historial.AllowUserToDeleteRows = False
        Grid_Historial.AllowUserToResizeRows = False
        Grid_Historial.ReadOnly = True
        Grid_Historial.RowHeadersVisible = False
        Grid_Historial.MultiSelect = False
        Grid_Historial.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid_Historial.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Grid_Historial.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Grid_Historial.Font = New Font("Segoe UI", 9.5)
        Grid_Historial.BackgroundColor = Color.White
        Grid_Historial.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        Grid_Historial.RowTemplate.Height = 32
        layout.Controls.Add(Grid_Historial, 0, 1)

        Dim flowFooter As New FlowLayoutPanel
        flowFooter.Dock = DockStyle.Fill
        flowFooter.FlowDirection = FlowDirection.LeftToRight
        flowFooter.WrapContents = False
        flowFooter.Padding = New Padding(0, 6, 0, 0)
        flowFooter.Controls.Add(CrearLabelResumen("ENTRADAS:", AddressOf LblEntradasValorRef, 180))
        flowFooter.Controls.Add(CrearLabelResumen("SALIDAS:", AddressOf LblSalidasValorRef, 180))
        flowFooter.Controls.Add(CrearLabelResumen("CONSUMO:", AddressOf LblConsumoValorRef, 180))
        flowFooter.Controls.Add(CrearLabelResumen("VENTAS POR SERVICIO:", AddressOf LblServicioValorRef, 420))
        layout.Controls.Add(flowFooter, 0, 2)

        tab.Controls.Add(layout)
        tabDetalle.TabPages.Add(tab)
    End Sub

    ' Lazy-init helper para los valores del footer (los 4 labels)
    Private Function LblEntradasValorRef() As Label
        ' The label is created on the first call and the same instance is returned afterwards.
        ' CrearLabelResumen calls this once, so the field exists before CargarHistorial writes to
        ' it without a null check.
        If LblEntradasValor Is Nothing Then
            LblEntradasValor = New Label With {
                .AutoSize = False,
                .Size = New Size(100, 30),
                .Margin = New Padding(0),
                .Font = New Font("Segoe UI", 12, FontStyle.Bold),
                .Text = "0",
                .TextAlign = ContentAlignment.MiddleLeft,
                .Tag = "Titulo Control"
            }
        End If
        Return LblEntradasValor
    End Function
    Private Function LblSalidasValorRef() As Label
        If LblSalidasValor Is Nothing Then
            LblSalidasValor = New Label With {
                .AutoSize = False,
                .Size = New Size(100, 30),
                .Margin = New Padding(0),
                .Font = New Font("Segoe UI", 12, FontStyle.Bold),
                .Text = "0",
                .TextAlign = ContentAlignment.MiddleLeft,
                .Tag = "Titulo Control"
            }
        End If
        Return LblSalidasValor
    End Function
    Private Function LblConsumoValorRef() As Label
        If LblConsumoValor Is Nothing Then
            LblConsumoValor = New Label With {
                .AutoSize = False,
                .Size = New Size(100, 30),
                .Margin = New Padding(0),
                .Font = New Font("Segoe UI", 12, FontStyle.Bold),
                .Text = "0",
                .TextAlign = ContentAlignment.MiddleLeft,
                .Tag = "Titulo Control"
            }
        End If
        Return LblConsumoValor
    End Function

    ' Helper: caja con un label pequeño arriba (titulo) y un valor grande abajo.
    ' Evita etiquetas ambiguas — el nombre va siempre indicado.
    Private Function CrearLabelResumen(titulo As String, valorFactory As Func(Of Label), Optional ancho As Integer = 180) As Panel
        Dim p As New Panel With {
            .Size = New Size(ancho, 50),
            .Margin = New Padding(8, 0, 8, 0)
        }
        Dim lblTitulo As New Label With {
            .Text = titulo,
            .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .AutoSize = False,
            .Size = New Size(ancho - 10, 20),
            .Location = New Point(0, 0),
            .TextAlign = ContentAlignment.MiddleLeft,
            .Tag = TAG_TITULO_CAMPO_PESTANA
        }
        ' The Location and Size set here override those from the factory.
        Dim lblValor As Label = valorFactory()
        lblValor.Location = New Point(0, 20)
        lblValor.Size = New Size(ancho - 10, 28)
        p.Controls.Add(lblTitulo)
        p.Controls.Add(lblValor)
        Return p
    End Function
    Private Function LblServicioValorRef() As Label
        If LblServicioValor Is Nothing Then
            LblServicioValor = New Label With {
                .AutoSize = False,
                .Size = New Size(410, 30),
                .Margin = New Padding(0),
                .Font = New Font("Segoe UI", 10, FontStyle.Bold),
                .Text = "-",
                .TextAlign = ContentAlignment.MiddleLeft,
                .Tag = "Titulo Control"
            }
        End If
        Return LblServicioValor
    End Function

    ' ================================================================================================
    '  TAB 2: HISTORIAL / KARDEX (movimientos de inventario, read-only)
    ' ================================================================================================
    Private Sub ConstruirTabKardex()
        Dim tab As New TabPage("Historial")
        tab.Padding = New Padding(8)
        tab.BackColor = Color.White

        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 1
        layout.RowCount = 3
        layout.BackColor = Color.White
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))   ' Selector de fechas
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 26))   ' Hint de anclaje al conteo
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))   ' Grilla kardex

        ' Selector de intervalo de fechas (controles inline, alineado a las otras pestañas)
        Dim pnlFechas As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        Dim lblDesdeHist As New Label With {.Text = "Desde:", .Font = New Font("Segoe UI", 12, FontStyle.Bold), .AutoSize = True,
            .Location = New Point(4, 12), .TextAlign = ContentAlignment.MiddleLeft, .Tag = "Titulo Control"}
        Dtp_HistDesde = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Font = New Font("Segoe UI", 9.5),
            .Location = New Point(lblDesdeHist.Right + 8, 8), .Size = New Size(130, 28), .Value = Date.Now.AddDays(-5)}
        AddHandler Dtp_HistDesde.ValueChanged, AddressOf Dtp_Hist_ValueChanged
        Dim lblHastaHist As New Label With {.Text = "Hasta:", .Font = New Font("Segoe UI", 12, FontStyle.Bold), .AutoSize = True,
            .Location = New Point(Dtp_HistDesde.Right + 12, 12), .TextAlign = ContentAlignment.MiddleLeft, .Tag = "Titulo Control"}
        Dtp_HistHasta = New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Font = New Font("Segoe UI", 9.5),
            .Location = New Point(lblHastaHist.Right + 8, 8), .Size = New Size(130, 28), .Value = Date.Now}
        AddHandler Dtp_HistHasta.ValueChanged, AddressOf Dtp_Hist_ValueChanged
        pnlFechas.Controls.Add(lblDesdeHist)
        pnlFechas.Controls.Add(Dtp_HistDesde)
        pnlFechas.Controls.Add(lblHastaHist)
        pnlFechas.Controls.Add(Dtp_HistHasta)
        layout.Controls.Add(pnlFechas, 0, 0)

        ' Hint: qué conteo ancla el historial del rango visible
        LblKardexHint = New Label With {
            .Dock = DockStyle.Fill,
            .Text = "Selecciona un insumo en la grilla.",
            .Font = New Font("Segoe UI", 9, FontStyle.Italic),
            .ForeColor = Color.FromArgb(120, 120, 120),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        layout.Controls.Add(LblKardexHint, 0, 1)

        Grid_Kardex = New DataGridView
        Grid_Kardex.Dock = DockStyle.Fill
        Grid_Kardex.AutoGenerateColumns = False
        Grid_Kardex.AllowUserToAddRows = False
        Grid_Kardex.AllowUserToDeleteRows = False
        Grid_Kardex.AllowUserToResizeRows = False
        Grid_Kardex.ReadOnly = True
        Grid_Kardex.RowHeadersVisible = False
        Grid_Kardex.MultiSelect = False
        Grid_Kardex.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid_Kardex.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Grid_Kardex.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Grid_Kardex.Font = New Font("Segoe UI", 9.5)
        Grid_Kardex.BackgroundColor = Color.White
        Grid_Kardex.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        Grid_Kardex.RowTemplate.Height = 32

        Dim colF As New DataGridViewTextBoxColumn With {.Name = "Fecha", .HeaderText = "Fecha", .ReadOnly = True, .FillWeight = 16}
        Dim colT As New DataGridViewTextBoxColumn With {.Name = "Tipo", .HeaderText = "Tipo", .ReadOnly = True, .FillWeight = 20}
        Dim colD As New DataGridViewTextBoxColumn With {.Name = "Detalle", .HeaderText = "Detalle", .ReadOnly = True, .FillWeight = 40}
        Dim colC As New DataGridViewTextBoxColumn With {.Name = "Cantidad", .HeaderText = "Cant.", .ReadOnly = True, .FillWeight = 12}
        ' The sign is always shown: 2.5 prints '+2.5', -1 prints '-1' and 0 prints '0'.
        colC.DefaultCellStyle.Format = "+0.##;-0.##;0"
        colC.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Dim colS As New DataGridViewTextBoxColumn With {.Name = "Saldo", .HeaderText = "Saldo", .ReadOnly = True, .FillWeight = 12}
        colS.DefaultCellStyle.Format = "0.##"
        colS.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Grid_Kardex.Columns.Add(colF)
        Grid_Kardex.Columns.Add(colT)
        Grid_Kardex.Columns.Add(colD)
        Grid_Kardex.Columns.Add(colC)
        Grid_Kardex.Columns.Add(colS)
        AplicarEstiloDgvSecundario(Grid_Kardex)
        AplicarSeleccionOwnerDrawSecundario(Grid_Kardex)

        layout.Controls.Add(Grid_Kardex, 0, 2)

        tab.Controls.Add(layout)
        tabDetalle.TabPages.Add(tab)
    End Sub

    ' ================================================================================================
    '  TAB 3: DAÑOS DEL MES
    ' ================================================================================================
    Private Sub ConstruirTabDanos()
        Dim tab As New TabPage("Daños del mes")
        tab.Padding = New Padding(8)
        tab.BackColor = Color.White

        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 1
        layout.RowCount = 3
        layout.BackColor = Color.White
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))    ' Selector de mes (igual que las demás pestañas)
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))   ' Grilla
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 50))   ' Footer: total del mes en curso

        ' Selector de mes (toda la grilla se basa en el mes nada más)
        Dim pnlMes As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        Dim lblMes As New Label With {.Text = "Mes:", .Font = New Font("Segoe UI", 12, FontStyle.Bold), .AutoSize = True,
            .Location = New Point(4, 12), .TextAlign = ContentAlignment.MiddleLeft, .Tag = "Titulo Control"}
        ' Only year and month matter; CargarTabDanos reads the value as yyyy-MM and ignores the
        ' day.
        Dtp_DanosMes = New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "MMMM yyyy", .ShowUpDown = True,
            .Font = New Font("Segoe UI", 9.5), .Location = New Point(lblMes.Right + 8, 8), .Size = New Size(160, 28), .Value = Date.Now}
        AddHandler Dtp_DanosMes.ValueChanged, Sub()
                                                  Try
                                                      CargarTabDanos()
                                                  Catch
                                                  End Try
                                              End Sub
        pnlMes.Controls.Add(lblMes)
        pnlMes.Controls.Add(Dtp_DanosMes)
        layout.Controls.Add(pnlMes, 0, 0)

        Grid_Danos = New DataGridView
        Grid_Danos.Dock = DockStyle.Fill
        Grid_Danos.AllowUserToAddRows = False
        Grid_Danos.AllowUserToDeleteRows = False
        Grid_Danos.AllowUserToResizeRows = False
        Grid_Danos.ReadOnly = True
        Grid_Danos.RowHeadersVisible = False
        Grid_Danos.MultiSelect = False
        Grid_Danos.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid_Danos.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Grid_Danos.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Grid_Danos.Font = New Font("Segoe UI", 9.5)
        Grid_Danos.BackgroundColor = Color.White
        Grid_Danos.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        Grid_Danos.RowTemplate.Height = 32
        layout.Controls.Add(Grid_Danos, 0, 1)

        Dim pnlFoot As New Panel With {.Dock = DockStyle.Fill}
        LblTotalDanosFooter = New Label With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 12, FontStyle.Bold),
            .Text = "Costeo Daños: -$0",
            .TextAlign = ContentAlignment.MiddleRight,
            .Padding = New Padding(0, 0, 12, 0),
            .Tag = "Titulo Control"
        }
        pnlFoot.Controls.Add(LblTotalDanosFooter)
        layout.Controls.Add(pnlFoot, 0, 2)

        tab.Controls.Add(layout)
        tabDetalle.TabPages.Add(tab)
    End Sub

    ' ================================================================================================
    '  TAB 4: SEGUIMIENTO DE EMPAQUES (mes)
    '  - Tabla DIARIA (una fila por día con datos), más reciente arriba.
    '  - Cuenta por día: ventas "llevar/domicilio/recoger" (las que DEBEN llevar empaque) vs. cuántas SÍ
    '    descontaron empaque. Si no cuadra → DESCUADRE (algo de empaque no se descontó).
    ' ================================================================================================
    Private Sub ConstruirTabEmpaques()
        Dim tab As New TabPage("Empaques")
        tab.Padding = New Padding(8)
        tab.BackColor = Color.White

        Dim layout As New TableLayoutPanel()
        layout.Dock = DockStyle.Fill
        layout.ColumnCount = 1
        layout.RowCount = 3
        layout.BackColor = Color.White
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))   ' Selector de mes
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))   ' Grilla diaria
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 50))   ' Footer: estado del mes

        ' Selector de mes
        Dim pnlMes As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        Dim lblMes As New Label With {.Text = "Mes:", .Font = New Font("Segoe UI", 12, FontStyle.Bold), .AutoSize = True,
            .Location = New Point(4, 12), .TextAlign = ContentAlignment.MiddleLeft, .Tag = "Titulo Control"}
        ' Only year and month are used; CargarTabEmpaques starts from day 1 of this value.
        Dtp_EmpaquesMes = New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "MMMM yyyy", .ShowUpDown = True,
            .Font = New Font("Segoe UI", 9.5), .Location = New Point(lblMes.Right + 8, 8), .Size = New Size(160, 28), .Value = Date.Now}
        AddHandler Dtp_EmpaquesMes.ValueChanged, Sub()
                                                     Try
                                                         CargarTabEmpaques()
                                                     Catch
                                                     End Try
                                                 End Sub
        pnlMes.Controls.Add(lblMes)
        pnlMes.Controls.Add(Dtp_EmpaquesMes)
        layout.Controls.Add(pnlMes, 0, 0)

        Grid_Empaques = New DataGridView
        Grid_Empaques.Dock = DockStyle.Fill
        Grid_Empaques.AllowUserToAddRows = False
        Grid_Empaques.AllowUserToDeleteRows = False
        Grid_Empaques.AllowUserToResizeRows = False
        Grid_Empaques.ReadOnly = True
        Grid_Empaques.RowHeadersVisible = False
        Grid_Empaques.MultiSelect = False
        Grid_Empaques.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid_Empaques.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Grid_Empaques.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Grid_Empaques.Font = New Font("Segoe UI", 9.5)
        Grid_Empaques.BackgroundColor = Color.White
        Grid_Empaques.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        Grid_Empaques.RowTemplate.Height = 32
        layout.Controls.Add(Grid_Empaques, 0, 1)

        Dim pnlFoot As New Panel With {.Dock = DockStyle.Fill}
        LblEmpaquesFooter = New Label With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 12, FontStyle.Bold),
            .Text = "-",
            .TextAlign = ContentAlignment.MiddleRight,
            .Padding = New Padding(0, 0, 12, 0),
            .Tag = "Titulo Control"
        }
        pnlFoot.Controls.Add(LblEmpaquesFooter)
        layout.Controls.Add(pnlFoot, 0, 2)

        tab.Controls.Add(layout)
        tabDetalle.TabPages.Add(tab)
    End Sub

    ' ================================================================================================
    '  HANDLERS: ciclo de vida y eventos UI
    ' ================================================================================================
    Private Sub FrmInventarioHubV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' LogHubError also works as a step trace: each open appends these entries to the log even
        ' when nothing fails.
        LogHubError("Load-START", Nothing,
                    String.Format("thread={0} pageSize={1}",
                                  Thread.CurrentThread.ManagedThreadId, _pageSize))
        Try
            ' Si la configuración 'Verificacion_Prioritaria' está en Si y no hay verificación registrada
            ' hoy, se obliga a hacer la verificación del día antes de consultar el inventario.
            If VerificacionPendienteHoy() Then
                MessageBox.Show("La configuración exige hacer la VERIFICACIÓN de inventario del día antes de consultar el inventario." & vbCrLf & vbCrLf &
                                "Abre Inventario → Verificación, realiza el conteo del día y vuelve.",
                                "Verificación pendiente", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Close is posted so it runs after Load returns, and the Return skips the rest of
                ' the setup.
                Me.BeginInvoke(New Action(Sub() Me.Close()))
                Return
            End If

            ' ORDEN IMPORTANTE: primero se carga el DATO en la grilla, recién después se pasa a
            ' modo vista vía EnterViewMode().
            LogHubError("Load-step1-InicializarFormularioBase", Nothing, "antes")
            InicializarFormularioBase()
            ' Cargar datos: la grilla queda con DataSource y LoadPage dispara la carga del detalle
            ' de la primera fila.
            LogHubError("Load-step2-LoadPage", Nothing, "antes")
            LoadPage(1)
            ' Modo vista: el listado superior en readonly, el detalle con sus pestañas
            LogHubError("Load-step3-EnterViewMode", Nothing,
                        String.Format("ListaItems.Rows.Count={0}", ListaItems.Rows.Count))
            EnterViewMode()
            ' EnterViewMode vacia la pestaña Ventas (LimpiarCamposDetalle): se carga de nuevo para el insumo elegido.
            CargarHistorial(_selectedInsumoId, RangoVentasIni(), RangoVentasFin())
            ' V1.5: Ocultar los botones de ítem (Nuevo/Guardar/Cancelar/Eliminar);
            ' inventario NO se administra por CRUD — los insumos se borran desde Insumos.
            LogHubError("Load-step4-OcultarBotonesCRUD", Nothing, "antes")
            OcultarBotonesCRUD()
            LogHubError("Load-step5-CargarTabDanos", Nothing, "antes")
            ' LoadPage already loaded damages for the first row; this runs again after the mode
            ' change. The packaging tab does not depend on the selected supply.
            CargarTabDanos()
            LogHubError("Load-step5b-CargarTabEmpaques", Nothing, "antes")
            CargarTabEmpaques()
            LogHubError("Load-step6-MostrarFormularioBase", Nothing, "antes")
            MostrarFormularioBase()
            LogHubError("Load-END", Nothing,
                        String.Format("OK final ListaItems.Rows.Count={0}", ListaItems.Rows.Count))
        Catch ex As Exception
            ' Only failures outside the tab loaders arrive here, since each loader catches its
            ' own.
            LogHubError("Load-CATCH", ex, "Form_Load excepcion")
            MessageBox.Show("Error inicializando Inventario HUB V1.5: " & ex.Message,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' True cuando 'Verificacion_Prioritaria' = Si y NO existe verificación del inventario registrada HOY.
    ' (No distingue por tipo de dispositivo ni permisos.)
    Private Function VerificacionPendienteHoy() As Boolean
        Try
            Dim prioritaria As String = ConfigurationService.Instance.GetConfigValue("Verificacion_Prioritaria", "No")
            ' Only 'Si', trimmed and ignoring case, turns the check on; a missing or NULL value
            ' counts as 'No'.
            If Not String.Equals((If(prioritaria, "No")).Trim, "Si", StringComparison.OrdinalIgnoreCase) Then Return False
            ' date('now','localtime') uses the machine's local day. Any verification row dated
            ' today, for any supply, lifts the block.
            Dim obj = DataService.ExecuteScalar("SELECT COUNT(*) FROM verificacion_inventario WHERE date(fecha) = date('now','localtime')")
            Dim hoy As Integer = If(obj IsNot Nothing AndAlso Not IsDBNull(obj), Convert.ToInt32(obj), 0)
            Return hoy = 0
        Catch
            ' A failed check never blocks the form.
            Return False
        End Try
    End Function

    ' V1.5: Oculta botones CRUD del ítem (Nuevo, Guardar, Cancelar, Eliminar) — el inventario
    ' no se crea por nuevo ítem; el insumo sólo se borra desde la sección Insumos.
    Private Sub OcultarBotonesCRUD()
        Try
            If BtnNuevo IsNot Nothing Then BtnNuevo.Visible = False
            If BtnGuardar IsNot Nothing Then BtnGuardar.Visible = False
            If BtnCancelar IsNot Nothing Then BtnCancelar.Visible = False
            If BtnEliminar IsNot Nothing Then BtnEliminar.Visible = False
        Catch ex As Exception
            ' En caso los controles no existan, se ignora.
        End Try
    End Sub

    Private Sub ActualizarTotalAvaluoFooter()
        Try
            ' The footer counts only active supplies, with a NULL activo counting as active. The
            ' list and pager count every row of Insumos.
            Dim countObj = DataService.ExecuteScalar("SELECT COUNT(*) FROM insumos WHERE COALESCE(activo, 1) = 1")
            Dim cantInsumos As Integer = If(countObj Is Nothing OrElse IsDBNull(countObj), 0, Convert.ToInt32(countObj))

            ' Recordamos el conteo total de insumos activos
            _insumosCount = cantInsumos

            ' V1.5: Total de Avalúo calculado como la sumatoria de (Inventario × Costo) por insumo
            ' y NO por el campo cacheado `avaluo`.
            Dim avaluoObj = DataService.ExecuteScalar("SELECT COALESCE(SUM(COALESCE(inventario, 0) * COALESCE(costo, 0)), 0) FROM insumos WHERE COALESCE(activo, 1) = 1")
            Dim totalAvaluo As Decimal = If(avaluoObj Is Nothing OrElse IsDBNull(avaluoObj), 0D, Convert.ToDecimal(avaluoObj))

            If lblTotal IsNot Nothing Then
                Dim culture As New CultureInfo("es-CO")
                lblTotal.Text = $"{cantInsumos} insumos | Total Avalúo: {totalAvaluo.ToString("C0", culture)}"
                ' El escalado DPI de la base fija el ancho de las etiquetas; este texto es mas largo que el inicial.
                lblTotal.Width = TextRenderer.MeasureText(lblTotal.Text, lblTotal.Font).Width
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Carga la pestaña Ventas del insumo seleccionado en el rango Dtp_Fecha..Dtp_FechaFin:
    '  - Grilla: productos cuya receta usa el insumo, con sus ventas del rango y el consumo resultante.
    '  - Footer: entradas y salidas de inventario del rango, consumo total y ventas por tipo de servicio.
    Private Sub CargarHistorial(insumoId As Long, fechaIni As Date, fechaFin As Date)
        Try
            Grid_Historial.DataSource = Nothing
            Grid_Historial.Columns.Clear()
            LblEntradasValor.Text = "0"
            LblSalidasValor.Text = "0"
            LblConsumoValor.Text = "0"

            ' The three totals are reset before the id check, so no selected supply leaves zeros
            ' on screen. LblServicioValor is not reset here; it keeps its text until step 3
            ' replaces it.
            If insumoId <= 0 Then Return

            ' Si las fechas llegan invertidas, normalizamos para evitar carga nula (igual que CargarKardex)
            If fechaFin < fechaIni Then fechaFin = fechaIni

            Dim fi As String = fechaIni.ToString("yyyy-MM-dd")
            Dim ff As String = fechaFin.ToString("yyyy-MM-dd")

            ' 1) Productos relacionados con este insumo (según recetas), con la cantidad del insumo
            '    que requiere cada producto.
            Dim dtRelacionados As DataTable = DataService.ExecuteQuery(
                "SELECT p.id AS producto_id, p.nombre AS Producto, COALESCE(r.cantidad, 0) AS Cantidad " &
                "FROM recetas r " &
                "INNER JOIN productos p ON p.id = r.producto_id " &
                "WHERE r.insumo_id = " & insumoId & " " &
                "ORDER BY p.nombre")

            Grid_Historial.AutoGenerateColumns = False
            Dim colProd As New DataGridViewTextBoxColumn With {
                .Name = "Producto", .DataPropertyName = "Producto", .HeaderText = "Producto",
                .ReadOnly = True, .FillWeight = 50}
            Dim colCant As New DataGridViewTextBoxColumn With {
                .Name = "Cantidad", .DataPropertyName = "Cantidad", .HeaderText = "Cant.",
                .ReadOnly = True, .FillWeight = 15}
            colCant.DefaultCellStyle.Format = "N2"
            colCant.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colVentas As New DataGridViewTextBoxColumn With {
                .Name = "Ventas", .HeaderText = "Ventas",
                .ReadOnly = True, .FillWeight = 15}
            colVentas.DefaultCellStyle.Format = "N0"
            colVentas.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colConsumo As New DataGridViewTextBoxColumn With {
                .Name = "Consumo", .HeaderText = "Consumo",
                .ReadOnly = True, .FillWeight = 20}
            colConsumo.DefaultCellStyle.Format = "N2"
            colConsumo.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Grid_Historial.Columns.Add(colProd)
            Grid_Historial.Columns.Add(colCant)
            Grid_Historial.Columns.Add(colVentas)
            Grid_Historial.Columns.Add(colConsumo)
            AplicarEstiloDgvSecundario(Grid_Historial)
            AplicarSeleccionOwnerDrawSecundario(Grid_Historial)

            Grid_Historial.DataSource = dtRelacionados

            ' Totaliza el consumo del panel (la suma de las filas relacionadas)
            '    Consumo por producto = ventas del producto en el rango × unidades del insumo por producto
            Dim totalConsumoGrid As Decimal = 0D
            ' Ventas and Consumo have no DataPropertyName, so their values are written into each
            ' grid row after binding, with one sum query per product. Example: 12 units sold of a
            ' product whose recipe uses 0.25 give Consumo 3.
            For Each rowRel As DataGridViewRow In Grid_Historial.Rows
                Dim dvRel As DataRowView = TryCast(rowRel.DataBoundItem, DataRowView)
                If dvRel IsNot Nothing Then
                    Dim prodIdRel As Long = Convert.ToInt64(dvRel.Row("producto_id"))
                    Dim cantRecetaRel As Decimal = Convert.ToDecimal(dvRel.Row("Cantidad"))
                    ' Sales are dated by v.fecha and annulled ones are excluded; a NULL estado
                    ' counts as valid.
                    Dim ventasObjRel = DataService.ExecuteScalar(
                        "SELECT COALESCE(SUM(COALESCE(vd.cantidad, 0)), 0) FROM venta_detalle vd " &
                        "INNER JOIN ventas v ON v.id = vd.venta_id " &
                        "WHERE date(v.fecha) >= '" & fi & "' AND date(v.fecha) <= '" & ff & "' " &
                        "  AND COALESCE(v.estado, '') <> 'anulada' " &
                        "  AND vd.producto_id = " & prodIdRel)
                    Dim ventasRel As Decimal = If(ventasObjRel Is Nothing OrElse IsDBNull(ventasObjRel), 0D, Convert.ToDecimal(ventasObjRel))
                    Dim consumoRel As Decimal = ventasRel * cantRecetaRel
                    totalConsumoGrid += consumoRel
                    rowRel.Cells("Ventas").Value = ventasRel
                    rowRel.Cells("Consumo").Value = consumoRel
                End If
            Next

            ' 2) Entradas y salidas de inventario del rango: ancladas a la fecha del movimiento.
            Dim entradasObj = DataService.ExecuteScalar("SELECT COALESCE(SUM(COALESCE(cantidad, 0)), 0) FROM movimientos_inventario " &
                "WHERE date(fecha) >= '" & fi & "' AND date(fecha) <= '" & ff & "' AND COALESCE(cantidad, 0) > 0 AND insumo_id = " & insumoId)
            ' Entries are movements with a positive cantidad and exits those with a negative one;
            ' zero rows fall into neither.
            Dim totalEntradas As Decimal = If(entradasObj Is Nothing OrElse IsDBNull(entradasObj), 0D, Convert.ToDecimal(entradasObj))

            Dim salidasObj = DataService.ExecuteScalar("SELECT COALESCE(SUM(COALESCE(cantidad, 0)), 0) FROM movimientos_inventario " &
                "WHERE date(fecha) >= '" & fi & "' AND date(fecha) <= '" & ff & "' AND COALESCE(cantidad, 0) < 0 AND insumo_id = " & insumoId)
            ' Exits are stored negative and shown as absolute values: -4 and -1.5 show as 5.50.
            Dim totalSalidas As Decimal = If(salidasObj Is Nothing OrElse IsDBNull(salidasObj), 0D, Math.Abs(Convert.ToDecimal(salidasObj)))

            LblEntradasValor.Text = totalEntradas.ToString("N2")
            LblSalidasValor.Text = totalSalidas.ToString("N2")

            ' El CONSUMO del panel: consumo de las ventas relacionadas en el rango
            LblConsumoValor.Text = totalConsumoGrid.ToString("N2")

            ' 3) Ventas por servicio: cantidad de ventas no anuladas del rango agrupadas por tipo
            Try
                ' A NULL or blank tipo is grouped as 'sin tipo', and groups run from most sales to
                ' fewest. The count covers every sale in the range, not only those using this
                ' supply.
                Dim dtServicio As DataTable = DataService.ExecuteQuery(
                    "SELECT COALESCE(NULLIF(TRIM(tipo),''),'sin tipo') AS t, COUNT(*) AS n " &
                    "FROM ventas WHERE date(fecha) >= '" & fi & "' AND date(fecha) <= '" & ff & "' " &
                    "AND COALESCE(estado,'') <> 'anulada' GROUP BY t ORDER BY n DESC")
                If LblServicioValor IsNot Nothing Then
                    If dtServicio IsNot Nothing AndAlso dtServicio.Rows.Count > 0 Then
                        Dim partes As New List(Of String)
                        For Each dr As DataRow In dtServicio.Rows
                            Dim tg As String = Convert.ToString(dr("t"))
                            ' t is never empty after NULLIF and COALESCE, so its first letter can
                            ' be capitalized: 'domicilio' with 7 sales shows 'Domicilio 7'.
                            partes.Add($"{Char.ToUpper(tg(0)) & tg.Substring(1)} {Convert.ToInt32(dr("n"))}")
                        Next
                        LblServicioValor.Text = String.Join("  ·  ", partes)
                    Else
                        LblServicioValor.Text = "-"
                    End If
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ' Recarga el kardex como reconstrucción desde el último conteo de verificación.
    '
    ' Estrategia "ancla y camina":
    '   1) Ancla = el último conteo físico de verificación (verificacion_inventario) anterior a la
    '      fecha inicial del rango. Ese conteo FÍSICO es la verdad de campo y la única fuente de saldo
    '      absoluto del historial.
    '   2) Se recolecta la actividad del insumo desde el ancla: movimientos de venta, movimientos
    '      operativos (sin los ajustes de verificación) y los conteos dentro del rango.
    '   3) Se reproduce la línea de tiempo en orden cronológico acumulando deltas; cada conteo
    '      muestra la diferencia real contra el saldo reconstruido y pasa a ser el nuevo saldo.
    '   4) Si no hay ningún conteo antes del rango, los saldos quedan en blanco hasta el primer
    '      conteo del rango.
    Private Sub CargarKardex(insumoId As Long)
        Try
            ' The grid is cleared first, so an early return or a swallowed error leaves it empty.
            Grid_Kardex.Rows.Clear()
            If insumoId <= 0 Then
                LblKardexHint.Text = "Selecciona un insumo en la grilla."
                LblKardexHint.Visible = True
                Return
            End If

            ' Vincula filas huérfanas (insumo_id NULL pero nombre_insumo ya existe) la primera vez —
            ' así la consulta por insumo_id atrapa TODOS los conteos.
            EnsureVerificacionRelink()

            ' Esta pestaña consulta su PROPIO rango (Dtp_Hist*).
            Dim fechaIniD As Date = RangoHistIni()
            Dim fechaFinD As Date = RangoHistFin()
            ' An inverted range collapses to the start day only.
            If fechaFinD < fechaIniD Then fechaFinD = fechaIniD
            Dim fi As String = fechaIniD.ToString("yyyy-MM-dd")
            Dim ff As String = fechaFinD.ToString("yyyy-MM-dd")

            ' --- 1) ANCLA: último conteo antes de la fecha inicial ---
            '     La cantidad del ancla es la VERDAD DEL CAMPO en ese punto. A partir de ahí se
            '     acumulan deltas en orden cronológico.
            Dim conteoAncla As Boolean = False
            Dim fechaAnclaTexto As String = ""
            Dim horaAncla As String = ""
            Dim cantidadAncla As Decimal = 0D

            ' The anchor must be strictly before fi, so a count on the first day of the range is a
            ' count row inside the range, not the anchor. Among several counts on the anchor day,
            ' the highest id wins, regardless of hora.
            Dim dtAncla As DataTable = DataService.ExecuteQuery(
                "SELECT date(fecha) AS f, COALESCE(hora,'') AS h, COALESCE(inventario_fisico,0) AS fisico " &
                "FROM verificacion_inventario WHERE insumo_id = " & insumoId & " AND date(fecha) < '" & fi & "' " &
                "ORDER BY date(fecha) DESC, id DESC LIMIT 1")
            If dtAncla IsNot Nothing AndAlso dtAncla.Rows.Count > 0 Then
                conteoAncla = True
                fechaAnclaTexto = Convert.ToString(dtAncla.Rows(0)("f"))
                horaAncla = NormalizarHora(Convert.ToString(dtAncla.Rows(0)("h")))
                cantidadAncla = Convert.ToDecimal(dtAncla.Rows(0)("fisico"))
            End If

            ' Activity is collected from the anchor's date, not from fi, so the deltas between the
            ' anchor and the range start still move the running balance. Rows dated before fi are
            ' applied but never painted. Without an anchor, collection starts at fi.
            Dim fechaInicio As String = If(conteoAncla, fechaAnclaTexto, fi)

            ' --- 2) Recolección de la actividad desde el ancla (o desde el rango si no hay ancla) ---
            '   Tres fuentes: (a) ventas, (b) movimientos operativos (sin ajustes de verificación),
            '   (c) conteos reales dentro del rango.
            ' Cada entrada: {fecha, hora, subtipo, valor, extra, nota}
            Dim actividad As New List(Of Object())

            ' (a) Movimientos de venta del insumo; emp = 1 cuando es un descuento de empaque
            Dim dtVend As DataTable = DataService.ExecuteQuery(
                "SELECT date(fecha) AS f, COALESCE(hora,'') AS h, COALESCE(cantidad,0) AS delta, " &
                "CASE WHEN COALESCE(nota,'') LIKE 'Descuento empaque%' THEN 1 ELSE 0 END AS emp " &
                "FROM movimientos_inventario WHERE insumo_id = " & insumoId & " AND tipo = 'Venta' " &
                "AND date(fecha) >= '" & fechaInicio & "' AND date(fecha) <= '" & ff & "'")
            If dtVend IsNot Nothing Then
                For Each r As DataRow In dtVend.Rows
                    ' subtipo 0 = delta de venta | subtipo 1 = movimiento operativo | subtipo 2 = conteo físico
                    actividad.Add({Convert.ToString(r("f")), NormalizarHora(Convert.ToString(r("h"))), 0, Convert.ToDecimal(r("delta")), Convert.ToInt32(r("emp")), Nothing})
                Next
            End If

            ' (b) Movimientos operativos (no ventas, no Verificación) desde el ancla
            Dim dtOps As DataTable = DataService.ExecuteQuery(
                "SELECT date(fecha) AS f, COALESCE(hora,'') AS h, tipo, COALESCE(cantidad,0) AS delta, COALESCE(nota,'') AS nota " &
                "FROM movimientos_inventario WHERE insumo_id = " & insumoId & " " &
                "AND COALESCE(tipo,'') <> 'Venta' AND NOT (tipo LIKE 'Ajuste%' AND COALESCE(nota,'') LIKE 'Verificacion%') " &
                "AND date(fecha) >= '" & fechaInicio & "' AND date(fecha) <= '" & ff & "'")
            ' The query above leaves out 'Ajuste...' movements whose nota starts with
            ' 'Verificacion'. Each count row already resets running to the physical amount, so
            ' applying those adjustments as well would count the same correction twice. Sales are
            ' also left out here because source (a) brings them in.
            If dtOps IsNot Nothing Then
                For Each r As DataRow In dtOps.Rows
                    actividad.Add({Convert.ToString(r("f")), NormalizarHora(Convert.ToString(r("h"))), 1,
                                   Convert.ToDecimal(r("delta")), Convert.ToString(r("tipo")), Convert.ToString(r("nota"))})
                Next
            End If

            ' (c) Conteos REALES de verificacion_inventario dentro del rango
            Dim dtConteos As DataTable = DataService.ExecuteQuery(
                "SELECT date(fecha) AS f, COALESCE(hora,'') AS h, COALESCE(inventario_fisico,0) AS fisico, " &
                "COALESCE(inventario_sistema,0) AS sistema FROM verificacion_inventario WHERE insumo_id = " & insumoId & " " &
                "AND date(fecha) >= '" & fi & "' AND date(fecha) <= '" & ff & "'")
            If dtConteos IsNot Nothing Then
                For Each r As DataRow In dtConteos.Rows
                    actividad.Add({Convert.ToString(r("f")), NormalizarHora(Convert.ToString(r("h"))), 2,
                                   Convert.ToDecimal(r("fisico")), Convert.ToDecimal(r("sistema")), Nothing})
                Next
            End If

            ' --- 3) Orden cronológico: fecha y hora ---
            actividad.Sort(Function(a, b)
                               Dim cf As Integer = String.Compare(CStr(a(0)), CStr(b(0)), StringComparison.Ordinal)
                               If cf <> 0 Then Return cf
                               Return String.Compare(CStr(a(1)), CStr(b(1)), StringComparison.Ordinal)
                           End Function)

            ' --- 4) Reproducción: línea de tiempo y pintado ---
            '      ancla = verdad del campo, se acumulan deltas, los siguientes conteos son nuevos puntos
            '      de verdad. Las ventas consecutivas del mismo día se consolidan en UNA fila "Ventas"
            '      (y otra "Empaques" para los descuentos de empaque).
            Dim filas As New List(Of Object()) ' {fecha, tipo, detalle, cantidad, saldo}
            ' running starts at the anchor's physical amount. Without an anchor it starts at 0 but
            ' stays hidden until a count sets conteoActual.
            Dim running As Decimal = cantidadAncla
            Dim conteoActual As Boolean = conteoAncla
            If conteoAncla Then
                filas.Add({fechaAnclaTexto, "Conteo (ancla)",
                           String.Format("Punto de verdad: conteo fisico {0:0.##}", cantidadAncla) & If(horaAncla <> "", String.Format(" a las {0}", horaAncla), ""),
                           Nothing, cantidadAncla})
            End If

            ' acumuladores del tramo actual (mismo día)
            Dim fechaTramo As String = ""
            ' These are the counts and sums of the open day's tramo. Regular sales and packaging
            ' deductions are kept apart so each gets its own row.
            Dim ventasCantTramo As Integer = 0
            Dim ventasSumTramo As Decimal = 0D
            Dim vtCantTramo As Integer = 0
            Dim vtSumTramo As Decimal = 0D

            ' Cierra el tramo de ventas y empaques pendiente: emite UNA fila con el total consolidado
            ' si la fecha del tramo cae dentro del rango visible.
            Dim descargarTramo As Action =
                Sub()
                    If ventasCantTramo > 0 Then
                        running += ventasSumTramo
                        ' A tramo dated before fi still moves running but emits no row. Within one
                        ' tramo the Ventas row always comes before the Empaques row, whatever
                        ' their real order.
                        If String.Compare(fechaTramo, fi, StringComparison.Ordinal) >= 0 Then
                            ' Every Saldo is boxed to Object before the If. A plain If between a
                            ' Decimal and Nothing types as Decimal, which would turn the blank
                            ' balance into 0. Saldo stays blank until a count makes conteoActual
                            ' true.
                            filas.Add({fechaTramo, "Ventas",
                                       $"Ventas consolidadas ({ventasCantTramo} venta(s))",
                                       ventasSumTramo, If(conteoActual, CType(running, Object), Nothing)})
                        End If
                    End If
                    If vtCantTramo > 0 Then
                        running += vtSumTramo
                        If String.Compare(fechaTramo, fi, StringComparison.Ordinal) >= 0 Then
                            filas.Add({fechaTramo, "Empaques",
                                       $"Empaques llevar/domicilio ({vtCantTramo} mov.)",
                                       vtSumTramo, If(conteoActual, CType(running, Object), Nothing)})
                        End If
                    End If
                    fechaTramo = ""
                    ventasCantTramo = 0
                    ventasSumTramo = 0D
                    vtCantTramo = 0
                    vtSumTramo = 0D
                End Sub

            For Each a As Object() In actividad
                Dim fecha As String = CStr(a(0))
                Dim hora As String = CStr(a(1))
                Dim subtipo As Integer = CInt(a(2))
                ' Dates are yyyy-MM-dd text, so ordinal order matches date order.
                Dim enRango As Boolean = (String.Compare(fecha, fi, StringComparison.Ordinal) >= 0)

                ' La actividad del día del ancla hasta su hora ya está incluida en el conteo ancla
                If Not conteoAncla OrElse fecha <> fechaAnclaTexto OrElse String.Compare(hora, horaAncla, StringComparison.Ordinal) > 0 Then
                    If subtipo = 0 Then
                        ' delta de venta: se acumula en el tramo del día y se pinta consolidada
                        If ventasCantTramo + vtCantTramo > 0 AndAlso fechaTramo <> fecha Then descargarTramo()
                        fechaTramo = fecha
                        ' a(4) is the emp flag from query (a): 1 when the nota starts with
                        ' 'Descuento empaque'.
                        If CInt(a(4)) = 1 Then
                            ' delta de descuento de empaque
                            vtCantTramo += 1
                            vtSumTramo += CDec(a(3))
                        Else
                            ventasCantTramo += 1
                            ventasSumTramo += CDec(a(3))
                        End If
                    ElseIf subtipo = 1 Then
                        ' Pending sales are flushed first, so the balance shown after this
                        ' movement already includes them.
                        descargarTramo()
                        Dim d As Decimal = CDec(a(3))
                        running += d
                        If enRango Then
                            Dim tipoOp As String = CStr(a(4))
                            Dim notaOp As String = CStr(a(5))
                            filas.Add({fecha, NombreLegibleTipoMovimiento(tipoOp),
                                       NombreLegibleTipoMovimiento(tipoOp) & If(String.IsNullOrWhiteSpace(notaOp), "", " -- " & notaOp),
                                       d, If(conteoActual, CType(running, Object), Nothing)})
                        End If
                    Else
                        ' subtipo = 2 : conteo físico de verificación (nuevo punto de verdad)
                        descargarTramo()
                        Dim fis As Decimal = CDec(a(3))
                        Dim difReal As Decimal
                        Dim nota As String
                        Dim cantMostrada As Object = Nothing
                        ' Without a known balance there is nothing to compare against, so the
                        ' first count shows no amount and only fixes the balance.
                        If conteoActual Then
                            ' diferencia real vs. el stock reconstruido
                            difReal = fis - running
                            nota = $"Conteo verificacion -- fisico {fis:0.##} (dif real {difReal:+0.##;-0.##;0})"
                            cantMostrada = difReal
                        Else
                            ' primer conteo visible: solo sirve de punto de inicio del kardex
                            nota = $"Conteo verificacion -- fisico {fis:0.##} (primer punto de verdad)"
                        End If
                        ' Counts are queried only inside the visible range, so enRango is always
                        ' true for them.
                        If enRango Then
                            filas.Add({fecha, "Conteo", nota, cantMostrada, fis})
                        End If
                        ' Every count replaces running with the physical amount, whether or not a
                        ' balance was known before.
                        running = fis
                        conteoActual = True
                    End If
                End If
            Next
            ' Flushes the last day's sales, which no later entry closed.
            descargarTramo()

            ' Cola: si el estado reconstruido no cuadra con el inventario actual, queda un desfase
            ' pendiente de registrar — se anota como una fila "Desfase" al final del rango visible.
            If conteoActual AndAlso fechaFinD >= Date.Now.Date Then
                Dim invActualObj = DataService.ExecuteScalar("SELECT COALESCE(inventario, 0) FROM insumos WHERE id = " & insumoId)
                Dim invActual As Decimal = If(invActualObj Is Nothing OrElse IsDBNull(invActualObj), 0D, Convert.ToDecimal(invActualObj))
                Dim desfase As Decimal = invActual - running
                ' Differences under 0.005 are ignored because Saldo shows at most two decimals.
                If Math.Abs(desfase) > 0.005D Then
                    filas.Add({DateTime.Now.ToString("yyyy-MM-dd"), "Desfase",
                               $"Desfase sin registrar: inventario actual {invActual:0.##} vs reconstruido {running:0.##}",
                               desfase, invActual})
                End If
            End If

            ' Pinta las filas: la más reciente arriba
            For i As Integer = filas.Count - 1 To 0 Step -1
                Dim f As Object() = filas(i)
                AgregarFilaKardex(CStr(f(0)), CStr(f(1)), CStr(f(2)), f(3), f(4))
            Next

            ' Hint sobre el conteo que ancla este historial
            If conteoAncla Then
                LblKardexHint.Text = String.Format("Anclado al conteo del {0}", fechaAnclaTexto) &
                    If(horaAncla <> "", String.Format(" {0}", horaAncla), "") &
                    String.Format(" (fisico {0:0.##}). Saldos reconstruidos hacia adelante desde ese punto de verdad.", cantidadAncla)
                LblKardexHint.Visible = True
            ElseIf conteoActual Then
                LblKardexHint.Text = "Sin conteo previo al rango: saldos desde el primer conteo del rango."
                LblKardexHint.Visible = True
            ElseIf filas.Count > 0 Then
                LblKardexHint.Text = "Sin conteo de referencia: realiza una verificacion fisica para anclar el historial (saldos en blanco)."
                LblKardexHint.Visible = True
            Else
                LblKardexHint.Text = "Sin movimientos ni conteos en el rango para este insumo."
                LblKardexHint.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Vincula las filas de verificación ya existentes que quedaron huérfanas (insumo_id NULL) pero
    ' cuyo nombre_insumo coincide con un insumo. Sin esto, esos conteos quedan invisibles para el
    ' kardex (que asocia vía insumo_id). Corre una sola vez por sesión de la app.
    Private Sub EnsureVerificacionRelink()
        If _verifRelinkDone Then Return
        ' The flag is Shared and is set before the UPDATE. The relink therefore runs at most once
        ' per process, across every instance of this form, even when the UPDATE fails.
        _verifRelinkDone = True
        Try
            ' The EXISTS test leaves rows whose nombre_insumo matches no supply untouched instead
            ' of writing NULL into them again. Names compare after trim() and lower(). If several
            ' supplies share a name, SQLite takes the first row the subquery returns. SQLite
            ' lower() folds only ASCII letters, so accented letters must already match in case.
            DataService.ExecuteNonQuery("UPDATE verificacion_inventario " &
                "SET insumo_id = (SELECT i.id FROM insumos i WHERE lower(trim(i.nombre)) = lower(trim(verificacion_inventario.nombre_insumo))) " &
                "WHERE insumo_id IS NULL AND TRIM(COALESCE(nombre_insumo,'')) <> '' AND EXISTS (SELECT 1 FROM insumos i2 WHERE lower(trim(i2.nombre)) = lower(trim(verificacion_inventario.nombre_insumo)))")
        Catch ex As Exception
        End Try
    End Sub

    ' Normaliza la hora guardada: SQLite puede guardar hh:mm:ss o, si el campo ingresó como
    ' Time, la fecha base 1899-12-30 + hora. En ese caso se muestra solo HH:mm.
    Private Shared Function NormalizarHora(ByVal h As String) As String
        If String.IsNullOrWhiteSpace(h) Then Return ""
        h = h.Trim()
        ' Example: the 1899 base-date form with 10:27:43 gives '10:27'. Any other stored form is
        ' returned unchanged, seconds included, and that matters for the ordinal hour comparisons
        ' in CargarKardex.
        If h.StartsWith("1899") Then
            ' Forma "1899-12-30 10:27:43" → toma lo que está después de la fecha
            Dim sp = h.IndexOf(" "c)
            ' At least five characters must follow the space; a shorter value yields an empty
            ' hour.
            If sp >= 0 AndAlso h.Length >= sp + 6 Then Return h.Substring(sp + 1, 5)
            Return ""
        End If
        Return h
    End Function

    Private Sub AgregarFilaKardex(fecha As String, tipo As String, detalle As String, cantidad As Object, saldo As Object)
        Dim rowIdx As Integer = Grid_Kardex.Rows.Add()
        Grid_Kardex.Rows(rowIdx).Cells("Fecha").Value = fecha
        Grid_Kardex.Rows(rowIdx).Cells("Tipo").Value = tipo
        Grid_Kardex.Rows(rowIdx).Cells("Detalle").Value = detalle
        ' Nothing becomes DBNull so the cell shows empty instead of a value.
        Grid_Kardex.Rows(rowIdx).Cells("Cantidad").Value = If(cantidad Is Nothing, DBNull.Value, cantidad)
        Grid_Kardex.Rows(rowIdx).Cells("Saldo").Value = If(saldo Is Nothing, DBNull.Value, saldo)
    End Sub

    ' Convierte códigos internos (ej. "Dano", "Ajuste-Dano", "compra") en nombres legibles
    '    para el kardex sin perder la semántica del campo en BD.
    Private Shared Function NombreLegibleTipoMovimiento(tipo As String) As String
        ' Option Compare Text at the top of the file makes these string cases ignore case, so
        ' 'COMPRA' also becomes 'Compra'. Codes not listed go to
        ' MovimientoInventarioService.TipoCanonicoDominio.
        Select Case tipo
            Case "compra" : Return "Compra"
            Case "Venta" : Return "Venta"
            Case "Dano" : Return "Daño"
            Case "Ajuste-Dano" : Return "Ajuste (daño)"
            Case "Ajuste-Verificacion" : Return "Ajuste (verificacion)"
            Case "Ajuste-Anulacion" : Return "Reversion (venta anulada)"
            Case "Ajuste-Reactivacion" : Return "Re-aplicacion (venta reactivada)"
            Case Else : Return MovimientoInventarioService.TipoCanonicoDominio(tipo)
        End Select
    End Function

    ' ================================================================================================
    '  TAB 3: DAÑOS DEL MES (CARGAR)
    ' ================================================================================================
    ' Carga la grilla y el footer "Costeo Daños: -$" con:
    '   - Costeo Daños: el dinero perdido por inventario dañado (suma de costos).
    '   - Desglose por colaborador (máximo 3, los de más pérdidas), con el monto perdido por cada uno:
    '     "Costeo Daños: -$47.500   ·   Colaborador A -$42.000  ·  Colaborador B -$5.500"
    '   - Un daño se atribuye a quien lo reportó (usuario_id del movimiento).
    Private Sub CargarTabDanos()
        Try
            Grid_Danos.DataSource = Nothing
            Grid_Danos.Columns.Clear()
            LblTotalDanosFooter.Text = "Costeo Daños: -$0"

            Dim mesStr As String = If(Dtp_DanosMes IsNot Nothing, Dtp_DanosMes.Value.ToString("yyyy-MM"), Date.Now.ToString("yyyy-MM"))
            ' With no supply selected, the tab lists the month's damages for every supply.
            Dim insumoFiltro As String = If(_selectedInsumoId > 0, " AND m.insumo_id = " & _selectedInsumoId & " ", " ")

            ' The LIKE 'yyyy-MM%' filter expects fecha stored as text that begins with year and
            ' month. Each loss is valued at the supply's current costo, so past months show at
            ' today's cost. Example: 2.5 units at costo 4000 give Costo 10000. Quantities are
            ' taken as absolute values whatever their sign. Three kinds count as damage: Dano,
            ' Ajuste-Dano, and verification adjustments whose nota starts with 'Verificacion:
            ' Danado'. Colaborador falls back from a non-blank nombre_completo to nombre, then to
            ' '(sin registro)'.
            Dim sql As String =
                "SELECT m.fecha AS Fecha, COALESCE(m.hora, '') AS Hora, " &
                "       COALESCE(i.nombre, '(sin insumo)') AS Insumo, " &
                "       COALESCE(NULLIF(TRIM(COALESCE(u.nombre_completo, '')), ''), u.nombre, '(sin registro)') AS Colaborador, " &
                "       ABS(COALESCE(m.cantidad, 0)) AS Cantidad, " &
                "       (ABS(COALESCE(m.cantidad, 0)) * COALESCE(i.costo, 0)) AS Costo, " &
                "       COALESCE(m.nota, '') AS Nota " &
                "FROM movimientos_inventario m " &
                "LEFT JOIN insumos i ON i.id = m.insumo_id " &
                "LEFT JOIN usuarios u ON u.id = m.usuario_id " &
                "WHERE m.fecha LIKE '" & mesStr & "%' " & insumoFiltro &
                "  AND (m.tipo = 'Dano' OR m.tipo = 'Ajuste-Dano' " &
                "       OR (m.tipo = 'Ajuste-Verificacion' AND m.nota LIKE 'Verificacion: Danado%')) " &
                "ORDER BY m.fecha DESC, m.hora DESC"

            Dim dt As DataTable = DataService.ExecuteQuery(sql)

            ' Grilla con las columnas del historial de daños:
            ' Fecha · Hora · Insumo · Colaborador · Cantidad · Costo · Nota
            Grid_Danos.AutoGenerateColumns = False
            Dim cultureChile As New CultureInfo("es-CO")
            Dim colFecha As New DataGridViewTextBoxColumn With {.Name = "Fecha", .DataPropertyName = "Fecha", .HeaderText = "Fecha", .ReadOnly = True, .FillWeight = 13}
            Dim colHora As New DataGridViewTextBoxColumn With {.Name = "Hora", .DataPropertyName = "Hora", .HeaderText = "Hora", .ReadOnly = True, .FillWeight = 9}
            Dim colInsumoD As New DataGridViewTextBoxColumn With {.Name = "Insumo", .DataPropertyName = "Insumo", .HeaderText = "Insumo", .ReadOnly = True, .FillWeight = 23}
            Dim colColabD As New DataGridViewTextBoxColumn With {.Name = "Colaborador", .DataPropertyName = "Colaborador", .HeaderText = "Colaborador", .ReadOnly = True, .FillWeight = 15}
            Dim colUnid As New DataGridViewTextBoxColumn With {.Name = "Cantidad", .DataPropertyName = "Cantidad", .HeaderText = "Cant.", .ReadOnly = True, .FillWeight = 11}
            colUnid.DefaultCellStyle.Format = "N2"
            colUnid.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colCosto As New DataGridViewTextBoxColumn With {.Name = "Costo", .DataPropertyName = "Costo", .HeaderText = "Costo", .ReadOnly = True, .FillWeight = 14}
            colCosto.DefaultCellStyle.Format = "C0"
            colCosto.DefaultCellStyle.FormatProvider = cultureChile
            colCosto.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colNota As New DataGridViewTextBoxColumn With {.Name = "Nota", .DataPropertyName = "Nota", .HeaderText = "Nota", .ReadOnly = True, .FillWeight = 15}
            Grid_Danos.Columns.Add(colFecha)
            Grid_Danos.Columns.Add(colHora)
            Grid_Danos.Columns.Add(colInsumoD)
            Grid_Danos.Columns.Add(colColabD)
            Grid_Danos.Columns.Add(colUnid)
            Grid_Danos.Columns.Add(colCosto)
            Grid_Danos.Columns.Add(colNota)
            AplicarEstiloDgvSecundario(Grid_Danos)
            AplicarSeleccionOwnerDrawSecundario(Grid_Danos)

            Grid_Danos.DataSource = dt

            ' Costeo Daños: total de pérdidas y desglose por colaborador que reportó el daño.
            ' De mayor a menor, hasta 3 en el footer.
            Dim totalDanos As Decimal = 0D
            Dim porDueno As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
            If dt IsNot Nothing Then
                For Each rowDano As DataRow In dt.Rows
                    Dim costo = rowDano("Costo")
                    If costo IsNot Nothing AndAlso Not IsDBNull(costo) Then
                        Dim c As Decimal = Convert.ToDecimal(costo)
                        totalDanos += c
                        ' Dueño = quien reportó el daño (usuario_id del movimiento → Colaborador)
                        Dim dueño As String = Convert.ToString(If(IsDBNull(rowDano("Colaborador")), "(sin registro)", rowDano("Colaborador")))
                        If String.IsNullOrWhiteSpace(dueño) Then dueño = "(sin registro)"
                        ' Names that differ only in case add into one entry, because the
                        ' dictionary ignores case.
                        porDueno(dueño) = If(porDueno.ContainsKey(dueño), porDueno(dueño), 0D) + c
                    End If
                Next
            End If
            ' The total is printed with a leading minus and no decimals.
            Dim txt As String = "Costeo Daños: -" & totalDanos.ToString("C0", cultureChile)
            If porDueno.Count > 0 Then
                ' OrderByDescending is stable, so staff with equal totals keep their order of
                ' first appearance in the date-descending rows.
                Dim topDuenos = porDueno.OrderByDescending(Function(kv) kv.Value).Take(3).ToList()
                Dim partes As New List(Of String)
                For Each kv As KeyValuePair(Of String, Decimal) In topDuenos
                    partes.Add($"{kv.Key} -{kv.Value.ToString("C0", cultureChile)}")
                Next
                ' Example: five staff with losses show the top three followed by ' (+2 más)'.
                Dim sufijo As String = If(porDueno.Count > 3, $" (+{porDueno.Count - 3} más)", "")
                txt &= "   ·   " & String.Join("  ·  ", partes) & sufijo
            End If
            LblTotalDanosFooter.Text = txt
        Catch ex As Exception
            ' Any failure replaces the footer with an error text.
            LblTotalDanosFooter.Text = "Costeo Daños: error"
        End Try
    End Sub

    ' ================================================================================================
    '  TAB 4: SEGUIMIENTO DE EMPAQUES (MES) — auditoría diaria de descuento de empaques
    ' ================================================================================================
    '  Cruza por día cuántas ventas "llevar/domicilio/recoger" DEBÍAN llevar empaque contra cuántas SÍ lo
    '  descontaron (movimiento tipo Venta + nota "Descuento empaque..."). Si por día no cuadra
    '  (más allá de la tolerancia) → DESCUADRE, para detectar visualmente un descuento fallido.
    Private Sub CargarTabEmpaques()
        Try
            Grid_Empaques.DataSource = Nothing
            Grid_Empaques.Columns.Clear()
            LblEmpaquesFooter.Text = "-"

            ' Empaques solo aplica al modo Comidas (AM/TD no manejan empaque llevar/domicilio)
            If Variables_Generales.Modo_Instalador = "AM" OrElse Variables_Generales.Modo_Instalador = "TD" Then
                LblEmpaquesFooter.Text = "El seguimiento de empaques aplica solo al modo Comidas"
                Return
            End If

            ' Rango del mes seleccionado (primer día ─ último día), inclusive
            Dim mes As Date = If(Dtp_EmpaquesMes IsNot Nothing, Dtp_EmpaquesMes.Value, Date.Now)
            ' Starting from day 1, adding one month and subtracting one day gives the month's last
            ' day: 28, 29, 30 or 31 as needed.
            Dim rIni As Date = New Date(mes.Year, mes.Month, 1)
            Dim fi As String = rIni.ToString("yyyy-MM-dd")
            Dim ff As String = rIni.AddMonths(1).AddDays(-1).ToString("yyyy-MM-dd")

            ' 1) Ventas que DEBEN llevar empaque (tipo llevar/domicilio/recoger, no anuladas) por día.
            Dim ventasPorFechaDebe As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            ' tipo is trimmed and lowered, so 'Llevar ' or 'DOMICILIO' also count. A NULL estado
            ' counts as not annulled.
            Dim dtDebe As DataTable = DataService.ExecuteQuery(
                "SELECT date(fecha) AS f, COUNT(*) AS n FROM ventas WHERE date(fecha) >= '" & fi & "' AND date(fecha) <= '" & ff &
                "' AND COALESCE(estado,'') <> 'anulada' AND LOWER(TRIM(COALESCE(tipo,''))) IN ('llevar','domicilio','recoger') GROUP BY date(fecha)")
            If dtDebe IsNot Nothing Then
                For Each r As DataRow In dtDebe.Rows
                    ventasPorFechaDebe(Convert.ToString(r("f"))) = Convert.ToInt32(r("n"))
                Next
            End If

            ' 2) Descuentos de empaque por día: ConEmp cuenta VENTAS distintas (una o más bolsas por
            '    venta = una venta con empaque) y Unidades suma los empaques descontados.
            '    Las ventas anuladas se excluyen.
            Dim conEmpPorFecha As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            Dim unidadesEmpPorFecha As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
            Dim dtDescuentos As DataTable = DataService.ExecuteQuery(
                "SELECT date(m.fecha) AS f, COUNT(DISTINCT m.venta_id) AS con_emp, SUM(ABS(COALESCE(m.cantidad, 0))) AS unidades " &
                "FROM movimientos_inventario m JOIN ventas v ON v.id = m.venta_id AND COALESCE(v.estado,'') <> 'anulada' " &
                "WHERE m.tipo = 'Venta' AND COALESCE(m.nota,'') LIKE 'Descuento empaque%' " &
                "AND date(m.fecha) >= '" & fi & "' AND date(m.fecha) <= '" & ff & "' GROUP BY date(m.fecha)")
            ' The join drops movements without a matching sale and those belonging to annulled
            ' sales. con_emp counts distinct sales, so a sale with three bags counts once in
            ' ConEmp and three times in Unidades.
            If dtDescuentos IsNot Nothing Then
                For Each r As DataRow In dtDescuentos.Rows
                    Dim fecha As String = Convert.ToString(r("f"))
                    conEmpPorFecha(fecha) = If(IsDBNull(r("con_emp")), 0, Convert.ToInt32(r("con_emp")))
                    unidadesEmpPorFecha(fecha) = If(IsDBNull(r("unidades")), 0D, Convert.ToDecimal(r("unidades")))
                Next
            End If

            ' 3) Construir tabla diaria: los días del mes con ventas o descuentos, más reciente arriba.
            '    (SortedSet mantiene las fechas únicas ordenadas en ascendente y Reverse() las invierte.)
            Dim fechas As New SortedSet(Of String)(StringComparer.Ordinal)
            ' A day with neither take-away sales nor deductions gets no row.
            For Each k In ventasPorFechaDebe.Keys : fechas.Add(k) : Next
            For Each k In conEmpPorFecha.Keys : fechas.Add(k) : Next
            Dim dtG As New DataTable
            dtG.Columns.Add("Fecha", GetType(String))
            dtG.Columns.Add("VentasEmp", GetType(Integer))
            dtG.Columns.Add("ConEmp", GetType(Integer))
            dtG.Columns.Add("SinEmp", GetType(Integer))
            dtG.Columns.Add("Unidades", GetType(Decimal))
            dtG.Columns.Add("Estado", GetType(String))
            ' Conteo de días con DESCUADRE
            Dim descuadresCount As Integer = 0
            ' Acumulado de empaques descontados en el mes
            Dim costoEmpaquesMes As Decimal = 0D
            ' SortedSet keeps the dates ascending; reversing them puts the newest day first.
            For Each fecha As String In fechas.Reverse()
                Dim debe As Integer = If(ventasPorFechaDebe.ContainsKey(fecha), ventasPorFechaDebe(fecha), 0)
                Dim conEmp As Integer = If(conEmpPorFecha.ContainsKey(fecha), conEmpPorFecha(fecha), 0)
                Dim unid As Decimal = If(unidadesEmpPorFecha.ContainsKey(fecha), unidadesEmpPorFecha(fecha), 0D)
                ' falta is negative when more sales deducted packaging than there were take-away
                ' sales. The absolute value is tested, so a surplus also counts as DESCUADRE.
                Dim falta As Integer = debe - conEmp
                ' Tolerancia: ±1 venta o 15% del día
                Dim tol As Decimal = Math.Max(1D, Math.Ceiling(debe * 0.15D))
                ' Diferencia más allá de la tolerancia: DESCUADRE
                Dim estado As String = If(Math.Abs(falta) <= tol, "OK", "DESCUADRE")
                If estado <> "OK" Then descuadresCount += 1
                ' This adds units, not money; the footer prints it as the packaging count.
                costoEmpaquesMes += unid
                dtG.Rows.Add(fecha, debe, conEmp, falta, unid, estado)
            Next

            Grid_Empaques.AutoGenerateColumns = False
            Grid_Empaques.Columns.Clear()
            Dim colFe As New DataGridViewTextBoxColumn With {.Name = "Fecha", .DataPropertyName = "Fecha", .HeaderText = "Fecha", .ReadOnly = True, .FillWeight = 16}
            Dim colDe As New DataGridViewTextBoxColumn With {.Name = "VentasEmp", .DataPropertyName = "VentasEmp", .HeaderText = "Ventas llevar/dom.", .ReadOnly = True, .FillWeight = 18}
            colDe.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colCe As New DataGridViewTextBoxColumn With {.Name = "ConEmp", .DataPropertyName = "ConEmp", .HeaderText = "Con empaque", .ReadOnly = True, .FillWeight = 15}
            colCe.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colSe As New DataGridViewTextBoxColumn With {.Name = "SinEmp", .DataPropertyName = "SinEmp", .HeaderText = "Sin empaque", .ReadOnly = True, .FillWeight = 15}
            colSe.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colUe As New DataGridViewTextBoxColumn With {.Name = "Unidades", .DataPropertyName = "Unidades", .HeaderText = "Empaques desc.", .ReadOnly = True, .FillWeight = 15}
            colUe.DefaultCellStyle.Format = "N0"
            colUe.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim colEs As New DataGridViewTextBoxColumn With {.Name = "Estado", .DataPropertyName = "Estado", .HeaderText = "Estado", .ReadOnly = True, .FillWeight = 15}
            Grid_Empaques.Columns.Add(colFe)
            Grid_Empaques.Columns.Add(colDe)
            Grid_Empaques.Columns.Add(colCe)
            Grid_Empaques.Columns.Add(colSe)
            Grid_Empaques.Columns.Add(colUe)
            Grid_Empaques.Columns.Add(colEs)
            AplicarEstiloDgvSecundario(Grid_Empaques)
            AplicarSeleccionOwnerDrawSecundario(Grid_Empaques)

            Grid_Empaques.DataSource = dtG

            ' Filas NO-OK: se colorea toda la fila para distinguirla claramente.
            For Each rowEmp As DataGridViewRow In Grid_Empaques.Rows
                ' A blank Estado is also painted as not OK.
                If Convert.ToString(If(rowEmp.Cells("Estado").Value, "")) <> "OK" Then
                    rowEmp.DefaultCellStyle.ForeColor = Color.FromArgb(180, 40, 40)
                    rowEmp.DefaultCellStyle.BackColor = Color.FromArgb(255, 243, 243)
                End If
            Next

            ' Footer: totales del mes + días con descuadre
            Dim ventasMes As Integer = 0
            For Each kv As KeyValuePair(Of String, Integer) In ventasPorFechaDebe
                ventasMes += kv.Value
            Next
            ' Example: '120 venta(s) empacable(s) · 118 empaque(s) · 2 dia(s) con DESCUADRE'.
            LblEmpaquesFooter.Text = $"Mes: {ventasMes} venta(s) empacable(s) · {costoEmpaquesMes:N0} empaque(s) · " &
                If(descuadresCount > 0, $"{descuadresCount} dia(s) con DESCUADRE", "sin descuadres")
        Catch ex As Exception
            LblEmpaquesFooter.Text = "Seguimiento empaques: error"
        End Try
    End Sub

    Private Sub Dtp_Fecha_ValueChanged(sender As Object, e As EventArgs)
        Try
            If _selectedInsumoId > 0 Then
                ' Refresca la pestaña Ventas con el nuevo rango
                CargarHistorial(_selectedInsumoId, RangoVentasIni(), RangoVentasFin())
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Picker de fechas de la pestaña Historial (kardex): cambiar fechas recarga la grilla de movimientos
    Private Sub Dtp_Hist_ValueChanged(sender As Object, e As EventArgs)
        Try
            If _selectedInsumoId > 0 Then
                CargarKardex(_selectedInsumoId)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Cmb_Insumo_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            ' This is set while code moves the combo; those changes must not reload the tabs.
            If _supressCmbInsumoSync Then Return
            Dim insumoNombre As String = If(Cmb_Insumo.SelectedItem?.ToString(), "")
            If String.IsNullOrWhiteSpace(insumoNombre) Then Return
            ' Names map to ids in PopulateCmbInsumoFromGrid. Of several supplies sharing a name,
            ' ignoring case, only the first id can be reached from here.
            If Not _cmbInsumoMap.ContainsKey(insumoNombre) Then Return
            Dim targetId As Long = _cmbInsumoMap(insumoNombre)
            ' Encuentro la fila del grid con ese insumo, la selecciono y recargo Ventas e Historial
            Dim encontrado As Boolean = False
            For Each r As DataGridViewRow In ListaItems.Rows
                Dim idColName As String = If(ListaItems.Columns.Contains("id"), "id", "ID")
                If r.Cells.Count = 0 OrElse Not ListaItems.Columns.Contains(idColName) Then Continue For
                Dim idVal As Object = r.Cells(idColName).Value
                If idVal IsNot Nothing AndAlso Not IsDBNull(idVal) AndAlso Convert.ToInt64(idVal) = targetId Then
                    r.Selected = True
                    If ListaItems.Columns.Contains("Insumo") Then ListaItems.CurrentCell = r.Cells("Insumo")
                    encontrado = True
                    _selectedInsumoId = targetId
                    ' Only Ventas and Historial are reloaded from the combo.
                    CargarHistorial(_selectedInsumoId, RangoVentasIni(), RangoVentasFin())
                    CargarKardex(_selectedInsumoId)
                    Exit For
                End If
            Next
            ' A supply outside the current page still drives Ventas and Historial.
            If Not encontrado Then
                _selectedInsumoId = targetId
                CargarHistorial(_selectedInsumoId, RangoVentasIni(), RangoVentasFin())
                CargarKardex(_selectedInsumoId)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' V1.5: Refresca los ítems del combo Insumo leyendo directo de la tabla `insumos`
    ' (insumos activos), para que siempre esté fresco sin depender del binding de la grilla.
    Private Sub PopulateCmbInsumoFromGrid()
        Try
            If Cmb_Insumo Is Nothing Then Return
            ' Items.Clear raises SelectedIndexChanged, and the flag keeps that from reloading the
            ' tabs. The Finally also clears the flag on the early Return below.
            _supressCmbInsumoSync = True
            Try
                Cmb_Insumo.Items.Clear()
                _cmbInsumoMap.Clear()
                Dim dtInsumos As DataTable = DataService.ExecuteQuery(
                    "SELECT id, nombre FROM insumos WHERE COALESCE(activo, 1) = 1 ORDER BY nombre")
                If dtInsumos Is Nothing OrElse dtInsumos.Rows.Count = 0 Then Return
                Dim items As New List(Of String)
                For Each r As DataRow In dtInsumos.Rows
                    Dim nombreInsumo As String = If(r("nombre")?.ToString(), "")
                    If Not String.IsNullOrWhiteSpace(nombreInsumo) Then
                        Dim idValue As Long = Convert.ToInt64(r("id"))
                        ' The map ignores case, so for a repeated name the first supply in name
                        ' order wins and later ones are not listed.
                        If Not _cmbInsumoMap.ContainsKey(nombreInsumo) Then
                            _cmbInsumoMap.Add(nombreInsumo, idValue)
                            items.Add(nombreInsumo)
                        End If
                    End If
                Next
                Cmb_Insumo.Items.AddRange(items.ToArray())
            Finally
                _supressCmbInsumoSync = False
            End Try
        Catch ex As Exception
        End Try
    End Sub

End Class
