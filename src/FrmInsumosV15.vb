Option Compare Text

Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Callavia.Infrastructure.Commands
Imports Callavia.Infrastructure.Extensions
Imports Callavia.Core.Commands

''' <summary>
''' Formulario de Insumos (Materia Prima) - ULTRA OPTIMIZADO con BaseListadoVisual
''' Reemplazo completo de FrmInsumos usando el framework visual
''' </summary>
Public Class FrmInsumosV15
    Inherits FrmBaseListadoVisual
#Region "Permisos y control de imagen (copiado de V14)"
    Public Enum CrudPermission
        View
        Search
        Create
        Update
        Delete
    End Enum
    ''' <summary>
    ''' Interfaz para controlar permisos de acciones CRUD (popup y otros puntos del form).
    ''' </summary>
    Public Interface ICrudPermissionService
        Function Has(permission As CrudPermission) As Boolean
    End Interface
    Private Class FakePermissionService
        Implements ICrudPermissionService

        Private _canView As Boolean
        Private _canSearch As Boolean
        Private _canCreate As Boolean
        Private _canUpdate As Boolean
        Private _canDelete As Boolean

        ''' <summary>
        ''' Every permission defaults to True when its argument is omitted.
        ''' </summary>
        Public Sub New(Optional canView As Boolean = True,
                   Optional canSearch As Boolean = True,
                   Optional canCreate As Boolean = True,
                   Optional canUpdate As Boolean = True,
                   Optional canDelete As Boolean = True)
            _canView = canView
            _canSearch = canSearch
            _canCreate = canCreate
            _canUpdate = canUpdate
            _canDelete = canDelete
        End Sub

        Public Function Has(permission As CrudPermission) As Boolean Implements ICrudPermissionService.Has
            Select Case permission
                Case CrudPermission.View : Return _canView
                Case CrudPermission.Search : Return _canSearch
                Case CrudPermission.Create : Return _canCreate
                Case CrudPermission.Update : Return _canUpdate
                Case CrudPermission.Delete : Return _canDelete
                ' Any value outside the five enum members is denied.
                Case Else : Return False
            End Select
        End Function

        Public Function Has(permission As String) As Boolean
            ' Under Option Compare Text, Select Case on strings ignores case, so "delete" matches
            ' "Delete". Unknown names return False.
            Select Case permission
                Case "View" : Return _canView
                Case "Search" : Return _canSearch
                Case "Create" : Return _canCreate
                Case "Update" : Return _canUpdate
                Case "Delete" : Return _canDelete
                Case Else : Return False
            End Select
        End Function
    End Class
    Public Interface IImageService
        Function LoadPlaceholder() As Image
        Function LoadFromFile(path As String) As Image
    End Interface
    Private Class LocalImageService
        Implements IImageService

        Public Function LoadPlaceholder() As Image Implements IImageService.LoadPlaceholder
            Try
                Dim placeholder As New Bitmap(200, 200)
                Using g As Graphics = Graphics.FromImage(placeholder)
                    g.Clear(Color.LightGray)
                    Using pen As New Pen(Color.Gray, 2)
                        ' A 2-pixel pen at (1,1) with size 197x197 on the 200x200 bitmap keeps the
                        ' border fully inside the image.
                        g.DrawRectangle(pen, 1, 1, placeholder.Width - 3, placeholder.Height - 3)
                    End Using
                    Using font As New Font("Segoe UI", 12)
                        Using brush As New SolidBrush(Color.DarkGray)
                            Dim sf As New StringFormat With {
                                .Alignment = StringAlignment.Center,
                                .LineAlignment = StringAlignment.Center
                            }
                            g.DrawString("Sin imagen", font, brush, New RectangleF(0, 0, placeholder.Width, placeholder.Height), sf)
                        End Using
                    End Using
                End Using
                Return placeholder
            Catch
                ' If drawing fails, a blank 200x200 bitmap is still returned.
                Return New Bitmap(200, 200)
            End Try
        End Function

        Public Function LoadFromFile(path As String) As Image Implements IImageService.LoadFromFile
            Try
                ' An empty path or a missing file gives the placeholder, so callers never receive
                ' Nothing.
                If String.IsNullOrWhiteSpace(path) OrElse Not File.Exists(path) Then
                    Return LoadPlaceholder()
                End If

                Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                    ' The image is copied into a new Bitmap and the original is disposed. This way
                    ' the returned image does not depend on the stream, which closes at End Using.
                    Dim original As Image = Image.FromStream(stream)
                    Dim clone As New Bitmap(original)
                    original.Dispose()
                    Return clone
                End Using
            Catch
                Return LoadPlaceholder()
            End Try
        End Function
    End Class

#End Region

    ' Constantes
    Private ReadOnly _imgFolderInsumo As String = Path.Combine((If(Variables_Generales.Ruta, AppDomain.CurrentDomain.BaseDirectory)).TrimEnd("\"c), "Imagenes", "Insumos")

    ' Cache de grupos (CategoriaItem) para resolver grupo_id
    Private _gruposCache As New List(Of CategoriaItem)

    Private Const ENABLE_HELP_BUTTON As Boolean = True

    ' ========== CONTROLES SOBRESCRITOS ==========
    Private bsItems As BindingSource

    ' ========== NUEVA ARQUITECTURA: Dependencias inyectadas (simulado) ==========
    Private ReadOnly _commandBus As ICommandBus
    Private ReadOnly _helpProvider As IHelpProvider

    Private BtnAyuda As Button

    ' ========== ÁREA DE DESARROLLO ==========
    Private _perm As ICrudPermissionService = New FakePermissionService(canView:=True, canSearch:=True, canCreate:=True, canUpdate:=True, canDelete:=True)
    Private _imageService As IImageService = New LocalImageService()

    ' ========== ÁREA DE USUARIO ==========
    Public Sub New()
        InitializeComponent()

        ' Inicializar dependencias directamente (sin DI por ahora)
        Try
            ' The _perm field initializer has already run when the constructor body starts. If
            ' SimpleCommandBus throws, _commandBus stays Nothing.
            _commandBus = New SimpleCommandBus(_logger, _perm)
        Catch ex As Exception
            _logger?.LogError("FrmInsumosV15.New", ex, "Error inicializando CommandBus")
        End Try

        Try
            _helpProvider = New Callavia.Infrastructure.Extensions.DummyHelpProvider()
        Catch ex As Exception
            _logger?.LogError("FrmInsumosV15.New", ex, "Error inicializando HelpProvider")
        End Try
    End Sub
#Region "ObtenerTitulo"
    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Materia Prima - Insumos"
    End Function
#End Region

    Protected Overrides Function ObtenerNombreItem() As String
        Return "insumo"
    End Function

    Protected Overrides Function TieneImagenDetalle() As Boolean
        Return True
    End Function
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    ' ========== CONFIGURACIÓN DE OBJETOS VISUALES ==========

    ''' <summary>
    ''' Crea las pestañas de detalle (Basico, Configuracion) con sus campos
    ''' y coloca la imagen del insumo en la pestaña Basico.
    ''' Agrupa los campos de inventario en la pestaña Configuracion.
    ''' </summary>
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' ========== Pestaña Basico ==========
        _tblBasico = CrearTablaEnPestaña("Basico")
        ' Column 2 is reserved for the picture, which ColocarImagenInsumoEnTabBasico places there.
        _tblBasico.ColumnCount = 3
        _tblBasico.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 196.0F))
        Txt_Insumo = AgregarCampoTextoEnTabla(_tblBasico, "Item:")
        Txt_Costo = AgregarCampoTextoEnTabla(_tblBasico, "Costo:")
        Cmb_Grupo = AgregarCampoComboEnTabla(_tblBasico, "Grupo:")
        ' This must run after the Basico fields are added, because the picture's row span is taken
        ' from the row count at that moment.
        ColocarImagenInsumoEnTabBasico()

        ' ========== Pestaña Configuracion ==========
        _tblConfig = CrearTablaEnPestaña("Configuracion")
        ' This requires CrearTablaEnPestaña to create at least one column style. Index 0 would
        ' throw otherwise.
        _tblConfig.ColumnStyles(0).Width = 300.0F
        Txt_CantidadPorUnidad = AgregarCampoTextoEnTabla(_tblConfig, "Cantidad porcion:")
        Txt_UmbralDiscrepancia = AgregarCampoTextoEnTabla(_tblConfig, "Tolerancia conteo:")
        Cmb_UnidadConteo = AgregarCampoComboEnTabla(_tblConfig, "Unidad de conteo:")
        ' SeleccionarUnidadConteo can only select stored values that appear exactly in this list.
        Cmb_UnidadConteo.Items.AddRange(New Object() {"Unidad", "Kilo", "Gramo", "Litro", "Mililitro", "Porcion", "Paquete"})
        AgregarCampoTextoMultilineaEnTabla(_tblConfig, "Sub-estados:", Txt_SubEstadosConfig)

        ' Todos los controles de inventario deshabilitados — solo lectura,
        ' la configuracion de inventario se gestiona desde Gestion de Inventario (ReconteoWebView)
        Txt_CantidadPorUnidad.ReadOnly = True
        Txt_UmbralDiscrepancia.ReadOnly = True
        Txt_SubEstadosConfig.ReadOnly = True
        Cmb_UnidadConteo.Enabled = False

        ' Suscribir cambio de tab para deshabilitar botones de accion en pestaña Configuracion
        If tabDetalle IsNot Nothing Then
            ' This handler enables or disables pnlActions when the tab changes.
            AddHandler tabDetalle.SelectedIndexChanged, AddressOf OnTabConfiguracionToggleBotones
        End If
    End Sub

    ''' <summary>
    ''' La imagen ahora esta en la pestaña Basico junto a los demas campos.
    ''' Este metodo no realiza ninguna accion.
    ''' </summary>
    Protected Overrides Sub ConfigurarImagenDetalle()
        ' No-op: la imagen se coloca dentro de pestaña Basico en ConfigurarCamposDetalle
    End Sub

    ''' <summary>
    ''' Ajusta la configuración visual del DataGridView
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        ' InsumosV15 inner grid es read-only — solo lectura, sin edicion directa de grid
        ListaItems.ReadOnly = True
        ListaItems.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ListaItems.MultiSelect = False

        ' Ocultar columnas internas (mecanismo de CargarDatosDesdeFila)
        If ListaItems.Columns.Contains("ID") Then
            ' The hidden columns still have to be in the query, because CargarDatosDesdeFila reads
            ' ID, Costo, Grupo and grupo_id from the row.
            ListaItems.Columns("ID").Visible = False
        End If
        If ListaItems.Columns.Contains("Costo") Then
            ListaItems.Columns("Costo").Visible = False
        End If
        If ListaItems.Columns.Contains("Grupo") Then
            ListaItems.Columns("Grupo").Visible = False
        End If
        If ListaItems.Columns.Contains("grupo_id") Then
            ListaItems.Columns("grupo_id").Visible = False
        End If

        If ListaItems.Columns.Contains("Insumo") Then
            ListaItems.Columns("Insumo").ReadOnly = True
            ListaItems.Columns("Insumo").HeaderText = "Item"
            ListaItems.Columns("Insumo").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
    End Sub

    ''' <summary>
    ''' Carga los datos del item seleccionado en los campos del panel de detalle
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        Try
            If row Is Nothing Then Return

            ' Cargar nombre
            If row.Cells("Insumo") IsNot Nothing AndAlso row.Cells("Insumo").Value IsNot Nothing Then
                ' A null name leaves the previous text in place, while cost and group are reset or
                ' reselected.
                Txt_Insumo.Text = row.Cells("Insumo").Value.ToString()
            End If

            ' Cargar costo con formato
            If row.Cells("Costo") IsNot Nothing AndAlso row.Cells("Costo").Value IsNot Nothing Then
                Dim costoValue = row.Cells("Costo").Value
                ' A null or non-numeric cost clears the field rather than keeping the previous
                ' item's value.
                If IsNumeric(costoValue) Then
                    Txt_Costo.Text = FormatearPesos(costoValue.ToString())
                Else
                    Txt_Costo.Text = ""
                End If
            Else
                Txt_Costo.Text = ""
            End If

            ' Cargar grupo seleccionado (por grupo_id cuando sea posible, con fallback a texto)
            If Cmb_Grupo IsNot Nothing Then
                ' A non-empty cache means the combo is bound to CategoriaItem with Id as
                ' ValueMember. Only then can a row be matched by grupo_id.
                Dim usandoCache As Boolean = (_gruposCache IsNot Nothing AndAlso _gruposCache.Count > 0)
                Dim grupoIdFila As Integer? = Nothing

                If usandoCache AndAlso ListaItems.Columns.Contains("grupo_id") _
                AndAlso row.Cells("grupo_id") IsNot Nothing _
                AndAlso row.Cells("grupo_id").Value IsNot Nothing _
                AndAlso Not IsDBNull(row.Cells("grupo_id").Value) Then

                    Dim tmpGrupoId As Integer
                    ' Unparseable, zero or negative ids count as no id, and the Grupo label is
                    ' used instead.
                    If Integer.TryParse(row.Cells("grupo_id").Value.ToString(), tmpGrupoId) AndAlso tmpGrupoId > 0 Then
                        grupoIdFila = tmpGrupoId
                    End If
                End If

                If grupoIdFila.HasValue Then
                    Try
                        Cmb_Grupo.SelectedValue = grupoIdFila.Value
                    Catch
                    End Try

                ElseIf row.Cells("Grupo") IsNot Nothing AndAlso row.Cells("Grupo").Value IsNot Nothing Then
                    ' Fallback (legacy DB o sin grupo_id)
                    Dim labelFila = row.Cells("Grupo").Value.ToString()

                    If usandoCache Then
                        ' Resolver id por nombre del label desde cache
                        Dim item = _gruposCache.FirstOrDefault(Function(g) String.Equals(g.Nombre, labelFila, StringComparison.OrdinalIgnoreCase))
                        If item IsNot Nothing Then
                            Try
                                Cmb_Grupo.SelectedValue = item.Id
                            Catch
                            End Try
                        Else
                            ' No encontrado: dejar vacio
                            Cmb_Grupo.SelectedIndex = -1
                        End If
                    Else
                        ' Modo legacy: combo text-based
                        Dim idx As Integer = Cmb_Grupo.Items.IndexOf(labelFila)
                        If idx >= 0 Then
                            Cmb_Grupo.SelectedIndex = idx
                        Else
                            ' Item no existe: agregarlo al combo y seleccionarlo
                            Cmb_Grupo.Items.Add(labelFila)
                            Cmb_Grupo.SelectedItem = labelFila
                        End If
                    End If
                End If
            End If

            ' Cargar imagen si tiene ID
            If row.Cells("ID") IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing Then
                Dim itemId As Integer
                ' The image and inventory settings only load for a positive ID.
                If Integer.TryParse(row.Cells("ID").Value.ToString(), itemId) AndAlso itemId > 0 Then
                    CargarImagenInsumo(itemId)
                    CargarConfigInventario(itemId)
                End If
            End If

        Catch ex As Exception
            _logger?.LogError("CargarDatosDesdeFila", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Valida campos requeridos
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(Txt_Insumo.Text) Then
            Txt_Insumo.Focus()
            Return "El nombre del insumo es requerido"
        End If

        ' An empty selection, which is how AplicarGruposEnUI leaves the combo, blocks saving.
        If Cmb_Grupo Is Nothing OrElse Cmb_Grupo.SelectedItem Is Nothing Then
            Cmb_Grupo.Focus()
            Return "Debe seleccionar un grupo"
        End If

        ' Display formatting is removed before parsing. A cost of 0 is accepted, and negatives are
        ' rejected.
        Dim costoNumerico = ParseNumberFromText(LimpiarFormatoPesos(Txt_Costo.Text))
        If Not costoNumerico.HasValue Then
            Txt_Costo.Focus()
            Return "El costo debe ser un valor numérico válido"
        End If
        If costoNumerico.Value < 0 Then
            Txt_Costo.Focus()
            Return "El costo no puede ser negativo"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Limpia los campos del panel de detalle
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        If Txt_Insumo IsNot Nothing Then Txt_Insumo.Clear()
        If Txt_Costo IsNot Nothing Then Txt_Costo.Clear()
        ' Clearing selects the first group, unlike AplicarGruposEnUI, which leaves the selection
        ' empty.
        If Cmb_Grupo IsNot Nothing AndAlso Cmb_Grupo.Items.Count > 0 Then
            Cmb_Grupo.SelectedIndex = 0
        End If
        If Txt_CantidadPorUnidad IsNot Nothing Then Txt_CantidadPorUnidad.Clear()
        If Txt_UmbralDiscrepancia IsNot Nothing Then Txt_UmbralDiscrepancia.Clear()
        If Cmb_UnidadConteo IsNot Nothing Then Cmb_UnidadConteo.SelectedIndex = -1
        If Txt_SubEstadosConfig IsNot Nothing Then Txt_SubEstadosConfig.Clear()
    End Sub

    ''' <summary>
    ''' Only the three basic fields change with the mode. The inventory fields stay read-only
    ''' regardless.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        If Txt_Insumo IsNot Nothing Then Txt_Insumo.Enabled = habilitado
        If Txt_Costo IsNot Nothing Then Txt_Costo.Enabled = habilitado
        If Cmb_Grupo IsNot Nothing Then Cmb_Grupo.Enabled = habilitado
    End Sub

    ''' <summary>
    ''' Inicializa el formulario
    ''' </summary>
    Private Sub FrmInsumosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        ' Groups are loaded before the grid so that _gruposCache is filled when the first row is
        ' shown.
        SafeRun("InitGroups", AddressOf CargarGruposDisponibles)
        SafeRun("InitData", AddressOf LlenarGrid)
        ' Aplicar modo de vista (deshabilita detalle, activar controles según función)
        EnterViewMode()
        SafeRun("InitBehaviors", AddressOf SetupStandardBehaviors)
        SafeRun("InitDataGridEvents", AddressOf ConectarEventosEspecificos)
        SafeRun("InitHelpButton", AddressOf SetupHelpButton)
        ' Mostrar formulario
        MostrarFormularioBase()
    End Sub

    ''' <summary>
    ''' Conecta eventos específicos del formulario que no están en la clase base
    ''' </summary>
    Private Sub ConectarEventosEspecificos()
        ' Conectar doble clic en celdas del DataGridView
        AddHandler ListaItems.CellDoubleClick, AddressOf OnCellDoubleClick

        ' Conectar evento de búsqueda en tiempo real
        AddHandler TxtBuscar.TextChanged, Sub(s, e)
                                              SafeRun("TxtBuscar_TextChanged",
                Sub()
                    ' Every keystroke goes back to page 1 and reruns both the count query and the
                    ' page query.
                    AplicarFiltroBusqueda()
                End Sub)
                                          End Sub
    End Sub
#Region "Grupos"

    ''' <summary>
    ''' Carga los grupos disponibles en el ComboBox
    ''' </summary>
    Private Sub CargarGruposDisponibles()
        Try
            ' If the repository throws, the combo is switched to the empty legacy mode and the
            ' cache keeps its previous contents.
            AplicarGruposEnUI(CategoriasLocalRepository.ListarPorRol(CategoriaRol.Grupo))
        Catch ex As Exception
            Try
                AplicarGruposLegacy()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Helper (fail-safe): aplica el listado de grupos a la UI del combo.
    ''' Usa List(Of CategoriaItem) como source (Id=ValueMember, Nombre=DisplayMember).
    ''' </summary>
    Private Sub AplicarGruposEnUI(grps As List(Of CategoriaItem))
        If Cmb_Grupo Is Nothing Then Return

        ' Cache (para resolver grupo_id luego)
        _gruposCache = grps

        If grps Is Nothing OrElse grps.Count = 0 Then
            ' Fallback legacy sin silenciar el error original
            AplicarGruposLegacy()
            Return
        End If

        ' DataSource is cleared first so that DisplayMember and ValueMember are set on an unbound
        ' combo. Rebinding then uses both.
        Cmb_Grupo.DataSource = Nothing
        Cmb_Grupo.DisplayMember = "Nombre"
        Cmb_Grupo.ValueMember = "Id"
        ' ToList gives the combo its own list, separate from the cache.
        Cmb_Grupo.DataSource = grps.ToList()

        ' Insumos: dejamos vacío por default (más agresivo y evita default “Sin grupo”)
        Cmb_Grupo.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Helper (fail-safe): fallback legacy para poblar el combo sin romper la UI.
    ''' </summary>
    Private Sub AplicarGruposLegacy()
        If Cmb_Grupo Is Nothing Then Return
        Cmb_Grupo.DataSource = Nothing
        Cmb_Grupo.DisplayMember = ""
        Cmb_Grupo.ValueMember = ""
        ' Items can only be changed while DataSource is Nothing. Windows Forms throws otherwise.
        Cmb_Grupo.Items.Clear()
        Cmb_Grupo.SelectedIndex = -1
    End Sub
    Private Function TryEsSQLite() As Boolean
        Try
            Return String.Equals(DataService.DatabaseType, "SQLite", StringComparison.OrdinalIgnoreCase)
        Catch
            ' Fallback seguro para no romper si DatabaseType no está disponible
            Return False
        End Try
    End Function
#End Region

    ' ========== VIRTUALIZACIÓN Y DATOS ==========

    ''' <summary>
    ''' Obtiene el total de registros en la base de datos
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            ' Excluimos registros con Inventario_Directo = True (en SQLite no se aplica este filtro)
            Dim where As String = If(DataService.DatabaseType = "SQLite", "", "WHERE Inventario_Directo = False")

            ' Agregar filtro de búsqueda si existe
            If TxtBuscar IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtBuscar.Text) Then
                Dim andOrWhere = If(where = "", " WHERE ", " AND ")
                where &= andOrWhere & "Insumo LIKE '%" & TxtBuscar.Text.Replace("'", "''") & "%'"
            End If

            Dim result = DataService.ExecuteScalar($"SELECT COUNT(*) FROM Insumos {where}")

            If result IsNot Nothing Then
                Return CInt(result)
            End If
        Catch ex As Exception
            _logger?.LogError("GetTotalItems", ex)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Carga una página de datos en el grid
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' The total is recounted on every page load, so a changed search updates the page
            ' count before the requested page is clamped.
            _totalItems = GetTotalItems()
            RecalculateTotalPages()

            ' Ajustar página si está fuera de rango
            If page < 1 Then page = 1
            ' The page is clamped into range. When nothing matches, _totalPages is 0 and the page
            ' stays at 1.
            If page > _totalPages AndAlso _totalPages > 0 Then page = _totalPages
            _pageIndex = page

            ' Condición WHERE (excluir Inventario_Directo y aplicar filtro de búsqueda)
            Dim where As String = If(DataService.DatabaseType = "SQLite", "", " WHERE Inventario_Directo = False")

            ' Agregar filtro de búsqueda si existe
            If TxtBuscar IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtBuscar.Text) Then
                Dim andOrWhere = If(where = "", " WHERE ", " AND ")
                where &= andOrWhere & "Insumo LIKE '%" & TxtBuscar.Text.Replace("'", "''") & "%'"
            End If

            ' Columnas a seleccionar (incluir grupo_id en SQLite para poder hidratar Cmb_Grupo por ID)
            Dim cols As String = "ID, Insumo, Costo, Grupo"
            ' grupo_id is only selected on SQLite. Elsewhere the column is absent, and
            ' CargarDatosDesdeFila falls back to the Grupo label.
            If TryEsSQLite() Then
                cols &= ", grupo_id"
            End If

            ' Construir la consulta con paginacion de la base de datos
            Dim sql = BuildPagedQuery(
                cols,
                "Insumos",
                where,
                "Insumo",
                _pageIndex,
                _pageSize
            )

            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, sql)
                                        ' Column visibility and headers are reapplied after every
                                        ' fill, because the columns come from the query.
                                        ConfigurarColumnasGrid()
                                    End Sub)

            ' Actualizar controles de paginación
            ActualizarPaginacion()

        Catch ex As Exception
            _logger?.LogError("LoadPage", ex, $"page={page}")
            ' Intenta al menos mostrar algo sin bloquear
            Dim esSQLiteFallback As Boolean = (DataService.DatabaseType = "SQLite")
            ' The fallback loads every non-direct row, without paging or the search filter, and
            ' does not update the pagination controls.
            Dim sqlFallback As String = If(esSQLiteFallback,
                                  "SELECT ID, Insumo, Costo, Grupo FROM Insumos",
                                  "SELECT ID, Insumo, Costo, Grupo FROM Insumos WHERE Inventario_Directo = False")
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, sqlFallback)
                                        ConfigurarColumnasGrid()
                                    End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' Carga los detalles de un item específico por su ID
    ''' Sobrescribe el método base para usar el mecanismo existente de CargarDatosDesdeFila
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        ' InsumosV15 usa el mecanismo existente de CargarDatosDesdeFila
        ' Buscar la fila correspondiente al itemId y cargarla
        Try
            ' Only rows on the currently loaded page are searched. An ID outside this page loads
            ' nothing.
            For Each row As DataGridViewRow In ListaItems.Rows
                Dim rowId As Integer
                If row.Cells("ID") IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing AndAlso Integer.TryParse(row.Cells("ID").Value.ToString(), rowId) AndAlso rowId = itemId Then
                    CargarDatosDesdeFila(row)
                    Exit For
                End If
            Next
        Catch ex As Exception
            _logger?.LogError("LoadItemDetails", ex, $"itemId={itemId}")
        End Try
    End Sub

    ''' <summary>
    ''' Llena el grid con los datos de Insumos
    ''' </summary>
    Private Sub LlenarGrid()
        RecalculateTotalPages()
        _pageIndex = 1
        LoadPage(1)
    End Sub
    ''' <summary>
    ''' Aplica el filtro de búsqueda actual y refresca el grid.
    ''' </summary>
    Private Sub AplicarFiltroBusqueda(Optional setFocusToGrid As Boolean = False)
        Try
            _pageIndex = 1
            LlenarGrid()
            If setFocusToGrid AndAlso ListaItems IsNot Nothing AndAlso Not ListaItems.IsDisposed AndAlso ListaItems.Rows.Count > 0 Then
                ListaItems.Focus()
            End If
        Catch ex As Exception
            _logger?.LogError("AplicarFiltroBusqueda", ex)
        End Try
    End Sub

    ' ========== OPERACIONES CRUD ==========

    ''' <summary>
    ''' Guarda un item (crear o actualizar) y retorna el ID del item.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Try
            Dim costoNumerico = ParseNumberFromText(LimpiarFormatoPesos(Txt_Costo.Text))
            ' Returning -1 signals failure. Only a positive result counts as a saved item.
            If Not costoNumerico.HasValue Then Return -1

            ' Aplicar formato nombre apropiado (Primera Mayúscula Cada Palabra) - siguiendo patrón FrmInsumos
            Dim nombreApropiado As String = StrConv(Txt_Insumo.Text, VbStrConv.ProperCase).Trim
            ' Actualizar el textbox con el formato correcto
            Txt_Insumo.Text = nombreApropiado

            ' The cost is written as text using the current culture, the same culture
            ' Txt_Costo_KeyPress reads its decimal separator from.
            Dim costoGuardar As String = costoNumerico.Value.ToString()
            Dim cantidad As Integer = 0 ' Insumos siempre tienen cantidad 0 inicialmente
            ' Fecha_Ingreso is stored as text in day/month/four-digit-year form.
            Dim fechaHoy As String = Format(Date.Now, "dd/MM/yyyy")
            Dim grupoText As String = ""
            Dim grupoId As Integer? = Nothing

            If Cmb_Grupo IsNot Nothing AndAlso Cmb_Grupo.SelectedItem IsNot Nothing Then
                Dim selected = Cmb_Grupo.SelectedItem
                Dim selCat = TryCast(selected, CategoriaItem)
                If selCat IsNot Nothing Then
                    ' The group name is written to Grupo, and the Id is kept separately for
                    ' grupo_id.
                    grupoText = If(selCat.Nombre, "") ' preserva label legacy
                    grupoId = selCat.Id               ' guarda FK
                Else
                    ' With a legacy text combo there is no Id, so grupoId stays Nothing.
                    grupoText = selected.ToString()   ' string legacy
                End If
            End If

            Dim result As Integer = -1

            ' Only Create and Edit modes write anything. Any other mode returns -1.
            If _mode = UiMode.Create Then
                ' Pre-check de duplicado (fail-fast para UX)
                Try
                    ' The duplicate check uses the proper-cased, trimmed name that will be
                    ' inserted. If the check throws, it is logged and the insert still runs.
                    Dim existing = DataService.ExecuteScalar($"SELECT COUNT(*) FROM Insumos WHERE Insumo = '{nombreApropiado.Replace("'", "''")}'")
                    If existing IsNot Nothing AndAlso Not IsDBNull(existing) AndAlso CInt(existing) > 0 Then
                        MessageBox.Show($"Ya existe un insumo con el nombre '{nombreApropiado}'. Use otro nombre o edite el existente.", "Item duplicado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Txt_Insumo.Focus()
                        Txt_Insumo.SelectAll()
                        Return -1
                    End If
                Catch ex As Exception
                    _logger?.LogError("SaveItem pre-check duplicado", ex)
                End Try

                ' Insertar nuevo Insumo
                DataService.ExecuteNonQuery($"INSERT INTO Insumos (Insumo, Fecha_Ingreso, Costo, Inventario, Grupo) VALUES ('{nombreApropiado.Replace("'", "''")}','{fechaHoy}','{costoGuardar}',{cantidad},'{grupoText.Replace("'", "''")}')")

                ' Obtener el ID del nuevo insumo
                Try
                    ' The new row's ID is taken as the largest ID in Insumos after the insert. If
                    ' that query fails or returns null, result stays -1, and the grupo_id sync and
                    ' the image copy below are both skipped.
                    Dim newId = DataService.ExecuteScalar("SELECT MAX(ID) FROM Insumos")
                    If newId IsNot Nothing AndAlso Not IsDBNull(newId) Then
                        result = CInt(newId)
                    End If
                Catch
                End Try

                ' Sincronizar grupo_id (SQLite) con label Grupo (legacy)
                If TryEsSQLite() AndAlso result > 0 AndAlso grupoId.HasValue Then
                    Try
                        DataService.ExecuteNonQuery($"UPDATE Insumos SET grupo_id = {grupoId.Value} WHERE ID = {result}")
                    Catch
                    End Try
                End If

                ' No crear movimiento inicial si el inventario es 0
                If cantidad > 0 Then
                    ' Crear movimiento de alta en inventario si la cantidad es mayor a cero
                    Variables_Generales.Instruccion = $"INSERT INTO Movimientos_Inventario (Insumo, Fecha, Cantidad, Tipo) VALUES ('{nombreApropiado.Replace("'", "''")}','{fechaHoy}','{cantidad}','Entrada')"
                    Funciones.Fun_Ejecutar_Consulta("Registros")
                End If

            ElseIf _mode = UiMode.Edit Then
                ' Update requires row validation
                If Not ValidateCurrentRow(ListaItems) Then Return -1

                Dim currentRow As DataGridViewRow = ListaItems.CurrentRow
                If currentRow Is Nothing OrElse currentRow.Cells("ID") Is Nothing OrElse currentRow.Cells("ID").Value Is Nothing Then Return -1

                ' From here on result holds the edited row's ID, and the image is saved under it.
                result = CInt(currentRow.Cells("ID").Value)

                ' The old name is read from the grid before the UPDATE. Insumos_Asignados refers
                ' to an insumo by its name text, so those rows can only be renamed if the old name
                ' is known.
                Dim nombreAnterior As String = If(currentRow.Cells("Insumo").Value?.ToString(), String.Empty)

                ' Actualizar Insumo
                DataService.ExecuteNonQuery($"UPDATE Insumos SET Insumo = '{nombreApropiado.Replace("'", "''")}', Costo = '{costoGuardar}', Grupo = '{grupoText.Replace("'", "''")}' WHERE ID = {result}")

                ' Sincronizar grupo_id (SQLite) con label Grupo (legacy)
                If TryEsSQLite() Then
                    Try
                        ' On edit, grupo_id is set to NULL when no CategoriaItem is selected, so
                        ' the id never points to a group other than the saved label.
                        Dim grupoIdSql As String = If(grupoId.HasValue, grupoId.Value.ToString(), "NULL")
                        DataService.ExecuteNonQuery($"UPDATE Insumos SET grupo_id = {grupoIdSql} WHERE ID = {result}")
                    Catch
                    End Try
                End If

                ' Actualizar tabla relacionada si el nombre cambió
                ' SQLite recetas refer to the insumo by ID, so only Access needs the rename carried over.
                If nombreApropiado <> nombreAnterior AndAlso Not String.IsNullOrEmpty(nombreAnterior) AndAlso Not TryEsSQLite() Then
                    DataService.ExecuteNonQuery($"UPDATE Insumos_Asignados SET Insumo = '{nombreApropiado.Replace("'", "''")}' WHERE Insumo = '{nombreAnterior.Replace("'", "''")}'")
                End If
            End If

            ' Guardar imagen si hay
            If result > 0 Then
                GuardarImagenInsumo(result)
            End If

            Return result

        Catch ex As Exception
            _logger?.LogError("SaveItem", ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Elimina un Insumo.
    ''' </summary>
    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' The name is taken from the loaded grid page, because Insumos_Asignados is keyed by name.
        ' If the ID is not on the current page, the name stays empty and the assignment rows are
        ' kept.
        Dim nombreInsumo As String = ""

        ' Obtener nombre del insumo antes de eliminar
        For Each row As DataGridViewRow In ListaItems.Rows
            Dim rowId As Integer
            If row.Cells("ID") IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing AndAlso Integer.TryParse(row.Cells("ID").Value.ToString(), rowId) AndAlso rowId = itemId Then
                nombreInsumo = If(row.Cells("Insumo").Value?.ToString(), "")
                Exit For
            End If
        Next

        ' Eliminar el insumo
        DataService.ExecuteNonQuery("DELETE FROM Insumos WHERE Id = " & itemId)

        ' Eliminar las asignaciones relacionadas
        If TryEsSQLite() Then
            DataService.ExecuteNonQuery("DELETE FROM recetas WHERE insumo_id NOT IN (SELECT id FROM insumos)")
        ElseIf Not String.IsNullOrEmpty(nombreInsumo) Then
            DataService.ExecuteNonQuery($"DELETE FROM Insumos_Asignados WHERE Insumo = '{nombreInsumo.Replace("'", "''")}'")
        End If
    End Sub

    ''' <summary>
    ''' Llamado después de GUARDAR exitosamente.
    ''' Recalcula el costo de productos que usan este insumo.
    ''' </summary>
    Protected Overrides Sub DespuesDeGuardarExitoso(idGuardado As Integer)
        ' Recalcular costo de productos que usan este insumo
        Try
            ' The boolean literal depends on the engine: SQLite compares against 0, others against
            ' False.
            Dim inventarioDirectoValue As String = If(DataService.DatabaseType = "SQLite", "0", "False")

            ' Every product with Inventario_Directo false is recalculated, not only products that
            ' use this insumo. A product's cost is the sum of Total in its Insumos_Asignados rows,
            ' and a product with no assignments gets 0 through COALESCE.
            Dim sqlRecalcularCosto As String =
                "UPDATE Productos " &
                "SET Costo = (SELECT COALESCE(SUM(Total), 0) FROM Insumos_Asignados WHERE Producto = Productos.Producto) " &
                "WHERE Inventario_Directo = " & inventarioDirectoValue

            If TryEsSQLite() Then
                ' On SQLite the assignments are recetas, costed by RecipeService.
                Dim recetas As New RecipeService(DirectCast(DataService, SQLiteV15DataService).ConnectionString)
                For Each fila As DataRow In DataService.ExecuteQuery("SELECT id FROM productos WHERE inventario_directo = 0").Rows
                    ' A product whose cost fails is logged and the others are still recalculated.
                    Try
                        recetas.UpdateProductCost(CLng(fila("id")))
                    Catch exProducto As Exception
                        _logger?.LogError("DespuesDeGuardarExitoso recalculo costos", exProducto)
                    End Try
                Next
            Else
                DataService.ExecuteNonQuery(sqlRecalcularCosto)
            End If
        Catch ex As Exception
            _logger?.LogError("DespuesDeGuardarExitoso recalculo costos", ex)
        End Try

        ' Llamar al base (que muestra el mensaje, actualiza UI, etc.)
        MyBase.DespuesDeGuardarExitoso(idGuardado)
    End Sub


#Region "GuardarEliminar"


    ''' <summary>
    ''' Valida pre-condiciones de eliminacion para InsumosV15.
    ''' Si tiene movimientos de inventario asociados, rechaza la eliminacion.
    ''' Si no puede validar, delega al base (fail-safe).
    ''' </summary>
    Protected Overrides Sub OnEliminarClick(sender As Object, e As EventArgs)
        Try
            ' Deletion is blocked by name when Movimientos_Inventario has rows for this insumo. If
            ' the check itself throws, the error is logged and deletion proceeds to the base.
            If ListaItems.CurrentRow IsNot Nothing AndAlso ListaItems.CurrentRow.Cells("Insumo") IsNot Nothing Then
                Dim nombreInsumo As String = If(ListaItems.CurrentRow.Cells("Insumo").Value?.ToString(), "")
                If Not String.IsNullOrEmpty(nombreInsumo) Then
                    Dim movCount As Object
                    If TryEsSQLite() Then
                        ' SQLite movements refer to the insumo by ID.
                        Using cn As New System.Data.SQLite.SQLiteConnection(DirectCast(DataService, SQLiteV15DataService).ConnectionString),
                              cmd As New System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM movimientos_inventario WHERE insumo_id = @id", cn)
                            cn.Open()
                            cmd.Parameters.AddWithValue("@id", ListaItems.CurrentRow.Cells("ID").Value)
                            movCount = cmd.ExecuteScalar()
                        End Using
                    Else
                        movCount = DataService.ExecuteScalar(
                        $"SELECT COUNT(*) FROM Movimientos_Inventario WHERE Insumo = '{nombreInsumo.Replace("'", "''")}'")
                    End If
                    If movCount IsNot Nothing AndAlso Not IsDBNull(movCount) AndAlso CInt(movCount) > 0 Then
                        MessageBox.Show(
                            $"No se puede eliminar '{nombreInsumo}' porque tiene {CInt(movCount)} movimiento(s) de inventario asociado(s)." & vbCrLf & vbCrLf &
                            "Eliminar este insumo perderia la trazabilidad historica de entradas/salidas." & vbCrLf &
                            "Considere desactivar el insumo en lugar de eliminarlo.",
                            "Insumo en uso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                End If
            End If
        Catch ex As Exception
            _logger?.LogError("OnEliminarClick pre-check movimientos", ex)
        End Try

        MyBase.OnEliminarClick(sender, e)
    End Sub
#End Region
#Region "Manejar Eventos"
    ''' <summary>
    ''' Maneja el doble clic en las celdas del DataGridView.
    ''' </summary>
    Private Sub OnCellDoubleClick(sender As Object, e As DataGridViewCellEventArgs)
        ' Solo cambiar a modo Edición si estamos en modo Vista
        If _mode <> UiMode.View Then Return

        ' Verificar que el clic fue en una celda con datos y en la columna Insumo
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.RowIndex >= ListaItems.Rows.Count OrElse e.ColumnIndex >= ListaItems.Columns.Count Then
            Return
        End If

        ' Verificar que la columna clickeada es la de Insumo
        If ListaItems.Columns(e.ColumnIndex).Name <> "Insumo" Then
            Return
        End If

        Dim currentRow As DataGridViewRow = ListaItems.Rows(e.RowIndex)

        ' Cargar los datos de la fila en el panel de detalle
        CargarDatosDesdeFila(currentRow)

        ' Seleccionar la fila
        currentRow.Selected = True

        ' Establecer el foco en la primera celda (ID) para evitar que se active la segunda fila
        If currentRow.Cells.Count > 0 AndAlso currentRow.Cells(0) IsNot Nothing Then
            Try
                ListaItems.CurrentCell = currentRow.Cells(0)
            Catch
                ' Ignorar errores al establecer el foco
            End Try
        End If

        ' Cambiar a modo Edición
        EnterEditMode()

        ' Poner el foco en el nombre
        If Txt_Insumo IsNot Nothing Then
            Txt_Insumo.Focus()
            Txt_Insumo.SelectAll()
        End If
    End Sub
    ' ========== CONFIGURACIÓN ESTÁNDAR DE COMPORTAMIENTOS ==========

    ''' <summary>
    ''' Configura comportamientos estándar para todos los controles del formulario
    ''' Patrón estandarizado para evitar código duplicado y mejorar UX
    ''' </summary>
    Private Sub SetupStandardBehaviors()
        Try
            ' 1. KeyDown: Enter para navegar al siguiente control
            If Txt_Insumo IsNot Nothing Then
                AddHandler Txt_Insumo.KeyDown, AddressOf Control_KeyDown_EnterToNext
                AddHandler Txt_Insumo.KeyPress, AddressOf Txt_Text_KeyPress_Alphanumeric
            End If
            If Txt_Costo IsNot Nothing Then
                AddHandler Txt_Costo.KeyDown, AddressOf Control_KeyDown_EnterToNext
                AddHandler Txt_Costo.KeyPress, AddressOf Txt_Costo_KeyPress
                AddHandler Txt_Costo.Leave, AddressOf Txt_Costo_Leave
            End If
            If Cmb_Grupo IsNot Nothing Then
                AddHandler Cmb_Grupo.KeyDown, AddressOf Control_KeyDown_EnterToNext
            End If
            If TxtBuscar IsNot Nothing Then
                AddHandler TxtBuscar.KeyPress, AddressOf Txt_Text_KeyPress_Alphanumeric
            End If

        Catch ex As Exception
            _logger?.LogError("SetupStandardBehaviors", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Patrón estandarizado: solo Enter para navegación, sin bloquear F2/F5
    ''' </summary>
    Private Sub Control_KeyDown_EnterToNext(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress stops the Enter key from reaching KeyPress and from sounding the
            ' system beep.
            e.SuppressKeyPress = True
            SelectNextControl(CType(sender, Control), True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Patrón estandarizado para solo números y punto decimal en Txt_Costo
    ''' </summary>
    Private Sub Txt_Costo_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim c As Char = e.KeyChar
        If Char.IsDigit(c) OrElse c = ControlChars.Back OrElse c = ControlChars.Tab OrElse c = ControlChars.Cr Then
            e.Handled = False
            Return
        End If
        ' The separator comes from the current culture. With ',' as the separator, input such as
        ' 12,5 is accepted, and only one separator is allowed.
        Dim separador As Char = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator(0)
        If c = separador AndAlso Not CType(sender, TextBox).Text.Contains(separador) Then
            e.Handled = False
            Return
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Patrón estandarizado para formatear campos de costo al perder el foco
    ''' </summary>
    Private Sub Txt_Costo_Leave(sender As Object, e As EventArgs)
        Try
            Dim txtBox = CType(sender, TextBox)
            If Not String.IsNullOrWhiteSpace(txtBox.Text) Then
                Dim numericValue = ParseNumberFromText(txtBox.Text)
                If numericValue.HasValue Then
                    ' Text that cannot be parsed is cleared, so validation then reports an invalid
                    ' cost.
                    txtBox.Text = FormatNumberForDisplay(numericValue.Value)
                Else
                    txtBox.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            _logger?.LogError("Txt_Costo_Leave", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Solo acepta caracteres alfanuméricos para campos de nombre e insumo
    ''' </summary>
    Private Sub Txt_Text_KeyPress_Alphanumeric(sender As Object, e As KeyPressEventArgs)
        Dim c As Char = e.KeyChar
        ' Only letters, digits, space, hyphen and underscore pass. This filter is also attached to
        ' TxtBuscar.
        If Char.IsLetterOrDigit(c) OrElse c = " "c OrElse c = "-"c OrElse c = "_"c OrElse
           c = ControlChars.Back OrElse c = ControlChars.Tab OrElse c = ControlChars.Cr Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Configura el botón de ayuda usando la clase base
    ''' </summary>
    Private Sub SetupHelpButton()
        Try
            ' Crear botón con estilo estándar
            BtnAyuda = New Button()
            BtnAyuda.Text = "❓" ' Unicode icon - siguiendo estándar
            BtnAyuda.FlatStyle = FlatStyle.Flat
            BtnAyuda.FlatAppearance.BorderSize = 0
            BtnAyuda.UseVisualStyleBackColor = False
            BtnAyuda.Size = New Size(36, 36)
            BtnAyuda.MinimumSize = New Size(36, 36)
            BtnAyuda.Anchor = AnchorStyles.Top Or AnchorStyles.Right

            ' Usar color del tema para consistencia
            Dim currentTheme = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim buttonColor = CallaviaStyleManager.Instance.ObtenerColor(currentTheme, TypeDefinitions.CallaviaElementType.Boton)
            BtnAyuda.BackColor = buttonColor
            BtnAyuda.ForeColor = Color.White
            ' Each channel is brightened by 20 and capped at 255. For example, (240,100,30)
            ' becomes (255,120,50).
            BtnAyuda.FlatAppearance.MouseOverBackColor = Color.FromArgb(
            Math.Min(255, buttonColor.R + 20),
            Math.Min(255, buttonColor.G + 20),
            Math.Min(255, buttonColor.B + 20)
        )

            ' _helpProvider is Nothing only if its constructor threw. The button is then shown
            ' half-transparent and disabled.
            If _helpProvider Is Nothing Then
                BtnAyuda.Enabled = False
                BtnAyuda.BackColor = Color.FromArgb(128, BtnAyuda.BackColor)
            End If

            ' Agregar al panel de título
            pnlTitleBar.Controls.Add(BtnAyuda)

            ' Posicionar en la esquina superior derecha del panel de título
            RepositionHelpButton()

            ' Manejar redimensionamiento
            AddHandler pnlTitleBar.Resize, Sub(s, e)
                                               RepositionHelpButton()
                                           End Sub

            ' Evento Click
            AddHandler BtnAyuda.Click, AddressOf OnHelpClick

        Catch ex As Exception
            _logger?.LogError("SetupHelpButton", ex)
        End Try
    End Sub

    Private Sub RepositionHelpButton()
        Try
            If BtnAyuda Is Nothing OrElse BtnAyuda.IsDisposed OrElse BtnAyuda.Parent Is Nothing Then Return

            ' With a title bar 800 pixels wide, X = 756. The 36-pixel button then leaves an
            ' 8-pixel gap at the right edge.
            Const rightOffset As Integer = 44
            Const topMargin As Integer = 2

            Dim parentWidth As Integer = BtnAyuda.Parent.Width
            ' Skipped while the parent has no width yet. The Resize handler repositions the button
            ' later.
            If parentWidth > 0 Then
                BtnAyuda.Location = New Point(parentWidth - rightOffset, topMargin)
            End If
        Catch
        End Try
    End Sub
    Private Sub OnHelpClick(sender As Object, e As EventArgs)
        SafeRun("BtnAyuda_Click", Sub()
                                      ' In Development mode the name and type of the active
                                      ' control are shown instead of the fixed help text.
                                      If Variables_Generales.API_MODE = "Development" Then
                                          Dim ctrl As String = If(Me.ActiveControl?.Name, "General")
                                          Dim tipo As String = If(Me.ActiveControl?.GetType().Name, "N/A")
                                          MessageBox.Show($"Último control: {ctrl} ({tipo})", "Ayuda - Desarrollo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                      Else
                                          MessageBox.Show(MENSAJE_AYUDA_PRODUCCION, "Ayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                      End If
                                  End Sub)
    End Sub
    ' ========== MÉTODO AUXILIAR PARA CREAR CONTEXTO ==========

    ''' <summary>
    ''' Crea un objeto FormContext con la información actual del formulario para ayuda inteligente
    ''' </summary>
    Private Function CreateFormContext() As Infrastructure.Extensions.FormContext
        Dim context As New Infrastructure.Extensions.FormContext With {
        .FormName = Me.Name,
        .ActiveControlName = If(Me.ActiveControl?.Name, String.Empty)
        }

        ' Capturar datos de campos principales del formulario
        context.FormData("Txt_Insumo") = If(Txt_Insumo?.Text, String.Empty)
        context.FormData("Txt_Costo") = If(Txt_Costo?.Text, String.Empty)
        context.FormData("Cmb_Grupo") = If(Cmb_Grupo?.SelectedItem?.ToString(), String.Empty)

        Return context
    End Function
#End Region

    ' ========== IMAGEN (Paridad con FrmInsumos V14) ==========

    Private Sub OnPbInsumoClick(sender As Object, e As EventArgs)
        If pbInsumo Is Nothing Then Return
        ' Solo seleccionar cuando no esté en modo Vista
        If _mode = UiMode.View Then
            Return
        End If

        Using ofd As New OpenFileDialog()
            ofd.Title = "Seleccionar imagen del insumo"
            ofd.Filter = "Imagenes|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos|*.*"
            If ofd.ShowDialog() = DialogResult.OK Then
                Try
                    pbInsumo.Image = Image.FromFile(ofd.FileName)
                    ' The source path is kept in Tag. Copying waits until SaveItem has an ID to
                    ' name the file with.
                    pbInsumo.Tag = ofd.FileName ' guardaremos el origen para copiar al guardar
                Catch ex As Exception
                    MessageBox.Show("No se pudo cargar la imagen: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Guarda la imagen del insumo (patrón FrmInsumos).
    ''' </summary>
    Private Sub GuardarImagenInsumo(insumoId As Integer)
        ' Nothing is copied unless an image was picked after the last load or save.
        If pbInsumo Is Nothing OrElse pbInsumo.Tag Is Nothing Then Return

        Dim origen As String = pbInsumo.Tag.ToString()
        If String.IsNullOrEmpty(origen) OrElse Not IO.File.Exists(origen) Then Return

        Try
            If Not IO.Directory.Exists(_imgFolderInsumo) Then
                IO.Directory.CreateDirectory(_imgFolderInsumo)
            End If

            Dim ext As String = IO.Path.GetExtension(origen)
            ' The destination is the item ID plus the source extension. For example, ID 42 with a
            ' source ending in .png becomes 42.png in the Insumos image folder. An existing file
            ' with that name is overwritten, and one with another extension is deleted below.
            Dim destino As String = IO.Path.Combine(_imgFolderInsumo, $"{insumoId}{ext}")

            ' Liberar imagen del PictureBox antes de sobreescribir
            If pbInsumo.Image IsNot Nothing Then
                ' The picked file was opened with Image.FromFile, which keeps that file locked
                ' until the image is disposed. The image is released here, before File.Copy reads
                ' the source.
                pbInsumo.Image.Dispose()
                pbInsumo.Image = Nothing
            End If

            IO.File.Copy(origen, destino, True)
            For Each otraExt As String In {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
                Dim otraRuta As String = IO.Path.Combine(_imgFolderInsumo, $"{insumoId}{otraExt}")
                If Not String.Equals(otraRuta, destino, StringComparison.OrdinalIgnoreCase) AndAlso IO.File.Exists(otraRuta) Then IO.File.Delete(otraRuta)
            Next
            ' A non-null Tag means a picked image that has not been saved yet. Clearing it stops a
            ' later save from copying the file again.
            pbInsumo.Tag = Nothing

            CargarImagenInsumo(insumoId)
        Catch ex As Exception
            ' Ignorar error al copiar imagen
        End Try
    End Sub

    ''' <summary>
    ''' Carga la imagen del insumo (patrón FrmInsumos).
    ''' </summary>
    Private Sub CargarImagenInsumo(insumoId As Integer)
        If pbInsumo Is Nothing Then Return

        pbInsumo.Image = Nothing
        ' Clearing Tag here discards any image picked but not yet saved whenever another row is
        ' loaded.
        pbInsumo.Tag = Nothing

        Try
            ' The extensions are tried in this order, and the first file that exists is shown.
            Dim extensiones As String() = {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
            For Each ext As String In extensiones
                Dim ruta As String = IO.Path.Combine(_imgFolderInsumo, $"{insumoId}{ext}")
                If IO.File.Exists(ruta) Then
                    Using stm As New IO.FileStream(ruta, IO.FileMode.Open, IO.FileAccess.Read)
                        pbInsumo.Image = Image.FromStream(stm)
                        Exit For
                    End Using
                End If
            Next
        Catch ex As Exception
            ' Ignorar error al cargar imagen
        End Try
    End Sub

    Private Sub ColocarImagenInsumoEnTabBasico()
        ' Insertar PictureBox en pestaña Basico, columna derecha, span todas las filas
        If _tblBasico IsNot Nothing Then
            pbInsumo = New PictureBox() With {
            .Size = New Size(180, 180),
            .MinimumSize = New Size(180, 180),
            .MaximumSize = New Size(180, 180),
            .BackColor = Drawing.Color.FromArgb(245, 245, 245),
            .BorderStyle = BorderStyle.FixedSingle,
            .SizeMode = PictureBoxSizeMode.Zoom,
            .Cursor = Cursors.Hand,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right,
            .Margin = New Padding(8, 6, 8, 6)
        }

            ' Suscribir eventos de clic
            AddHandler pbInsumo.Click, AddressOf OnPbInsumoClick
            AddHandler pbInsumo.DoubleClick, AddressOf OnPbInsumoClick

            ' Col 2 (derecha), todas las filas (span = filas usadas)
            Dim spanRows As Integer = Math.Max(1, _tblBasico.RowCount)
            _tblBasico.Controls.Add(pbInsumo, 2, 0)
            _tblBasico.SetRowSpan(pbInsumo, spanRows)

            ' Asegurar carpeta de imagenes
            If Not IO.Directory.Exists(_imgFolderInsumo) Then
                Try
                    IO.Directory.CreateDirectory(_imgFolderInsumo)
                Catch
                    ' Si no puede crearla, se maneja luego al buscar/guardar/mostrar imagen
                End Try
            End If
        End If
    End Sub

#Region "Config Inventario"
    ''' <summary>
    ''' Agrega una fila multilínea a la tabla para un campo TEXT largo.
    ''' </summary>
    Private Sub AgregarCampoTextoMultilineaEnTabla(tbl As TableLayoutPanel, labelText As String, ByRef txt As TextBox)
        Dim lbl = New Label() With {
            .Text = labelText,
            .Dock = DockStyle.Fill,
            .Tag = "Titulo Control",
            .TextAlign = ContentAlignment.TopLeft,
            .Margin = New Padding(4, 8, 4, 0),
            .Font = New Font("Segoe UI", 12.0!, FontStyle.Regular)
        }

        txt = New TextBox() With {
            .Dock = DockStyle.Fill,
            .Multiline = True,
            .ScrollBars = ScrollBars.Vertical,
            .WordWrap = False,
            .AcceptsReturn = True,
            .Margin = New Padding(4, 6, 4, 6),
            .Font = New Font("Consolas", 9.5!)
        }

        ' The new row's index is the row count before the increment. Its height is fixed at 150
        ' pixels.
        Dim row = tbl.RowCount
        tbl.RowCount += 1
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 150.0F))
        tbl.Controls.Add(lbl, 0, row)
        tbl.Controls.Add(txt, 1, row)
    End Sub

    ''' <summary>
    ''' Carga sub-estados (JSON) y config (cantidad_por_unidad, umbral, unidad_conteo)
    ''' directamente desde la BD para el insumo seleccionado.
    ''' </summary>
    Private Sub CargarConfigInventario(insumoId As Integer)
        ' Settings are only read on SQLite. On other engines these fields are left as they were.
        If Not TryEsSQLite() OrElse insumoId <= 0 Then Return

        Try
            ' Each field is its own query, so selecting a row issues four extra queries.
            Txt_CantidadPorUnidad.Text = LeerCampoConfig(insumoId, "cantidad_por_unidad")
            Txt_UmbralDiscrepancia.Text = LeerCampoConfig(insumoId, "umbral_discrepancia_cantidad")
            SeleccionarUnidadConteo(LeerCampoConfig(insumoId, "unidad_conteo"))
            Txt_SubEstadosConfig.Text = LeerCampoConfig(insumoId, "sub_estados_config")
        Catch ex As Exception
        End Try
    End Sub

    Private Function LeerCampoConfig(insumoId As Integer, columna As String) As String
        Try
            Dim val = DataService.ExecuteScalar($"SELECT {columna} FROM insumos WHERE id = {insumoId}")
            If val Is Nothing OrElse IsDBNull(val) Then Return String.Empty
            Return val.ToString()
        Catch
            Return String.Empty
        End Try
    End Function

    Private Sub SeleccionarUnidadConteo(valor As String)
        If Cmb_UnidadConteo Is Nothing Then Return
        If String.IsNullOrWhiteSpace(valor) Then
            Cmb_UnidadConteo.SelectedIndex = -1
            Return
        End If
        ' FindStringExact returns -1 for a value that is not in the list, which leaves the combo
        ' empty.
        Cmb_UnidadConteo.SelectedIndex = Cmb_UnidadConteo.FindStringExact(valor.Trim())
    End Sub
#End Region

#Region "Tabs"
    ''' <summary>
    ''' Deshabilita el panel de acciones cuando la pestaña de Configuracion
    ''' esta activa, ya que los campos son de solo lectura
    ''' </summary>
    Private Sub OnTabConfiguracionToggleBotones(sender As Object, e As System.EventArgs)
        If pnlActions Is Nothing OrElse tabDetalle Is Nothing Then Return

        ' The Config tab is recognized as the tab page that holds _tblConfig. This requires the
        ' table to sit directly on that page.
        Dim enConfig As Boolean = (_tblConfig IsNot Nothing AndAlso
                                   tabDetalle.SelectedTab IsNot Nothing AndAlso
                                   tabDetalle.SelectedTab Is _tblConfig.Parent)
        ' The whole actions panel is disabled while the read-only Config tab is selected.
        pnlActions.Enabled = Not enConfig
    End Sub

#End Region
End Class
