Option Compare Text

Imports Callavia.ApplicationLayer.Commands
Imports Callavia.Core.Commands
Imports Callavia.Infrastructure.Commands
Imports Callavia.Infrastructure.Extensions

''' <summary>
''' Formulario de prueba para layout con TableLayoutPanel - NO FUNCIONAL
''' Copia modificada de FrmInsumos_Backup para pruebas de layout y espaciado
''' 
''' PROPÓSITO:
''' - Validar layout con TableLayoutPanel
''' - Probar espaciado mínimo con Margin = Padding = 0
''' - Verificar responsividad al maximizar
''' - Mantener alineación Label-TextBox
''' 
''' NOTA: Este formulario NO tiene funcionalidad de base de datos
''' Los cambios se implementan SOLO en UI para validar layout
''' </summary>
Partial Public Class FrmInsumos_Test_Layout
    Inherits FrmBaseListado
#Region "Constantes y Flags"
    ' =================== TOGGLE EXPLÍCITO PARA AISLAR CAMBIOS ===================
    ' Pon en True solo el cambio que quieras probar (empezar con uno a la vez)
    Private Const USE_DARKER_HEADER As Boolean = True
    Private Const ENABLE_STANDARD_BEHAVIORS As Boolean = True
    Private Const USE_THEME_ICON_COLOR As Boolean = True
    Private Const USE_THEME_BUTTON_COLOR As Boolean = False
    Private Const USE_ACCENT_BG_ON_SEARCH As Boolean = True
    Private Const FORCE_WHITE_BG As Boolean = True
#End Region

#Region "Enums y Tipos de Soporte"
    ' Helper class (demo type)
    Private Class ItemPrueba
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Grupo As String
        Public Property Costo As Decimal

        ''' <summary>
        ''' Items created without a group or cost get "General" and 0.
        ''' </summary>
        Public Sub New(id As Integer, nombre As String, Optional grupo As String = "General", Optional costo As Decimal = 0D)
            Me.Id = id
            Me.Nombre = nombre
            Me.Grupo = grupo
            Me.Costo = costo
        End Sub
    End Class

    ' Minimal CRUD permission enum and interfaces to decouple UI from concrete repository
    Public Enum CrudPermission
        View
        Search
        Create
        Update
        Delete
    End Enum

    Public Interface ICrudPermissionService
        Function Has(permission As CrudPermission) As Boolean
    End Interface

    Public Interface IImageService
        ''' <summary>
        ''' The implementation here never returns Nothing. SetPreviewImage still handles Nothing for
        ''' other implementations.
        ''' </summary>
        Function LoadPlaceholder() As Image
        Function LoadFromFile(path As String) As Image
    End Interface

    ' Fake in-memory permission service (all allowed) - used for demo only
    Private Class FakePermissionService
        Implements ICrudPermissionService

        Private _canView As Boolean = True
        Private _canSearch As Boolean = True
        Private _canCreate As Boolean = True
        Private _canUpdate As Boolean = True
        Private _canDelete As Boolean = True

        Public Sub New(Optional canView As Boolean = True, Optional canSearch As Boolean = True, Optional canCreate As Boolean = True, Optional canUpdate As Boolean = True, Optional canDelete As Boolean = True)
            _canView = canView
            _canSearch = canSearch
            _canCreate = canCreate
            _canUpdate = canUpdate
            _canDelete = canDelete
        End Sub

        Public Overloads Function Has(permission As CrudPermission) As Boolean Implements ICrudPermissionService.Has
            Select Case permission
                Case CrudPermission.View : Return _canView
                Case CrudPermission.Search : Return _canSearch
                Case CrudPermission.Create : Return _canCreate
                Case CrudPermission.Update : Return _canUpdate
                Case CrudPermission.Delete : Return _canDelete
                Case Else : Return False
            End Select
        End Function

        Public Overloads Function Has(permission As String) As Boolean
            ' These string cases follow Option Compare Text, so "view" or "VIEW" also match. Any
            ' other text returns False. This overload is not part of ICrudPermissionService and is
            ' reached only through the concrete class.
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

    ' Local image service (placeholder)
    Private Class LocalImageService
        Implements IImageService

        Public Function LoadPlaceholder() As Image Implements IImageService.LoadPlaceholder
            Try
                Dim bmp As New Bitmap(200, 200)
                Using g = Graphics.FromImage(bmp)
                    g.Clear(Color.LightGray)
                    Using pen As New Pen(Color.Gray, 2)
                        ' The 2-pixel pen is centred on the path from (1,1) to (197,197), so the
                        ' border stays inside the 200×200 bitmap.
                        g.DrawRectangle(pen, 1, 1, bmp.Width - 3, bmp.Height - 3)
                    End Using
                    Using font As New Font("Segoe UI", 12, FontStyle.Regular)
                        Using brush As New SolidBrush(Color.DarkGray)
                            Dim sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                            g.DrawString("Sin imagen", font, brush, New RectangleF(0, 0, bmp.Width, bmp.Height), sf)
                        End Using
                    End Using
                End Using
                Return bmp
            Catch
                ' If drawing fails, a blank bitmap of the same size is returned. Each call creates
                ' a new bitmap.
                Return New Bitmap(200, 200)
            End Try
        End Function

        Public Function LoadFromFile(path As String) As Image Implements IImageService.LoadFromFile
            Try
                ' A null, blank or nonexistent path gives the placeholder, and so does any read or
                ' decode error. This method never returns Nothing.
                If String.IsNullOrWhiteSpace(path) OrElse Not System.IO.File.Exists(path) Then Return LoadPlaceholder()
                Using fs = New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim img = Image.FromStream(fs)
                    ' The image is copied into a new Bitmap so that the file stream can be closed.
                    ' An image loaded from a stream needs that stream to stay open for as long as
                    ' the image is used.
                    Dim bmp = New Bitmap(img)
                    img.Dispose()
                    Return bmp
                End Using
            Catch
                Return LoadPlaceholder()
            End Try
        End Function
    End Class
#End Region

#Region "Flags y Variables Miembro"
    Private _aplicandoTemaDataGridView As Boolean = False
    Private bsItems As BindingSource
    Private ReadOnly _commandBus As Callavia.Core.Commands.ICommandBus
    Private ReadOnly _helpProvider As IHelpProvider
    Private Const ENABLE_HELP_BUTTON As Boolean = True
    ''' <summary>
    ''' This is the full unfiltered list. bsItems may be bound to a filtered copy of it.
    ''' </summary>
    Private _itemsCompletos As List(Of Callavia.FrmInsumos_Test_Layout.ItemPrueba)
    ''' <summary>
    ''' All five permissions are granted. The command bus is built with this same instance.
    ''' </summary>
    Private _perm As ICrudPermissionService = New FakePermissionService(True, True, True, True, True)
    Private _imageService As IImageService = New LocalImageService()
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Aplicar el mismo layout/espaciado que el backup (512x681) antes de
        ' inicializar o cargar el tema para que dependan de las mismas
        ' mediciones utilizadas en el formulario original.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)


        ' Sin ApplyFormStyle() para evitar conflictos con diseño manual
        ' El diseño visual se maneja 100% manualmente en el Designer

        ' Inicializar command bus con manejo de excepciones para evitar crash en Form Load
        Try
            ' Field initialisers have already run, so _perm holds the fake service here. If this
            ' throws, _commandBus stays Nothing, and the create, update and delete buttons only
            ' show a placeholder message.
            _commandBus = New SimpleCommandBus(_logger, _perm)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("FrmInsumos_Test_Layout.New", ex, "Error inicializando CommandBus")
        End Try

        ' Inicializar Help Provider con manejo de excepciones
        Try
            ' If this fails, _helpProvider stays Nothing, and SetupHelpButton shows the help
            ' button disabled.
            _helpProvider = New DummyHelpProvider()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("FrmInsumos_Test_Layout.New", ex, "Error inicializando HelpProvider")
        End Try

    End Sub

#End Region

#Region "SafeRun"
    ''' <summary>
    ''' Ejecuta una acción registrando cualquier excepción sin propagarla
    ''' </summary>
    Private Sub SafeRun(actionName As String, work As Action)
        ' Every exception is swallowed and the caller continues. A failure while logging is
        ' swallowed too.
        Try
            work.Invoke()
        Catch ex As Exception
            Try
                If _logger IsNot Nothing Then _logger.LogError(actionName, ex, $"Error en {actionName}")
            Catch
            End Try
        End Try
    End Sub
#End Region

#Region "Load"
    ''' <summary>
    ''' Load
    ''' </summary>
    Private Sub FrmInsumos_Test_Layout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Each step runs in its own SafeRun, so one failure is logged and the following steps
        ' still run.
        SafeRun("InitHeadersVisualStyles", Sub()
                                               If Lista_Insumos IsNot Nothing AndAlso Not Lista_Insumos.IsDisposed Then
                                                   Lista_Insumos.EnableHeadersVisualStyles = False
                                               End If
                                           End Sub)

        ' The theme is applied before the data. CargarDatosPrueba styles the grid itself once its
        ' column exists.
        SafeRun("InitTheme", AddressOf AplicarTemaCallavia)

        SafeRun("InitSampleData", AddressOf CargarDatosPrueba)

        SafeRun("InitGroups", AddressOf CargarGruposPrueba)

        ' Handlers are attached after the sample data and groups are loaded. Filling the combo
        ' here therefore does not run through them.
        SafeRun("InitBehaviors", AddressOf SetupStandardBehaviors)

        SafeRun("InitPermissions", AddressOf ApplyPermissions)

        SafeRun("InitPreview", Sub()
                                   SetPreviewImage()
                               End Sub)

        ' SetupHelpButton also runs inside AplicarTemaCallavia. Each run recomputes colour, size and
        ' position, so calling it twice gives the same result.
        SafeRun("InitHelpButton", AddressOf SetupHelpButton)


    End Sub
#End Region

#Region "AplicarTemaCallavia"
    ''' <summary>
    ''' AplicarTemaCallavia
    ''' </summary>
    Private Sub AplicarTemaCallavia()
        Try
            ' Crear aplicador de temas
            Dim aplicador As New CallaviaFormStyleApplicator()
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()

            ' Fondo blanco del formulario
            Me.BackColor = Color.White

            ' Botones del formulario
            aplicador.ApplyButtonTheme(BtnNuevo, ButtonThemeType.Primary, temaActual)
            aplicador.ApplyButtonTheme(BtnGuardar, ButtonThemeType.Primary, temaActual)
            aplicador.ApplyButtonTheme(BtnCancelar, ButtonThemeType.Secondary, temaActual)
            aplicador.ApplyButtonTheme(Eliminar, ButtonThemeType.Danger, temaActual)
            aplicador.ApplyButtonTheme(Cerrar, ButtonThemeType.Secondary, temaActual)

            ' Pestañas (Labels) del formulario - aplicar color de fondo de tabs para que coincidan
            If Label1.Tag IsNot Nothing AndAlso Label1.Tag.ToString() = "Titulo Control" Then
                aplicador.ApplyTitleTheme(Label1, temaActual)
                Label1.BackColor = Color.Transparent
            End If
            If Label4.Tag IsNot Nothing AndAlso Label4.Tag.ToString() = "Titulo Control" Then
                aplicador.ApplyTitleTheme(Label4, temaActual)
                Label4.BackColor = Color.Transparent
            End If
            If Label5.Tag IsNot Nothing AndAlso Label5.Tag.ToString() = "Titulo Control" Then
                aplicador.ApplyTitleTheme(Label5, temaActual)
                Label5.BackColor = Color.Transparent
            End If

            ' Aplicar colores coherentes a controles de información
            aplicador.ApplyStandardFonts(Me)

            ' Buscar (botón icono + textbox) - usar el método existente y mantener simetría
            aplicador.ApplyIconButton(BtnBuscar, TxtBuscar, temaActual)

            ' Aplicar color al icono del botón (tema o blanco cuando se usa acento)
            ApplyThemeIconColor(BtnBuscar, temaActual)

            ' Aplicar estilo flat sólido coordinado con icono blanco
            ApplySearchButtonStyle(temaActual)

            ' Setup Help Button with theme
            SetupHelpButton()

            ' This runs after the fonts and search styling are applied, because those can change
            ' TxtBuscar.PreferredHeight, which is what this measures.
            FixSearchHeight()

            ' Fondo blanco para el área principal y paneles
            pnlTitleBar.BackColor = Color.White
            pnlLeftContainer.BackColor = Color.White
            PanelFiltros.BackColor = Color.White
            PanelListaItems.BackColor = Color.White
            PanelPaginacion.BackColor = Color.White
            pnlRightContent.BackColor = Color.White


        Catch ex As Exception
            ' Silently handle exception during layout testing
        End Try
    End Sub
#End Region

#Region "FixSearchHeight"
    ''' <summary>
    ''' FixSearchHeight
    ''' </summary>
    Private Sub FixSearchHeight()
        Try
            Dim h As Integer = TxtBuscar.PreferredHeight
            ' The row height is the text box height plus the panel's vertical margins. With the
            ' designer margins (0 top, 8 bottom) and h = 29, the row is 37 pixels.
            Dim m As Integer = PanelFiltros.Margin.Top + PanelFiltros.Margin.Bottom

            tblLeftLayout.RowStyles(0).SizeType = SizeType.Absolute
            tblLeftLayout.RowStyles(0).Height = h + m

            ' Fijar la altura absoluta de la fila de búsqueda
            tblBusqueda.RowStyles(0).SizeType = SizeType.Absolute
            tblBusqueda.RowStyles(0).Height = h


            ' ACCIÓN 4: Hacer que los controles llenen y reducir margines internos
            BtnBuscar.AutoSize = False
            ' TextBox.AutoSize holds a single-line box at its font height. It must be off before
            ' Height is assigned, or the assignment has no effect.
            TxtBuscar.AutoSize = False
            BtnBuscar.Margin = Padding.Empty
            TxtBuscar.Margin = Padding.Empty
            BtnBuscar.Height = h
            TxtBuscar.Height = h


            ' This reserves the measured height so the filter panel cannot shrink below the search
            ' row.
            PanelFiltros.MinimumSize = New Size(0, h)
            PanelFiltros.Padding = New Padding(0)

            ' Layout runs from the inner table outwards, so each outer container measures children
            ' that have already settled.
            tblBusqueda.PerformLayout()
            PanelFiltros.PerformLayout()
            tblLeftLayout.PerformLayout()
        Catch ex As Exception
            ' Silently handle exception during layout testing
        End Try
    End Sub


    ''' <summary>
    ''' ' ==================== NUEVOS MÉTODOS PARA CORREGIR PROBLEMAS DE TEMA VISUAL ====================
    ''' Aplica el color del tema al icono del botón (modifica el color del bitmap)
    ''' </summary>
    ''' <summary>
    ''' ApplyThemeIconColor
    ''' </summary>
    Private Sub ApplyThemeIconColor(button As Button, tema As TypeDefinitions.CallaviaTema)
        Try
            ' Obtener el color del tema para el botón
            Dim colorTema = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            ' Si el botón tiene texto, cambiar el color del texto
            If Not String.IsNullOrEmpty(button.Text) Then
                button.ForeColor = colorTema
            End If

            ' Si tiene imagen, intentar recolorear el bitmap
            If button.Image IsNot Nothing Then
                ' This tints whatever image the button holds now. A second call starts from the
                ' already tinted bitmap, not from the designer image.
                Dim imagenAnterior = button.Image
                Dim imagenRecoloreada = RecolorBitmap(button.Image, colorTema)
                button.Image = imagenRecoloreada
                If Not Object.ReferenceEquals(imagenAnterior, imagenRecoloreada) Then imagenAnterior.Dispose()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' ' ==================== MÉTODOS HELPER PARA BOTONES CON ICONO (TABS → BOTONES) ====================
    ''' Recolorea un bitmap aplicando un color tintado tipo "acento" manteniendo las sombras (luminancia)
    ''' y usando el canal alpha original.
    ''' </summary>
    ''' <summary>
    ''' RecolorBitmap
    ''' </summary>
    Private Function RecolorBitmap(originalImage As Image, targetColor As Color) As Image
        ' This reads and writes every pixel with GetPixel and SetPixel, so its cost grows with
        ' width × height. It is meant for icon-sized images.
        Try
            ' Convertir a Bitmap si no lo es
            Using bmp As New Bitmap(originalImage)
            Dim recoloredBmp As New Bitmap(bmp.Width, bmp.Height)

            Using g = Graphics.FromImage(recoloredBmp)
                ' Limpiar con fondo transparente
                g.Clear(Color.Transparent)

                Dim targetLuminance As Double = (0.299 * targetColor.R + 0.587 * targetColor.G + 0.114 * targetColor.B) / 255.0 ' 0..1 (no usado en el cálculo actual pero se conserva)

                ' Recorrer píxeles para preservar luminancia y modificar el tinte según colorTema
                For x As Integer = 0 To bmp.Width - 1
                    For y As Integer = 0 To bmp.Height - 1
                        ' Each colour channel is the target channel scaled by the source pixel's
                        ' luma. A grey pixel (200,200,200) has luma 200/255 ≈ 0.78, so a target of
                        ' (0,120,215) gives (0,94,169). White keeps the full target colour and
                        ' black stays black. The Math.Min guards never take effect, because luma
                        ' cannot exceed 1.
                        Dim pixelColor = bmp.GetPixel(x, y)

                        ' Si el pixel tiene alpha 0, mantenerlo transparente
                        If pixelColor.A = 0 Then
                            ' Only fully transparent pixels skip tinting. Partly transparent ones
                            ' are tinted and keep their alpha.
                            recoloredBmp.SetPixel(x, y, Color.Transparent)
                            Continue For
                        End If

                        ' Calcular la luminancia del píxel original (preserva sombras)
                        Dim pixelLuminance As Double = (0.299 * pixelColor.R + 0.587 * pixelColor.G + 0.114 * pixelColor.B) / 255.0

                        ' Aplicar la luminancia original al color objetivo (tintado)
                        Dim newR = Math.Min(255, CInt(targetColor.R * pixelLuminance))
                        Dim newG = Math.Min(255, CInt(targetColor.G * pixelLuminance))
                        Dim newB = Math.Min(255, CInt(targetColor.B * pixelLuminance))

                        ' Preservar el alpha original
                        Dim newAlpha As Integer = pixelColor.A
                        ' Alpha comes from the source pixel, so the soft edges of the icon keep
                        ' their shape.
                        recoloredBmp.SetPixel(x, y, Color.FromArgb(newAlpha, newR, newG, newB))
                    Next
                Next
            End Using

            Return recoloredBmp
            End Using
        Catch ex As Exception
            ' On failure the caller gets back the same image object it passed in, so the button
            ' keeps its image.
            Return originalImage ' Devolver original si falla
        End Try
    End Function

    ''' <summary>
    ''' Aplica estilos Flat a botones con foreColor (fuente de color)
    ''' </summary>
    ''' <summary>
    ''' ApplyThemeButtonColor
    ''' </summary>
    Private Sub ApplyThemeButtonColor(button As Button, tema As TypeDefinitions.CallaviaTema)
        Try
            Dim colorTema = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            ' Aplicar FlatStyle y color a AMBOS botones con font color para que se vean uniformemente
            button.FlatStyle = FlatStyle.Flat
            button.FlatAppearance.BorderSize = 0
            button.BackColor = colorTema
            button.ForeColor = Color.White  ' Texto blanco para ambos

            ' Hover effects suave
            button.FlatAppearance.MouseOverBackColor = Color.FromArgb(
                Math.Min(255, colorTema.R + 20),
                Math.Min(255, colorTema.G + 20),
                Math.Min(255, colorTema.B + 20))
            button.FlatAppearance.MouseDownBackColor = Color.FromArgb(
                Math.Max(0, colorTema.R - 20),
                Math.Max(0, colorTema.G - 20),
                Math.Max(0, colorTema.B - 20))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' ApplySearchButtonStyle
    ''' </summary>
    Private Sub ApplySearchButtonStyle(temaActual As Callavia.TypeDefinitions.CallaviaTema)
        ' AplicarTemaCallavia calls this after ApplyThemeIconColor. Its white ForeColor therefore
        ' replaces the theme colour that method gave the button text.
        Try
            ' Usar ObtenerColor para respetar el estilo visual actual (no ObtenerColorPrincipal)
            Dim colorTema As Color = CallaviaStyleManager.Instance.ObtenerColor(temaActual, TypeDefinitions.CallaviaElementType.Boton)

            ' Aplicar FlatStyle sólido siempre
            BtnBuscar.FlatStyle = FlatStyle.Flat
            BtnBuscar.FlatAppearance.BorderSize = 0
            BtnBuscar.UseVisualStyleBackColor = False

            BtnBuscar.BackColor = colorTema
            BtnBuscar.ForeColor = Color.White  ' Texto blanco para ambos

            ' Hover effects suave
            BtnBuscar.FlatAppearance.MouseOverBackColor = Color.FromArgb(
                Math.Min(255, colorTema.R + 20),
                Math.Min(255, colorTema.G + 20),
                Math.Min(255, colorTema.B + 20))
            ' Hover lightens and press darkens each channel by 20, clamped to 0..255. Accent
            ' (0,120,215) gives hover (20,140,235) and pressed (0,100,195).
            BtnBuscar.FlatAppearance.MouseDownBackColor = Color.FromArgb(
                Math.Max(0, colorTema.R - 20),
                Math.Max(0, colorTema.G - 20),
                Math.Max(0, colorTema.B - 20))

            ' Mantener icono blanco sobre fondo coloreado
            Try
                ' IconColor is set through reflection, and only when the button's runtime type
                ' declares that property. A plain Button has none, so nothing changes.
                Dim p = BtnBuscar.GetType().GetProperty("IconColor")
                If p IsNot Nothing Then p.SetValue(BtnBuscar, Color.White)
            Catch
                ' control no soporta IconColor
            End Try


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Revierte el botón de búsqueda a estilo normal del sistema
    ''' </summary>
    ''' <summary>
    ''' RevertSearchButtonStyle
    ''' </summary>
    Private Sub RevertSearchButtonStyle()
        Try
            ' Restaurar estilo normal del sistema
            BtnBuscar.UseVisualStyleBackColor = True
            BtnBuscar.FlatStyle = FlatStyle.Standard
            Try
                ' Passing Nothing to a Color property through reflection stores its default value,
                ' Color.Empty.
                Dim p = BtnBuscar.GetType().GetProperty("IconColor")
                If p IsNot Nothing Then p.SetValue(BtnBuscar, Nothing)
            Catch
            End Try
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Métodos de Datos y Binding"
    ' ==================== MÉTODOS DE DATOS Y BINDING ====================
    ''' <summary>
    ''' CargarDatosPrueba
    ''' </summary>
    Private Sub CargarDatosPrueba()
        Try
            ' Verificar que Lista_Insumos NO esté disposed
            If Lista_Insumos Is Nothing OrElse Lista_Insumos.IsDisposed Then
                ' Returning here leaves _itemsCompletos as Nothing. The other handlers check for
                ' that before using it.
                If _logger IsNot Nothing Then _logger.Warn("CargarDatosPrueba", "Lista_Insumos no está disponible")
                Return
            End If

            ' Crear BindingSource
            If bsItems Is Nothing Then bsItems = New BindingSource()

            ' Datos de prueba
            _itemsCompletos = New List(Of ItemPrueba) From {
                New ItemPrueba(1, "Empaque C1", "Empaques", 5.5D),
                New ItemPrueba(2, "Empaque J1", "Empaques", 6.0D),
                New ItemPrueba(3, "Empaque J2", "Empaques", 6.5D),
                New ItemPrueba(4, "Empaque JI1", "Empaques", 7.0D),
                New ItemPrueba(5, "Empaque P1", "Empaques", 5.0D),
                New ItemPrueba(6, "Empaque T1", "Empaques", 4.5D),
                New ItemPrueba(7, "Palillos Chinos", "Utensilios", 2.0D),
                New ItemPrueba(8, "Probando", "General", 0.0D),
                New ItemPrueba(9, "X Arroz", "Ingredientes", 15D),
                New ItemPrueba(10, "X Camarones", "Ingredientes", 25D),
                New ItemPrueba(11, "X Cerdo 250 Gr", "Ingredientes", 18.5D),
                New ItemPrueba(12, "X Cerdo 60 Gr", "Ingredientes", 8D),
                New ItemPrueba(13, "X Jamon", "Ingredientes", 12D),
                New ItemPrueba(14, "X Lomo Salteado", "Ingredientes", 20D),
                New ItemPrueba(15, "X Papa", "Ingredientes", 3.5D),
                New ItemPrueba(16, "X Papa Casco Gr", "Ingredientes", 4D),
                New ItemPrueba(17, "X Pastas Porcion", "Ingredientes", 5.5D),
                New ItemPrueba(18, "X Pollo Ala", "Ingredientes", 10D),
                New ItemPrueba(19, "X Pollo Pechuga", "Ingredientes", 12.5D),
                New ItemPrueba(20, "X Pollo Presa", "Ingredientes", 11D)
            }

            ' Crear columnas si no existen
            If Lista_Insumos.Columns.Count = 0 Then
                ' Columns are created only once. SaveItem reads the cell by the column name
                ' "Nombre", so renaming it breaks edit lookups.
                Lista_Insumos.Columns.Add("Nombre", "Item")
                Lista_Insumos.Columns("Nombre").DataPropertyName = "Nombre"
                Lista_Insumos.Columns("Nombre").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If

            ' Data binding
            bsItems.DataSource = _itemsCompletos
            Lista_Insumos.DataSource = bsItems
            ' This must come after DataSource is assigned, because GetTotalItems counts bsItems to
            ' work out the page total.
            RecalculateTotalPages()
            UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)

            ' Aplicar tema completo al DataGridView después de crear columnas
            AplicarTemaDataGridViewCompleto()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarDatosPrueba", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza la paginación
    ''' </summary>
    Private Sub ActualizarPaginacion()
        Try
            RecalculateTotalPages()
            UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("ActualizarPaginacion", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Aplica el filtro de búsqueda actual
    ''' </summary>
    Private Sub AplicarFiltroBusqueda(Optional setFocusToGrid As Boolean = False)
        Try
            ' TextChanged can fire before the sample data exists. Until CargarDatosPrueba has run,
            ' this exits without filtering.
            If bsItems Is Nothing OrElse _itemsCompletos Is Nothing Then Return
            If TxtBuscar Is Nothing OrElse TxtBuscar.IsDisposed Then Return

            Dim criterio = TxtBuscar.Text.Trim()

            ' Empty or whitespace-only text shows the full list. Otherwise an item matches when
            ' its Nombre contains the text as a substring, ignoring case. String.Contains is
            ' ordinal and unaffected by Option Compare Text, which is why both sides go through
            ' ToUpper. For example, "pollo" matches the three "X Pollo …" items.
            If String.IsNullOrWhiteSpace(criterio) Then
                ' Sin filtro: mostrar todos  
                bsItems.DataSource = _itemsCompletos
            Else
                ' Con filtro: aplicar búsqueda  
                Dim filtrados = _itemsCompletos.Where(Function(item) item.Nombre.ToUpper().Contains(criterio.ToUpper())).ToList()
                ' The grid is rebound to a new filtered copy. Edits and deletes go to
                ' _itemsCompletos, not to this copy.
                bsItems.DataSource = filtrados
            End If

            ' Recalcular paginación  
            ActualizarPaginacion()

            ' Establecer foco solamente cuando se lo pide explícitamente (p.ej. botón o Enter)
            If setFocusToGrid AndAlso Lista_Insumos IsNot Nothing AndAlso Not Lista_Insumos.IsDisposed AndAlso Lista_Insumos.Rows.Count > 0 Then
                Lista_Insumos.Focus()
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("AplicarFiltroBusqueda", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Aplica el tema de Callavia al DataGridView completo siguiendo el patrón de FrmInsumos_Backup
    ''' Incluye: selección de filas, colores de encabezado, alternancia, etc.
    ''' </summary>
    ''' <summary>
    ''' AplicarTemaDataGridViewCompleto
    ''' </summary>
    Private Sub AplicarTemaDataGridViewCompleto()
        If _aplicandoTemaDataGridView Then
            If _logger IsNot Nothing Then
                _logger.Warn("AplicarTemaDataGridViewCompleto", "Ya se está aplicando, omitiendo llamada repetida")
            End If
            Return
        End If

        Try
            ' Verificar que Lista_Insumos esté disponible
            If Lista_Insumos Is Nothing OrElse Lista_Insumos.IsDisposed Then
                If _logger IsNot Nothing Then _logger.Warn("AplicarTemaDataGridViewCompleto", "Lista_Insumos no está disponible")
                Return
            End If

            ' The flag is set only after the availability check. The Finally clears it on every
            ' exit, including the early return for zero columns, so an exception cannot leave
            ' later calls skipped for good.
            _aplicandoTemaDataGridView = True

            ' 1. Desactivar estilos visuales nativos del encabezado
            Lista_Insumos.EnableHeadersVisualStyles = False

            ' Solo continuar si ya hay columnas definidas
            If Lista_Insumos.Columns.Count = 0 Then
                ' With no columns there is nothing to style. CargarDatosPrueba calls this only
                ' after it has created the "Nombre" column.
                If _logger IsNot Nothing Then _logger.Warn("AplicarTemaDataGridViewCompleto", "No hay columnas aún, se aplicará después")
                Return
            End If

            ' Obtener tema actual
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()

            ' Aplicar tema base usando el método existente en lugar de reimplementar
            Dim aplicador As New CallaviaFormStyleApplicator()
            aplicador.ApplyDataGridViewTheme(Lista_Insumos, temaActual)

            ' 2. Configurar selección de filas (patrón del backup)
            Dim accentBg = CallaviaStyleManager.Instance.ObtenerColor(temaActual, TypeDefinitions.CallaviaElementType.Boton)
            ' Text colour for selected rows comes from the Rec. 601 luma of the accent, with 0.7
            ' as the cut-off. For example, accent (0,120,215) gives (0 + 70.44 + 24.51) / 255 ≈
            ' 0.37, so the text is white. A light yellow such as (255,235,59) gives ≈ 0.87, so the
            ' text is black.
            Dim fg As Color = If((0.299 * accentBg.R + 0.587 * accentBg.G + 0.114 * accentBg.B) / 255.0 > 0.7, Color.Black, Color.White)

            ' Asegurar que DefaultCellStyle exista y configurar selección
            If Lista_Insumos.DefaultCellStyle Is Nothing Then
                Lista_Insumos.DefaultCellStyle = New DataGridViewCellStyle()
            End If
            Lista_Insumos.DefaultCellStyle.SelectionBackColor = accentBg
            Lista_Insumos.DefaultCellStyle.SelectionForeColor = fg

            ' Asegurar cada columna herede selección
            For Each col As DataGridViewColumn In Lista_Insumos.Columns
                If col.DefaultCellStyle Is Nothing Then
                    col.DefaultCellStyle = New DataGridViewCellStyle(Lista_Insumos.DefaultCellStyle)
                Else
                    col.DefaultCellStyle.SelectionBackColor = accentBg
                    col.DefaultCellStyle.SelectionForeColor = fg
                End If
            Next

            ' AlternatingRows debe seguir la selección
            If Lista_Insumos.AlternatingRowsDefaultCellStyle IsNot Nothing Then
                Lista_Insumos.AlternatingRowsDefaultCellStyle.SelectionBackColor = accentBg
                Lista_Insumos.AlternatingRowsDefaultCellStyle.SelectionForeColor = fg
            End If

            ' 3. Configurar colores de encabezado (patrón del backup)
            Dim baseHeader = accentBg
            ' The header is the accent darkened by 18 %. Accent (0,120,215) becomes (0,98,176).
            ' Because the factor is below 1, the Math.Max(0, …) guards below never take effect.
            Dim darkerFactor As Single = 0.18F
            Dim rr As Integer = Math.Max(0, CInt(baseHeader.R * (1.0F - darkerFactor)))
            Dim gg As Integer = Math.Max(0, CInt(baseHeader.G * (1.0F - darkerFactor)))
            Dim bb As Integer = Math.Max(0, CInt(baseHeader.B * (1.0F - darkerFactor)))
            Dim headerColor = Color.FromArgb(255, rr, gg, bb)

            If Lista_Insumos.ColumnHeadersDefaultCellStyle IsNot Nothing Then
                Lista_Insumos.ColumnHeadersDefaultCellStyle.BackColor = headerColor
                Lista_Insumos.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            End If

            ' 4. Asegurar estilos por columna
            For Each column As DataGridViewColumn In Lista_Insumos.Columns
                If column.HeaderCell.Style Is Nothing Then
                    column.HeaderCell.Style = New DataGridViewCellStyle()
                End If
                column.HeaderCell.Style.BackColor = headerColor
                column.HeaderCell.Style.ForeColor = Color.White
            Next

            ' 5. Guardar en Tag para LayoutChanged
            Dim headerInfo As New Dictionary(Of String, Object)()
            headerInfo("Tema") = temaActual
            headerInfo("SelectionBackColor") = accentBg
            headerInfo("SelectionForeColor") = fg
            headerInfo("HeaderColor") = headerColor
            ' SelectionChanged reads the "HeaderColor" key back and casts it to Color. The key
            ' names and the value type must stay in step with that handler.
            Lista_Insumos.Tag = headerInfo

            ' Forzar repintado
            Lista_Insumos.Invalidate()

            If _logger IsNot Nothing Then
                _logger.Info("AplicarTemaDataGridViewCompleto", $"Tema aplicado correctamente (SelectionColor={accentBg}, HeaderColor={headerColor})")
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("AplicarTemaDataGridViewCompleto", ex, Nothing)
        Finally
            _aplicandoTemaDataGridView = False
        End Try
    End Sub

    ''' <summary>
    ''' CargarGruposPrueba
    ''' </summary>
    Private Sub CargarGruposPrueba()
        Try
            ' Verificar que Cmb_Grupo NO esté disposed
            If Cmb_Grupo Is Nothing OrElse Cmb_Grupo.IsDisposed Then
                If _logger IsNot Nothing Then _logger.Warn("CargarGruposPrueba", "Cmb_Grupo no está disponible")
                Return
            End If

            ' The list is cleared first, so repeated calls do not duplicate entries. Index 0
            ' selects "General".
            Cmb_Grupo.Items.Clear()

            Cmb_Grupo.Items.AddRange(New Object() {
                "General", "Bebidas", "Cocina", "Empaques", "Limpieza", "Otros"
            })

            ' Seleccionar primero
            If Cmb_Grupo.Items.Count > 0 Then Cmb_Grupo.SelectedIndex = 0
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarGruposPrueba", ex, Nothing)
        End Try
    End Sub
#End Region

#Region "ApplyPermissions"
    ''' <summary>
    ''' ApplyPermissions
    ''' </summary>
    Private Sub ApplyPermissions()
        Try
            ' Verificar que _perm esté disponible
            If _perm Is Nothing Then
                ' With no permission service, every gated control is enabled, the same as the
                ' error path below.
                If _logger IsNot Nothing Then _logger.Warn("ApplyPermissions", "_perm es Nothing, habilitando todo por defecto")
                ' Sin permission service, habilitar todo por defecto
                If TxtBuscar IsNot Nothing AndAlso Not TxtBuscar.IsDisposed Then TxtBuscar.Enabled = True
                If BtnBuscar IsNot Nothing AndAlso Not BtnBuscar.IsDisposed Then BtnBuscar.Enabled = True
                If BtnNuevo IsNot Nothing AndAlso Not BtnNuevo.IsDisposed Then BtnNuevo.Enabled = True
                If BtnGuardar IsNot Nothing AndAlso Not BtnGuardar.IsDisposed Then BtnGuardar.Enabled = True
                If Eliminar IsNot Nothing AndAlso Not Eliminar.IsDisposed Then Eliminar.Enabled = True
                Return
            End If

            ' Search gates both the box and the button. Create maps to Nuevo, Update to Guardar
            ' and Delete to Eliminar. Cancelar is never gated.
            Dim canSearch = _perm.Has(CrudPermission.Search)
            If TxtBuscar IsNot Nothing AndAlso Not TxtBuscar.IsDisposed Then TxtBuscar.Enabled = canSearch
            If BtnBuscar IsNot Nothing AndAlso Not BtnBuscar.IsDisposed Then BtnBuscar.Enabled = canSearch

            If BtnNuevo IsNot Nothing AndAlso Not BtnNuevo.IsDisposed Then BtnNuevo.Enabled = _perm.Has(CrudPermission.Create)
            If BtnGuardar IsNot Nothing AndAlso Not BtnGuardar.IsDisposed Then BtnGuardar.Enabled = _perm.Has(CrudPermission.Update)
            If Eliminar IsNot Nothing AndAlso Not Eliminar.IsDisposed Then Eliminar.Enabled = _perm.Has(CrudPermission.Delete)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("ApplyPermissions", ex, "Error aplicando permisos, habilitando todo por defecto")
            ' En caso de error, habilitar todo por defecto
            Try
                If TxtBuscar IsNot Nothing AndAlso Not TxtBuscar.IsDisposed Then TxtBuscar.Enabled = True
                If BtnBuscar IsNot Nothing AndAlso Not BtnBuscar.IsDisposed Then BtnBuscar.Enabled = True
                If BtnNuevo IsNot Nothing AndAlso Not BtnNuevo.IsDisposed Then BtnNuevo.Enabled = True
                If BtnGuardar IsNot Nothing AndAlso Not BtnGuardar.IsDisposed Then BtnGuardar.Enabled = True
                If Eliminar IsNot Nothing AndAlso Not Eliminar.IsDisposed Then Eliminar.Enabled = True
            Catch
            End Try
        End Try
    End Sub
#End Region

#Region "SetupStandardBehaviors"
    ' ==================== MÉTODOS DE COMPORTAMIENTO (basado en FrmClientes_Backup) ====================
    ''' <summary>
    ''' Configura helpers estándar: navegación con Enter, restricciones de input, etc.
    ''' </summary>
    ''' <summary>
    ''' SetupStandardBehaviors
    ''' </summary>
    Private Sub SetupStandardBehaviors()
        Try
            ' Al presionar Enter mover foco al siguiente campo
            If TxtBuscar IsNot Nothing AndAlso Not TxtBuscar.IsDisposed Then
                ' AddHandler adds a new subscription on every call. SetupStandardBehaviors must
                ' run once per form, or each Enter will advance focus more than once.
                AddHandler TxtBuscar.KeyDown, AddressOf Control_KeyDown_EnterToNext
            End If
            If Txt_Insumo IsNot Nothing AndAlso Not Txt_Insumo.IsDisposed Then
                AddHandler Txt_Insumo.KeyDown, AddressOf Control_KeyDown_EnterToNext
            End If
            If Txt_Costo IsNot Nothing AndAlso Not Txt_Costo.IsDisposed Then
                AddHandler Txt_Costo.KeyDown, AddressOf Control_KeyDown_EnterToNext
            End If
            If Cmb_Grupo IsNot Nothing AndAlso Not Cmb_Grupo.IsDisposed Then
                AddHandler Cmb_Grupo.KeyDown, AddressOf Control_KeyDown_EnterToNext
            End If

            ' Validación numérica para Txt_Costo
            If Txt_Costo IsNot Nothing AndAlso Not Txt_Costo.IsDisposed Then
                AddHandler Txt_Costo.KeyPress, AddressOf Txt_Costo_KeyPress
                AddHandler Txt_Costo.Leave, AddressOf Txt_Costo_Leave
            End If

            ' Validación de texto alfanumérico para campos de nombre y búsqueda
            If Txt_Insumo IsNot Nothing AndAlso Not Txt_Insumo.IsDisposed Then
                AddHandler Txt_Insumo.KeyPress, AddressOf Txt_Text_KeyPress_Alphanumeric
            End If
            If TxtBuscar IsNot Nothing AndAlso Not TxtBuscar.IsDisposed Then
                AddHandler TxtBuscar.KeyPress, AddressOf Txt_Text_KeyPress_Alphanumeric
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SetupStandardBehaviors", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Control_KeyDown_EnterToNext
    ''' </summary>
    Private Sub Control_KeyDown_EnterToNext(sender As Object, e As KeyEventArgs)
        ' SuppressKeyPress also keeps Enter from reaching the KeyPress handlers. In TxtBuscar the
        ' next tab stop is BtnBuscar (TabIndex 1 in the same table), so Enter only moves focus
        ' there. Filtering has already happened on TextChanged.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Me.SelectNextControl(CType(sender, Control), True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Txt_Costo_KeyPress
    ''' </summary>
    Private Sub Txt_Costo_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim tb = CType(sender, TextBox)
        Dim c = e.KeyChar
        ' Digits, Backspace, Tab and Enter are always accepted. A minus sign and group separators
        ' are rejected, so a negative cost cannot be typed.
        If Char.IsDigit(c) OrElse c = ControlChars.Back OrElse c = ControlChars.Tab OrElse c = ControlChars.Cr Then
            e.Handled = False
        ElseIf c = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator(0) AndAlso Not tb.Text.Contains(CStr(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator(0))) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Txt_Costo_Leave - formatear con separador de miles, conservando los decimales
    ''' </summary>
    Private Sub Txt_Costo_Leave(sender As Object, e As EventArgs)
        Try
            Dim tb = CType(sender, TextBox)
            ' An empty box is left empty. Text that does not parse is cleared, and text that
            ' parses is rewritten in display format.
            If String.IsNullOrWhiteSpace(tb.Text) Then Return
            Dim parsed As Decimal
            If Decimal.TryParse(tb.Text, parsed) Then
                tb.Text = parsed.ToString("#,##0.####")
            Else
                tb.Text = String.Empty
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("Txt_Costo_Leave", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Txt_Text_KeyPress_Alphanumeric - Validación para permitir solo letras, números y caracteres básicos
    ''' </summary>
    Private Sub Txt_Text_KeyPress_Alphanumeric(sender As Object, e As KeyPressEventArgs)
        Dim c = e.KeyChar
        ' Permitir: letras (a-z, A-Z), números (0-9), espacios, guiones y otros caracteres comunes
        ' También permitir caracteres de control: backspace, tab, enter
        If Char.IsLetterOrDigit(c) OrElse c = " "c OrElse c = "-"c OrElse c = "_"c OrElse
           c = ControlChars.Back OrElse c = ControlChars.Tab OrElse c = ControlChars.Cr Then
            ' Char.IsLetterOrDigit follows Unicode, so accented letters such as "ñ" or "é" pass.
            ' Besides letters and digits, only space, "-" and "_" are allowed, so "Cerdo 250 Gr"
            ' can be typed but "250.5" cannot.
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
#End Region

#Region "SetPreviewImage"
    ' ==================== PREVIEW IMAGE ====================
    ''' <summary>
    ''' Carga imagen en el PictureBox de preview (usa servicio). Pasar ruta o llamar sin parámetros para placeholder.
    ''' </summary>
    ''' <summary>
    ''' SetPreviewImage
    ''' </summary>
    Private Sub SetPreviewImage(Optional path As String = Nothing)
        Try
            If pbInsumo Is Nothing OrElse pbInsumo.IsDisposed Then
                If _logger IsNot Nothing Then _logger.Warn("SetPreviewImage", "pbInsumo no está disponible")
                Return
            End If
            If _imageService Is Nothing Then
                If _logger IsNot Nothing Then _logger.Warn("SetPreviewImage", "_imageService no está disponible")
                Return
            End If
            Dim img As Image = Nothing
            If String.IsNullOrWhiteSpace(path) Then
                img = _imageService.LoadPlaceholder()
            Else
                img = _imageService.LoadFromFile(path)
            End If

            Dim imagenAnterior = pbInsumo.Image
            If img IsNot Nothing Then
                pbInsumo.Image = img
            Else
                ' Fallback en caso de que el servicio retorne Nothing
                pbInsumo.Image = New Bitmap(200, 200)
                If _logger IsNot Nothing Then _logger.Warn("SetPreviewImage", "Imagen era Nothing, usando fallback")
            End If
            If imagenAnterior IsNot Nothing AndAlso Not Object.ReferenceEquals(imagenAnterior, pbInsumo.Image) Then imagenAnterior.Dispose()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SetPreviewImage", ex, Nothing)
        End Try
    End Sub

#End Region

#Region "Acciones UI"
    ' ==================== ACCIONES UI ====================
    ''' <summary>
    ''' BtnBuscar_Click
    ''' </summary>
    Private Sub BtnBuscar_Click(sender As Object, e As EventArgs) Handles BtnBuscar.Click
        SafeRun("BtnBuscar_Click", Sub()
                                       ' Enviar comando SearchItemsCommand (flujo CQRS)
                                       If _commandBus IsNot Nothing Then
                                           ' The command carries the trimmed text. The local
                                           ' filter below runs whether or not a bus exists.
                                           Dim cmd As New Callavia.ApplicationLayer.Commands.SearchItemsCommand(TxtBuscar.Text.Trim())
                                           _commandBus.Send(cmd)
                                       End If

                                       ' Aplicar filtro al BindingSource y establecer foco en la grilla
                                       AplicarFiltroBusqueda(True)
                                   End Sub)
    End Sub

    ''' <summary>
    ''' TxtBuscar_TextChanged
    ''' </summary>
    Private Sub TxtBuscar_TextChanged(sender As Object, e As EventArgs) Handles TxtBuscar.TextChanged
        SafeRun("TxtBuscar_TextChanged", Sub()
                                             ' The list is filtered on every keystroke without
                                             ' taking focus from the box. Only the button moves
                                             ' focus to the grid.
                                             AplicarFiltroBusqueda(False) ' No forzar foco al escribir
                                         End Sub)
    End Sub

    ''' <summary>
    ''' btnFirst_Click
    ''' </summary>
    Private Sub btnFirst_Click(sender As Object, e As EventArgs) Handles btnFirst.Click
        MessageBox.Show("Primera página", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' btnPrev_Click
    ''' </summary>
    Private Sub btnPrev_Click(sender As Object, e As EventArgs) Handles btnPrev.Click
        MessageBox.Show("Anterior", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' btnNext_Click
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        MessageBox.Show("Siguiente", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' btnLast_Click
    ''' </summary>
    Private Sub btnLast_Click(sender As Object, e As EventArgs) Handles btnLast.Click
        MessageBox.Show("Última página", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "Acciones CRUD"
    ' ==================== ACCIONES CRUD ====================
    ''' <summary>
    ''' BtnNuevo_Click
    ''' </summary>
    Private Sub BtnNuevo_Click(sender As Object, e As EventArgs) Handles BtnNuevo.Click
        SafeRun("BtnNuevo_Click", Sub()
                                      ' Verificar que existe el comando bus
                                      If _commandBus Is Nothing Then
                                          MessageBox.Show("Nuevo", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                          Return
                                      End If

                                      ' VALIDAR datos requeridos antes de crear comando
                                      If String.IsNullOrWhiteSpace(Txt_Insumo.Text) Then
                                          MessageBox.Show("Debe ingresar un nombre para el insumo", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                          Txt_Insumo.Focus()
                                          Return
                                      End If

                                      ' Crear y enviar CreateItemCommand (flujo CQRS)
                                      Dim nombre = Txt_Insumo.Text.Trim()
                                      ' A cost that does not parse under the current culture is
                                      ' sent as 0. The text is parsed twice, once to test it and
                                      ' once to read it.
                                      Dim costo = If(Decimal.TryParse(Txt_Costo.Text, New Decimal()), Decimal.Parse(Txt_Costo.Text), 0D)
                                      ' Text typed into the combo that is not one of its items
                                      ' leaves SelectedItem empty, so the group is sent as
                                      ' "General".
                                      Dim grupo = If(Cmb_Grupo.SelectedItem IsNot Nothing, Cmb_Grupo.SelectedItem.ToString(), "General")

                                      Dim cmd As New CreateItemCommand(nombre, costo, grupo)
                                      OnBeforeCommand(cmd)
                                      _commandBus.Send(cmd)
                                      ' The result is built here, not returned by Send. If Send
                                      ' throws, SafeRun logs the error, and neither this line nor
                                      ' the success message runs.
                                      OnAfterCommand(cmd, CommandResult.CreateSuccess("Comando ejecutado exitosamente"))

                                      MessageBox.Show($"Item '{cmd.Nombre}' creado exitosamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                  End Sub)
    End Sub

    ''' <summary>
    ''' BtnGuardar_Click
    ''' </summary>
    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles BtnGuardar.Click
        SafeRun("BtnGuardar_Click", Sub()
                                        ' Verificar que existe el comando bus
                                        If _commandBus Is Nothing Then
                                            MessageBox.Show("Guardar", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                            Return
                                        End If

                                        ' VALIDAR: Comprobar que hay un item seleccionado
                                        If Lista_Insumos.SelectedRows.Count = 0 Then
                                            MessageBox.Show("Debe seleccionar un item para actualizar", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Return
                                        End If

                                        ' ID del item seleccionado
                                        Dim itemId As Integer = If(TryCast(Lista_Insumos.SelectedRows(0).DataBoundItem, ItemPrueba)?.Id, 0)

                                        ' VALIDAR datos requeridos antes de actualizar comando
                                        If String.IsNullOrWhiteSpace(Txt_Insumo.Text) Then
                                            MessageBox.Show("Debe ingresar un nombre para el insumo", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                            Txt_Insumo.Focus()
                                            Return
                                        End If

                                        ' Crear y enviar UpdateItemCommand (flujo CQRS)
                                        Dim nombre = Txt_Insumo.Text.Trim()
                                        Dim costo = If(Decimal.TryParse(Txt_Costo.Text, New Decimal()), Decimal.Parse(Txt_Costo.Text), 0D)
                                        Dim grupo = If(Cmb_Grupo.SelectedItem IsNot Nothing, Cmb_Grupo.SelectedItem.ToString(), "General")

                                        Dim cmd As New UpdateItemCommand(itemId, nombre, costo, grupo)
                                        OnBeforeCommand(cmd)
                                        _commandBus.Send(cmd)
                                        OnAfterCommand(cmd, CommandResult.CreateSuccess("Comando ejecutado exitosamente"))

                                        MessageBox.Show($"Item '{cmd.Nombre}' actualizado exitosamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End Sub)
    End Sub

    ''' <summary>
    ''' BtnCancelar_Click
    ''' </summary>
    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        SafeRun("BtnCancelar_Click", Sub()
                                         ' Limpiar campos
                                         Txt_Insumo.Clear()
                                         Txt_Costo.Clear()
                                         If Cmb_Grupo.Items.Count > 0 Then Cmb_Grupo.SelectedIndex = 0
                                         SetPreviewImage()
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Eliminar_Click
    ''' </summary>
    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        SafeRun("Eliminar_Click", Sub()
                                      ' Verificar que existe el comando bus
                                      If _commandBus Is Nothing Then
                                          MessageBox.Show("Eliminar", "Prueba", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                          Return
                                      End If

                                      ' VALIDAR: Comprobar que hay un item seleccionado
                                      If Lista_Insumos.SelectedRows.Count = 0 Then
                                          MessageBox.Show("Debe seleccionar un item para eliminar", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                          Return
                                      End If

                                      ' Confirmar eliminación
                                      Dim result = MessageBox.Show("¿Está seguro de que desea eliminar este item?", "Confirmar eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                      ' A YesNo box has no Cancel button or close result, so the
                                      ' answer is always Yes or No.
                                      If result = DialogResult.No Then Return

                                      ' ID del item seleccionado
                                      Dim itemId As Integer = If(TryCast(Lista_Insumos.SelectedRows(0).DataBoundItem, ItemPrueba)?.Id, 0)

                                      ' Crear y enviar DeleteItemCommand (flujo CQRS)
                                      Dim cmd As New DeleteItemCommand(itemId)
                                      OnBeforeCommand(cmd)
                                      _commandBus.Send(cmd)
                                      OnAfterCommand(cmd, CommandResult.CreateSuccess("Comando ejecutado exitosamente"))

                                      MessageBox.Show("Item eliminado exitosamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                  End Sub)
    End Sub
#End Region

#Region "Cerrar Click"
    ''' <summary>
    ''' Cerrar Click
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
    End Sub
#End Region

#Region "SetupHelpButton"
    ' ==================== MÉTODOS DE AYUDA ====================
    ''' <summary>
    ''' ' Configurar Help Button con tema aplicado
    ''' </summary>
    ''' <summary>
    ''' SetupHelpButton
    ''' </summary>
    Private Sub SetupHelpButton()
        Try
            ' Verificar que el botón esté disponible
            If BtnAyuda Is Nothing OrElse BtnAyuda.IsDisposed Then
                Return
            End If
            BtnAyuda.Visible = True

            ' Aplicar tema al botón de ayuda
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim aplicador As New CallaviaFormStyleApplicator()

            ' Aplicar estilo flat como otros botones
            BtnAyuda.FlatStyle = FlatStyle.Flat
            BtnAyuda.FlatAppearance.BorderSize = 0
            BtnAyuda.UseVisualStyleBackColor = False

            ' Capturar el color del tema
            Dim accent = CallaviaStyleManager.Instance.ObtenerColor(temaActual, TypeDefinitions.CallaviaElementType.Boton)
            BtnAyuda.BackColor = accent
            BtnAyuda.ForeColor = Color.White

            ' Hover effects coordinados
            BtnAyuda.FlatAppearance.MouseOverBackColor = Color.FromArgb(
                Math.Min(255, accent.R + 20),
                Math.Min(255, accent.G + 20),
                Math.Min(255, accent.B + 20))
            BtnAyuda.FlatAppearance.MouseDownBackColor = Color.FromArgb(
                Math.Max(0, accent.R - 20),
                Math.Max(0, accent.G - 20),
                Math.Max(0, accent.B - 20))

            BtnAyuda.ForeColor = Color.White

            ' Estado del botón basado en si el help provider está disponible
            If _helpProvider Is Nothing Then
                BtnAyuda.Enabled = False
                BtnAyuda.Text = "❓"
                ' Alpha 128 gives a half-transparent version of the accent, marking the button as
                ' unavailable.
                BtnAyuda.BackColor = Color.FromArgb(128, BtnAyuda.BackColor)
            Else
                BtnAyuda.Enabled = True
                BtnAyuda.Text = "❓"
            End If

            ' Asegurar tamaño consistente
            Dim w As Integer = 36
            BtnAyuda.Size = New Size(w, w)
            BtnAyuda.MinimumSize = New Size(w, w)
            BtnAyuda.MaximumSize = New Size(w, w)

            ' Reposicionar el botón manteniendo anclaje en la barra de título si fuera necesario
            If BtnAyuda.Parent IsNot Nothing AndAlso BtnAyuda.Parent.Name = "pnlTitleBar" Then
                Dim titleWidth As Integer = BtnAyuda.Parent.Width
                If titleWidth > 0 Then
                    ' x = parent width - 36 - 8. With the 1078-wide title bar this gives 1034, the
                    ' designer position, and y = 2 centres the button in the 40-pixel bar.
                    BtnAyuda.Location = New Point(titleWidth - w - 8, 2)
                End If
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("SetupHelpButton", ex, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handler del botón de ayuda - invoca el help provider si existe
    ''' </summary>
    ''' <summary>
    ''' BtnAyuda_Click
    ''' </summary>
    Private Sub BtnAyuda_Click(sender As Object, e As EventArgs) Handles BtnAyuda.Click
        SafeRun("BtnAyuda_Click", Sub()
                                      If _helpProvider Is Nothing Then
                                          MessageBox.Show("El sistema de ayuda no está disponible.", "Ayuda", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                          Return
                                      End If

                                      ' Crear contexto de ayuda básico
                                      Dim helpContext As String = "General"

                                      ' Determinar contexto basado en el control activo o estado del formulario
                                      If Me.ActiveControl IsNot Nothing Then
                                          ' The help context falls back to "General" only when no
                                          ' control is active.
                                          helpContext = Me.ActiveControl.Name
                                      End If

                                      ' Obtener ayuda y mostrar
                                      Dim help = _helpProvider.GetHelpContext(helpContext, Me.Name)
                                      _helpProvider.ShowHelp(help)
                                  End Sub)
    End Sub
#End Region

#Region "Command Handlers"
    ' ==================== COMMAND HANDLERS ====================
    ''' <summary>
    ''' Handler universal para ejecutar comandos antes de su despacho
    ''' </summary>
    Private Sub OnBeforeCommand(command As Callavia.Core.Commands.ICommand)
        Try
            If _logger IsNot Nothing Then
                _logger.Info("OnBeforeCommand", $"Preparando comando: {command.CommandId}")
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("OnBeforeCommand", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Handler universal ejecutado después de que un comando completa
    ''' </summary>
    Private Sub OnAfterCommand(command As Callavia.Core.Commands.ICommand, result As Callavia.Core.Commands.CommandResult)
        Try
            If _logger IsNot Nothing Then
                Dim status = If(result.Success, "exitoso", "fallido")
                _logger.Info("OnAfterCommand", $"Comando {command.CommandId} ejecutado: {status}")
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("OnAfterCommand", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Crear FormContext con datos actuales
    ''' </summary>
    Private Function CreateFormContext() As FormContext
        Dim context As New FormContext() With {
            .FormName = Me.Name,
            .ActiveControlName = If(Me.ActiveControl IsNot Nothing, Me.ActiveControl.Name, String.Empty)
        }
        context.FormData("Txt_Insumo") = If(Txt_Insumo IsNot Nothing, Txt_Insumo.Text, String.Empty)
        context.FormData("Txt_Costo") = If(Txt_Costo IsNot Nothing, Txt_Costo.Text, String.Empty)
        context.FormData("Cmb_Grupo") = If(Cmb_Grupo IsNot Nothing AndAlso Cmb_Grupo.SelectedItem IsNot Nothing, Cmb_Grupo.SelectedItem.ToString(), String.Empty)
        Return context
    End Function

    ''' <summary>
    ''' Maneja cambios de selección en el grid (refuerzo futuro para tema de seleccionados)
    ''' Actualmente solo garantiza que no se restauren los estilos nativos.
    ''' </summary>
    ''' <summary>
    ''' Lista_Insumos_SelectionChanged
    ''' </summary>
    Private Sub Lista_Insumos_SelectionChanged(sender As Object, e As EventArgs) Handles Lista_Insumos.SelectionChanged
        SafeRun("Lista_Insumos_SelectionChanged", Sub()
                                                      ' Asegurar que el header siga usando tema y no los estilos visuales nativos
                                                      If Lista_Insumos IsNot Nothing AndAlso Not Lista_Insumos.IsDisposed AndAlso Lista_Insumos.EnableHeadersVisualStyles Then
                                                          Lista_Insumos.EnableHeadersVisualStyles = False
                                                          If Lista_Insumos.Tag IsNot Nothing AndAlso TypeOf Lista_Insumos.Tag Is Dictionary(Of String, Object) Then
                                                              Dim headerInfo = DirectCast(Lista_Insumos.Tag, Dictionary(Of String, Object))
                                                              If headerInfo.ContainsKey("HeaderColor") Then
                                                                  Dim hc = CType(headerInfo("HeaderColor"), Color)
                                                                  If Lista_Insumos.ColumnHeadersDefaultCellStyle IsNot Nothing Then
                                                                      Lista_Insumos.ColumnHeadersDefaultCellStyle.BackColor = hc
                                                                      Lista_Insumos.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
                                                                  End If
                                                                  For Each col As DataGridViewColumn In Lista_Insumos.Columns
                                                                      If col.HeaderCell.Style Is Nothing Then col.HeaderCell.Style = New DataGridViewCellStyle()
                                                                      col.HeaderCell.Style.BackColor = hc
                                                                      col.HeaderCell.Style.ForeColor = Color.White
                                                                  Next
                                                              End If
                                                          End If
                                                      End If
                                                  End Sub)
    End Sub

    ''' <summary>
    ''' Carga datos para la página especificada (override de FrmBaseListado)
    ''' HOOK NO-OP para FrmInsumos_Test_Layout: Solo para pruebas de layout, no hay DB ni datos reales
    ''' </summary>
    ''' <summary>
    ''' LoadPage
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' NO-OP: No hay datos reales que cargar
            ' Solo mantener estado de paginación para testing de layout
            If page < 1 Then page = 1
            ' Out-of-range pages are clamped. With 3 pages, 0 becomes 1 and 7 becomes 3. With 0
            ' pages, any page of 1 or more is kept as it is.
            If page > _totalPages AndAlso _totalPages > 0 Then page = _totalPages

            ' The index is stored before the recalculation so that UpdatePaginationUI labels the
            ' clamped page.
            _pageIndex = page
            RecalculateTotalPages()
            UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, $"page={page}")
        End Try
    End Sub

    ''' <summary>
    ''' Carga los detalles de un item específico (override de FrmBaseListado)
    ''' </summary>
    ''' <summary>
    ''' LoadItemDetails
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        Try
            ' Carga de detalles para ItemPrueba
            If _itemsCompletos Is Nothing Then Return

            Dim item = _itemsCompletos.FirstOrDefault(Function(i) i.Id = itemId)
            If item IsNot Nothing Then
                If Txt_Insumo IsNot Nothing Then Txt_Insumo.Text = item.Nombre
                ' The cost keeps its fraction, in the culture's format that SaveItem reads back:
                ' 5.5 shows as "5,5" and 1234.5 as "1.234,5" under es-CO.
                If Txt_Costo IsNot Nothing Then Txt_Costo.Text = item.Costo.ToString("#,##0.####")
                If Cmb_Grupo IsNot Nothing Then
                    ' Items.IndexOf compares strings exactly and ignores Option Compare Text.
                    ' Groups that are not in the combo list, such as "Ingredientes" and
                    ' "Utensilios" in the sample data, give -1 and are added to the list and
                    ' selected.
                    Dim index = Cmb_Grupo.Items.IndexOf(item.Grupo)
                    If index < 0 AndAlso item.Grupo IsNot Nothing Then index = Cmb_Grupo.Items.Add(item.Grupo)
                    If index >= 0 Then Cmb_Grupo.SelectedIndex = index
                End If
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadItemDetails", ex, $"itemId={itemId}")
        End Try
    End Sub

    ''' <summary>
    ''' Guarda el item actual en la base de datos (override de FrmBaseListado)
    ''' Retorna el ID del item guardado/creado
    ''' </summary>
    ''' <summary>
    ''' SaveItem
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Try
            ' Validar datos del formulario (simple validación para demo)
            If _itemsCompletos Is Nothing Then
                _itemsCompletos = New List(Of ItemPrueba)()
            End If

            Dim nombre = If(Txt_Insumo IsNot Nothing, Txt_Insumo.Text, String.Empty)
            ' Obtener costo del TextBox formateado con separador de miles y decimales de la cultura
            Dim costo As Decimal = 0D
            If Txt_Costo IsNot Nothing Then
                Decimal.TryParse(Txt_Costo.Text, costo)
            End If
            Dim grupo = If(Cmb_Grupo IsNot Nothing AndAlso Cmb_Grupo.SelectedItem IsNot Nothing, Cmb_Grupo.SelectedItem.ToString(), "General")

            If _mode = UiMode.Create Then
                ' Calcular nuevo ID
                Dim maxId = If(_itemsCompletos.Count > 0, _itemsCompletos.Max(Function(i) i.Id), 0)
                Dim newId = maxId + 1

                Dim newItem As New Callavia.FrmInsumos_Test_Layout.ItemPrueba(newId, nombre, grupo, costo)
                _itemsCompletos.Add(newItem)
                Return newId
            ElseIf _mode = UiMode.Edit Then
                ' An edit finds the row through the grid's current row, then finds the item by its
                ' displayed name, not by Id.
                If Lista_Insumos IsNot Nothing AndAlso ValidateCurrentRow(Lista_Insumos) Then
                    Dim row = Lista_Insumos.CurrentRow
                    If row.Cells("Nombre") IsNot Nothing AndAlso row.Cells("Nombre").Value IsNot Nothing Then
                        Dim nombreActual = row.Cells("Nombre").Value.ToString()
                        ' Option Compare Text makes this "=" ignore case. FirstOrDefault returns
                        ' the earliest entry in the list, so two items whose names differ only by
                        ' case both resolve to the first one.
                        Dim itemActual = _itemsCompletos.FirstOrDefault(Function(i) i.Nombre = nombreActual)

                        If itemActual IsNot Nothing Then
                            ' Editar item
                            itemActual.Nombre = nombre
                            itemActual.Costo = costo
                            itemActual.Grupo = grupo

                            If bsItems IsNot Nothing Then
                                ' Rebinding the full list makes the grid reread the edited object.
                                ' It also drops any active search filter.
                                bsItems.DataSource = _itemsCompletos
                            End If

                            Return itemActual.Id
                        End If
                    End If
                End If
            End If

            ' -1 is returned when the mode is neither Create nor Edit, when there is no valid
            ' current row, or when no item has the displayed name.
            Return -1 ' Error
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Elimina un item (override de FrmBaseListado)
    ''' </summary>
    ''' <summary>
    ''' DeleteItem
    ''' </summary>
    Protected Overrides Sub DeleteItem(itemId As Integer)
        Try
            If _itemsCompletos Is Nothing Then Return

            Dim item = _itemsCompletos.FirstOrDefault(Function(i) i.Id = itemId)
            If item IsNot Nothing Then
                ' The item is removed by reference. Rebinding to the full list afterwards also
                ' clears any search filter.
                _itemsCompletos.Remove(item)

                If bsItems IsNot Nothing Then
                    bsItems.DataSource = _itemsCompletos
                End If

                RecalculateTotalPages()
                UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("DeleteItem", ex, $"itemId={itemId}")
        End Try
    End Sub

    ''' <summary>
    ''' Retorna el total de items (override de FrmBaseListado)
    ''' </summary>
    ''' <summary>
    ''' GetTotalItems
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            If bsItems IsNot Nothing AndAlso bsItems.DataSource IsNot Nothing Then
                ' While bound, this counts bsItems, so the total and page count follow the current
                ' search filter rather than the full list.
                Return bsItems.Count
            ElseIf _itemsCompletos IsNot Nothing Then
                Return _itemsCompletos.Count
            End If
            Return 0
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
            Return 0
        End Try
    End Function
#End Region

End Class
