' Records manual inventory movements and lists them in a paged, filtered grid, keeping each item's
' stock in `insumos.inventario` in step with the movement rows. Through its overrides, the base
' list form drives loading, validation, saving and deleting. `SaveItem` applies a signed delta to
' stock on create. On edit and delete, `RevertirEfectoStockDeFila` first undoes the stored row's
' delta, and only then is the row changed or removed. Movement types produced by sales are hidden
' from the list and refused for edit or delete. The filter controls are built on `Load` before the
' first page loads, because `WhereBusquedaMovimientos` reads them for both the count query and the
' page query. A remote inbox event reloads the current page whenever a movement arrives.
Option Compare Text
Option Strict Off
Imports System.Data
Imports System.Data.SQLite
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Globalization

Partial Public Class FrmMovInventarioV15
    Inherits FrmBaseListadoVisual

#Region "Controles UI"
    ''' <summary>
    ''' Detail-panel controls, created in `ConfigurarCamposDetalle`; they stay `Nothing` until then,
    ''' which is why the clear and enable routines check each one first.
    ''' </summary>
    Private CmbInsumo As ComboBox
    Private CmbTipo As ComboBox
    Private NumCantidad As TextBox
    Private DtpFecha As DateTimePicker
    Private TxtNota As TextBox

    Private _cmbPeriodo As ComboBox
    Private _cmbTipoFiltro As ComboBox
    Private _dtpFechaIniFiltro As DateTimePicker
    Private _dtpFechaFinFiltro As DateTimePicker
    Private _cmbInsumoFiltro As ComboBox
    Private _btnBuscarCustom As Button
    Private _lblEmptyState As Label
#End Region

#Region "Estado y Configuración Base"
    ''' <summary>
    ''' Id of the movement shown in the detail panel; `CargarDatosDesdeFila` and `SaveItem` set it,
    ''' and `LimpiarCamposDetalle` resets it to 0.
    ''' </summary>
    Private _movIdActual As Integer = 0
    ''' <summary>
    ''' Maps a display label to the value stored in `tipo`, with keys matched case-insensitively, so
    ''' "daño" gives "Dano" and "Devolucion" gives "DEVOLUCION"; `TipoDisplay` scans the values to
    ''' go the other way.
    ''' </summary>
    Private Shared ReadOnly MAPA_TIPO_DISPLAY_A_VALOR As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"Entrada", "Entrada"},
        {"Aumento", "Aumento"},
        {"Daño", "Dano"},
        {"Desperdicio", "Desperdicio"},
        {"Devolucion", "DEVOLUCION"},
        {"Ajuste-Entrada", "Ajuste-Entrada"},
        {"Ajuste-Daño", "Ajuste-Dano"}
    }
    ''' <summary>
    ''' Types written by sales and their reversals; `WhereBusquedaMovimientos` excludes them from
    ''' the list and `EsMovimientoProtegido` blocks editing or deleting them.
    ''' </summary>
    Private Shared ReadOnly TIPOS_PROTEGIDOS_VENTA As String() = {"Venta", "Ajuste-Anulacion", "Ajuste-Reactivacion"}
#End Region

#Region "Inicialización"

    ''' <summary>
    ''' Tipo labels a user may create by hand; `ValidarCamposRequeridos` also uses this list as the
    ''' whitelist. When `DevolucionAplica` is true, "Devolucion" is inserted at index 4, between
    ''' "Desperdicio" and "Ajuste-Entrada".
    ''' </summary>
    Private Shared Function TiposManualesDisplay() As String()
        Dim lista As New List(Of String) From {"Entrada", "Aumento", "Daño", "Desperdicio",
                                               "Ajuste-Entrada", "Ajuste-Daño"}
        If DevolucionAplica() Then lista.Insert(4, "Devolucion")
        Return lista.ToArray()
    End Function

    Private Shared Function TiposFiltroDisplay() As String()
        Dim lista As New List(Of String) From {"Todos", "Entrada", "Aumento", "Daño", "Desperdicio",
                                               "Ajuste-Entrada", "Ajuste-Daño"}
        If DevolucionAplica() Then lista.Insert(5, "Devolucion")
        Return lista.ToArray()
    End Function

    ''' <summary>
    ''' Lowercases `Business_Type` and tests substrings, so a value such as "Tienda Centro" matches
    ''' "tienda" and returns `True`; any exception reading the configuration returns `False`, which
    ''' hides "Devolucion".
    ''' </summary>
    Private Shared Function DevolucionAplica() As Boolean
        Try
            Dim bt = ConfigurationService.Instance.GetConfigValue("Business_Type", "").Trim().ToLowerInvariant()
            Return bt.Contains("almacen") OrElse bt.Contains("tienda") OrElse bt.Contains("drogueria")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only the value "True" (any case) grants the extra periods; a missing key defaults to
    ''' "False".
    ''' </summary>
    Private Shared Function PermisoRangoTotal() As Boolean
        Try
            Return String.Equals(ConfigurationService.Instance.GetConfigValue("Permiso_Inventario_Rango_Total", "False"),
                                 "True", StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Canonicalizes the stored tipo through the service, then looks for a map entry whose value
    ''' matches it and returns that label; e.g. a canonical "Dano" shows as "Daño".
    ''' </summary>
    Private Shared Function TipoDisplay(raw As String) As String
        If String.IsNullOrEmpty(raw) Then Return ""
        Dim tn As String = MovimientoInventarioService.TipoCanonicoDominio(raw)
        For Each kvp As KeyValuePair(Of String, String) In MAPA_TIPO_DISPLAY_A_VALOR
            If kvp.Value.Equals(tn, StringComparison.OrdinalIgnoreCase) Then Return kvp.Key
        Next
        ' Types no map entry holds fall back to proper case of the lowercased canonical value, so
        ' a canonical "SALIDA" shows as "Salida".
        Return StrConv(tn.ToLower(), VbStrConv.ProperCase)
    End Function

    ''' <summary>
    ''' Trims the label and maps it to the stored value, so "Ajuste-Daño " becomes "Ajuste-Dano";
    ''' labels not in the map pass through trimmed, and `Nothing` becomes "".
    ''' </summary>
    Private Shared Function TipoValor(display As String) As String
        Dim valor As String = Nothing
        If MAPA_TIPO_DISPLAY_A_VALOR.TryGetValue(If(display, "").Trim(), valor) Then
            Return valor
        End If
        Return If(display, "").Trim()
    End Function

#End Region

#Region "Implementación del Contrato CRUD (Base Template)"
    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Movimientos de Inventario"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "movimiento"
    End Function

    ''' <summary>
    ''' Builds the detail rows in the order Fecha, Item, Tipo, Cantidad, Nota. The date picker is
    ''' never user-editable: the code sets it to today on create and to the stored date on load.
    ''' </summary>
    Protected Overrides Sub ConfigurarCamposDetalle()
        DtpFecha = New DateTimePicker With {
            .Format = DateTimePickerFormat.Short,
            .Enabled = False
        }
        AgregarFilaControlEnTabla(tblDetalle, "Fecha:", DtpFecha)

        CmbInsumo = New NxComboBoxAutocomplete()
        AgregarFilaControlEnTabla(tblDetalle, "Item:", CmbInsumo)
        CargarComboInsumos(CmbInsumo, False)

        CmbTipo = New NxComboBoxAutocomplete()
        AgregarFilaControlEnTabla(tblDetalle, "Tipo:", CmbTipo)
        CmbTipo.Items.AddRange(TiposManualesDisplay())
        ' Starts on the first manual type, "Entrada".
        If CmbTipo.Items.Count > 0 Then CmbTipo.SelectedIndex = 0

        NumCantidad = AgregarCampoTextoEnTabla(tblDetalle, "Cantidad:")
        NumCantidad.TextAlign = HorizontalAlignment.Right
        ' Accepts digits and control keys only. The first '.' or ',' is turned into ',', the es-CO
        ' decimal separator, and any later separator is dropped, so typing "12.5" shows "12,5". A
        ' minus sign is never accepted.
        AddHandler NumCantidad.KeyPress, Sub(s, ke)
                                             If Not Char.IsControl(ke.KeyChar) AndAlso Not Char.IsDigit(ke.KeyChar) Then
                                                 If ke.KeyChar = "."c OrElse ke.KeyChar = ","c Then
                                                     If Not NumCantidad.Text.Contains(",") Then
                                                         ke.KeyChar = ","c
                                                         Return
                                                     End If
                                                 End If
                                                 ke.Handled = True
                                             End If
                                         End Sub
        ' On leaving, reformats with es-CO grouping and up to two decimals, e.g. "1234,5" becomes
        ' "1.234,5"; zero or unparseable text is left as typed.
        AddHandler NumCantidad.Leave, Sub(s, ev)
                                          Dim val = ParseCantidadCampo()
                                          If val > 0 Then NumCantidad.Text = val.ToString("#,##0.##", New CultureInfo("es-CO"))
                                      End Sub
        ' On entering, strips the grouping for editing, e.g. "1.234,5" parses to 1234.5 and shows
        ' "1234,5", then selects all so typing replaces it.
        AddHandler NumCantidad.Enter, Sub(s, ev)
                                          Dim val = ParseCantidadCampo()
                                          If val > 0 Then NumCantidad.Text = val.ToString(New CultureInfo("es-CO"))
                                          NumCantidad.SelectAll()
                                      End Sub

        TxtNota = AgregarCampoTextoEnTabla(tblDetalle, "Nota:")

        ' FLUJO ENTER
        AddHandler CmbInsumo.KeyDown, Sub(s, ke) AvanzarConEnter(ke, CmbInsumo, CmbTipo)
        AddHandler CmbTipo.KeyDown, Sub(s, ke) AvanzarConEnter(ke, CmbTipo, NumCantidad)
        AddHandler NumCantidad.KeyDown, Sub(s, ke) AvanzarConEnter(ke, NumCantidad, TxtNota)
        ' Enter on the note moves focus to the save button; it focuses the button but does not
        ' click it.
        AddHandler TxtNota.KeyDown, Sub(s, ke) AvanzarConEnter(ke, TxtNota, BtnGuardar)
    End Sub

    ''' <summary>
    ''' Parses with es-CO and `NumberStyles.Number`, so grouped text like "1.234,5" is accepted. It
    ''' returns the absolute value, so any sign is dropped, and returns 0 when parsing fails.
    ''' Callers treat 0 as invalid, and `SaveItem` picks the sign from the tipo.
    ''' </summary>
    Private Function ParseCantidadCampo() As Decimal
        Dim val As Decimal
        If Decimal.TryParse(If(NumCantidad.Text, "").Trim(), NumberStyles.Number, New CultureInfo("es-CO"), val) Then
            Return Math.Abs(val)
        End If
        Return 0D
    End Function

    ''' <summary>
    ''' Ignored while a combo list is dropped down, so Enter can pick the highlighted item first.
    ''' `SuppressKeyPress` stops the Enter from reaching the control as a key press, then focus
    ''' moves to the next control when it can take focus.
    ''' </summary>
    Private Sub AvanzarConEnter(ke As KeyEventArgs, actual As Control, siguiente As Control)
        If ke Is Nothing OrElse ke.KeyCode <> Keys.Enter Then Return
        Dim cmb = TryCast(actual, ComboBox)
        If cmb IsNot Nothing AndAlso cmb.DroppedDown Then Return
        ke.Handled = True
        ke.SuppressKeyPress = True
        If siguiente IsNot Nothing AndAlso siguiente.CanFocus Then siguiente.Focus()
    End Sub

    ''' <summary>
    ''' Runs after every grid fill and again from `DataBindingComplete`, so every step must be
    ''' repeatable. It fixes row sizing, hides the id column, and sets headers, widths scaled by
    ''' `EscalaPagina144`, and the display order insumo, fecha, cantidad, tipo, hora, usuario.
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        ListaItems.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        ListaItems.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        ListaItems.AllowUserToResizeRows = False
        ListaItems.RowTemplate.Height = AlturaFilaGridCanonica()

        ' Rows already in the grid get a fixed height of 40, while rows created later take the
        ' template height from `AlturaFilaGridCanonica`; the two values are set independently.
        For Each row As DataGridViewRow In ListaItems.Rows
            If Not row.IsNewRow Then row.Height = 40
        Next

        ' Ajuste global de celdas/columnas
        ListaItems.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
        ListaItems.DefaultCellStyle.WrapMode = DataGridViewTriState.False

        ' Hides the id column under either spelling; its values stay in the grid because
        ' `CargarDatosDesdeFila` and `LoadItemDetails` read them.
        For Each clt In {"id", "ID"}
            If ListaItems.Columns.Contains(clt) Then ListaItems.Columns(clt).Visible = False
        Next

        Dim escalaUi = EscalaPagina144()

        If ListaItems.Columns.Contains("insumo") Then
            With ListaItems.Columns("insumo")
                .HeaderText = "Insumo"
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .DisplayIndex = 0
            End With
        End If
        If ListaItems.Columns.Contains("fecha") Then
            With ListaItems.Columns("fecha")
                .HeaderText = "Fecha"
                .Width = CInt(105 * escalaUi)
                ' `Lista_Insumos_TipoCellFormatting` rewrites parseable fecha values as dd/MM/yyyy
                ' and marks them formatted, so this format applies only to values that handler
                ' leaves alone.
                .DefaultCellStyle.Format = "yyyy-MM-dd"
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .DisplayIndex = 1
            End With
        End If
        If ListaItems.Columns.Contains("cantidad") Then
            With ListaItems.Columns("cantidad")
                .HeaderText = "Cantidad"
                ' Stored quantities are signed, so the grid shows a minus sign on outgoing
                ' movements, while the detail panel shows the absolute value.
                .DefaultCellStyle.Format = "#,##0.##"
                .DefaultCellStyle.FormatProvider = New CultureInfo("es-CO")
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Width = CInt(115 * escalaUi)
                .MinimumWidth = CInt(105 * escalaUi)
                .DisplayIndex = 2
            End With
        End If
        If ListaItems.Columns.Contains("tipo") Then
            With ListaItems.Columns("tipo")
                .HeaderText = "Tipo"
                .Width = CInt(150 * escalaUi)
                .DisplayIndex = 3
            End With
        End If
        If ListaItems.Columns.Contains("hora") Then
            With ListaItems.Columns("hora")
                .HeaderText = "Hora"
                .Width = CInt(90 * escalaUi)
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .DisplayIndex = 4
            End With
        End If
        If ListaItems.Columns.Contains("usuario") Then
            With ListaItems.Columns("usuario")
                .HeaderText = "Usuario"
                .Width = CInt(130 * escalaUi)
                .DisplayIndex = 5
            End With
        End If

        ' Removing before adding keeps a single subscription even though this method runs on every
        ' page load.
        RemoveHandler ListaItems.CellFormatting, AddressOf Lista_Insumos_TipoCellFormatting
        AddHandler ListaItems.CellFormatting, AddressOf Lista_Insumos_TipoCellFormatting
    End Sub

    ''' <summary>
    ''' Takes only the id from the grid row and re-reads the movement from the database, because the
    ''' grid query lacks the raw tipo, `insumo_id` and `nota`, and shows formatted values.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        Dim movId As Integer
        If row Is Nothing Then Return
        If row.Cells("id") Is Nothing OrElse row.Cells("id").Value Is Nothing Then Return
        If Not Integer.TryParse(row.Cells("id").Value.ToString(), movId) Then Return

        _movIdActual = movId

        Try
            ' The `LEFT JOIN` lets a movement whose item no longer exists still load, with an
            ' empty name.
            Dim sql = "SELECT m.id, m.insumo_id, COALESCE(i.nombre,'') AS insumo_nombre," &
                      "        m.tipo, m.cantidad, m.fecha, m.nota" &
                      " FROM movimientos_inventario m" &
                      " LEFT JOIN insumos i ON i.id = m.insumo_id" &
                      " WHERE m.id = " & movId
            Dim tabla = DataService.ExecuteQuery(sql)
            If tabla Is Nothing OrElse tabla.Rows.Count = 0 Then Return
            Dim fila = tabla.Rows(0)

            Dim insumoNombre = SafeStr(fila("insumo_nombre"))
            ' When the stored name is not in the combo, for example an empty name, the combo falls
            ' back to its first item.
            If CmbInsumo.Items.Contains(insumoNombre) Then
                CmbInsumo.SelectedItem = insumoNombre
            ElseIf CmbInsumo.Items.Count > 0 Then
                CmbInsumo.SelectedIndex = 0
            End If

            ' A label outside the manual list is appended to the combo so it can be displayed.
            ' Saving will still reject it, because `ValidarCamposRequeridos` checks against
            ' `TiposManualesDisplay`, not against the combo's items.
            Dim tipoDisp = TipoDisplay(SafeStr(fila("tipo")))
            If CmbTipo.Items.Contains(tipoDisp) Then
                CmbTipo.SelectedItem = tipoDisp
            ElseIf CmbTipo.Items.Count > 0 Then
                CmbTipo.Items.Add(tipoDisp)
                CmbTipo.SelectedItem = tipoDisp
            End If

            Dim cantVal As Decimal
            ' The stored quantity is read with the invariant culture and shown as its es-CO
            ' absolute value. If it does not parse, the raw text is shown with any leading minus
            ' removed.
            If Decimal.TryParse(Convert.ToString(fila("cantidad"), CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, cantVal) Then
                NumCantidad.Text = (Math.Abs(cantVal)).ToString("#,##0.##", New CultureInfo("es-CO"))
            Else
                NumCantidad.Text = SafeStr(fila("cantidad")).TrimStart("-"c)
            End If

            Dim fechaVal As Date
            ' `Date.TryParse` uses the current culture; an unparseable or empty date shows today.
            If Date.TryParse(SafeStr(fila("fecha")), fechaVal) Then
                DtpFecha.Value = fechaVal
            Else
                DtpFecha.Value = Date.Today
            End If

            TxtNota.Text = SafeStr(fila("nota"))
        Catch ex As Exception
            ' Errors are only logged, so the detail fields may be left partly filled from this row
            ' and partly from the previous one.
            If _logger IsNot Nothing Then _logger.LogError("CargarDatosDesdeFila", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when valid. Otherwise it focuses the first failing control and
    ''' returns its message, checking in order: item, tipo selected, tipo allowed, quantity.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(CmbInsumo.Text) Then
            CmbInsumo.Focus()
            Return "Seleccione un item"
        End If
        ' `SelectedIndex` < 0 catches text typed into the combo without picking an item.
        If CmbTipo.SelectedIndex < 0 OrElse String.IsNullOrWhiteSpace(CmbTipo.Text) Then
            CmbTipo.Focus()
            Return "Seleccione un tipo de movimiento"
        End If

        ' The typed tipo must be one of the manual labels, compared ignoring case. For example,
        ' with `DevolucionAplica` false, "Devolucion" is refused even though a loaded row may have
        ' added it to the combo.
        Dim tipoTexto = CmbTipo.Text.Trim()
        Dim permitidos = TiposManualesDisplay()
        Dim esManual = False
        For Each permitido In permitidos
            If permitido.Equals(tipoTexto, StringComparison.OrdinalIgnoreCase) Then
                esManual = True
                Exit For
            End If
        Next
        If Not esManual Then
            CmbTipo.Focus()
            Return "Tipo no permitido para creacion manual. Permitidos: " & String.Join(", ", permitidos)
        End If

        ' Catches both zero and text that fails to parse, since `ParseCantidadCampo` returns 0 for
        ' either.
        If ParseCantidadCampo() <= 0 Then
            NumCantidad.Focus()
            Return "Ingrese una cantidad valida (mayor a 0)"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' The item combo goes to no selection, the tipo combo back to its first entry, and the date to
    ''' today.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        If CmbInsumo IsNot Nothing AndAlso CmbInsumo.Items.Count > 0 Then CmbInsumo.SelectedIndex = -1
        If CmbTipo IsNot Nothing AndAlso CmbTipo.Items.Count > 0 Then CmbTipo.SelectedIndex = 0
        If NumCantidad IsNot Nothing Then NumCantidad.Clear()
        If DtpFecha IsNot Nothing Then DtpFecha.Value = Date.Today
        If TxtNota IsNot Nothing Then TxtNota.Clear()
        _movIdActual = 0
    End Sub

    ''' <summary>
    ''' The date picker stays disabled whatever `habilitado` is.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        If CmbInsumo IsNot Nothing Then CmbInsumo.Enabled = habilitado
        If CmbTipo IsNot Nothing Then CmbTipo.Enabled = habilitado
        If NumCantidad IsNot Nothing Then NumCantidad.ReadOnly = Not habilitado
        If DtpFecha IsNot Nothing Then DtpFecha.Enabled = False
        If TxtNota IsNot Nothing Then TxtNota.ReadOnly = Not habilitado
    End Sub

    ''' <summary>
    ''' After the base switches modes, the date is set to today and focus goes to the item combo,
    ''' where the Enter chain starts.
    ''' </summary>
    Protected Overrides Sub EnterCreateMode()
        MyBase.EnterCreateMode()
        DtpFecha.Value = Date.Today
        CmbInsumo.Focus()
    End Sub

    ''' <summary>
    ''' Counts with the same join and WHERE clause as `LoadPage`, so the page count matches the
    ''' listed rows; the join is needed because the insumo filter refers to `i.nombre`. Returns 0 on
    ''' error.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim total = DataService.ExecuteScalar("SELECT COUNT(*) " & _
                "FROM movimientos_inventario m LEFT JOIN insumos i ON i.id = m.insumo_id " & _
                WhereBusquedaMovimientos())
            If total IsNot Nothing AndAlso Not IsDBNull(total) Then Return CInt(total)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Refreshes the total before clamping, so a page past the end after filtering becomes the last
    ''' page, e.g. page 5 with 3 pages loads page 3. With no rows, `_totalPages` is 0 and the page
    ''' stays 1.
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        Try
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            If page < 1 Then page = 1
            If _totalPages > 0 AndAlso page > _totalPages Then page = _totalPages
            _pageIndex = page

            ' The insumo name falls back to `_temp_insumo_nombre`, then to "(sin insumo)". The
            ' usuario shows "Panel" for `api_workflow` rows that have no user. Rows come newest
            ' first by id.
            Dim whereCl = WhereBusquedaMovimientos()
            ' For page 3 with a page size of 20, the offset is 40. In the SQL, a hora like
            ' "1899-12-30 14:05:00" yields SUBSTR from position 12 for 5 characters, "14:05";
            ' other values keep their first 5 characters.
            Dim pgOffset = (_pageIndex - 1) * _pageSize
            ' Hora: se acepta tanto el valor con prefijo "1899..." (Time Value de .NET) como
            ' los registros existentes guardados solo como "HH:mm".
            Dim sql = "SELECT m.id," & _
                      "        COALESCE(i.nombre, NULLIF(TRIM(COALESCE(m._temp_insumo_nombre,'')),''), '(sin insumo)') AS insumo," & _
                      "        m.fecha," & _
                      "        m.cantidad," & _
                      "        m.tipo," & _
                      "        CASE WHEN m.hora LIKE '1899%' THEN SUBSTR(m.hora, 12, 5)" & _
                      "             ELSE SUBSTR(COALESCE(m.hora,''), 1, 5) END AS hora," & _
                      "        COALESCE(u.nombre, CASE WHEN COALESCE(m.sync_source,'') = 'api_workflow'" & _
                      "                                THEN 'Panel' ELSE '' END) AS usuario" & _
                      " FROM movimientos_inventario m" & _
                      " LEFT JOIN insumos i ON i.id = m.insumo_id" & _
                      " LEFT JOIN usuarios u ON u.id = m.usuario_id " & _
                      whereCl & _
                      " ORDER BY m.id DESC LIMIT " & _pageSize & " OFFSET " & pgOffset
            ' Columns are configured again right after each fill, so headers, widths and order
            ' apply to the freshly loaded data.
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, sql)
                                        ConfigurarColumnasGrid()
                                    End Sub)
            ActualizarPaginacion()
            ' Uses `_totalItems`, the filtered count across all pages, to decide whether the
            ' empty-state label shows.
            ActualizarEmptyState()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the rows on the current page; an id not present leaves the detail panel
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        For Each row As DataGridViewRow In ListaItems.Rows
            Dim rowId As Integer
            If row.Cells("id") IsNot Nothing AndAlso row.Cells("id").Value IsNot Nothing AndAlso
               Integer.TryParse(row.Cells("id").Value.ToString(), rowId) AndAlso rowId = itemId Then
                CargarDatosDesdeFila(row)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the saved movement id, or -1 after showing a message. Create inserts a row and
    ''' applies its stock delta; edit reverts the old delta, updates the row, then applies the new
    ''' delta.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Try
            Dim nombreInsumo = CmbInsumo.Text.Trim()
            Dim insumoId = ResolverInsumoIdPorNombre(nombreInsumo)
            If insumoId <= 0 Then
                MessageBox.Show("Insumo no encontrado en la BD: " & nombreInsumo,
                                "Movimientos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return -1
            End If

            Dim tipoBd = TipoValor(CmbTipo.Text.Trim())
            Dim cantidad = ParseCantidadCampo()
            ' The stored quantity carries the tipo's sign: when `SignoTipoStock` is negative, 5 is
            ' stored as -5; otherwise it stays 5.
            cantidad = Math.Abs(cantidad) * If(MovimientoInventarioService.SignoTipoStock(tipoBd) < 0, -1, 1)

            ' Only the insert writes hora. It is the current clock as HH:mm, the short form that
            ' the grid query's ELSE branch and the hora formatter expect.
            Dim fecha = DtpFecha.Value.ToString("yyyy-MM-dd")
            Dim hora = Date.Now.ToString("HH:mm")
            Dim nota = If(TxtNota.Text, "").Trim()
            Dim usuarioId = ObtenerUsuarioIdActual()

            If _mode = UiMode.Create Then
                ' CREAR
                Dim usrSQL = If(usuarioId > 0, usuarioId.ToString(), "NULL")
                ' `stock_aplicado` = 1 marks the row as having changed stock, which is the only
                ' case `RevertirEfectoStockDeFila` will undo.
                Dim sqlInsert = "INSERT INTO movimientos_inventario " &
                      "(insumo_id, tipo, cantidad, fecha, hora, usuario_id, nota, stock_aplicado) " &
                      "VALUES (" & insumoId & ",'" & SqlEscape(tipoBd) & "'," _
                      & cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & fecha & "','" & hora & "'," _
                      & usrSQL & ",'" & SqlEscape(nota) & "', 1)"
                DataService.ExecuteNonQuery(sqlInsert)
                ' The new id is read back as the largest id in the table; -1 if none is returned.
                Dim tmp = DataService.ExecuteScalar("SELECT MAX(id) FROM movimientos_inventario")
                Dim nuevoId As Integer = If(tmp IsNot Nothing AndAlso Not IsDBNull(tmp), CInt(tmp), -1)
                ' Movimiento manual: aplicar delta al stock.
                _movIdActual = nuevoId
                ' The stock update runs after the insert. If it fails, it is only logged and the
                ' movement row remains.
                AplicarEfectoStockManual(insumoId, tipoBd, cantidad)

                Return nuevoId

            Else
                ' EDITAR: revertir efecto viejo por fila antes de sumar el nuevo
                If Not ValidateCurrentRow(ListaItems) Then Return -1
                ' The row to edit comes from the grid's current row, not from `_movIdActual`.
                Dim row = ListaItems.CurrentRow
                If row Is Nothing OrElse row.Cells("id") Is Nothing OrElse row.Cells("id").Value Is Nothing Then Return -1
                Dim idAEditar As Integer = CInt(row.Cells("id").Value)
                If EsMovimientoProtegido(idAEditar) Then
                    MessageBox.Show(
                        "Este movimiento fue generado por una venta y no se puede modificar desde aqui." & vbCrLf &
                        "Consultalo en el Historial del insumo (Inventario).",
                        "Movimientos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return -1
                End If
                ' The revert must run before the UPDATE, because it reads the old item, tipo and
                ' quantity from the row. E.g. item A with sign +1 and 10 units, edited to item B
                ' with sign -1 and 3 units: A gets -10, then B gets -3.
                RevertirEfectoStockDeFila(idAEditar)
                ' hora and `usuario_id` are left as first saved; `stock_aplicado` is set to 1
                ' because the new delta is applied right after.
                Dim sql As String = "UPDATE movimientos_inventario SET insumo_id = " & insumoId & ", tipo = '" & SqlEscape(tipoBd) & "', cantidad = " &
                                  cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", fecha = '" & fecha & "', nota = '" &
                                  SqlEscape(nota) & "', stock_aplicado = 1 WHERE id = " & idAEditar
                DataService.ExecuteNonQuery(sql)
                _movIdActual = idAEditar
                AplicarEfectoStockManual(insumoId, tipoBd, cantidad)

                Return idAEditar
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            ' Any error in either branch is logged, shown to the user, and reported as -1.
            MessageBox.Show("Error al guardar: " & ex.Message, "Movimientos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' Movements from sales are refused here, with a message pointing to voiding the sale
        ' instead.
        If EsMovimientoProtegido(itemId) Then
            MessageBox.Show(
                "Este movimiento fue generado por una venta y no se puede eliminar." & vbCrLf &
                "Anular la venta desde Ingresos es lo que revierte su inventario.",
                "Movimientos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Stock is reverted while the row still exists, since the revert reads its values; then
        ' the row is deleted.
        RevertirEfectoStockDeFila(itemId)
        DataService.ExecuteNonQuery("DELETE FROM movimientos_inventario WHERE id = " & itemId)
    End Sub

    ''' <summary>
    ''' Aplica el efecto de stock de un movimiento recién insertado/actualizado,
    ''' según el signo de su tipo.
    ''' </summary>
    Private Sub AplicarEfectoStockManual(insumoId As Integer, tipoBd As String, cantidad As Decimal)
        Try
            ' Takes the absolute value because `cantidad` may already be signed: -5 with sign -1
            ' gives -5, not +5. A zero sign or an invalid item id changes nothing. `COALESCE`
            ' treats a null inventory as 0.
            Dim delta As Decimal = MovimientoInventarioService.SignoTipoStock(tipoBd) * Math.Abs(cantidad)
            If insumoId <= 0 OrElse delta = 0D Then Return

            DataService.ExecuteNonQuery("UPDATE insumos SET inventario = " & "COALESCE(inventario,0) + " &
                        delta.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                        ", updated_at = datetime('now','localtime')" &
                        " WHERE id = " & insumoId)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("AplicarEfectoStockManual", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Revierte el efecto de stock de un movimiento ya insertado (antes de borrarlo o editarlo),
    ''' invirtiendo el signo de su tipo contra la cantidad absoluta.
    ''' </summary>
    Private Sub RevertirEfectoStockDeFila(movId As Integer)
        Try
            ' Only rows marked `stock_aplicado` = 1 are considered; any other row, or a missing
            ' row, returns without touching stock.
            Dim tabla = DataService.ExecuteQuery(
                "SELECT insumo_id, tipo, cantidad FROM movimientos_inventario " &
                "WHERE id = " & movId & " AND COALESCE(stock_aplicado, 0) = 1")
            If tabla Is Nothing OrElse tabla.Rows.Count = 0 Then Return
            Dim fila = tabla.Rows(0)
            ' Without an item there is no stock to adjust.
            If IsDBNull(fila("insumo_id")) Then Return
            Dim insumoId As Integer = Convert.ToInt32(fila("insumo_id"))
            Dim tipoVal As String = If(IsDBNull(fila("tipo")), "", Convert.ToString(fila("tipo")))
            Dim cantidad As Decimal = If(IsDBNull(fila("cantidad")), 0D, Convert.ToDecimal(fila("cantidad")))

            ' Revertir = inverso del signo que se aplicó al sumar.
            Dim ajuste = -(MovimientoInventarioService.SignoTipoStock(tipoVal) * Math.Abs(cantidad))
            ' Stored -5 with sign -1 gives -(-1 × 5) = +5, restoring the 5 units; a zero sign or
            ' zero quantity leaves stock alone.
            If ajuste = 0D Then Return

            DataService.ExecuteNonQuery("UPDATE insumos SET inventario = " & "COALESCE(inventario,0) + " &
                        ajuste.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                        ", updated_at = datetime('now','localtime')" &
                        " WHERE id = " & insumoId)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("RevertirEfectoStockDeFila", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Indica si el movimiento es de un tipo protegido (mismo tipo que genera la pantalla de Ventas,
    ''' o su reversa) y por lo tanto no se deja editar o borrar desde esta pantalla.
    ''' </summary>
    Private Function EsMovimientoProtegido(itemId As Integer) As Boolean
        Try
            ' Compares the stored tipo as-is, ignoring case, without canonicalizing it. A missing
            ' row, or any logged error, counts as not protected.
            Dim tipoVal As Object = DataService.ExecuteScalar(
                "SELECT COALESCE(tipo,'') FROM movimientos_inventario WHERE id = " & itemId)
            If tipoVal Is Nothing OrElse IsDBNull(tipoVal) Then Return False
            Dim tipoStr As String = tipoVal.ToString()
            For Each protegido In TIPOS_PROTEGIDOS_VENTA
                If protegido.Equals(tipoStr, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("EsMovimientoProtegido", ex, Nothing)
        End Try
        Return False
    End Function

#End Region

#Region "Construcción de zona B"

    ''' <summary>
    ''' Sets the splitter from `SplitRatio`, then rebuilds the filter bar from scratch. It has six
    ''' columns: periodo, tipo, fecha ini, fecha fin, insumo (taking the leftover width) and the
    ''' search button.
    ''' </summary>
    Private Sub ConstruirZonaBFiltros()
        If SplitContainer1 IsNot Nothing AndAlso SplitContainer1.Width > 100 Then
            SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width * SplitRatio)
        End If

        PanelFiltros.SuspendLayout()
        PanelFiltros.Controls.Clear()
        PanelFiltros.Padding = New Padding(4, 4, 4, 4)

        Dim tbl As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 6,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 105.0F))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0F))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0F))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0F))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 44.0F))
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        ' "Rango" and "Total" are offered only with the permission; otherwise `lblTotal` is
        ' hidden. Index 2, "Mes" in both lists, is passed as the initial choice.
        If PermisoRangoTotal() Then
            _cmbPeriodo = MakeFiltroCombo({"Dia", "Semana", "Mes", "Rango", "Total"}, 2)
        Else
            _cmbPeriodo = MakeFiltroCombo({"Dia", "Semana", "Mes"}, 2)
            If lblTotal IsNot Nothing Then lblTotal.Visible = False
        End If
        ' The date pickers start disabled, which matches the initial "Mes".
        AddHandler _cmbPeriodo.SelectedIndexChanged, AddressOf OnPeriodoChanged
        AgregarFiltroEnTabla(tbl, 0, "PERIODO", _cmbPeriodo)

        _cmbTipoFiltro = MakeFiltroCombo(TiposFiltroDisplay(), 0)
        AgregarFiltroEnTabla(tbl, 1, "TIPO", _cmbTipoFiltro)


        ' The range start defaults to the first day of the current month and the end to today;
        ' they are used only when "Rango" is chosen.
        _dtpFechaIniFiltro = New DateTimePicker With {
            .Format = DateTimePickerFormat.Short,
            .Value = New Date(Date.Today.Year, Date.Today.Month, 1),
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5F)
        }
        AgregarFiltroEnTabla(tbl, 2, "FECHA INI", _dtpFechaIniFiltro)

        _dtpFechaFinFiltro = New DateTimePicker With {
            .Format = DateTimePickerFormat.Short,
            .Value = Date.Today,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5F)
        }
        AgregarFiltroEnTabla(tbl, 3, "FECHA FIN", _dtpFechaFinFiltro)

        ' Free-text item filter with list autocomplete; its text is matched exactly against
        ' `i.nombre`.
        _cmbInsumoFiltro = New ComboBox With {
            .DropDownStyle = ComboBoxStyle.DropDown,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Font = New Font("Segoe UI", 9.5F),
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend,
            .AutoCompleteSource = AutoCompleteSource.ListItems
        }
        CargarComboInsumos(_cmbInsumoFiltro, True)
        AddHandler _cmbInsumoFiltro.KeyDown, AddressOf OnFiltroKeyDown
        AgregarFiltroEnTabla(tbl, 4, "INSUMO", _cmbInsumoFiltro)

        _btnBuscarCustom = NxButtonHelper.CreateIconButtonPrimary(NxButtonHelper.NxIcon.Lupa)
        _btnBuscarCustom.Dock = DockStyle.Top
        _btnBuscarCustom.Margin = New Padding(0)
        ' Changing periodo, tipo or dates does not reload on its own; the search button or Enter
        ' in the item filter applies them.
        AddHandler _btnBuscarCustom.Click, AddressOf OnAplicarFiltrosClick
        tbl.Controls.Add(_btnBuscarCustom, 5, 0)

        EscalarZonaBFiltros144(tbl, 102.0F)
        PanelFiltros.Controls.Add(tbl)
        PanelFiltros.ResumeLayout(False)
        PanelFiltros.PerformLayout()

        ConstruirEmptyState()

        If tblLeftLayout IsNot Nothing Then tblLeftLayout.PerformLayout()
    End Sub

#End Region

#Region "Zona B - Filtros y estado vacio"

    ''' <summary>
    ''' Half the width, applied to the splitter in `ConstruirZonaBFiltros`.
    ''' </summary>
    Protected Overrides ReadOnly Property SplitRatio As Double
        Get
            Return 0.5
        End Get
    End Property

    ''' <summary>
    ''' Only "Rango" enables the date pickers; no selection is treated as "Total".
    ''' </summary>
    Private Sub OnPeriodoChanged(sender As Object, e As EventArgs)
        Dim esRango As Boolean = If(_cmbPeriodo.SelectedItem IsNot Nothing,
            _cmbPeriodo.SelectedItem.ToString(), "Total") = "Rango"
        _dtpFechaIniFiltro.Enabled = esRango
        _dtpFechaFinFiltro.Enabled = esRango
    End Sub

    ''' <summary>
    ''' `SuppressKeyPress` keeps the Enter from reaching the combo as a key press while the filters
    ''' are applied.
    ''' </summary>
    Private Sub OnFiltroKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            OnAplicarFiltrosClick(sender, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Always goes back to page 1, since new filters change the row count.
    ''' </summary>
    Private Sub OnAplicarFiltrosClick(sender As Object, e As EventArgs)
        LoadPage(1)
    End Sub

    ''' <summary>
    ''' Weeks run Sunday to Saturday: on a Wednesday (`DayOfWeek` 3), ini is three days back and fin
    ''' six days after that. "Mes" spans the first to the last day of the month. "Total" leaves both
    ''' bounds `Nothing`, so no date conditions are added. A range whose end is before its start
    ''' matches nothing.
    ''' </summary>
    Private Sub ResolverRangoPeriodo(ByRef ini As Date?, ByRef fin As Date?)
        Dim periodo As String = If(_cmbPeriodo IsNot Nothing AndAlso _cmbPeriodo.SelectedItem IsNot Nothing,
            _cmbPeriodo.SelectedItem.ToString(), "Total")
        Dim hoy = Date.Today
        Select Case periodo
            Case "Dia"
                ini = hoy
                fin = hoy
            Case "Semana"
                ini = hoy.AddDays(-CInt(hoy.DayOfWeek))
                fin = ini.Value.AddDays(6)
            Case "Mes"
                ini = New Date(hoy.Year, hoy.Month, 1)
                fin = ini.Value.AddMonths(1).AddDays(-1)
            Case "Rango"
                If _dtpFechaIniFiltro IsNot Nothing Then ini = _dtpFechaIniFiltro.Value.Date
                If _dtpFechaFinFiltro IsNot Nothing Then fin = _dtpFechaFinFiltro.Value.Date
            Case "Total"
        End Select
    End Sub

    ''' <summary>
    ''' Joins the conditions with AND: sale types excluded, an optional tipo with its historical
    ''' aliases, optional date bounds on `date(m.fecha)` as yyyy-MM-dd, and an optional exact item
    ''' name. The item filter needs the join, so movements without a joined item drop out whenever
    ''' it is set.
    ''' </summary>
    Private Function WhereBusquedaMovimientos() As String
        Dim condiciones As New List(Of String)
        ' Always present, e.g. `UPPER(COALESCE(m.tipo,'')) NOT IN
        ' ('VENTA','AJUSTE-ANULACION','AJUSTE-REACTIVACION')`.
        condiciones.Add("UPPER(COALESCE(m.tipo,'')) NOT IN ('" & String.Join("','", TIPOS_PROTEGIDOS_VENTA).ToUpperInvariant() & "')")

        Dim tipoSel As String = If(_cmbTipoFiltro IsNot Nothing AndAlso _cmbTipoFiltro.SelectedItem IsNot Nothing,
            _cmbTipoFiltro.SelectedItem.ToString(), "Todos")
        If tipoSel <> "Todos" AndAlso Not String.IsNullOrWhiteSpace(tipoSel) Then
            Dim tipoVal As String = TipoValor(tipoSel)
            Dim aliases As New List(Of String) From {tipoVal}
            aliases.AddRange(MovimientoInventarioService.AliasHistoricosDe(tipoVal))
            ' The tipo and its aliases are compared uppercased, e.g. "Daño" becomes "Dano", giving
            ' `UPPER('Dano')` plus one term per alias.
            Dim enList = String.Join(",", From a In aliases Select "UPPER('" & SqlEscape(a) & "')")
            condiciones.Add("UPPER(m.tipo) IN (" & enList & ")")
        End If

        Dim fechaIni As Date?
        Dim fechaFin As Date?
        ResolverRangoPeriodo(fechaIni, fechaFin)
        If fechaIni.HasValue Then condiciones.Add("date(m.fecha) >= '" & fechaIni.Value.ToString("yyyy-MM-dd") & "'")
        If fechaFin.HasValue Then condiciones.Add("date(m.fecha) <= '" & fechaFin.Value.ToString("yyyy-MM-dd") & "'")

        Dim insTxt As String = If(_cmbInsumoFiltro IsNot Nothing, _cmbInsumoFiltro.Text.Trim(), "")
        If Not String.IsNullOrWhiteSpace(insTxt) AndAlso insTxt <> "Todos" Then
            condiciones.Add("i.nombre = '" & SqlEscape(insTxt) & "'")
        End If

        ' Never true, because the exclusion of sale types is always added, so a WHERE clause is
        ' always returned.
        If condiciones.Count = 0 Then Return ""
        Return " WHERE " & String.Join(" AND ", condiciones)
    End Function

    ''' <summary>
    ''' Created once and laid over the grid inside `PanelListaItems`; later calls do nothing.
    ''' </summary>
    Private Sub ConstruirEmptyState()
        If _lblEmptyState Is Nothing AndAlso PanelListaItems IsNot Nothing Then
            ' Label de estado vacio para que la lista no se vea perdida.
            _lblEmptyState = New Label() With {
                .Dock = DockStyle.Fill,
                .TextAlign = ContentAlignment.MiddleCenter,
                .BackColor = Color.White,
                .ForeColor = Color.FromArgb(120, 120, 120),
                .Font = New Font("Segoe UI", 10.5F, FontStyle.Italic),
                .Text = "No hay movimientos para los filtros aplicados." & ControlChars.CrLf &
                        "Cambia el Periodo o crea uno nuevo con el boton ""Nuevo"".",
                .Visible = False
            }
            PanelListaItems.Controls.Add(_lblEmptyState)
            _lblEmptyState.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Shows the label whenever the filtered total is 0 and brings it in front of the grid.
    ''' </summary>
    Private Sub ActualizarEmptyState()
        If _lblEmptyState IsNot Nothing Then
            Dim vacio As Boolean = (_totalItems = 0)
            _lblEmptyState.Visible = vacio
            If vacio Then _lblEmptyState.BringToFront()
        End If
    End Sub

#End Region

#Region "Helpers de negocio y datos"

    Private Sub CargarComboInsumos(cmb As ComboBox, incluirTodos As Boolean)
        Try
            cmb.Items.Clear()
            If incluirTodos Then cmb.Items.Add("Todos")
            Dim tabla As DataTable = DataService.ExecuteQuery(
                "SELECT nombre FROM insumos WHERE nombre IS NOT NULL AND nombre <> '' ORDER BY nombre")
            If tabla IsNot Nothing Then
                For Each fila As DataRow In tabla.Rows
                    cmb.Items.Add(SafeStr(fila("nombre")))
                Next
            End If
            If incluirTodos AndAlso cmb.Items.Count > 0 Then cmb.SelectedIndex = 0
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarComboInsumos", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Exact name lookup returning the first id. Blank input, no match or an error returns 0, which
    ''' `SaveItem` reports as "not found".
    ''' </summary>
    Private Function ResolverInsumoIdPorNombre(nombre As String) As Integer
        If String.IsNullOrWhiteSpace(nombre) Then Return 0
        Try
            Dim sql = "SELECT id FROM insumos WHERE nombre = '" & SqlEscape(nombre.Trim()) & "' LIMIT 1"
            Dim val = DataService.ExecuteScalar(sql)
            If val IsNot Nothing AndAlso Not IsDBNull(val) Then Return CInt(val)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("ResolverInsumoIdPorNombre", ex, Nothing)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Gets the active user id through the SQLite service's connection string. Any failure, a null,
    ''' or a non-positive value returns 0.
    ''' </summary>
    Private Function ObtenerUsuarioIdActual() As Integer
        Try
            Dim srv = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
            If srv IsNot Nothing Then
                Dim uidO = MovimientoInventarioService.UsuarioIdActivoODbNull(srv.ConnectionString)
                Dim uid As Integer
                If uidO IsNot Nothing AndAlso uidO IsNot DBNull.Value AndAlso
                   Integer.TryParse(uidO.ToString(), uid) AndAlso uid > 0 Then
                    Return uid
                End If
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Doubles single quotes for SQL string literals; `Nothing` or empty returns "".
    ''' </summary>
    Private Function SqlEscape(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Turns `Nothing` and `DBNull` into "", so callers never see either.
    ''' </summary>
    Private Shared Function SafeStr(o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

    ''' <summary>
    ''' Display-only formatting. tipo goes through `TipoDisplay`. An "HH:mm" hora becomes 12-hour
    ''' lowercase, e.g. "14:05" becomes "2:05 pm". A hora still starting with "1899" is blanked.
    ''' Parseable fecha values become dd/MM/yyyy. Values that do not parse, or any exception, leave
    ''' the cell's default formatting.
    ''' </summary>
    Private Sub Lista_Insumos_TipoCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        Try
            If e.ColumnIndex < 0 OrElse e.RowIndex < 0 Then Return
            Dim grid = TryCast(sender, DataGridView)
            If grid Is Nothing Then Return
            If e.Value Is Nothing OrElse IsDBNull(e.Value) Then Return
            Dim valor As String = e.Value.ToString()
            Dim colName As String = grid.Columns(e.ColumnIndex).Name
            If colName = "tipo" Then
                If String.IsNullOrEmpty(valor) Then Return
                e.Value = TipoDisplay(valor)
                e.FormattingApplied = True
            ElseIf colName = "hora" Then
                If String.IsNullOrEmpty(valor) Then Return
                If valor.StartsWith("1899") Then
                    e.Value = ""
                    e.FormattingApplied = True
                    Return
                End If

                Dim dtParsed As Date
                If Date.TryParseExact(valor, "HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed) Then
                    e.Value = dtParsed.ToString("h:mm tt", CultureInfo.InvariantCulture).ToLowerInvariant()
                    e.FormattingApplied = True
                End If
            ElseIf colName = "fecha" Then
                If String.IsNullOrEmpty(valor) Then Return
                Dim dtF As Date
                If Date.TryParse(valor, dtF) Then
                    e.Value = dtF.ToString("dd/MM/yyyy")
                    e.FormattingApplied = True
                End If
            End If
        Catch
            ' Evitar fallos visuales si el dato no se puede parsear.
        End Try
    End Sub

#End Region

#Region "Sincronización en Tiempo Real (inbox -> grilla)"
    ''' <summary>
    ''' Order matters here: the filters must exist before `LoadPage` reads them, and the inbox
    ''' subscription comes before the first load. `DataBindingComplete` is attached last; the first
    ''' page was already configured directly inside `LoadPage`.
    ''' </summary>
    Private Sub FrmMovInventarioV15_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        InicializarFormularioBase()

        ConstruirZonaBFiltros()

        ' Refresco en vivo cuando llega un movimiento por `remote_sync_inbox`,
        ' suscrito antes de la primera carga para no perder uno que llegue mientras tanto.
        Try
            ' A failure to subscribe is ignored; the form still works, just without live refresh.
            AddHandler RemoteInboxSyncService.Instance.MovInventarioRecibido, AddressOf OnMovInventarioRecibido
        Catch ex As Exception
        End Try

        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        MostrarFormularioBase()

        AddHandler ListaItems.DataBindingComplete,
            AddressOf OnGridDataBindingComplete
    End Sub

    ''' <summary>
    ''' The event may be raised off the UI thread, so the call is re-posted to the UI thread through
    ''' `BeginInvoke`. It then reloads the current page with the current filters. It does nothing
    ''' once the form is disposed or has no handle.
    ''' </summary>
    Private Sub OnMovInventarioRecibido(mov As MovimientoInventarioSyncDto)
        Try
            If IsDisposed OrElse Not IsHandleCreated Then Return
            If InvokeRequired Then
                BeginInvoke(Sub() OnMovInventarioRecibido(mov))
                Return
            End If
            LoadPage(_pageIndex)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FrmMovInventarioV15_FormClosed(sender As Object, e As FormClosedEventArgs) _
        Handles MyBase.FormClosed
        Try
            ' Unsubscribes so the shared sync service no longer calls into a closed form.
            RemoveHandler RemoteInboxSyncService.Instance.MovInventarioRecibido, AddressOf OnMovInventarioRecibido
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Configuration is queued with `BeginInvoke` so it runs after binding has finished; errors are
    ''' ignored. Combined with the direct call in `LoadPage`, each fill configures the columns
    ''' twice.
    ''' </summary>
    Private Sub OnGridDataBindingComplete(sender As Object,
                                          e As DataGridViewBindingCompleteEventArgs)
        Try
            If IsDisposed OrElse Not IsHandleCreated Then Return
            BeginInvoke(Sub()
                            Try
                                ConfigurarColumnasGrid()
                            Catch
                            End Try
                        End Sub)
        Catch
        End Try
    End Sub

#End Region

End Class
