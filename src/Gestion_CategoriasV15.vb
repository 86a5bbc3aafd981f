' Manages the three roles kept in the categorias table (sections, categories and groups) on one
' list-and-detail form built on FrmBaseListadoVisual. The active role, picked from a tab strip,
' decides which rows CategoriasLocalRepository loads, which detail fields are shown or required,
' and which referencing rows are cleared before a row is deactivated. Rows flow from the
' repository into _itemsTodos, through the search filter into _itemsVisibles, and then into the
' grid. A selected grid row fills the detail fields, and saving reads those fields back into a
' CategoriaItem, writes it with SQL through DataService and reloads the list. Two small option
' classes at the end give combo boxes a display name while keeping an id, cost or hex value.
Imports System.Data.SQLite
Imports System.Drawing.Printing

Public Class FrmGestion_CategoriasV15
    Inherits Callavia.FrmBaseListadoVisual

    ' ------------------------------------------------------------------
    ' V1.5: UNA SOLA pantalla para administrar secciones,
    ' categorias y grupos (los 3 roles sobre la tabla `categorias`).
    '
    '   - Tabs arriba para elegir rol (Seccion / Categoria / Grupo);
    '     cambiar tab recarga grid + detalle correspondiente al rol.
    '   - Columna `rol` en DB.
    '   - `tipo` solo aplica a categorias.
    '   - Soft-delete via activo=0. Productos/Insumos en grupo N se
    '     apuntan a NULL antes del delete suave.
    '   - Orden prioridad en secciones/categorias (UI "Prioridad",
    '     columna `orden_ux` en DB).
    '   - Lifecycle: pasa por InicializarFormularioBase.
    ' ------------------------------------------------------------------

#Region "Estado UI"

    ''' <summary>
    ''' Drives the title, visible fields, validation, SQL role filter and reference cleanup; it
    ''' changes only through CambiarRolActivo.
    ''' </summary>
    Private _rolActivo As CategoriaRol = CategoriaRol.Seccion
    ''' <summary>
    ''' Every row of the active role as returned by the repository, before the search filter;
    ''' replaced on each reload.
    ''' </summary>
    Private _itemsTodos As New List(Of CategoriaItem)
    ''' <summary>
    ''' Filtered subset actually shown in the grid; CargarDatosDesdeFila and LoadItemDetails look
    ''' ids up here, so a row hidden by the search cannot be loaded.
    ''' </summary>
    Private _itemsVisibles As New List(Of CategoriaItem)

#End Region

#Region "Designer access"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on OnTabRolSeleccionado attaches when
    ''' ConstruirSelectorRolTabs assigns a new TabControl to it.
    ''' </summary>
    Private WithEvents _tabRoles As TabControl

    Private _txtNombre As TextBox
    Private _cmbImpresora As ComboBox
    Private _cmbTipo As ComboBox
    Private _numOrden As NumericUpDown
    Private _cmbColor As ComboBox
    Private _chkActivo As CheckBox

#End Region

#Region "Constantes de layout"

    ''' <summary>
    ''' Row indices in tblDetalle used by OcultarFilaDetalle; they follow the order in which
    ''' ConfigurarCamposDetalle adds the fields, so adding or reordering a field means renumbering
    ''' these.
    ''' </summary>
    Private Const ROW_NOMBRE As Integer = 0
    Private Const ROW_IMPRESORA As Integer = 1
    Private Const ROW_TIPO As Integer = 2
    Private Const ROW_ORDEN As Integer = 3
    Private Const ROW_COLOR As Integer = 4
    Private Const ROW_ACTIVO As Integer = 5

    ''' <summary>
    ''' PoblarCamposDesdeItem finds a stored tipo here with a case-sensitive exact match; a value
    ''' not in this list leaves the combo unselected.
    ''' </summary>
    Private Shared ReadOnly OPCIONES_TIPO() As String = {
        "tamano", "sabor", "dieta", "promocion", "marca", "estilo"
    }

    ''' <summary>
    ''' Entry 0 is the no-color option with an empty hex; it is the fallback for unknown or blank
    ''' colors and the value LimpiarCamposDetalle restores.
    ''' </summary>
    Private Shared ReadOnly PALETA_COLORES() As OpcionColor = {
        New OpcionColor("(Sin color)", ""),
        New OpcionColor("Rojo", "#E53935"),
        New OpcionColor("Naranja", "#FB8C00"),
        New OpcionColor("Amarillo", "#FDD835"),
        New OpcionColor("Verde", "#43A047"),
        New OpcionColor("Verde azulado", "#00897B"),
        New OpcionColor("Azul", "#1E88E5"),
        New OpcionColor("Azul marino", "#3949AB"),
        New OpcionColor("Morado", "#8E24AA"),
        New OpcionColor("Rosa", "#D81B60"),
        New OpcionColor("Marron", "#6D4C41"),
        New OpcionColor("Gris", "#757575"),
        New OpcionColor("Negro", "#212121")
    }

#End Region

#Region "FrmBaseListado override"

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Categorias V1.5 - " & EtiquetaRol(_rolActivo)
    End Function

    ''' <summary>
    ''' Singular noun used by the base form and inside the duplicate-name message built in
    ''' ValidarCamposRequeridos.
    ''' </summary>
    Protected Overrides Function ObtenerNombreItem() As String
        Select Case _rolActivo
            Case CategoriaRol.Seccion : Return "seccion"
            Case CategoriaRol.Categoria : Return "categoria"
            Case Else : Return "grupo"
        End Select
    End Function

    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return False
    End Function

    Protected Overrides Sub ConfigurarCamposDetalle()
        ' Fields are added in the same order as the ROW_ constants; AplicarVisibilidadPorRol hides
        ' rows by those indices.
        _txtNombre = AgregarCampoTexto("Nombre:")

        _cmbImpresora = AgregarCampoCombo("Impresora:")
        ' Reading installed printers can throw; the combo is then left empty and the form still
        ' opens.
        Try
            For Each impresora As String In PrinterSettings.InstalledPrinters
                _cmbImpresora.Items.Add(impresora)
            Next
        Catch ex As Exception
            ' Sin acceso a impresoras; evita tirar el form entero.
        End Try

        _cmbTipo = AgregarCampoCombo("Tipo:")
        _cmbTipo.Items.AddRange(OPCIONES_TIPO)

        _numOrden = AgregarCampoNumerico("Prioridad:", 1D, 99D, 1D)

        _cmbColor = AgregarCampoCombo("Color:")
        _cmbColor.Items.AddRange(PALETA_COLORES)
        _cmbColor.SelectedIndex = 0

        _chkActivo = AgregarCampoCheckBox("Activo:")
        _chkActivo.Checked = True

        ' Every detail field gets the Enter-to-advance handler, giving keyboard-only entry through
        ' the form.
        For Each ctl As Control In New Control() {_txtNombre, _cmbImpresora, _cmbTipo, _numOrden, _cmbColor, _chkActivo}
            AddHandler ctl.KeyDown, AddressOf OnCampoDetalleKeyDown
        Next

        ' Runs once the fields exist so the initial role shows only its rows; it does nothing if
        ' tblDetalle is not built yet.
        AplicarVisibilidadPorRol()
    End Sub

    Protected Overrides Sub ConfigurarColumnasGrid()
        ListaItems.Columns.Clear()
        ListaItems.AutoGenerateColumns = False

        ' The Id column holds the id as a string (see RecargarGridYTotal), which
        ' CargarDatosDesdeFila relies on when it reads the cell back with TryCast.
        ListaItems.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Id", .HeaderText = "ID", .FillWeight = 10,
            .ReadOnly = True, .SortMode = DataGridViewColumnSortMode.NotSortable
        })
        ListaItems.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Nombre", .HeaderText = "Nombre", .FillWeight = 40,
            .ReadOnly = True, .SortMode = DataGridViewColumnSortMode.NotSortable
        })
        ListaItems.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Detalle", .HeaderText = "Detalle", .FillWeight = 30,
            .ReadOnly = True, .SortMode = DataGridViewColumnSortMode.NotSortable
        })
        ListaItems.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Orden", .HeaderText = "Orden", .FillWeight = 10,
            .ReadOnly = True, .SortMode = DataGridViewColumnSortMode.NotSortable
        })
        ListaItems.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Activo", .HeaderText = "Activo", .FillWeight = 10,
            .ReadOnly = True, .SortMode = DataGridViewColumnSortMode.NotSortable
        })

        AplicarTemaDataGridViewCompleto()
    End Sub

    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        If row Is Nothing OrElse row.Index < 0 Then Return
        ' If the cell is not a string or does not parse, id stays 0 and the lookup below only
        ' succeeds if an item has that id.
        Dim idTxt = TryCast(row.Cells("Id").Value, String)
        Dim id As Integer = 0
        Integer.TryParse(idTxt, id)
        Dim item = _itemsVisibles.FirstOrDefault(Function(c) c.Id = id)
        If item Is Nothing Then Return
        PoblarCamposDesdeItem(item)
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(_txtNombre.Text) Then
            Return "El nombre es obligatorio."
        End If
        ' Sections require a printer and categories require a tipo; groups need only the name.
        Select Case _rolActivo
            Case CategoriaRol.Seccion
                If String.IsNullOrWhiteSpace(_cmbImpresora.Text) Then
                    Return "La impresora es obligatoria para las secciones."
                End If
            Case CategoriaRol.Categoria
                If String.IsNullOrWhiteSpace(_cmbTipo.Text) Then
                    Return "El tipo es obligatorio para las categorias."
                End If
        End Select

        Dim nombreNuevo = _txtNombre.Text.Trim()
        ' In Create mode no id is excluded, so any active row with the same name counts. In edit
        ' mode the edited row is excluded, so saving row 7 with its own name "Bebidas" unchanged
        ' gives a count of 0 and passes.
        Dim idActual = If(_mode = UiMode.Create, 0, _lastSelectedItemId)
        If ExisteCategoriaConNombre(nombreNuevo, _rolActivo, idActual) Then
            Return "Ya existe un(a) " & ObtenerNombreItem() & " con el nombre """ & nombreNuevo & """."
        End If

        Return ""
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
        If _txtNombre IsNot Nothing Then _txtNombre.Text = ""
        If _cmbImpresora IsNot Nothing Then _cmbImpresora.SelectedIndex = -1
        If _cmbTipo IsNot Nothing Then _cmbTipo.SelectedIndex = -1
        If _numOrden IsNot Nothing Then _numOrden.Value = 1
        If _cmbColor IsNot Nothing Then _cmbColor.SelectedIndex = 0
        If _chkActivo IsNot Nothing Then _chkActivo.Checked = True
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        If _txtNombre IsNot Nothing Then _txtNombre.Enabled = habilitado
        If _cmbImpresora IsNot Nothing Then _cmbImpresora.Enabled = habilitado
        If _cmbTipo IsNot Nothing Then _cmbTipo.Enabled = habilitado
        If _numOrden IsNot Nothing Then _numOrden.Enabled = habilitado
        If _cmbColor IsNot Nothing Then _cmbColor.Enabled = habilitado
        If _chkActivo IsNot Nothing Then _chkActivo.Enabled = habilitado
    End Sub

#End Region

#Region "Carga de datos"

    ''' <summary>
    ''' Count of the filtered rows, not of all rows in the role.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Return _itemsVisibles.Count
    End Function

    ''' <summary>
    ''' The page number is ignored; every row of the active role is loaded and filtered in memory.
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        CargarItemsLocal()
    End Sub

    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        Dim item = _itemsVisibles.FirstOrDefault(Function(c) c.Id = itemId)
        If item Is Nothing Then Return
        PoblarCamposDesdeItem(item)
    End Sub

    ''' <summary>
    ''' Returns the saved id, or 0 when nothing was read or the write failed. A positive Id means an
    ''' UPDATE of the existing row, which never changes its rol. Otherwise the code runs an INSERT
    ''' and then looks the new row up.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Dim item = LeerItemDesdeCampos()
        If item Is Nothing Then Return 0

        Dim nuevoId As Integer = 0
        Try
            If item.Id > 0 Then
                Dim sqlUpd As String =
                    "UPDATE categorias SET " &
                    String.Format("nombre = '{0}', ", EscSql(item.Nombre)) &
                    String.Format("tipo = {0}, ", SqlTextoNull(item.Tipo)) &
                    String.Format("impresora = {0}, ", SqlTextoNull(item.Impresora)) &
                    String.Format("orden_ux = {0}, ", item.OrdenUx) &
                    String.Format("color = {0}, ", SqlTextoNull(item.Color)) &
                    String.Format("activo = {0} ", If(item.Activo, 1, 0)) &
                    String.Format("WHERE id = {0}", item.Id)
                ' Blank tipo, impresora and color are written as NULL by SqlTextoNull, so a role's
                ' unused fields are cleared on every update.
                DataService.ExecuteNonQuery(sqlUpd)
                nuevoId = item.Id
            Else
                Dim sqlIns As String =
                    "INSERT INTO categorias (nombre, rol, tipo, impresora, orden_ux, color, icono, activo) " &
                    "VALUES (" &
                    String.Format("'{0}', ", EscSql(item.Nombre)) &
                    String.Format("'{0}', ", CategoriasLocalRepository.RolACadena(item.Rol)) &
                    String.Format("{0}, ", SqlTextoNull(item.Tipo)) &
                    String.Format("{0}, ", SqlTextoNull(item.Impresora)) &
                    String.Format("{0}, ", item.OrdenUx) &
                    String.Format("{0}, ", SqlTextoNull(item.Color)) &
                    "NULL, " &
                    String.Format("{0})", If(item.Activo, 1, 0))
                DataService.ExecuteNonQuery(sqlIns)
                ' The new id is recovered as the highest id with the same role and a
                ' case-insensitive equal name; the duplicate check in validation is what makes
                ' that row the one just inserted.
                Dim sqlSel As String =
                    "SELECT id FROM categorias " &
                    String.Format("WHERE rol = '{0}' ", CategoriasLocalRepository.RolACadena(item.Rol)) &
                    String.Format("AND LOWER(nombre) = LOWER('{0}') ", EscSql(item.Nombre)) &
                    "ORDER BY id DESC LIMIT 1"
                nuevoId = LeerEntero(DataService.ExecuteScalar(sqlSel), 0)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Error guardando: {0}", ex.Message),
                            "Categorias V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try

        ' Reloads only after a successful write; on error the list is left as it was.
        CargarItemsLocal()
        Return nuevoId
    End Function

    ''' <summary>
    ''' Clears references first and deactivates the row afterwards. If clearing throws, the
    ''' deactivation is skipped and the error is shown. The list is reloaded in both cases.
    ''' </summary>
    Protected Overrides Sub DeleteItem(itemId As Integer)
        Try
            LimpiarReferenciasCategoria(itemId, _rolActivo)
            DataService.ExecuteNonQuery(
                String.Format("UPDATE categorias SET activo = 0 WHERE id = {0}", itemId))
        Catch ex As Exception
            MessageBox.Show(String.Format("Error eliminando: {0}", ex.Message),
                            "Categorias V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        CargarItemsLocal()
    End Sub

    ''' <summary>
    ''' The role passed in is the active tab. Sections detach productos.seccion_id, groups detach
    ''' both insumos and productos, and categories hard-delete their link rows in
    ''' producto_categorias.
    ''' </summary>
    Private Sub LimpiarReferenciasCategoria(catId As Integer, rol As CategoriaRol)
        Select Case rol
            Case CategoriaRol.Seccion
                DataService.ExecuteNonQuery(
                    String.Format("UPDATE productos SET seccion_id = NULL WHERE seccion_id = {0}", catId))
            Case CategoriaRol.Grupo
                DataService.ExecuteNonQuery(
                    String.Format("UPDATE insumos SET grupo_id = NULL WHERE grupo_id = {0}", catId))
                DataService.ExecuteNonQuery(
                    String.Format("UPDATE productos SET grupo_id = NULL WHERE grupo_id = {0}", catId))
            Case CategoriaRol.Categoria
                DataService.ExecuteNonQuery(
                    String.Format("DELETE FROM producto_categorias WHERE categoria_id = {0}", catId))
        End Select
    End Sub

#End Region

#Region "Lifecycle del form"

    ''' <summary>
    ''' Order matters: the base setup must create tblRoot and the other layout controls before the
    ''' tabs are inserted, and the grid columns must exist before LoadPage fills rows.
    ''' </summary>
    Private Sub FrmGestion_CategoriasV15_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            InicializarFormularioBase()
            ConfigurarColumnasGrid()
            ConstruirSelectorRolTabs()
            ActualizarTituloPorRol()

            LoadPage(1)
            EnterViewMode()

            MostrarFormularioBase()
        Catch ex As Exception
            MessageBox.Show("Error inicializando Gestion Categorias V1.5: " & ex.Message,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a fixed-height row at index 1 of tblRoot for the role tabs. It moves SplitContainer1 to
    ''' row 2 and pnlFooter to row 3 so nothing overlaps.
    ''' </summary>
    Private Sub ConstruirSelectorRolTabs()
        If tblRoot Is Nothing Then Return
        _tabRoles = New TabControl() With {
            .Dock = DockStyle.Fill,
            .Alignment = TabAlignment.Top,
            .SizeMode = TabSizeMode.Fixed,
            .ItemSize = New Size(190, 32),
            .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold),
            .Padding = New Point(0, 0)
        }
        _tabRoles.TabPages.Add(New TabPage("Secciones") With {.BackColor = Color.White})
        _tabRoles.TabPages.Add(New TabPage("Categorias") With {.BackColor = Color.White})
        _tabRoles.TabPages.Add(New TabPage("Grupos") With {.BackColor = Color.White})
        ' Tab order must match the numeric values of CategoriaRol, because the index is cast both
        ' ways here and in OnTabRolSeleccionado. Any event raised by this assignment does nothing,
        ' because the role is unchanged.
        _tabRoles.SelectedIndex = CInt(_rolActivo)

        tblRoot.SuspendLayout()
        tblRoot.RowCount += 1
        tblRoot.RowStyles.Insert(1, New RowStyle(SizeType.Absolute, 40F))
        tblRoot.SetRow(SplitContainer1, 2)
        tblRoot.SetRow(pnlFooter, 3)
        tblRoot.Controls.Add(_tabRoles, 0, 1)
        tblRoot.ResumeLayout(True)
    End Sub

    Private Sub OnTabRolSeleccionado(sender As Object, e As EventArgs) Handles _tabRoles.SelectedIndexChanged
        If _tabRoles Is Nothing Then Return
        Dim idx = _tabRoles.SelectedIndex
        ' Rejects -1 (no tab selected) and any index beyond the three roles before casting to the
        ' enum.
        If idx < 0 OrElse idx > 2 Then Return
        CambiarRolActivo(CType(idx, CategoriaRol))
    End Sub

    Private Sub CambiarRolActivo(nuevoRol As CategoriaRol)
        ' Reselecting the current role does not reload the grid or reset the mode.
        If _rolActivo = nuevoRol Then Return
        _rolActivo = nuevoRol
        ' Visibility, title, data and mode are all refreshed so the detail panel never shows
        ' fields of the previous role.
        AplicarVisibilidadPorRol()
        ActualizarTituloPorRol()
        LoadPage(1)
        EnterViewMode()
    End Sub

    Private Sub ActualizarTituloPorRol()
        If LblTitulo IsNot Nothing Then
            LblTitulo.Text = ObtenerTituloFormulario()
        End If
    End Sub

    Private Function EtiquetaRol(r As CategoriaRol) As String
        Select Case r
            Case CategoriaRol.Seccion : Return "Secciones"
            Case CategoriaRol.Categoria : Return "Categorias"
            Case Else : Return "Grupos"
        End Select
    End Function

    ''' <summary>
    ''' Name, color and activo are always shown. Sections also show the printer, categories the
    ''' tipo, and both show the priority; groups hide printer, tipo and priority.
    ''' </summary>
    Private Sub AplicarVisibilidadPorRol()
        If tblDetalle Is Nothing Then Return
        Select Case _rolActivo
            Case CategoriaRol.Seccion
                OcultarFilaDetalle(ROW_NOMBRE, False)
                OcultarFilaDetalle(ROW_IMPRESORA, False)
                OcultarFilaDetalle(ROW_TIPO, True)
                OcultarFilaDetalle(ROW_ORDEN, False)
                OcultarFilaDetalle(ROW_COLOR, False)
                OcultarFilaDetalle(ROW_ACTIVO, False)
            Case CategoriaRol.Categoria
                OcultarFilaDetalle(ROW_NOMBRE, False)
                OcultarFilaDetalle(ROW_IMPRESORA, True)
                OcultarFilaDetalle(ROW_TIPO, False)
                OcultarFilaDetalle(ROW_ORDEN, False)
                OcultarFilaDetalle(ROW_COLOR, False)
                OcultarFilaDetalle(ROW_ACTIVO, False)
            Case Else
                OcultarFilaDetalle(ROW_NOMBRE, False)
                OcultarFilaDetalle(ROW_IMPRESORA, True)
                OcultarFilaDetalle(ROW_TIPO, True)
                OcultarFilaDetalle(ROW_ORDEN, True)
                OcultarFilaDetalle(ROW_COLOR, False)
                OcultarFilaDetalle(ROW_ACTIVO, False)
        End Select
    End Sub

    Private Sub OnCampoDetalleKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Return
        Dim cmb = TryCast(sender, ComboBox)
        ' While a combo's list is open, Enter is left to the combo to confirm the choice, and
        ' focus does not move.
        If cmb IsNot Nothing AndAlso cmb.DroppedDown Then Return
        e.Handled = True
        ' Suppressing the key press stops Enter from also reaching the form or the control's
        ' default handling.
        e.SuppressKeyPress = True
        EnfocarSiguienteCampoDetalle(TryCast(sender, Control))
    End Sub

    ''' <summary>
    ''' Moves to the next field after the current one that is visible and enabled, so fields hidden
    ''' for the role are skipped. After the last field, focus goes to the save button when it can be
    ''' selected.
    ''' </summary>
    Private Sub EnfocarSiguienteCampoDetalle(actual As Control)
        If actual Is Nothing Then Return
        Dim ordenCampos() As Control = {_txtNombre, _cmbImpresora, _cmbTipo, _numOrden, _cmbColor, _chkActivo}
        Dim idx As Integer = Array.IndexOf(ordenCampos, actual)
        If idx < 0 Then Return
        For i As Integer = idx + 1 To ordenCampos.Length - 1
            Dim candidato = ordenCampos(i)
            If candidato IsNot Nothing AndAlso candidato.Visible AndAlso candidato.Enabled Then
                candidato.Focus()
                Return
            End If
        Next
        If BtnGuardar IsNot Nothing AndAlso BtnGuardar.CanSelect Then
            BtnGuardar.Focus()
        End If
    End Sub

#End Region

#Region "Modelo local"

    ''' <summary>
    ''' A load error leaves an empty list and shows a message, but the grid and total are still
    ''' refreshed so stale rows of another role do not remain.
    ''' </summary>
    Private Sub CargarItemsLocal()
        Try
            _itemsTodos = LeerCategoriasLocal(_rolActivo)
        Catch ex As Exception
            _itemsTodos = New List(Of CategoriaItem)()
            MessageBox.Show(String.Format("Error cargando: {0}", ex.Message),
                            "Categorias V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        RecargarGridYTotal()
    End Sub

    Private Function LeerCategoriasLocal(rol As CategoriaRol) As List(Of CategoriaItem)
        Return CategoriasLocalRepository.ListarPorRol(rol)
    End Function

    ''' <summary>
    ''' Case-insensitive match on the trimmed name among active rows of the given role, excluding
    ''' idExcluir. A blank name or a query error returns False, so neither blocks validation.
    ''' </summary>
    Private Function ExisteCategoriaConNombre(nombre As String,
                                              rol As CategoriaRol,
                                              idExcluir As Integer) As Boolean
        Try
            If String.IsNullOrWhiteSpace(nombre) Then Return False
            Dim sql As String =
                "SELECT COUNT(*) FROM categorias " &
                String.Format("WHERE rol = '{0}' AND activo = 1 ", CategoriasLocalRepository.RolACadena(rol)) &
                String.Format("AND LOWER(nombre) = LOWER('{0}') ", EscSql(nombre.Trim())) &
                String.Format("AND id <> {0}", idExcluir)
            Return LeerEntero(DataService.ExecuteScalar(sql), 0) > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty string and doubles single quotes so the value fits inside a
    ''' quoted SQL literal; "it's" becomes "it''s".
    ''' </summary>
    Private Shared Function EscSql(valor As String) As String
        Return If(valor, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Blank or whitespace gives the bare keyword NULL, otherwise a trimmed, escaped, quoted
    ''' literal. For example, " Cocina " becomes 'Cocina', and the empty hex of "(Sin color)"
    ''' becomes NULL.
    ''' </summary>
    Private Shared Function SqlTextoNull(valor As String) As String
        If String.IsNullOrWhiteSpace(valor) Then Return "NULL"
        Return String.Format("'{0}'", EscSql(valor.Trim()))
    End Function

    ''' <summary>
    ''' Goes through ToString, so a scalar of any integer type (a COUNT result, for instance)
    ''' parses. Nothing, DBNull or non-numeric text yields def.
    ''' </summary>
    Private Shared Function LeerEntero(valor As Object, def As Integer) As Integer
        If valor Is Nothing OrElse IsDBNull(valor) Then Return def
        Dim n As Integer
        If Int32.TryParse(valor.ToString(), n) Then Return n
        Return def
    End Function

    Private Sub RecargarGridYTotal()
        ' Builds the columns if they are missing, so a reload never adds rows to a grid without
        ' columns.
        If ListaItems.Columns.Count = 0 Then ConfigurarColumnasGrid()

        If ListaItems.Columns.Contains("Orden") Then
            ' Priority has no meaning for groups, so the column is hidden and its cells are left
            ' blank below.
            ListaItems.Columns("Orden").Visible = (_rolActivo <> CategoriaRol.Grupo)
        End If

        _itemsVisibles = AplicarFiltroBusqueda(_itemsTodos, _searchFilter)

        ' The grid is rebuilt from scratch on each reload, so the row order follows _itemsVisibles
        ' exactly.
        ListaItems.Rows.Clear()
        For Each cat In _itemsVisibles
            Dim idx = ListaItems.Rows.Add()
            Dim row = ListaItems.Rows(idx)
            row.Cells("Id").Value = cat.Id.ToString()
            row.Cells("Nombre").Value = cat.Nombre
            row.Cells("Detalle").Value = DetalleParaGrid(cat)
            row.Cells("Orden").Value =
                If(cat.Rol = CategoriaRol.Grupo, "", cat.OrdenUx.ToString())
            row.Cells("Activo").Value = If(cat.Activo, "Si", "No")
        Next

        If lblTotal IsNot Nothing Then
            lblTotal.Text = String.Format("Total: {0}", _itemsVisibles.Count)
        End If
    End Sub

    ''' <summary>
    ''' An empty filter returns a copy of all rows. Otherwise the match is a case-insensitive
    ''' substring test on name, tipo or printer, so "coc" matches a section whose printer is
    ''' "Cocina". Color is not searched.
    ''' </summary>
    Private Function AplicarFiltroBusqueda(fuente As List(Of CategoriaItem), filtro As String) As List(Of CategoriaItem)
        If String.IsNullOrWhiteSpace(filtro) Then Return fuente.ToList()
        Dim f As String = filtro.Trim().ToLowerInvariant()
        Return fuente.Where(Function(c)
                                If c.Nombre IsNot Nothing AndAlso c.Nombre.ToLowerInvariant().Contains(f) Then Return True
                                If c.Tipo IsNot Nothing AndAlso c.Tipo.ToLowerInvariant().Contains(f) Then Return True
                                If c.Impresora IsNot Nothing AndAlso c.Impresora.ToLowerInvariant().Contains(f) Then Return True
                                Return False
                            End Function).ToList()
    End Function

    ''' <summary>
    ''' The Detalle column shows the field that sets each role apart: the printer for sections, the
    ''' tipo for categories and the color name for groups.
    ''' </summary>
    Private Function DetalleParaGrid(c As CategoriaItem) As String
        Select Case c.Rol
            Case CategoriaRol.Seccion : Return String.Format("Impresora: {0}", If(c.Impresora, ""))
            Case CategoriaRol.Categoria : Return String.Format("Tipo: {0}", If(c.Tipo, ""))
            Case Else : Return NombreColorPorHex(c.Color)
        End Select
    End Function

    ''' <summary>
    ''' Unknown or blank hex falls back to index 0. A row whose stored color is outside the palette
    ''' therefore loads as "(Sin color)", and saving it without choosing a color writes NULL.
    ''' </summary>
    Private Shared Function IndiceColorPorHex(hex As String) As Integer
        If String.IsNullOrWhiteSpace(hex) Then Return 0
        Dim h As String = hex.Trim()
        For i As Integer = 0 To PALETA_COLORES.Length - 1
            If String.Equals(PALETA_COLORES(i).Hex, h, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Unlike IndiceColorPorHex, an unknown hex is returned as-is, so the grid still shows the
    ''' stored value.
    ''' </summary>
    Private Shared Function NombreColorPorHex(hex As String) As String
        If String.IsNullOrWhiteSpace(hex) Then Return ""
        Dim h As String = hex.Trim()
        For Each oc In PALETA_COLORES
            If String.Equals(oc.Hex, h, StringComparison.OrdinalIgnoreCase) Then Return oc.Nombre
        Next
        Return h
    End Function

    Private Sub PoblarCamposDesdeItem(item As CategoriaItem)
        _txtNombre.Text = If(item.Nombre, "")
        ' FindStringExact gives -1 when the stored printer is not installed on this machine, which
        ' leaves the combo unselected.
        _cmbImpresora.SelectedIndex = _cmbImpresora.FindStringExact(If(item.Impresora, ""))
        _cmbTipo.SelectedIndex = Array.IndexOf(OPCIONES_TIPO, If(item.Tipo, ""))
        ' Clamped to the 1 to 99 range of the priority control, whose Value would otherwise reject
        ' it. A stored 0 shows as 1 and 150 as 99.
        _numOrden.Value = New Decimal(Math.Min(99, Math.Max(1, item.OrdenUx)))
        _cmbColor.SelectedIndex = IndiceColorPorHex(item.Color)
        _chkActivo.Checked = item.Activo
    End Sub

    ''' <summary>
    ''' Fields hidden for the role are written as Nothing, which the SQL helpers store as NULL.
    ''' Groups always get OrdenUx 99.
    ''' </summary>
    Private Function LeerItemDesdeCampos() As CategoriaItem
        Dim item As New CategoriaItem()
        item.Rol = _rolActivo
        item.Nombre = _txtNombre.Text.Trim()

        Select Case _rolActivo
            Case CategoriaRol.Seccion
                item.Impresora = _cmbImpresora.Text.Trim()
                item.Tipo = Nothing
                item.OrdenUx = CInt(_numOrden.Value)
            Case CategoriaRol.Categoria
                item.Tipo = _cmbTipo.Text.Trim()
                item.Impresora = Nothing
                item.OrdenUx = CInt(_numOrden.Value)
            Case Else
                item.Impresora = Nothing
                item.Tipo = Nothing
                item.OrdenUx = 99
        End Select

        Dim oc = TryCast(_cmbColor.SelectedItem, OpcionColor)
        item.Color = If(oc Is Nothing, "", oc.Hex)
        item.Activo = _chkActivo.Checked

        ' Create mode gives Id 0, which SaveItem treats as an insert. Any other mode reuses the
        ' last selected id for an update.
        item.Id = If(_mode = UiMode.Create, 0, _lastSelectedItemId)
        Return item
    End Function

#End Region

End Class

''' <summary>
''' Opcion con Id, Nombre y Costo de un insumo; el ToString devuelve
''' Nombre para mostrarlo en un dropdown.
''' </summary>
Friend NotInheritable Class RecetaInsumoOpcion
    Public ReadOnly Id As Integer
    Public ReadOnly Nombre As String
    Public ReadOnly Costo As Decimal

    Public Sub New(id As Integer, nombre As String, costo As Decimal)
        Me.Id = id
        Me.Nombre = nombre
        Me.Costo = costo
    End Sub

    Public Overrides Function ToString() As String
        Return Nombre
    End Function
End Class

''' <summary>
''' Wrapper de color para ComboBox: el ToString devuelve Nombre
''' para que el dropdown muestre texto legible, pero se conserva
''' el Hex real que se persiste en la DB.
''' </summary>
Friend NotInheritable Class OpcionColor
    Public ReadOnly Nombre As String
    ''' <summary>
    ''' Empty for the no-color entry; the form stores that as NULL and reads NULL back as that
    ''' entry.
    ''' </summary>
    Public ReadOnly Hex As String

    Public Sub New(nombre As String, hex As String)
        Me.Nombre = nombre
        Me.Hex = hex
    End Sub

    Public Overrides Function ToString() As String
        Return Nombre
    End Function
End Class
