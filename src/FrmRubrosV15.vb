' Lists, searches, pages and edits the rows of the rubros_egreso table on top of the
' FrmBaseListadoVisual base, and adds a supplier-assignment tab that only changes on-screen state.
' On Load the base is initialised, the search box is wired to reload, page 1 is loaded, view mode
' is entered and the supplier combo is filled. LoadPage counts the rows with the same WHERE clause
' it pages with, clamps the page number and fills the grid. The grid's aliased columns ID,
' Concepto and Codigo are what the column setup, row loading, id lookup and save code read. Option
' Compare Text makes the string = and <> comparisons here case-insensitive.
Option Compare Text

Imports System.Windows.Forms

Partial Public Class FrmRubrosV15
    Inherits FrmBaseListadoVisual

    ' ------------------------------------------------------------
    ' CONTROLES DEL DETALLE (se crean en ConfigurarCamposDetalle())
    ' ------------------------------------------------------------

    Private TxtConcepto As TextBox
    ''' <summary>
    ''' Items are added as "Fijo" then "Variable", so index 0 is Fijo and index 1 is Variable; the
    ''' load, clear and default code all rely on that order.
    ''' </summary>
    Private CmbTipo As ComboBox

    ' ---- Pestaña Asignacion (pasiva) -------------------
    ' Combo de proveedores + botones Asignar / Quitar + ListBox con lo
    ' ya asignado. En esta version la asignacion es PASIVA: mensaje de
    ' confirmacion, sin guardar en la base y sin envio al panel.
    Private WithEvents CmbProveedorAsignacion As ComboBox
    ''' <summary>
    ''' WithEvents is required so the Handles clauses on the two click handlers below can bind to
    ''' these buttons once they are created in code.
    ''' </summary>
    Private WithEvents BtnAsignarProveedor As Button
    Private WithEvents BtnQuitarProveedor As Button
    ''' <summary>
    ''' Its items exist only in memory. No method here writes them to the database or reads them
    ''' back.
    ''' </summary>
    Private LstProveedoresAsignados As ListBox

    ' ============================================================
    ' IDENTIDAD DEL FORMULARIO
    ' ============================================================

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Rubros V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "rubro"
    End Function

    ' ============================================================
    ' CONTRATO HIJO: detalle unificado en pestañas
    ' ============================================================

    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    Protected Overrides Sub ConfigurarCamposDetalle()
        ' ---- Pestaña Detalle ---------------------------------
        Dim tabla As TableLayoutPanel = CrearTablaEnPestaña("Detalle")

        ' The Detalle tab is built before ConstruirTabAsignacion runs, so Asignacion is added as
        ' the tab after it.
        TxtConcepto = AgregarCampoTextoEnTabla(tabla, "Concepto:")
        CmbTipo = AgregarCampoComboEnTabla(tabla, "Tipo:")
        CmbTipo.Items.AddRange(New Object() {"Fijo", "Variable"})
        CmbTipo.SelectedIndex = 1 ' Variable por defecto

        ' ---- Pestaña Asignacion ------------------------------
        ConstruirTabAsignacion()
    End Sub

    ''' <summary>
    ''' Construye la pestaña Asignacion debajo de Detalle: combo de
    ''' proveedores + botones Asignar/Quitar + ListBox de proveedores
    ''' asignados (pasivo). Todo el layout se construye por código.
    ''' En esta versión la asignación es visual: no toca la base ni
    ''' envía al panel.
    ''' </summary>
    Private Sub ConstruirTabAsignacion()
        Dim tabAsignacion As New TabPage("Asignacion")
        tabAsignacion.BackColor = Color.White
        tabAsignacion.Padding = New Padding(8)

        ' Filas de alto absoluto para combo, botones y titulo;
        ' las filas finales absorben el sobrante.
        Dim tb As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 5,
            .BackColor = Color.White
        }
        ' Math.Max puts a floor on the scaled height. For example, if Esc144(56) returned 30, the
        ' row would still be 38 px tall.
        tb.RowStyles.Add(New RowStyle(SizeType.Absolute, Math.Max(38, Esc144(56))))   ' Proveedor (combo)
        tb.RowStyles.Add(New RowStyle(SizeType.Absolute, Math.Max(44, Esc144(64))))   ' Botones Asignar/Quitar
        tb.RowStyles.Add(New RowStyle(SizeType.Absolute, 28.0F))                      ' Titulo lista
        ' The two 50% rows share the height left after the three absolute rows. The fifth row
        ' holds no control, so the ListBox gets half of that leftover space.
        tb.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))                       ' ListBox asignados
        tb.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))                       ' (sobrante)

        ' Fila proveedor: tabla auxiliar local de 2 columnas (label + combo).
        Dim tbProveedor As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .BackColor = Color.White,
            .Margin = New Padding(0)
        }
        ' The label column has a fixed scaled width, and the combo column takes all the remaining
        ' width.
        tbProveedor.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, Esc144(DETAIL_LABEL_W_TABS)))
        tbProveedor.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ' With IntegralHeight off, the dropdown height does not snap to a whole number of items.
        CmbProveedorAsignacion = New NxComboBoxLegible() With {
            .IntegralHeight = False
        }
        AgregarFilaControlEnTabla(tbProveedor, "Proveedor:", CmbProveedorAsignacion)
        tb.Controls.Add(tbProveedor, 0, 0)

        ' Fila botones
        Dim pnlBotones As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .BackColor = Color.White,
            .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = False,
            .Margin = New Padding(6, 0, 6, 0),
            .Padding = New Padding(0)
        }
        BtnAsignarProveedor = New Button() With {
            .Text = "Asignar",
            .Size = New Size(130, 44),
            .Margin = New Padding(0, 6, 10, 6),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        }
        BtnQuitarProveedor = New Button() With {
            .Text = "Quitar",
            .Size = New Size(130, 44),
            .Margin = New Padding(0, 6, 0, 6),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        }
        ' Any exception from the theme helper is swallowed, so the buttons keep the flat style,
        ' size and bold font set above.
        Try
            NxButtonHelper.ApplyTheme(BtnAsignarProveedor, NxButtonHelper.NxButtonType.Primary)
            NxButtonHelper.ApplyTheme(BtnQuitarProveedor, NxButtonHelper.NxButtonType.Secondary)
        Catch
            ' sin tema disponible -> queda el estilo definido arriba
        End Try
        pnlBotones.Controls.Add(BtnAsignarProveedor)
        pnlBotones.Controls.Add(BtnQuitarProveedor)
        tb.Controls.Add(pnlBotones, 0, 1)

        ' Fila titulo de la lista
        Dim lblLista As New Label() With {
            .Text = "Proveedores de este rubro:",
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold),
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .ForeColor = Color.FromArgb(80, 80, 80),
            .Margin = New Padding(6, 0, 0, 0)
        }
        tb.Controls.Add(lblLista, 0, 2)

        ' Fila ListBox
        LstProveedoresAsignados = New ListBox() With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 11.0F),
            .IntegralHeight = False,
            .BorderStyle = BorderStyle.FixedSingle,
            .Margin = New Padding(6, 2, 6, 6)
        }
        tb.Controls.Add(LstProveedoresAsignados, 0, 3)

        tabAsignacion.Controls.Add(tb)
        ' The new tab is appended to the tab control that the base form exposes as tabDetalle.
        tabDetalle.TabPages.Add(tabAsignacion)
    End Sub

    Protected Overrides Sub ConfigurarColumnasGrid()
        ' The grid is read-only with a single full-row selection, so CurrentRow names exactly one
        ' rubro when SaveItem edits.
        ListaItems.ReadOnly = True
        ListaItems.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ListaItems.MultiSelect = False

        ' Columns exist only if the data source supplied these aliases. When the grid has no data
        ' source, each step is skipped.
        If ListaItems.Columns.Contains("ID") Then
            ListaItems.Columns("ID").Visible = False
        End If
        ' The Codigo column carries the tipo value, which the form shows through CmbTipo instead
        ' of the grid.
        If ListaItems.Columns.Contains("Codigo") Then
            ListaItems.Columns("Codigo").Visible = False
        End If
        If ListaItems.Columns.Contains("Concepto") Then
            ListaItems.Columns("Concepto").ReadOnly = True
            ListaItems.Columns("Concepto").HeaderText = "Concepto"
            ListaItems.Columns("Concepto").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
    End Sub

    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        ' A null row leaves the detail fields unchanged.
        If row Is Nothing Then Return

        TxtConcepto.Text = If(row.Cells("Concepto").Value?.ToString(), "")
        Dim tipo As String = If(row.Cells("Codigo").Value?.ToString(), "")

        ' Under Option Compare Text, "FIJO" or "fijo" also selects index 0. Any other value,
        ' including an empty cell, falls back to index 1 (Variable).
        If tipo = "Fijo" OrElse tipo = "Variable" Then
            CmbTipo.SelectedIndex = If(tipo = "Fijo", 0, 1)
        Else
            CmbTipo.SelectedIndex = 1
        End If
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        ' Returns the first message found and moves focus to the control at fault. String.Empty
        ' means every check passed.
        If String.IsNullOrWhiteSpace(TxtConcepto.Text) Then
            TxtConcepto.Focus()
            Return "Ingrese el concepto del rubro"
        End If

        ' Both conditions are checked, so a missing selection and blank displayed text each fail
        ' validation.
        If CmbTipo.SelectedIndex < 0 OrElse String.IsNullOrWhiteSpace(CmbTipo.Text) Then
            CmbTipo.Focus()
            Return "Seleccione el tipo (Fijo o Variable)"
        End If

        Return String.Empty
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
        TxtConcepto.Clear()
        ' The Count guard matters because setting SelectedIndex to 1 on an empty combo throws
        ' ArgumentOutOfRangeException.
        If CmbTipo.Items.Count > 0 Then CmbTipo.SelectedIndex = 1
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        ' The concept box is made ReadOnly instead of disabled, so its text can still be selected
        ' in view mode while the combo is fully disabled.
        TxtConcepto.ReadOnly = Not habilitado
        CmbTipo.Enabled = habilitado
    End Sub

    ' ============================================================
    ' EVENTO LOAD
    ' ============================================================

    Private Sub FrmRubrosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.InicializarFormularioBase()

        ' Each text change resets to page 1 and reloads through SafeRun under the label
        ' "RubrosBuscar". A new filter therefore always shows its results from the first page.
        AddHandler Me.TxtBuscar.TextChanged, Sub(s, ev)
                                                 Me._pageIndex = 1
                                                 Me.SafeRun("RubrosBuscar", New Action(AddressOf Me.RecargarPagina))
                                             End Sub

        ' The grid must be loaded before EnterViewMode and before the base form is shown.
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()

        ' Combo de proveedores para la pestaña Asignacion.
        CargarProveedoresCombo()

        MostrarFormularioBase()
    End Sub

    ''' <summary>
    ''' Carga el combo de proveedores activos ordenados por nombre.
    ''' Solo en SQLite.
    ''' </summary>
    Private Sub CargarProveedoresCombo()
        Try
            ' This returns early if the combo has not been built yet by ConfigurarCamposDetalle.
            If CmbProveedorAsignacion Is Nothing Then Return
            ' Clearing first means repeated calls do not duplicate entries.
            CmbProveedorAsignacion.Items.Clear()
            ' With no data service or a non-SQLite database, the combo stays empty.
            If DataService Is Nothing OrElse DataService.DatabaseType <> "SQLite" Then Return
            Dim dt = DataService.ExecuteQuery("SELECT nombre, nit FROM proveedores WHERE activo = 1 ORDER BY nombre")
            If dt Is Nothing Then Return
            For Each r As DataRow In dt.Rows
                Dim nom = If(r("nombre")?.ToString(), "")
                Dim nit = If(r("nit")?.ToString(), "")
                ' For example, nombre "Norte" with nit "123" is shown as "Norte (123)", and with
                ' an empty nit it is shown as just "Norte".
                CmbProveedorAsignacion.Items.Add(If(nit <> "", $"{nom} ({nit})", nom))
            Next
        Catch ex As Exception
            ' Sin proveedores no rompe la carga del rubro: queda el combo vacío.
        End Try
    End Sub

    ' ============================================================
    ' PESTAÑA ASIGNACION (pasiva)
    ' Visual: agrega el proveedor seleccionado al ListBox. No guarda
    ' en la base ni envía al panel en esta versión.
    ' ============================================================

    Private Sub BtnAsignarProveedor_Click(sender As Object, e As EventArgs) Handles BtnAsignarProveedor.Click
        ' Without a selected supplier, only the notice is shown and nothing is added.
        If CmbProveedorAsignacion Is Nothing OrElse CmbProveedorAsignacion.SelectedIndex < 0 Then
            MessageBox.Show("Seleccione un proveedor de la lista.", "Asignar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim item = CmbProveedorAsignacion.SelectedItem?.ToString()
        ' Duplicates are detected by equal display text, so the same entry is never listed twice.
        ' The confirmation below is still shown when the entry was already present.
        If Not String.IsNullOrEmpty(item) AndAlso Not LstProveedoresAsignados.Items.Contains(item) Then
            LstProveedoresAsignados.Items.Add(item)
        End If

        MessageBox.Show("Asignacion visual (fase 1). La persistencia y el envio al panel se activan en la proxima version.", "Asignar proveedor", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub BtnQuitarProveedor_Click(sender As Object, e As EventArgs) Handles BtnQuitarProveedor.Click
        ' With nothing selected in the list, the click does nothing.
        If LstProveedoresAsignados IsNot Nothing AndAlso LstProveedoresAsignados.SelectedIndex >= 0 Then
            LstProveedoresAsignados.Items.RemoveAt(LstProveedoresAsignados.SelectedIndex)
        End If
    End Sub

    ' ============================================================
    ' LISTADO PAGINADO
    ' ============================================================

    Private Sub RecargarPagina()
        ' Wrapping LoadPage lets the current page be passed as a parameterless Action to SafeRun.
        Me.LoadPage(Me._pageIndex)
    End Sub

    Private Function FillGridRubros(ByVal sql As String) As Boolean
        Try
            Dim dt = DataService.ExecuteQuery(sql)
            ' Clearing the DataSource first makes the grid rebuild its columns from the new table.
            ListaItems.DataSource = Nothing
            ListaItems.DataSource = dt
            Return True
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("FillGridRubros", ex, Nothing)
            End If
            Return False
        End Try
    End Function

    Private Function SqlWhereBusqueda() As String
        Dim where As String = ""
        If TxtBuscar IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtBuscar.Text) Then
            ' Doubling single quotes keeps the search text a valid SQL literal. The % wildcards on
            ' both sides match the text anywhere in nombre.
            Dim t = TxtBuscar.Text.Replace("'", "''")
            ' The leading space is needed because the result is appended straight after the table
            ' name. An empty result means no filter.
            where = $" WHERE nombre LIKE '%{t}%'"
        End If
        Return where
    End Function

    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim whereClause = SqlWhereBusqueda()
            ' The count uses the same WHERE as the page query, so the page total agrees with the
            ' rows that can be shown.
            Dim countSql = $"SELECT COUNT(*) FROM rubros_egreso{whereClause}"
            Dim result = DataService.ExecuteScalar(countSql)
            ' A null or DBNull result falls through to 0. CInt converts the 64-bit count that
            ' SQLite returns.
            If result IsNot Nothing AndAlso Not IsDBNull(result) Then Return CInt(result)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' Without SQLite, only the warning is shown and the grid is left as it was.
            If DataService Is Nothing OrElse DataService.DatabaseType <> "SQLite" Then
                MessageBox.Show("Los rubros V1.5 requieren la base SQLite. Ejecute Migrar BD legacy en Configuracion.", "Rubros", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            ' For example, with 45 rows and a page size of 20, if RecalculateTotalPages yields 3
            ' pages, a request for page 5 becomes 3 and page 0 becomes 1. With 0 pages the number
            ' stays at 1 or more.
            If page < 1 Then page = 1
            If page > _totalPages AndAlso _totalPages > 0 Then page = _totalPages
            _pageIndex = page

            Dim whereClause = SqlWhereBusqueda()
            ' These aliases fix the column names that every other grid access in this class reads.
            Dim fields = "id AS ID, nombre AS Concepto, tipo AS Codigo"
            Dim sql = BuildPagedQuery(fields, "rubros_egreso", whereClause, "nombre", _pageIndex, _pageSize)
            Dim cargado As Boolean = True
            ' The lambda sets cargado, and a False value is turned into an exception below so the
            ' catch block's fallback runs.
            CargarPaginaSinParpadeo(Sub()
                                        cargado = FillGridRubros(sql)
                                        ConfigurarColumnasGrid()
                                    End Sub)
            If Not cargado Then Throw New InvalidOperationException("No se pudo cargar la pagina de rubros.")
            ActualizarPaginacion()
        Catch ex As Exception
            ' The fallback loads the whole table with no filter and no paging. Its own failure is
            ' ignored, and ActualizarPaginacion is not called on this path.
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, $"page={page}")
            Try
                CargarPaginaSinParpadeo(Sub()
                                            FillGridRubros("SELECT id AS ID, nombre AS Concepto, tipo AS Codigo FROM rubros_egreso ORDER BY nombre")
                                            ConfigurarColumnasGrid()
                                        End Sub)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Only the rows currently loaded in the grid are searched. An id that is not on the current
    ''' page leaves the detail fields unchanged.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        Try
            For Each r As DataGridViewRow In ListaItems.Rows
                If r.Cells("ID") IsNot Nothing AndAlso r.Cells("ID").Value IsNot Nothing Then
                    Dim idVal As Integer
                    If Integer.TryParse(r.Cells("ID").Value.ToString(), idVal) Then
                        If idVal = itemId Then
                            CargarDatosDesdeFila(r)
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadItemDetails", ex, $"itemId={itemId}")
        End Try
    End Sub

    ' ============================================================
    ' CRUD DEL MAESTRO SIMPLE
    ' ============================================================

    Protected Overrides Function SaveItem() As Integer
        Try
            ' ProperCase turns "gastos de OFICINA" into "Gastos De Oficina". The result is written
            ' back so the box shows the stored form.
            Dim concepto = StrConv(TxtConcepto.Text.Trim(), VbStrConv.ProperCase)
            TxtConcepto.Text = concepto
            Dim tipo = CmbTipo.Text.Trim()
            Dim esc = concepto.Replace("'", "''")
            Dim escTipo = tipo.Replace("'", "''")
            ' This stays -1 when the mode is neither Create nor Edit, and -1 is also the result on
            ' every failure path.
            Dim nextId As Integer = -1

            If _mode = UiMode.Create Then
                DataService.ExecuteNonQuery($"INSERT INTO rubros_egreso (nombre, tipo, activo) VALUES ('{esc}','{escTipo}',1)")
                ' The new row's id is taken as the highest id in the table right after the insert.
                Dim maxVal = DataService.ExecuteScalar("SELECT MAX(id) FROM rubros_egreso")
                If maxVal IsNot Nothing AndAlso Not IsDBNull(maxVal) Then nextId = CInt(maxVal)
            ElseIf _mode = UiMode.Edit Then
                ' In Edit mode the id comes from the grid's current row. If the row or its ID cell
                ' is missing, -1 is returned and nothing is updated.
                If Not ValidateCurrentRow(ListaItems) Then Return -1
                Dim row = ListaItems.CurrentRow
                If row Is Nothing OrElse row.Cells("ID") Is Nothing OrElse row.Cells("ID").Value Is Nothing Then Return -1
                nextId = CInt(row.Cells("ID").Value)
                DataService.ExecuteNonQuery($"UPDATE rubros_egreso SET nombre = '{esc}', tipo = '{escTipo}' WHERE id = {nextId}")
            End If
            Return nextId
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            ' Any exception leads to the same generic warning and a -1 result.
            MessageBox.Show("No se pudo guardar el rubro (posible duplicado o dato invalido).", "Rubros", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return -1
        End Try
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' There is no error handling here, so any exception from the delete reaches the caller.
        DataService.ExecuteNonQuery($"DELETE FROM rubros_egreso WHERE id = {itemId}")
    End Sub

End Class
