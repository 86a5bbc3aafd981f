''' <summary>
''' Catalogo de clientes en Visual (patron FrmBaseListadoVisual) para V1.5.
''' Modelo propio y aislado. NO modifica el esquema original.
''' Todas las queries usan alias para que los nombres en la UI coincidan.
''' </summary>
Public Class FrmClientesV15
    Inherits FrmBaseListadoVisual

    ''' <summary>
    ''' Id of the client last loaded into the detail panel or last saved; DespuesDeGuardarExitoso
    ''' uses it to reselect that row, and 0 means there is nothing to reselect.
    ''' </summary>
    Private _ultimoId As Integer = 0

    ' ===== Modo Seleccion ("Agregar a Venta") =====
    Private ReadOnly _modoSeleccion As Boolean = False
    ''' <summary>
    ''' Created only in selection mode by ConfigurarModoSeleccion; otherwise it stays Nothing.
    ''' </summary>
    Private BtnAgregarAVenta As Button
    ''' <summary>
    ''' Stays Nothing until OnAgregarAVentaClick fills it just before closing with DialogResult.OK,
    ''' so a caller should read it only after that result.
    ''' </summary>
    Private _clienteSeleccionado As VentaV15Service.ClienteItem = Nothing

    ''' <summary>
    ''' Read by whoever opened the form as a dialog, after it closes; it is Nothing if the user
    ''' closed without picking a client.
    ''' </summary>
    Public ReadOnly Property ClienteSeleccionado As VentaV15Service.ClienteItem
        Get
            Return _clienteSeleccionado
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(modoSeleccion As Boolean)
        ' Chaining to Me.New runs InitializeComponent first, so the selection-mode settings below
        ' override the designer values instead of being overwritten by them.
        Me.New()
        _modoSeleccion = modoSeleccion
        If _modoSeleccion Then
            Me.StartPosition = FormStartPosition.CenterParent
            Me.MinimizeBox = False
            Me.MaximizeBox = False
            Me.Text = "Seleccionar cliente"
            ' Sizing waits for Shown, when the form has a handle, a DPI and a screen to measure
            ' against.
            AddHandler Me.Shown, AddressOf DimensionarDialogoSeleccion
        End If
    End Sub

    Private Sub DimensionarDialogoSeleccion(sender As Object, e As EventArgs)
        Try
            ' The scale is never below 1. For example, 144 DPI gives 1.5, so the target becomes
            ' 1470 x 960. If anything here throws, the form keeps its current size.
            Dim factor As Single = Math.Max(1.0F, CObj(Me).DeviceDpi / 96.0F)
            Dim w = CInt(980 * factor)
            Dim h = CInt(640 * factor)
            Dim wa = Screen.FromControl(Me).WorkingArea
            ' The size is clamped to the working area minus 40 px. On a 1920 x 1040 area, 1470 x
            ' 960 fits unchanged. The next line then centers it: left = 0 + (1920 - 1470) \ 2 =
            ' 225.
            Me.Size = New Size(Math.Min(w, wa.Width - 40), Math.Min(h, wa.Height - 40))
            Me.Location = New Point(wa.Left + (wa.Width - Me.Width) \ 2, wa.Top + (wa.Height - Me.Height) \ 2)
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Clientes V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "cliente"
    End Function

    ''' <summary>
    ''' Creates the detail controls that every other method here reads or clears, so it must run
    ''' before any load, clear or save of the fields.
    ''' </summary>
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' --- Pestaña Principal: datos del cliente ---
        tblInf = CrearTablaEnPestaña("Datos del cliente")
        TxtNombre = AgregarCampoTextoEnTabla(tblInf, "Nombre:")
        TxtIdDoc = AgregarCampoTextoEnTabla(tblInf, "Identificación:")
        ' ShowCheckBox lets the birthday be left blank: an unchecked picker means "no date", and
        ' SaveItem stores an empty string for it.
        DtpFechaNac = New DateTimePicker() With {.Format = DateTimePickerFormat.[Short], .ShowCheckBox = True}
        AgregarFilaControlEnTabla(tblInf, "Cumpleaños:", DtpFechaNac)
        TxtTelefono = AgregarCampoTextoEnTabla(tblInf, "Teléfono:")
        TxtDireccion = AgregarCampoTextoEnTabla(tblInf, "Dirección:")
        TxtAnexo = AgregarCampoTextoEnTabla(tblInf, "Anexo:")
        TxtCorreo = AgregarCampoTextoEnTabla(tblInf, "Correo:")

        ' --- Pestaña Notas: placeholder (notas/preferencias/historial) ---
        tblNotas = CrearTablaEnPestaña("Notas")
        Dim lblAyuda As New Label() With {
            .Text = "Notas internas, historial de compras y preferencias (próximamente).",
            .AutoSize = False, .Height = 72, .Dock = DockStyle.Top,
            .Font = New Font("Segoe UI", 11)
        }
        ' The 80 px absolute row leaves room for the fixed 72 px label.
        AgregarControlEnPestaña(tblNotas, lblAyuda, New RowStyle(SizeType.Absolute, 80))
    End Sub

    ''' <summary>
    ''' Runs again after every FillGrid because the columns are regenerated from the query aliases.
    ''' The Contains guards keep it from throwing if an alias is absent.
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        If ListaItems.Columns.Contains("ID") Then ListaItems.Columns("ID").Visible = False
        If ListaItems.Columns.Contains("Identificacion") Then
            ListaItems.Columns("Identificacion").HeaderText = "Identificación"
            ' Fill weights 24/52/24 add up to 100, so the name column gets about half of the grid
            ' width.
            ListaItems.Columns("Identificacion").FillWeight = 24
        End If
        If ListaItems.Columns.Contains("Nombre") Then
            ListaItems.Columns("Nombre").HeaderText = "Nombre"
            ListaItems.Columns("Nombre").FillWeight = 52
        End If
        If ListaItems.Columns.Contains("Telefono") Then
            ListaItems.Columns("Telefono").HeaderText = "Teléfono"
            ListaItems.Columns("Telefono").FillWeight = 24
        End If
        ' Una sola línea por cliente (no envolver texto)
        ListaItems.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        ' Row auto-sizing is turned off so every row keeps the canonical height set on the next
        ' line.
        ListaItems.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        ListaItems.RowTemplate.Height = AlturaFilaGridCanonica()
        ListaItems.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
        ' Seleccion con letras blancas sobre fondo rojo
        AplicarSeleccionLegibleClientes()
    End Sub

    ''' <summary>
    ''' Colores de fila seleccionada en clientes: letras blancas
    '''    sobre rojo. Evita quedar en gris claro (lo que hacia
    '''    que la fila pareciera deshabilitada).
    ''' </summary>
    Private Sub AplicarSeleccionLegibleClientes()
        Try
            Dim rojo As Color = Color.FromArgb(220, 53, 69)
            Dim blanco As Color = Color.White
            ListaItems.DefaultCellStyle.SelectionBackColor = rojo
            ListaItems.DefaultCellStyle.SelectionForeColor = blanco
            ' A column's own DefaultCellStyle overrides the grid default, so the selection colors
            ' are copied to each column as well.
            For Each col As DataGridViewColumn In ListaItems.Columns
                If col.DefaultCellStyle IsNot Nothing Then
                    col.DefaultCellStyle.SelectionBackColor = rojo
                    col.DefaultCellStyle.SelectionForeColor = blanco
                End If
            Next
        Catch
            ' No romper el flujo de UI por no poder estilizar
        End Try
    End Sub

    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        ' Rows without a usable ID cell are ignored and leave the detail panel unchanged.
        If row Is Nothing OrElse row.Cells("ID") Is Nothing OrElse row.Cells("ID").Value Is Nothing Then Return
        Dim id As Integer
        If Not Integer.TryParse(row.Cells("ID").Value.ToString(), id) Then Return
        ' The id is recorded before the query, so even if the query fails this row stays the one
        ' to reselect after a save.
        _ultimoId = id
        ' Fields are cleared first, so a missing row or a failed query leaves them blank rather
        ' than showing the previous client.
        TxtNombre.Clear()
        TxtIdDoc.Clear()
        TxtTelefono.Clear()
        TxtDireccion.Clear()
        TxtAnexo.Clear()
        TxtCorreo.Clear()
        DtpFechaNac.Value = DateTime.Today
        DtpFechaNac.Checked = False
        Try
            ' The lowercase aliases match the r(...) lookups below. COALESCE turns NULL columns
            ' into empty strings so ToString never yields DBNull text.
            Dim dt = DataService.ExecuteQuery(
                "SELECT COALESCE(nombre,'') AS nombre, COALESCE(identificacion,'') AS identificacion, " &
                "COALESCE(telefono,'') AS telefono, COALESCE(direccion,'') AS direccion, " &
                "COALESCE(anexo,'') AS anexo, COALESCE(correo,'') AS correo, " &
                "COALESCE(cumpleanos,'') AS cumpleanos FROM clientes WHERE id = " & id)
            ' If no row matches, for example because the client was deleted, the fields simply
            ' stay cleared.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
            Dim r = dt.Rows(0)
            TxtNombre.Text = r("nombre").ToString().Trim()
            TxtIdDoc.Text = r("identificacion").ToString().Trim()
            TxtTelefono.Text = r("telefono").ToString().Trim()
            TxtDireccion.Text = r("direccion").ToString().Trim()
            TxtAnexo.Text = r("anexo").ToString().Trim()
            TxtCorreo.Text = r("correo").ToString().Trim()
            Dim nac As DateTime
            ' In this single-line If both statements after Then run only when the parse succeeds;
            ' otherwise the picker stays unchecked on today's date.
            If DateTime.TryParse(r("cumpleanos").ToString(), nac) Then DtpFechaNac.Value = nac : DtpFechaNac.Checked = True
        Catch
            ' Silencioso; queda cargada la fila de grilla.
        End Try
    End Sub

    ''' <summary>
    ''' An empty string means the fields are valid. On failure the name box gets focus and the
    ''' message is returned to the caller.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(TxtNombre.Text) Then
            TxtNombre.Focus()
            Return "Ingrese el nombre del cliente"
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Uses the same reset as CargarDatosDesdeFila: empty text boxes and an unchecked picker set to
    ''' today.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        TxtNombre.Clear()
        TxtIdDoc.Clear()
        TxtTelefono.Clear()
        TxtDireccion.Clear()
        TxtAnexo.Clear()
        TxtCorreo.Clear()
        DtpFechaNac.Value = DateTime.Today
        DtpFechaNac.Checked = False
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        TxtNombre.ReadOnly = Not habilitado
        ' In Edit mode the identification stays read-only even when editing is enabled, so it can
        ' only be typed when the client is created.
        TxtIdDoc.ReadOnly = Not habilitado OrElse _mode = UiMode.Edit
        TxtTelefono.ReadOnly = Not habilitado
        TxtDireccion.ReadOnly = Not habilitado
        TxtAnexo.ReadOnly = Not habilitado
        TxtCorreo.ReadOnly = Not habilitado
        DtpFechaNac.Enabled = habilitado
    End Sub

    ' --- SQL helpers (aliases para coincidir columnas con campos de UI) ---
    Private Function SqlEscape(s As String) As String
        ' Doubles single quotes so the value fits inside a '...' SQL literal, e.g. O'Neil becomes
        ' O''Neil. Nothing or empty gives "".
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Shared by GetTotalItems and LoadPage, so the count and the page rows use the same filter. A
    ''' NULL activo counts as active.
    ''' </summary>
    Private Function WhereCliente() As String
        Dim conds As New List(Of String)
        conds.Add("COALESCE(activo,1) = 1")
        If Not String.IsNullOrWhiteSpace(_searchFilter) Then
            Dim f = SqlEscape(_searchFilter.Trim())
            ' The search text is matched anywhere in name, phone or identification. For example,
            ' "ana" produces nombre LIKE '%ana%' OR ... for all three columns.
            conds.Add("(nombre LIKE '%" & f & "%' OR telefono LIKE '%" & f & "%' OR identificacion LIKE '%" & f & "%')")
        End If
        ' There is always at least the activo condition, so " WHERE " is never left without a
        ' clause.
        Return " WHERE " & String.Join(" AND ", conds)
    End Function

    ''' <summary>
    ''' Returns 0 on an error or a NULL result, and LoadPage then treats the list as empty.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim sql = "SELECT COUNT(*) FROM clientes" & WhereCliente()
            Dim o = DataService.ExecuteScalar(sql)
            If o IsNot Nothing AndAlso Not IsDBNull(o) Then Return CInt(o)
        Catch ex As Exception
            _logger?.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Recounts before every load so the page count follows inserts, deletes and filter changes.
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        Try
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            If page < 1 Then page = 1
            ' Clamps the page. For example, with 3 pages a request for page 5 loads page 3, and
            ' page 0 loads page 1. With 0 pages the index stays at 1.
            If _totalPages > 0 AndAlso page > _totalPages Then page = _totalPages
            _pageIndex = page

            Dim where = WhereCliente()
            ' v1.5: SELECT con aliases para coincidir con los nombres esperados
            ' en la grilla (ID, Identificacion, Nombre, Telefono) sin tener que
            ' migrar el esquema original de la tabla clientes.
            Dim columnas = "id AS ID, COALESCE(identificacion,'') AS Identificacion, nombre AS Nombre, COALESCE(telefono,'') AS Telefono"
            ' Rows are ordered by nombre, which is the raw column and not its alias.
            Dim pagedSql = BuildPagedQuery(columnas, "clientes", where, "nombre", _pageIndex, _pageSize)

            ' Filling and restyling happen inside the same wrapped call, so the regenerated
            ' columns get their headers and colors before the grid is shown again.
            CargarPaginaSinParpadeo(Sub()
                                         DataService.FillGrid(ListaItems, pagedSql)
                                         ConfigurarColumnasGrid()
                                     End Sub)
            ActualizarPaginacion()
        Catch ex As Exception
            _logger?.LogError("LoadPage", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the rows of the current page. If itemId is not on this page, the detail panel
    ''' is left as it is.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        For Each r As DataGridViewRow In ListaItems.Rows
            Dim id As Integer
            If r.Cells("ID") IsNot Nothing AndAlso r.Cells("ID").Value IsNot Nothing AndAlso Integer.TryParse(r.Cells("ID").Value.ToString(), id) Then
                ' The colon keeps Return inside the If, so the loop stops at the first matching
                ' row.
                If id = itemId Then CargarDatosDesdeFila(r) : Return
            End If
        Next
    End Sub

    Protected Overrides Function SaveItem() As Integer
        Try
            ' Name, address and anexo are saved in proper case, e.g. "juan perez" becomes "Juan
            ' Perez". Identification, phone and email are kept as typed.
            Dim nombre = StrConv(TxtNombre.Text.Trim(), VbStrConv.ProperCase)
            Dim idDoc = TxtIdDoc.Text.Trim()
            Dim telefono = TxtTelefono.Text.Trim()
            Dim direccion = StrConv(TxtDireccion.Text.Trim(), VbStrConv.ProperCase)
            Dim anexo = StrConv(TxtAnexo.Text.Trim(), VbStrConv.ProperCase)
            Dim correo = TxtCorreo.Text.Trim()
            ' Birthday is stored as yyyy-MM-dd text and read back with DateTime.TryParse. An empty
            ' or unparsable value leaves the picker unchecked, and an unchecked picker saves empty.
            Dim cumple = If(DtpFechaNac.Checked, DtpFechaNac.Value.ToString("yyyy-MM-dd"), "")

            ' On create, duplicate names are checked case-insensitively on the trimmed name, and
            ' only among active clients, so a deactivated client's name can be reused.
            If _mode = UiMode.Create Then
                ' Unicidad de nombre (activo)
                Dim existe = DataService.ExecuteScalar(
                    "SELECT COUNT(*) FROM clientes WHERE lower(TRIM(COALESCE(nombre,''))) = lower('" & SqlEscape(nombre) & "') AND COALESCE(activo,1) = 1")
                If existe IsNot Nothing AndAlso Not IsDBNull(existe) AndAlso CInt(existe) > 0 Then
                    MessageBox.Show(String.Format("Ya existe un cliente activo con el nombre '{0}'. Edite el existente.", nombre),
                                    "Cliente duplicado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    TxtNombre.Focus()
                    ' -1 tells the base class that the save failed.
                    Return -1
                End If
                DataService.ExecuteNonQuery(
                    "INSERT INTO clientes (nombre, identificacion, telefono, direccion, anexo, correo, cumpleanos, activo) " &
                    "VALUES ('" & SqlEscape(nombre) & "','" & SqlEscape(idDoc) & "','" & SqlEscape(telefono) & "','" & SqlEscape(direccion) & "','" & SqlEscape(anexo) & "','" & SqlEscape(correo) & "','" & SqlEscape(cumple) & "',1)")
                ' The new client's id is read as the largest active id with this name. If none comes back,
                ' _ultimoId is 0 and no row is reselected after saving.
                Dim o = DataService.ExecuteScalar("SELECT MAX(id) FROM clientes WHERE lower(TRIM(COALESCE(nombre,''))) = lower('" & SqlEscape(nombre) & "') AND COALESCE(activo,1) = 1")
                _ultimoId = If(o IsNot Nothing AndAlso Not IsDBNull(o), CInt(o), 0)
                Return _ultimoId
            Else
                ' The edit target comes from the grid's current row, not from _ultimoId.
                If Not ValidateCurrentRow(ListaItems) Then Return -1
                Dim id As Integer
                If Not Integer.TryParse(ListaItems.CurrentRow.Cells("ID").Value?.ToString(), id) Then Return -1
                DataService.ExecuteNonQuery(
                    "UPDATE clientes SET " &
                    "nombre = '" & SqlEscape(nombre) & "', " &
                    "identificacion = '" & SqlEscape(idDoc) & "', " &
                    "telefono = '" & SqlEscape(telefono) & "', " &
                    "direccion = '" & SqlEscape(direccion) & "', " &
                    "anexo = '" & SqlEscape(anexo) & "', " &
                    "correo = '" & SqlEscape(correo) & "', " &
                    "cumpleanos = '" & SqlEscape(cumple) & "' " &
                    "WHERE id = " & id)
                ' Recorded so DespuesDeGuardarExitoso can reselect the edited row after the
                ' reload.
                _ultimoId = id
                Return id
            End If
        Catch ex As Exception
            _logger?.LogError("SaveItem", ex, Nothing)
            MessageBox.Show("Error al guardar: " & ex.Message, "Clientes", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Every failure path in this method returns -1. The error is logged and also shown to
            ' the user.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The current page is reloaded first, then view mode is entered, then the saved row is
    ''' reselected and its details are reloaded from the database.
    ''' </summary>
    Protected Overrides Sub DespuesDeGuardarExitoso(idGuardado As Integer)
        LoadPage(_pageIndex)
        EnterViewMode()
        If _ultimoId > 0 Then
            RestoreSelectionByColumnValue("ID", _ultimoId.ToString())
            If ListaItems.CurrentRow IsNot Nothing Then CargarDatosDesdeFila(ListaItems.CurrentRow)
        End If
    End Sub

    ''' <summary>
    ''' This is a soft delete: the row is only marked activo = 0, and WhereCliente then hides it.
    ''' The id comes from the grid's current row.
    ''' </summary>
    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' v1.5: Eliminacion logica. La fila original de la grilla contiene el
        ' id real de la tabla aunque aliasemos como ID por claridad visual.
        If ListaItems.CurrentRow Is Nothing Then Return
        Dim realId As Integer
        If Integer.TryParse(ListaItems.CurrentRow.Cells("ID").Value?.ToString(), realId) Then
            DataService.ExecuteNonQuery("UPDATE clientes SET activo = 0 WHERE id = " & realId)
        End If
    End Sub

    Protected Overrides Sub DeleteItemClaveString(clave As String)
        ' clave llega como el id formateado con ToString por defecto.
        ' La base usa INTEGER AUTOINCREMENT, asi que normalizamos la clave.
        Dim realId As Integer
        ' A key that does not parse as an integer does nothing.
        If Integer.TryParse(clave, realId) Then
            DataService.ExecuteNonQuery("UPDATE clientes SET activo = 0 WHERE id = " & realId)
        End If
    End Sub

    ' --- Load ---
    Private Sub FrmClientesV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The order matters: base setup, first page, view mode, then show. Selection mode goes
        ' last because it needs BtnCerrar and ListaItems to exist.
        InicializarFormularioBase()
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        MostrarFormularioBase()
        If _modoSeleccion Then ConfigurarModoSeleccion()
    End Sub

    ' ====== Modo Seleccion ("Agregar a Venta") ======
    Private Sub ConfigurarModoSeleccion()
        Try
            BtnAgregarAVenta = New Button() With {
                .Text = "Agregar a Venta",
                .Font = New Font("Segoe UI", 10, FontStyle.Bold),
                .FlatStyle = FlatStyle.Flat,
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            }
            ' If the theme cannot be applied, the button keeps its plain flat style.
            Try : NxButtonHelper.ApplyTheme(BtnAgregarAVenta, NxButtonHelper.NxButtonType.Primary) : Catch : End Try
            AddHandler BtnAgregarAVenta.Click, AddressOf OnAgregarAVentaClick

            ' The button is placed in the same panel as Cerrar and repositioned whenever that
            ' panel resizes or the form is first shown.
            If BtnCerrar IsNot Nothing AndAlso BtnCerrar.Parent IsNot Nothing Then
                Dim panel = BtnCerrar.Parent
                panel.Controls.Add(BtnAgregarAVenta)
                BtnAgregarAVenta.BringToFront()
                AddHandler panel.Resize, Sub() PosicionarBtnAgregarAVenta()
                AddHandler Me.Shown, Sub() PosicionarBtnAgregarAVenta()
                PosicionarBtnAgregarAVenta()
            Else
                ' Without a Cerrar panel, the button is added to the form with no explicit
                ' position.
                Me.Controls.Add(BtnAgregarAVenta)
            End If

            ' A double-click on a data row (RowIndex >= 0 excludes the header) picks the client
            ' just like the button does.
            AddHandler ListaItems.CellDoubleClick, Sub(s, ev)
                                                       If ev.RowIndex >= 0 Then
                                                           OnAgregarAVentaClick(s, EventArgs.Empty)
                                                       End If
                                                   End Sub
        Catch ex As Exception
            _logger?.LogError("ConfigurarModoSeleccion", ex, Nothing)
        End Try
    End Sub

    Private Sub PosicionarBtnAgregarAVenta()
        Try
            ' Can be called from Resize before the buttons exist or after they are disposed, so it
            ' returns quietly in those cases.
            If BtnAgregarAVenta Is Nothing OrElse BtnCerrar Is Nothing Then Return
            If BtnAgregarAVenta.IsDisposed OrElse BtnCerrar.IsDisposed Then Return
            ' Replica el alto del boton Nuevo y centra el texto de Cerrar
            ' para que todos los botones del panel inferior se vean consistentes.
            Dim matchHeight As Integer = If(BtnNuevo IsNot Nothing AndAlso Not BtnNuevo.IsDisposed AndAlso BtnNuevo.Height > 0, BtnNuevo.Height, BtnCerrar.Height)
            If BtnCerrar.Height <> matchHeight Then
                ' Cerrar's bottom edge is kept fixed while its height changes, so the button grows
                ' or shrinks upward.
                Dim bottom As Integer = BtnCerrar.Bottom
                BtnCerrar.Height = matchHeight
                BtnCerrar.Top = bottom - matchHeight
            End If
            BtnCerrar.TextAlign = ContentAlignment.MiddleCenter
            BtnAgregarAVenta.TextAlign = ContentAlignment.MiddleCenter
            Dim txtW As Integer = TextRenderer.MeasureText(BtnAgregarAVenta.Text, BtnAgregarAVenta.Font).Width
            ' The width is the text width plus 32 px of padding.
            BtnAgregarAVenta.Size = New Size(txtW + 32, matchHeight)
            Dim gap As Integer = 12
            ' The button is placed 12 px left of Cerrar. For example, with Cerrar.Left = 700 and a
            ' width of 150, X = 538. If X would fall below 8, the button goes under Cerrar
            ' instead, right-aligned with it.
            Dim desiredX As Integer = BtnCerrar.Left - BtnAgregarAVenta.Width - gap
            If desiredX >= 8 Then
                BtnAgregarAVenta.Location = New Point(desiredX, BtnCerrar.Top)
            Else
                BtnAgregarAVenta.Location = New Point(Math.Max(8, BtnCerrar.Right - BtnAgregarAVenta.Width), BtnCerrar.Bottom + 8)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnAgregarAVentaClick(sender As Object, e As EventArgs)
        Try
            If ListaItems.CurrentRow Is Nothing Then
                MessageBox.Show("Selecciona un cliente de la lista (o créalo con Nuevo y vuelve a elegirlo).", "Seleccionar cliente", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim realId As Integer
            ' A missing, non-numeric or non-positive ID returns without closing the form or
            ' showing a message.
            If Not Integer.TryParse(ListaItems.CurrentRow.Cells("ID").Value?.ToString(), realId) OrElse realId <= 0 Then Return
            _clienteSeleccionado = New VentaV15Service.ClienteItem() With {
                .Id = realId,
                .Nombre = If(ListaItems.CurrentRow.Cells("Nombre").Value?.ToString(), "").Trim(),
                .Telefono = If(ListaItems.Columns.Contains("Telefono"), If(ListaItems.CurrentRow.Cells("Telefono").Value?.ToString(), "").Trim(), "")
            }
            ' DialogResult.OK tells the code that opened this form as a dialog that
            ' ClienteSeleccionado now holds a client.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            _logger?.LogError("OnAgregarAVentaClick", ex, Nothing)
        End Try
    End Sub
End Class
