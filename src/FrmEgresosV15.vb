' Runs a list-and-detail Windows Forms screen for egresos by supplying the FrmBaseListadoVisual
' overrides that build the detail tabs, shape the list grid, load a page, validate, save and
' delete. Filter values from the Zone B controls go through WhereBusquedaEgresos into both the row
' count and the paged query. Selecting a row reloads the header from the egresos table and then
' its line items through IEgresoItemsService. _egresoIdActual is the shared state between header
' and items: zero means no saved header, which keeps the items grid, the add button and the date
' picker locked. Option Compare Text makes the string = and <> comparisons in this file
' case-insensitive, so "activa" would match "Activa".
Option Compare Text

Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Egresos V1.5: UI de listado + detalle con TabControl ("Datos del egreso" + "Items").
''' Implementa la zona B de filtros (PERIODO dropdown) y 2 pestañas en zona C.
''' Hereda de FrmBaseListadoVisual siguiendo el patron de Plantillas Estandar Listado/Detalle.
''' </summary>
Public Class FrmEgresosV15
    Inherits FrmBaseListadoVisual

    ' Campos de cabecera
    Private tblDatos As TableLayoutPanel
    ''' <summary>
    ''' Header editors for the egreso being shown or created. They are filled by
    ''' CargarDatosDesdeFila, reset by LimpiarCamposDetalle and read by ValidarCamposRequeridos and
    ''' SaveItem.
    ''' </summary>
    Private CmbConcepto As ComboBox
    Private DtpFecha As DateTimePicker
    Private CmbMetodo As ComboBox
    Private CmbEstado As ComboBox
    Private TxtTotal As TextBox

    ' Pestaña Items — controles
    Private dgvItems As DataGridView
    Private lblBadge As Label
    Private btnAgregarItem As Button
    Private lblItemsHint As Label

    ' Servicio de items + estado interno
    Private _itemsSvc As IEgresoItemsService
    ''' <summary>
    ''' Bound as the DataSource of dgvItems. It is created together with _itemsSvc, so when one is
    ''' Nothing the other is too, and every item handler checks for this before touching the grid.
    ''' </summary>
    Private _items As BindingList(Of EgresoItemDto)
    ''' <summary>
    ''' Id of the egreso whose header is loaded. Zero means nothing has been saved yet. SaveItem,
    ''' CargarDatosDesdeFila and LimpiarCamposDetalle set it, and the items tab, the badge and the
    ''' enabled state of the date picker all depend on it.
    ''' </summary>
    Private _egresoIdActual As Integer = 0
    ''' <summary>
    ''' While True, the item grid handlers ignore events. It is raised while the bound list is
    ''' refilled or an item is replaced, so those programmatic changes do not trigger saves or
    ''' subtotal writes.
    ''' </summary>
    Private _suspenderEventos As Boolean

    ' Filter controls for Zone B
    Private _cmbPeriodo As ComboBox
    Private _cmbEstadoFiltro As ComboBox
    Private _dtpFechaIniFiltro As DateTimePicker
    Private _dtpFechaFinFiltro As DateTimePicker
    Private _txtConceptoFiltro As TextBox
    Private _cmbMetodoFiltro As ComboBox
    Private _btnBuscarCustom As Button

    ' B7 — Empty-state label (creado en ConstruirEmptyState)
    Private _lblEmptyState As Label

    ''' <summary>
    ''' The filter zone, empty state and first page load are built in the Load handler, not here.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' True makes the base form host the detail fields in tabs, so CrearTablaEnPestaña and
    ''' tabDetalle can be used in ConfigurarCamposDetalle and ConstruirPestañaItems.
    ''' </summary>
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Egresos V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "egreso"
    End Function

    ''' <summary>
    ''' Builds the "Datos del egreso" tab first and then the Items tab, which gives the tabs that
    ''' order. The KeyDown handlers chain Enter through concepto, fecha, metodo and total to
    ''' BtnGuardar.
    ''' </summary>
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' --- Pestaña 1 (Datos) ---
        Me.tblDatos = CrearTablaEnPestaña("Datos del egreso")

        ' Rubros are loaded right after the combo exists, so it is populated before any record is
        ' shown.
        Me.CmbConcepto = New NxComboBoxAutocomplete()
        AgregarFilaControlEnTabla(Me.tblDatos, "Concepto:", Me.CmbConcepto)
        ' Carga rubros antes de construir la pestaña de items
        CargarRubrosCombo()

        Me.DtpFecha = New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
        AgregarFilaControlEnTabla(Me.tblDatos, "Fecha:", Me.DtpFecha)

        Me.CmbMetodo = AgregarCampoComboEnTabla(Me.tblDatos, "Metodo:")
        Me.CmbMetodo.Items.AddRange(New Object() {"Caja", "Banco", "Transferencia", "Tarjeta", "Externo"})

        ' Estado only displays whether the loaded egreso is annulled. It is always disabled, and
        ' SaveItem never writes it.
        Me.CmbEstado = AgregarCampoComboEnTabla(Me.tblDatos, "Estado:")
        Me.CmbEstado.Items.AddRange(New Object() {"Activo", "Anulado"})
        Me.CmbEstado.SelectedIndex = 0
        Me.CmbEstado.Enabled = False

        Me.TxtTotal = AgregarCampoTextoEnTabla(Me.tblDatos, "Total:")
        Me.TxtTotal.TextAlign = HorizontalAlignment.Right
        ' On entry the pesos formatting is stripped and the text selected, so the user types over
        ' a plain number. On leave, AplicarFormatoPesos formats it again.
        AddHandler Me.TxtTotal.Enter, Sub(s, ev)
                                            Me.TxtTotal.Text = FrmBaseListadoVisual.LimpiarFormatoPesos(Me.TxtTotal.Text)
                                            Me.TxtTotal.SelectAll()
                                        End Sub
        AddHandler Me.TxtTotal.Leave, Sub(s, ev)
                                          AplicarFormatoPesos(Me.TxtTotal)
                                      End Sub

        ' UX: Enter salta al siguiente campo.
        ' Desde TxtTotal, Enter salta a BtnGuardar.
        AddHandler CmbConcepto.KeyDown, Sub(s, ke) AvanzarConEnter(ke, CmbConcepto, If(DtpFecha.Enabled, CType(DtpFecha, Control), CType(CmbMetodo, Control)))
        AddHandler DtpFecha.KeyDown, Sub(s, ke) AvanzarConEnter(ke, DtpFecha, CmbMetodo)
        AddHandler CmbMetodo.KeyDown, Sub(s, ke) AvanzarConEnter(ke, CmbMetodo, TxtTotal)
        AddHandler TxtTotal.KeyDown, Sub(s, ke) AvanzarConEnter(ke, TxtTotal, BtnGuardar)

        ' --- Pestaña 2 (Items) ---
        ConstruirPestañaItems()
    End Sub

    ''' <summary>
    ''' Moves focus from actual to siguiente on Enter. Marking the key handled and suppressing it
    ''' keeps Enter from doing anything else in the current control.
    ''' </summary>
    Private Sub AvanzarConEnter(ke As KeyEventArgs, actual As Control, siguiente As Control)
        If ke Is Nothing OrElse ke.KeyCode <> Keys.[Return] Then Return
        ' No interceptar Enter dentro de un ComboBox desplegado: el Enter
        ' ahi selecciona el item resaltado de la lista. Solo avanzamos si
        ' el combo NO esta desplegado.
        Dim cb = TryCast(actual, ComboBox)
        ' An open dropdown needs Enter to confirm the highlighted entry, so in that case the key
        ' is left alone.
        If cb IsNot Nothing AndAlso cb.DroppedDown Then Return
        ke.Handled = True
        ke.SuppressKeyPress = True
        ' If the target cannot take focus, for example because it is disabled, the key is still
        ' swallowed and focus stays where it is.
        If siguiente IsNot Nothing AndAlso siguiente.CanFocus Then
            siguiente.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs after every grid fill in LoadPage. Each column is looked up by name first, so a query
    ''' that returns fewer columns does not throw.
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        For Each campo In {"id", "ID"}
            If Me.ListaItems.Columns.Contains(campo) Then Me.ListaItems.Columns(campo).Visible = False
        Next
        For Each campo In {"anulado"}
            If Me.ListaItems.Columns.Contains(campo) Then Me.ListaItems.Columns(campo).Visible = False
        Next

        If Me.ListaItems.Columns.Contains("concepto") Then
            Me.ListaItems.Columns("concepto").HeaderText = "Concepto"
            Me.ListaItems.Columns("concepto").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If

        If Me.ListaItems.Columns.Contains("total") Then
            Me.ListaItems.Columns("total").HeaderText = "Total"
            ' C0 formats the total as currency with no decimals, using the current culture's
            ' symbol.
            Me.ListaItems.Columns("total").DefaultCellStyle.Format = "C0"
            Me.ListaItems.Columns("total").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Me.ListaItems.Columns("total").Width = 120
        End If
    End Sub

    ''' <summary>
    ''' Loads the header from the egresos table by id, because the list grid holds only id, concepto
    ''' and total. Afterwards it formats the total and reloads the items. A row whose id cell is
    ''' missing or not an integer leaves the form unchanged.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        Dim itemId As Integer
        If row IsNot Nothing AndAlso row.Cells("id") IsNot Nothing AndAlso row.Cells("id").Value IsNot Nothing AndAlso
           Integer.TryParse(row.Cells("id").Value.ToString(), itemId) Then
            ' The id is stored before the query runs, so item handling and SaveItem target this
            ' egreso even if the header fails to load.
            Me._egresoIdActual = itemId
            ' Cargamos la cabecera directamente desde la BD (el grid solo carga id, concepto, total).
            Try
                Dim dt = DataService.ExecuteQuery($"SELECT id, fecha, concepto, total, metodo_pago, anulado FROM egresos WHERE id = {itemId}")
                ' Return here leaves the whole method, so when the row is not found the total
                ' formatting and the item reload below are skipped too.
                If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
                Dim r = dt.Rows(0)

                Me.CmbConcepto.Text = SafeStr(r("concepto"))

                Dim fechaTxt = SafeStr(r("fecha"))
                Dim fechaParsed As DateTime
                ' A fecha that cannot be parsed shows as today, not as an error.
                If DateTime.TryParse(fechaTxt, fechaParsed) Then
                    Me.DtpFecha.Value = fechaParsed
                Else
                    Me.DtpFecha.Value = DateTime.Today
                End If

                Dim metodoTxt = SafeStr(r("metodo_pago"))
                ' Items.Contains compares with Equals, not with Option Compare Text, so a stored
                ' "caja" does not match "Caja" and falls back to the first method in the list.
                If String.IsNullOrEmpty(metodoTxt) OrElse Not Me.CmbMetodo.Items.Contains(metodoTxt) Then
                    Me.CmbMetodo.SelectedIndex = 0
                Else
                    Me.CmbMetodo.SelectedItem = metodoTxt
                End If

                Dim anuladoTxt = SafeStr(r("anulado")).Trim()
                ' Handles both integer and boolean storage: "1", "True" or "true" select Anulado,
                ' and any other value, including an empty one, selects Activo.
                Dim anuladoBool As Boolean = (anuladoTxt = "1" OrElse anuladoTxt.Equals("True", StringComparison.OrdinalIgnoreCase))
                Me.CmbEstado.SelectedIndex = If(anuladoBool, 1, 0)

                Me.TxtTotal.Text = SafeStr(r("total"))
            Catch ex As Exception
                If _logger IsNot Nothing Then _logger.LogError("CargarDatosDesdeFila", ex, Nothing)
            End Try
            AplicarFormatoPesos(Me.TxtTotal)
            ' Cargar items del egreso.
            CargarItemsActual()
        End If
    End Sub

    ''' <summary>
    ''' Popula el CmbConcepto desde rubros_egreso.nombre (solo activos).
    ''' </summary>
    Private Sub CargarRubrosCombo()
        Try
            If CmbConcepto Is Nothing Then Return
            ' The rubros query runs only on the SQLite backend. Otherwise the combo keeps whatever
            ' items it had, and free text can still be typed.
            If DataService Is Nothing OrElse DataService.DatabaseType <> "SQLite" Then Return

            ' COALESCE treats a NULL activo as active, so only rows explicitly marked 0 are
            ' excluded.
            Dim dt = DataService.ExecuteQuery("SELECT nombre FROM rubros_egreso WHERE COALESCE(activo,1) = 1 ORDER BY nombre")
            ' Clear runs only after the query returns, so a query that throws leaves the existing
            ' list untouched.
            CmbConcepto.Items.Clear()
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim nombre = (If(r("nombre")?.ToString(), "")).Trim()
                    If nombre <> "" Then CmbConcepto.Items.Add(nombre)
                Next
            End If
        Catch ex As Exception
            ' Silencioso — la tabla rubros_egreso puede no existir todavia.
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first failing message and focuses that field, checking concepto, then total,
    ''' then metodo. An empty string means the input is valid.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(Me.CmbConcepto.Text) Then
            Me.CmbConcepto.Focus()
            Return "Ingrese el concepto del egreso"
        End If

        Dim totalValor As Decimal
        ' The cleaned text is parsed with the invariant culture. Text that does not parse, and
        ' values of 0 or below, are both rejected; "0" fails and "250" passes.
        If Not Decimal.TryParse(FrmBaseListadoVisual.LimpiarFormatoPesos(Me.TxtTotal.Text), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, totalValor) OrElse totalValor <= 0 Then
            Me.TxtTotal.Focus()
            Return "Ingrese un total valido (mayor a 0)"
        End If

        If Me.CmbMetodo.SelectedIndex < 0 OrElse String.IsNullOrWhiteSpace(Me.CmbMetodo.Text) Then
            Me.CmbMetodo.Focus()
            Return "Seleccione un metodo de pago"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Resetting _egresoIdActual to 0 before the badge update makes the badge show "Sin items"
    ''' without querying the service.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        Me.CmbConcepto.SelectedIndex = -1
        Me.CmbConcepto.Text = ""
        Me.DtpFecha.Value = DateTime.Today
        If Me.CmbMetodo.Items.Count > 0 Then Me.CmbMetodo.SelectedIndex = 0
        Me.CmbEstado.SelectedIndex = 0
        Me.TxtTotal.Clear()

        Me._egresoIdActual = 0
        If Me._items IsNot Nothing Then Me._items.Clear()
        ActualizarBadgeReconciliacion()
    End Sub

    ''' <summary>
    ''' Concepto, metodo and total follow the edit flag directly. The date and the items need both
    ''' the flag and a saved egreso, so a new egreso keeps its picker date, which is today after
    ''' LimpiarCamposDetalle.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        ' Cabecera
        Me.CmbConcepto.Enabled = habilitado
        Me.DtpFecha.Enabled = habilitado AndAlso _egresoIdActual > 0
        Me.CmbMetodo.Enabled = habilitado
        Me.CmbEstado.Enabled = False
        Me.TxtTotal.ReadOnly = Not habilitado

        ' Items — solo editable en modo Edit con cabecera ya persistida
        If Me.dgvItems IsNot Nothing Then
            Dim edicionItemsHabilitada = habilitado AndAlso _egresoIdActual > 0
            Me.dgvItems.ReadOnly = Not edicionItemsHabilitada
            Me.dgvItems.AllowUserToDeleteRows = edicionItemsHabilitada
        End If
        If Me.btnAgregarItem IsNot Nothing Then
            Me.btnAgregarItem.Enabled = habilitado AndAlso _egresoIdActual > 0
        End If
    End Sub

    ''' <summary>
    ''' The formatting is stripped on entering edit and create mode so the total box holds a plain
    ''' number while editable.
    ''' </summary>
    Protected Overrides Sub EnterEditMode()
        MyBase.EnterEditMode()
        QuitarFormatoPesos(Me.TxtTotal)
    End Sub

    Protected Overrides Sub EnterCreateMode()
        MyBase.EnterCreateMode()
        QuitarFormatoPesos(Me.TxtTotal)
        Me.CmbConcepto.Focus()
    End Sub

    ''' <summary>
    ''' Doubles single quotes for use inside a quoted SQL literal, so "it's" becomes "it''s".
    ''' Nothing or an empty string gives "".
    ''' </summary>
    Private Function SqlEscape(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Turns Nothing and DBNull into "" so callers can call Trim or TryParse without null checks.
    ''' </summary>
    Private Shared Function SafeStr(o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

    #Region "Filtros/Paginacion"
    ''' <summary>
    ''' Construye el WHERE de la query paginada combinando los filtros de Zona B activados.
    ''' Vacio si no hay ningun filtro activo.
    ''' </summary>
    Private Function WhereBusquedaEgresos() As String
        Dim conds As New List(Of String)()

        ' ESTADO
        Dim estSel = If(_cmbEstadoFiltro IsNot Nothing AndAlso _cmbEstadoFiltro.SelectedItem IsNot Nothing, _cmbEstadoFiltro.SelectedItem.ToString(), "Todas")
        ' Todas adds no condition. Any other value, or a missing combo (which counts as "Todas"),
        ' leaves estado unfiltered.
        If estSel = "Activa" Then
            conds.Add("anulado = 0")
        ElseIf estSel = "Anulada" Then
            conds.Add("anulado = 1")
        End If

        ' PERIODO + rango de fechas
        Dim fIni As DateTime?, fFin As DateTime?
        ResolverRangoPeriodo(fIni, fFin)
        ' date(fecha) compares only the day part against yyyy-MM-dd text, so both bounds are
        ' inclusive whole days.
        If fIni.HasValue Then conds.Add("date(fecha) >= '" & fIni.Value.ToString("yyyy-MM-dd") & "'")
        If fFin.HasValue Then conds.Add("date(fecha) <= '" & fFin.Value.ToString("yyyy-MM-dd") & "'")

        ' CONCEPTO (LIKE)
        Dim cpto = If(_txtConceptoFiltro IsNot Nothing, _txtConceptoFiltro.Text.Trim(), "")
        If Not String.IsNullOrWhiteSpace(cpto) Then conds.Add("concepto LIKE '%" & SqlEscape(cpto) & "%'")

        ' METODO
        Dim met = If(_cmbMetodoFiltro IsNot Nothing AndAlso _cmbMetodoFiltro.SelectedItem IsNot Nothing, _cmbMetodoFiltro.SelectedItem.ToString(), "Todos")
        If met <> "Todos" AndAlso Not String.IsNullOrWhiteSpace(met) Then
            conds.Add("metodo_pago = '" & SqlEscape(met) & "'")
        End If

        Return If(conds.Count = 0, "", " WHERE " & String.Join(" AND ", conds))
    End Function

    ''' <summary>
    ''' Resuelve el rango ini/fin segun el combo PERIODO.
    ''' Dia/Semana/Mes se calculan desde DateTime.Today; Total no aplica rango.
    ''' Rango usa los DTPs Fecha Ini / Fin del filtro.
    ''' </summary>
    Private Sub ResolverRangoPeriodo(ByRef ini As DateTime?, ByRef fin As DateTime?)
        ini = Nothing
        fin = Nothing
        Dim periodo As String = If(_cmbPeriodo IsNot Nothing AndAlso _cmbPeriodo.SelectedItem IsNot Nothing, _cmbPeriodo.SelectedItem.ToString(), "Mes")

        If periodo = "Dia" Then
            ini = DateTime.Today
            fin = DateTime.Today
        ElseIf periodo = "Semana" Then
            ' DayOfWeek numbers Sunday as 0. Remapping it to 7 makes weeks run Monday to Sunday.
            ' Example: on a Wednesday dow is 3, so ini is two days back (Monday) and fin is six
            ' days after that (Sunday). On a Sunday, ini is six days back.
            Dim dow = CInt(DateTime.Today.DayOfWeek)
            If dow = 0 Then dow = 7
            ini = DateTime.Today.AddDays(-(dow - 1))
            fin = ini.Value.AddDays(6)
        ElseIf periodo = "Mes" Then
            ini = New Date(DateTime.Today.Year, DateTime.Today.Month, 1)
            ' Adding a month to the 1st and stepping back one day gives the last day of the
            ' current month, for example the 28th in a 28-day month.
            fin = ini.Value.AddMonths(1).AddDays(-1)
        ElseIf periodo = "Rango" Then
            ' Rango takes the picker dates exactly as set. The two bounds are not reordered.
            If _dtpFechaIniFiltro IsNot Nothing Then ini = _dtpFechaIniFiltro.Value.Date
            If _dtpFechaFinFiltro IsNot Nothing Then fin = _dtpFechaFinFiltro.Value.Date
        End If
    End Sub

    ''' <summary>
    ''' A failed query returns 0, which LoadPage then treats as an empty result and shows the
    ''' empty-state label.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim sql As String = "SELECT COUNT(*) FROM egresos" & WhereBusquedaEgresos()
            Dim result = DataService.ExecuteScalar(sql)
            If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                Return CInt(result)
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The count is refreshed first so the requested page can be clamped. Example: with 1 total
    ''' page, a request for page 5 loads page 1. With zero pages, anything below 1 still becomes 1.
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        Try
            _totalItems = GetTotalItems()
            RecalculateTotalPages()

            If page < 1 Then page = 1
            If _totalPages > 0 AndAlso page > _totalPages Then page = _totalPages

            _pageIndex = page
            Dim where = WhereBusquedaEgresos()
            Dim selectCols As String = "id, concepto, total"
            ' Ordering by id DESC lists the newest egresos first.
            Dim sql As String = BuildPagedQuery(selectCols, "egresos", where, "id DESC", _pageIndex, _pageSize)

            ' ConfigurarColumnasGrid is reapplied inside the same fill, so every page shows the
            ' hidden id and the formatted total.
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, sql)
                                        ConfigurarColumnasGrid()
                                    End Sub)

            ActualizarPaginacion()

            ' B7 — Actualizar estado vacio siempre tras cargar pagina
            ActualizarEmptyState()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' B7 — Muestra un label centrado en el grid central cuando el filtro actual
    ''' retorna 0 egresos. Incluye diagnostico de modo BD (Access vs SQLite).
    ''' </summary>
    Private Sub ActualizarEmptyState()
        ' The label exists only after ConstruirZonaBFiltros, so earlier calls do nothing.
        If _lblEmptyState Is Nothing Then Return
        ' Driven by the total count, not by the rows on the page.
        Dim vacio As Boolean = (_totalItems = 0)
        _lblEmptyState.Visible = vacio
        If vacio Then
            ' Diagnostico de modo BD para explicitar al usuario si los datos
            ' legacy (Registros.accdb) no estan disponibles en SQLite.
            Dim modoBd As String = If(DataService IsNot Nothing, DataService.DatabaseType, "(none)")
            _lblEmptyState.Text =
                "No hay egresos para los filtros aplicados." & vbCrLf &
                "Cambia el Periodo o crea uno nuevo con el boton Nuevo." & vbCrLf & vbCrLf &
                $"[Diagnostico — Modo BD: {modoBd}. Si Access, la tabla 'Egresos' esta en " &
                "Registros.accdb y NO se migra automaticamente a SQLite. " &
                "Pendiente: DESKTOP-V15-DATA-MIGRATION-FROM-LEGACY-001]"
            ' Bringing it to the front keeps it above the grid that fills the same panel.
            _lblEmptyState.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Finds the grid row whose id equals itemId and loads it. If no row on the current page
    ''' matches, the detail is left as it is.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        For Each row As DataGridViewRow In ListaItems.Rows
            Dim rowId As Integer
            If row.Cells("id") IsNot Nothing AndAlso row.Cells("id").Value IsNot Nothing AndAlso
               Integer.TryParse(row.Cells("id").Value.ToString(), rowId) AndAlso rowId = itemId Then
                CargarDatosDesdeFila(row)
                Return
            End If
        Next
    End Sub
    #End Region

    #Region "CRUD"
    ''' <summary>
    ''' Returns the saved egreso id, or -1 on any failure. In create mode the header is inserted as
    ''' not annulled, with the current time (HH:mm) and the user from ObtenerUsuarioIdActual.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Try
            Dim concepto = Me.CmbConcepto.Text.Trim()
            Dim metodo = Me.CmbMetodo.Text.Trim()
            Dim totalTexto = Me.TxtTotal.Text
            totalTexto = FrmBaseListadoVisual.LimpiarFormatoPesos(totalTexto)

            Dim totalValor As Decimal = 0
            ' The TryParse result is ignored, so text that does not parse is saved as a total of
            ' 0.
            Decimal.TryParse(totalTexto, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, totalValor)

            Dim fecha = Me.DtpFecha.Value.ToString("yyyy-MM-dd")
            Dim hora = DateTime.Now.ToString("HH:mm")
            Dim usuarioId = ObtenerUsuarioIdActual()

            If _mode = UiMode.Create Then
                ' Numbers are written with the invariant culture so the decimal point stays a dot
                ' whatever the UI culture.
                Dim sql = $"INSERT INTO egresos (fecha, hora, concepto, total, metodo_pago, usuario_id, anulado) VALUES ('{fecha}','{hora}','{SqlEscape(concepto)}',{totalValor.ToString(Globalization.CultureInfo.InvariantCulture)},'{SqlEscape(metodo)}',{usuarioId},0)"
                DataService.ExecuteNonQuery(sql)
                ' The new id is read back as the highest id of an egreso with these values. If that
                ' returns nothing, the method returns -1.
                Dim nuevoId As Object = DataService.ExecuteScalar($"SELECT MAX(id) FROM egresos WHERE fecha = '{fecha}' AND hora = '{hora}' AND concepto = '{SqlEscape(concepto)}' AND total = {totalValor.ToString(Globalization.CultureInfo.InvariantCulture)} AND metodo_pago = '{SqlEscape(metodo)}' AND usuario_id = {usuarioId}")
                Dim nuevoIdInt As Integer = If(nuevoId IsNot Nothing AndAlso Not IsDBNull(nuevoId), CInt(nuevoId), -1)
                Me._egresoIdActual = nuevoIdInt
                ' The drawer is opened right after the insert, whether or not the id lookup found
                ' a row.
                AbrirCajonSiMetodoCaja(metodo)
                Return nuevoIdInt
            Else
                ' An update takes its id from _egresoIdActual, falling back to the grid's current row.
                If Not ValidateCurrentRow(Me.ListaItems) Then
                    Return -1
                End If
                Dim row = Me.ListaItems.CurrentRow
                If row Is Nothing OrElse row.Cells("id") Is Nothing OrElse row.Cells("id").Value Is Nothing Then
                    Return -1
                End If
                Dim itemId = If(Me._egresoIdActual > 0, Me._egresoIdActual, CInt(row.Cells("id").Value))
                ' Only concepto, fecha, total and metodo_pago are updated. hora, usuario_id and
                ' anulado keep their stored values.
                Dim sql As String = $"UPDATE egresos SET concepto = '{SqlEscape(concepto)}', fecha = '{fecha}', total = {totalValor.ToString(Globalization.CultureInfo.InvariantCulture)}, metodo_pago = '{SqlEscape(metodo)}' WHERE id = {itemId}"
                DataService.ExecuteNonQuery(sql)
                Me._egresoIdActual = itemId
                Return itemId
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            MessageBox.Show("Error al guardar: " & ex.Message, "Egresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Cuando el egreso se registra con metodo "Caja", se abre el cajon monetario
    ''' via Funciones_Alternas.Abrir_Cajon(). Try/Catch silencioso para que una
    ''' impresora caida no rompa el guardado.
    ''' </summary>
    Private Sub AbrirCajonSiMetodoCaja(metodo As String)
        ' The method is trimmed and compared ignoring case, and Nothing counts as "", so " caja "
        ' opens the drawer.
        If String.Equals((If(metodo, "")).Trim(), "Caja", StringComparison.OrdinalIgnoreCase) Then
            Try
                Funciones_Alternas.Abrir_Cajon()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removes the header row by id. This statement does not touch item rows.
    ''' </summary>
    Protected Overrides Sub DeleteItem(itemId As Integer)
        DataService.ExecuteNonQuery($"DELETE FROM egresos WHERE id = {itemId}")
    End Sub
    #End Region

    #Region "Pestaña Items"
    ''' <summary>
    ''' Builds the second detail tab in three rows: a 36-pixel badge, the item grid filling the
    ''' rest, and a 50-pixel strip holding the hint and the add button.
    ''' </summary>
    Private Sub ConstruirPestañaItems()
        Dim tabItems As New TabPage("Items") With {
            .BackColor = Color.White,
            .Padding = New Padding(8, 8, 8, 8)
        }

        Dim tbl As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .BackColor = Color.White
        }
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 50))

        ' Badge
        lblBadge = New Label() With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 11.0!, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.FromArgb(254, 243, 199),
            .ForeColor = Color.Black,
            .Text = "Sin items"
        }

        ' Grid
        dgvItems = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False,
            .ReadOnly = True,
            .ColumnHeadersHeight = 32,
            .EnableHeadersVisualStyles = False,
            .EditMode = DataGridViewEditMode.EditOnEnter,
            .SelectionMode = DataGridViewSelectionMode.CellSelect,
            .MultiSelect = False,
            .BackgroundColor = Color.White
        }
        ' With AutoGenerateColumns off, only these four columns appear. Each binds by
        ' DataPropertyName to an EgresoItemDto property, and Subtotal is display-only.
        dgvItems.Columns.AddRange(New DataGridViewColumn() {
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Concepto", .HeaderText = "Concepto", .Name = "colConcepto",
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 50
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Cantidad", .HeaderText = "Cantidad", .Name = "colCantidad",
                .Width = 90,
                .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "N2", .Alignment = DataGridViewContentAlignment.MiddleRight}
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "ValorUnitario", .HeaderText = "V. Unitario", .Name = "colValor",
                .Width = 110,
                .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight}
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Subtotal", .HeaderText = "Subtotal", .Name = "colSubtotal",
                .Width = 120, .ReadOnly = True,
                .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "C0",
                    .Alignment = DataGridViewContentAlignment.MiddleRight,
                    .BackColor = Color.WhiteSmoke
                }
            }
        })
        ' The grid starts read-only with the add button disabled. SetCamposDetalleHabilitados
        ' unlocks them once a saved egreso is in edit mode.
        AddHandler dgvItems.CellEndEdit, AddressOf DgvItems_CellEndEdit
        AddHandler dgvItems.CellValueChanged, AddressOf DgvItems_CellValueChanged
        AddHandler dgvItems.UserDeletingRow, AddressOf DgvItems_UserDeletingRow
        AddHandler dgvItems.DataError, AddressOf DgvItems_DataError

        ' Estilo del grid secundario.
        AplicarEstiloDgvSecundario(dgvItems)
        AplicarSeleccionOwnerDrawSecundario(dgvItems)

        ' Hint + botón
        Dim tblHint As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .BackColor = Color.White
        }
        tblHint.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tblHint.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))

        lblItemsHint = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Padding = New Padding(4, 0, 4, 0),
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Italic),
            .ForeColor = Color.FromArgb(120, 120, 120),
            .Text = "Editable solo tras guardar el egreso (cabecera)."
        }

        btnAgregarItem = New Button() With {
            .Text = "+ Agregar item",
            .Size = New Size(150, 36),
            .Margin = New Padding(0, 4, 4, 4),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right,
            .Enabled = False
        }
        AddHandler btnAgregarItem.Click, AddressOf BtnAgregarItem_Click

        tblHint.Controls.Add(lblItemsHint, 0, 0)
        tblHint.Controls.Add(btnAgregarItem, 1, 0)

        tbl.Controls.Add(lblBadge, 0, 0)
        tbl.Controls.Add(dgvItems, 0, 1)
        tbl.Controls.Add(tblHint, 0, 2)

        tabItems.Controls.Add(tbl)
        Me.tabDetalle.TabPages.Add(tabItems)
    End Sub

    ''' <summary>
    ''' Creates the item service and its bound list once, and only when DataService is a
    ''' SQLiteV15DataService. Otherwise it changes the hint text and leaves _itemsSvc as Nothing.
    ''' </summary>
    Private Sub IntentarInicializarItemsSvc()
        If Me._itemsSvc IsNot Nothing Then Return
        Dim sqlSvc = TryCast(Me.DataService, SQLiteV15DataService)
        If sqlSvc Is Nothing Then
            If Me.lblItemsHint IsNot Nothing Then
                Me.lblItemsHint.Text = "Items disponibles solo en modo SQLite (V1.5)."
            End If
            Return
        End If
        Me._itemsSvc = New EgresoItemsService(sqlSvc.ConnectionString)
        Me._items = New BindingList(Of EgresoItemDto)()
        ' The BindingList becomes the grid's DataSource once. Later loads only clear and refill
        ' it, so the binding stays in place.
        Me.dgvItems.DataSource = Me._items
    End Sub

    ''' <summary>
    ''' With no saved egreso the list is just cleared. The Finally block turns event handling back
    ''' on even when listing fails, so the grid does not stay muted.
    ''' </summary>
    Private Sub CargarItemsActual()
        IntentarInicializarItemsSvc()
        If Me._itemsSvc Is Nothing OrElse Me._items Is Nothing Then Return
        Me._suspenderEventos = True
        Try
            Me._items.Clear()
            If Me._egresoIdActual > 0 Then
                For Each it In Me._itemsSvc.ListarPorEgreso(Me._egresoIdActual)
                    Me._items.Add(it)
                Next
            End If
        Finally
            Me._suspenderEventos = False
        End Try
        ActualizarBadgeReconciliacion()
    End Sub

    ''' <summary>
    ''' Without a service or a saved egreso it shows "Sin items" without a query. Otherwise it asks
    ''' Reconciliar for the stored state, and any error leaves the previous text.
    ''' </summary>
    Private Sub ActualizarBadgeReconciliacion()
        If Me.lblBadge Is Nothing Then Return
        If Me._itemsSvc Is Nothing OrElse Me._egresoIdActual = 0 Then
            Me.lblBadge.Text = "Sin items"
            Me.lblBadge.BackColor = Color.FromArgb(254, 243, 199)
            Me.lblBadge.ForeColor = Color.Black
            Return
        End If
        Try
            Dim rec = Me._itemsSvc.Reconciliar(Me._egresoIdActual)
            If rec.SinItems Then
                Me.lblBadge.Text = "Sin items"
                Me.lblBadge.BackColor = Color.FromArgb(254, 243, 199)
                Me.lblBadge.ForeColor = Color.Black
            ElseIf rec.Cuadra Then
                Me.lblBadge.Text = "Cuadra ($" & rec.SumaItems.ToString("N0") & ")"
                Me.lblBadge.BackColor = Color.FromArgb(220, 252, 231)
                Me.lblBadge.ForeColor = Color.FromArgb(22, 101, 52)
            Else
                ' Only positive differences get an explicit "+". For a negative one, the sign
                ' comes from N0 formatting, for example "Difiere $-500".
                Dim signo = If(rec.Diferencia > 0, "+", "")
                Me.lblBadge.Text = "Difiere " & signo & "$" & rec.Diferencia.ToString("N0")
                Me.lblBadge.BackColor = Color.FromArgb(254, 226, 226)
                Me.lblBadge.ForeColor = Color.FromArgb(127, 29, 29)
            End If
        Catch
            ' Badge best-effort.
        End Try
    End Sub

    ''' <summary>
    ''' Adds an unsaved row with the next position (three items give Orden 4), quantity 1 and unit
    ''' value 0, then opens the concepto cell for typing. The row is stored only when CellEndEdit
    ''' finds it valid.
    ''' </summary>
    Private Sub BtnAgregarItem_Click(sender As Object, e As EventArgs)
        IntentarInicializarItemsSvc()
        If Me._itemsSvc Is Nothing OrElse Me._items Is Nothing Then Return
        If Me._egresoIdActual = 0 Then
            MessageBox.Show("Guarda primero la cabecera del egreso para poder agregar items.",
                            "Egresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim nuevo As New EgresoItemDto With {
            .EgresoId = Me._egresoIdActual,
            .Orden = Me._items.Count + 1,
            .Concepto = String.Empty,
            .Cantidad = 1D,
            .ValorUnitario = 0D
        }
        Me._items.Add(nuevo)
        Try
            ' A failure to focus or start editing is ignored. The row stays in the list.
            Me.dgvItems.CurrentCell = Me.dgvItems.Rows(Me._items.Count - 1).Cells("colConcepto")
            Me.dgvItems.BeginEdit(True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Saves the whole row after any cell edit, once concepto is not blank, quantity is above 0 and
    ''' unit value is not negative. A unit value of 0 is accepted.
    ''' </summary>
    Private Sub DgvItems_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If Me._suspenderEventos OrElse Me._itemsSvc Is Nothing OrElse Me._egresoIdActual = 0 Then Return
        If e.RowIndex < 0 OrElse e.RowIndex >= Me._items.Count Then Return

        Dim it = Me._items(e.RowIndex)
        If String.IsNullOrWhiteSpace(it.Concepto) OrElse it.Cantidad <= 0D OrElse it.ValorUnitario < 0D Then Return

        Try
            Dim guardado = Me._itemsSvc.Guardar(it, ObtenerUsuarioIdActual())
            ' The item returned by Guardar replaces the local one with events muted, so the
            ' replacement does not start another save.
            Me._suspenderEventos = True
            Try
                Me._items(e.RowIndex) = guardado
            Finally
                Me._suspenderEventos = False
            End Try
            ActualizarBadgeReconciliacion()
        Catch ex As Exception
            If Me._logger IsNot Nothing Then Me._logger.LogError("DgvItems_CellEndEdit", ex, Nothing)
            MessageBox.Show("No se pudo guardar el item: " & ex.Message, "Egresos V1.5",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Writes SubtotalCalculado from the edited row into the subtotal cell, so the row shows it
    ''' before it is saved.
    ''' </summary>
    Private Sub DgvItems_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If Me._suspenderEventos Then Return
        If e.RowIndex < 0 OrElse e.RowIndex >= Me._items.Count Then Return
        Dim it = Me._items(e.RowIndex)
        If Me.dgvItems.Columns.Contains("colSubtotal") Then
            Me.dgvItems.Rows(e.RowIndex).Cells("colSubtotal").Value = it.SubtotalCalculado
        End If
    End Sub

    ''' <summary>
    ''' Without a service the delete is cancelled. Rows never saved (no Id) go away from the list
    ''' with no prompt. Saved rows are deleted through the service after confirmation, and a failure
    ''' cancels so the row stays.
    ''' </summary>
    Private Sub DgvItems_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs)
        If Me._itemsSvc Is Nothing Then
            e.Cancel = True
            Return
        End If
        Dim index = e.Row.Index
        If index < 0 OrElse index >= Me._items.Count Then Return
        Dim it = Me._items(index)
        If Not it.Id.HasValue Then Return  ' item nuevo sin guardar; permitir borrar de la UI

        If MessageBox.Show("¿Eliminar el item '" & it.Concepto & "'?",
                        "Egresos V1.5", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            e.Cancel = True
            Return
        End If

        Try
            Me._itemsSvc.Eliminar(it.Id.Value, ObtenerUsuarioIdActual())
            ActualizarBadgeReconciliacion()
        Catch ex As Exception
            e.Cancel = True
            MessageBox.Show("No se pudo eliminar: " & ex.Message, "Egresos V1.5",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Conversion errors, such as letters typed in Cantidad, do not show the grid's default error
    ''' dialog, and the bad value is not committed.
    ''' </summary>
    Private Sub DgvItems_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        e.ThrowException = False
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Reads ID from the first row of Usuario_Permisos. A missing table, an empty table, an
    ''' unparseable value or any exception gives 0, which is then stored as usuario_id.
    ''' </summary>
    Private Function ObtenerUsuarioIdActual() As Integer
        Try
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso Variables_Generales.Usuario_Permisos.Rows.Count > 0 Then
                Dim rawId = Variables_Generales.Usuario_Permisos.Rows(0)("ID")
                Dim idVal As Integer
                If rawId IsNot Nothing AndAlso Integer.TryParse(rawId.ToString(), idVal) Then
                    Return idVal
                End If
            End If
        Catch
        End Try
        Return 0
    End Function
    #End Region

    #Region "Zona B — Filtros dropdown (PERIODO + rango + estado + concepto + metodo)"
    ''' <summary>
    ''' Construye la Zona B de filtros con columnas:
    ''' - PERIODO: 105px (ComboBox con Dia/Semana/Mes/Rango/Total)
    ''' - ESTADO: 95px (ComboBox Todas/Activa/Anulada)
    ''' - FECHA INI: 130px (DateTimePicker Disabled por default)
    ''' - FECHA FIN: 130px (DateTimePicker Disabled por default)
    ''' - CONCEPTO: espacio restante (TextBox)
    ''' - METODO: 110px (ComboBox Todos/Caja/Banco/...)
    ''' - BTN Lupa: 44px
    '''
    ''' Cambiar PERIODO a "Rango" habilita los DTPs de Fecha Ini/Fin.
    ''' Los otros periodos deshabilitan los DTPs y calculan rangos automaticos.
    ''' </summary>
    Private Sub ConstruirZonaBFiltros()
        ' --- Layout top-level: SplitContainer L/R ---
        ' Panel izquierdo (listado) al 60% del ancho.
        If SplitContainer1 IsNot Nothing AndAlso SplitContainer1.Width > 100 Then
            ' Example: a 1000-pixel wide split puts the splitter at 600. Widths of 100 or less are
            ' left alone.
            SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width * 0.6)
        End If

        ' --- Zona B: Panel de filtros dropdown ---
        Me.PanelFiltros.SuspendLayout()
        ' Clearing first replaces whatever the base form put in PanelFiltros with this
        ' seven-column layout.
        Me.PanelFiltros.Controls.Clear()
        Me.PanelFiltros.Padding = New Padding(4, 4, 4, 4)

        ' TableLayoutPanel con 7 columnas: PERIODO, ESTADO, FECHA INI, FECHA FIN, CONCEPTO, METODO, BTN
        Dim tblFiltros As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 7,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }

        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 105))  ' 0: PERIODO
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 95))   ' 1: ESTADO
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))  ' 2: FECHA INI
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))  ' 3: FECHA FIN
        ' Concepto is the only percentage column, so it takes all the width left over by the fixed
        ' columns.
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))   ' 4: CONCEPTO (lleva espacio restante)
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110))  ' 5: METODO
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 44))   ' 6: BTN
        tblFiltros.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' --- 1. PERIODO filtro ---
        _cmbPeriodo = MakeFiltroCombo(
            New String() {"Dia", "Semana", "Mes", "Rango", "Total"},
            0
        )
        ' The handler is attached after the combo is built, so the initial selection does not run
        ' OnPeriodoChanged. The pickers start disabled to match.
        AddHandler _cmbPeriodo.SelectedIndexChanged, AddressOf OnPeriodoChanged
        AgregarFiltroEnTabla(tblFiltros, 0, "PERIODO", _cmbPeriodo)

        ' --- 2. ESTADO filtro ---
        _cmbEstadoFiltro = MakeFiltroCombo(
            New String() {"Todas", "Activa", "Anulada"},
            0
        )
        AgregarFiltroEnTabla(tblFiltros, 1, "ESTADO", _cmbEstadoFiltro)

        ' --- 3. FECHA INI filtro (DTP Disabled por default) ---
        _dtpFechaIniFiltro = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Short,
            .Value = New DateTime(Date.Today.Year, Date.Today.Month, 1),
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5F)
        }
        AgregarFiltroEnTabla(tblFiltros, 2, "FECHA INI", _dtpFechaIniFiltro)

        ' --- 4. FECHA FIN filtro (DTP Disabled por default) ---
        _dtpFechaFinFiltro = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Short,
            .Value = Date.Today,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5F)
        }
        AgregarFiltroEnTabla(tblFiltros, 3, "FECHA FIN", _dtpFechaFinFiltro)

        ' --- 5. CONCEPTO filtro ---
        _txtConceptoFiltro = New TextBox() With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Font = New Font("Segoe UI", 9.5F)
        }
        ' Only the concepto box starts a search on Enter. Changing a combo or picker waits for the
        ' search button.
        AddHandler _txtConceptoFiltro.KeyDown, AddressOf OnFiltroKeyDown
        AgregarFiltroEnTabla(tblFiltros, 4, "CONCEPTO", _txtConceptoFiltro)

        ' --- 6. METODO filtro ---
        _cmbMetodoFiltro = MakeFiltroCombo(
            New String() {"Todos", "Caja", "Banco", "Transferencia", "Tarjeta", "Externo"},
            0
        )
        AgregarFiltroEnTabla(tblFiltros, 5, "METODO", _cmbMetodoFiltro)

        ' --- 7. BTN Buscar (Lupa) ---
        _btnBuscarCustom = NxButtonHelper.CreateIconButtonPrimary(NxButtonHelper.NxIcon.Lupa)
        _btnBuscarCustom.Dock = DockStyle.Top
        _btnBuscarCustom.Margin = New Padding(0)
        AddHandler _btnBuscarCustom.Click, AddressOf OnAplicarFiltrosClick
        tblFiltros.Controls.Add(_btnBuscarCustom, 6, 0)

        EscalarZonaBFiltros144(tblFiltros, 102.0F)

        Me.PanelFiltros.Controls.Add(tblFiltros)
        Me.PanelFiltros.ResumeLayout(False)
        Me.PanelFiltros.PerformLayout()

        ' --- Empty-state label (B7) ---
        ' Se crea como hijo de PanelListaItems (central Zona A). Invisible
        ' por default; LoadPage() lo activa cuando _totalItems = 0.
        ConstruirEmptyState()

        ' Re-layout del panel izquierdo.
        If tblLeftLayout IsNot Nothing Then
            tblLeftLayout.PerformLayout()
        End If
    End Sub

    ''' <summary>
    ''' B7 — Construye el label vacío que se muestra cuando el filtro no devuelve
    ''' ningún egreso. Vive en PanelListaItems (Zona A central), centrado, invisible
    ''' por default.
    ''' </summary>
    Private Sub ConstruirEmptyState()
        ' Returns early on a second call so only one label is created, and does nothing if the
        ' list panel does not exist.
        If _lblEmptyState IsNot Nothing Then Return
        If PanelListaItems Is Nothing Then Return
        _lblEmptyState = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.White,
            .ForeColor = Color.FromArgb(120, 120, 120),
            .Font = New Font("Segoe UI", 10.5!, FontStyle.Italic),
            .Text = "No hay egresos para los filtros aplicados." & vbCrLf &
                     "Cambia el Periodo o crea uno nuevo con el boton ""Nuevo"".",
            .Visible = False
        }
        PanelListaItems.Controls.Add(_lblEmptyState)
        _lblEmptyState.BringToFront()
    End Sub

    ''' <summary>
    ''' Reacciona al cambio de PERIODO (Dia/Semana/Mes/Rango/Total):
    ''' - "Rango": habilita DTPs manuales (_dtpFechaIniFiltro, _dtpFechaFinFiltro)
    ''' - Otros: deshabilita DTPs
    ''' - Dia: oculta la columna Fecha del grid porque solo muestra egresos del día.
    ''' </summary>
    Private Sub OnPeriodoChanged(sender As Object, e As EventArgs)
        ' Changing the period only toggles controls and columns. The list reloads when the search
        ' button or Enter applies the filters.
        Dim periodo As String = If(_cmbPeriodo.SelectedItem IsNot Nothing, _cmbPeriodo.SelectedItem.ToString(), "Dia")
        Dim habilitaRango As Boolean = (periodo = "Rango")

        If _dtpFechaIniFiltro IsNot Nothing Then _dtpFechaIniFiltro.Enabled = habilitaRango
        If _dtpFechaFinFiltro IsNot Nothing Then _dtpFechaFinFiltro.Enabled = habilitaRango

        ' La columna Fecha del grid solo es visible cuando el rango abarca más de un día.
        Dim ocultarColFecha As Boolean = (periodo = "Dia")
        If ListaItems IsNot Nothing Then
            ' Buscar la columna por su Name; si no existe, no se hace nada.
            Dim nombresFecha As String() = {"fecha", "Fecha", "fecha_operativa"}
            For Each nombre In nombresFecha
                If ListaItems.Columns.Contains(nombre) Then
                    ListaItems.Columns(nombre).Visible = Not ocultarColFecha
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Detecta Enter en los campos de filtro y dispara el search.
    ''' </summary>
    Private Sub OnFiltroKeyDown(sender As Object, e As KeyEventArgs)
        ' SuppressKeyPress keeps the Enter from reaching the text box, so the search runs with no
        ' beep.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            OnAplicarFiltrosClick(sender, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Aplica los filtros sin modal — re-carga la primera página con los filtros actuales.
    ''' </summary>
    Private Sub OnAplicarFiltrosClick(sender As Object, e As EventArgs)
        ' Filters change the row count, so the search always restarts at page 1.
        _pageIndex = 1
        LoadPage(1)
    End Sub
    #End Region

    #Region "Integration with loading/storage"
    ''' <summary>
    ''' The order matters: filters are built before the first LoadPage so the query reads the real
    ''' combo values, and OcultarPaginacion sets the 1000-row page size before that load. View mode
    ''' is entered only after the grid is filled.
    ''' </summary>
    Private Sub FrmEgresosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        ConstruirZonaBFiltros()
        ' Refresca el grid cuando llega un egreso remoto. Best-effort: si el
        ' servicio falla, simplemente no se refresca automaticamente.
        Try
            ' The service is a shared instance that outlives the form. The handler is removed in
            ' FormClosed. It is added before the first LoadPage, so an egreso that arrives while
            ' that page loads still refreshes the grid.
            AddHandler RemoteInboxSyncService.Instance.EgresoRecibido, AddressOf OnEgresoRecibido
        Catch
        End Try
        OcultarPaginacion()
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        MostrarFormularioBase()
    End Sub

    ''' <summary>
    ''' Cuando llega un egreso remoto, refresca el grid si sigue abierto.
    ''' Marshall a UI thread con InvokeRequired.
    ''' </summary>
    Private Sub OnEgresoRecibido(egreso As EgresoSyncDto)
        Try
            If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
            If Me.InvokeRequired Then
                Me.BeginInvoke(New Action(Sub() OnEgresoRecibido(egreso)))
                Return
            End If
            ' El grid se actualiza desde LoadPage (re-lee desde BD).
            LoadPage(_pageIndex)
        Catch
            ' Best-effort: el operador puede refrescar manualmente.
        End Try
    End Sub

    Private Sub FrmEgresosV15_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' The shared service holds a reference to this handler. Removing it stops the service
            ' from calling into a closed form.
            RemoveHandler RemoteInboxSyncService.Instance.EgresoRecibido, AddressOf OnEgresoRecibido
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Oculta el PanelPaginacion y colapsa su fila (2) en tblLeftLayout,
    ''' conservando la fila 0 de la Zona B de filtros.
    ''' </summary>
    Private Sub OcultarPaginacion()
        Try
            ' Listar todas (sin paginacion): page size grande y panel oculto.
            _pageSize = 1000
            If PanelPaginacion IsNot Nothing Then
                PanelPaginacion.Visible = False
            End If
            ' Row 2 is collapsed only when the layout has at least three rows. Row 0 keeps the
            ' filter zone.
            If tblLeftLayout IsNot Nothing AndAlso tblLeftLayout.RowStyles.Count >= 3 Then
                ' Colapsar RowStyles(2) (PanelPaginacion) a 0 para que no ocupe espacio.
                tblLeftLayout.RowStyles(2).Height = 0
                tblLeftLayout.PerformLayout()
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("OcultarPaginacion", ex, Nothing)
        End Try
    End Sub
    #End Region
End Class
