Option Compare Text

Public MustInherit Class FrmBaseListadoVisual
    Inherits FrmBaseListado


#Region "Win32 API for Flicker Reduction"
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' With WM_SETREDRAW, wParam 0 stops painting and 1 resumes it; CargarPaginaSinParpadeo uses it
    ''' around page loads.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = 11
#End Region

#Region "Constantes de diseño — listas a la izquierda + detalle a la derecha"

    ' Barra de título fina
    Protected Const TITLE_HEIGHT As Integer = 40

    ' Footer — ancho dinámico, botón Cerrar ancho fijo
    Protected Const FOOTER_HEIGHT As Integer = 86

    ' Panel de filtros
    Protected Const FILTER_HEIGHT As Integer = 59

    ' Panel de paginación
    Protected Const PAGINATION_HEIGHT As Integer = 64

    ' Altura de fila de la grilla (base 144 DPI)
    Protected Const GRID_ROW_HEIGHT As Integer = 40

    ' ── Headers de grilla: color primario oscurecido ──
    ' Parámetros:
    '   - USE_DARKER_HEADER: true para activar el oscurecimiento
    '   - DARKER_HEADER_FACTOR: 0.18 = ~18% más oscuro (ajustable entre 0.12 y 0.25)
    '   - SECONDARY_HEADER_DARKER_FACTOR: 0.45 = 45% más oscuro (para grillas secundarias)
    Private Const USE_DARKER_HEADER As Boolean = True
    ''' <summary>
    ''' 0.18 keeps 82% of each colour channel; see AplicarTemaDataGridViewCompleto for a worked
    ''' value.
    ''' </summary>
    Private Const DARKER_HEADER_FACTOR As Single = 0.18F
    Private Const SECONDARY_HEADER_DARKER_FACTOR As Single = 0.45F

    ' Padding izquierdo del área de listas
    Protected Const LEFT_PADDING As Integer = 16

    ' Botones del footer
    Protected Const BTN_PRIMARY_W As Integer = 150
    Protected Const BTN_SECONDARY_W As Integer = 120
    Protected Const BTN_HEIGHT As Integer = 62

    ' Botón de búsqueda pequeño — cuadrado, alineado a la izquierda con el textbox
    Protected Const SEARCH_BTN_SIZE As Integer = 44

    ' Botones de paginación (idénticos a SEARCH_BTN_SIZE)
    Protected Const PAGER_BTN_SIZE As Integer = 44

    ' Tabla de detalle
    Protected Const DETAIL_LABEL_W As Integer = 150
    Protected Const DETAIL_LABEL_W_TABS As Integer = 260
    ' Tag estándar para Labels de campo dentro de pestañas: el sistema los
    ' reconoce y aplica el color de título del tema de forma automática.
    Protected Const TAG_TITULO_CAMPO_PESTANA As String = "Titulo Campo"
    Protected Const DETAIL_ROW_H As Integer = 50
    Protected Const DETAIL_ROW_H_TABS As Integer = 56
    Protected Const DETAIL_IMAGE_SIZE_PX As Integer = 150
    Protected Const DETAIL_PAD As Integer = 20

    ' Panel de acciones
    Protected Const ACTIONS_HEIGHT As Integer = 86
    Protected Const ACTIONS_PAD As Integer = 12
    Protected Const BTN_MARGIN As Integer = 8

#End Region

#Region "Constantes de fuentes"
    Private Shared ReadOnly FONT_LABEL As New Font("Segoe UI", 12, FontStyle.Regular)
    Private Shared ReadOnly FONT_FIELD As New Font("Segoe UI", 12, FontStyle.Regular)
    Private Shared ReadOnly FONT_SEARCH As New Font("Segoe UI", 12, FontStyle.Regular)
    Private Shared ReadOnly FONT_SEARCH_BTN As New Font("Segoe UI Symbol", 14, FontStyle.Regular)
    Private Shared ReadOnly FONT_PAGER_BTN As New Font("Segoe UI", 12, FontStyle.Bold)
    Private Shared ReadOnly FONT_PAGER_LBL As New Font("Segoe UI", 10, FontStyle.Regular)
    Private Shared ReadOnly FONT_TITLE As New Font("Segoe UI", 12, FontStyle.Bold)
    Private Shared ReadOnly FONT_TOTAL As New Font("Segoe UI", 10, FontStyle.Regular)

    ''' <summary>
    ''' A fixed selection colour for secondary grids, used by AplicarEstiloDgvSecundario and the
    ''' owner-drawn selection. It does not follow the theme.
    ''' </summary>
    Private Shared ReadOnly SEL_SECUNDARIA As Color = Color.FromArgb(0, 120, 215)
#End Region

#Region "Controles de Layout Base — listas a la izquierda"

    Protected tblRoot As TableLayoutPanel

    Protected pnlTitleBar As Panel
    Protected LblTitulo As Label

    Protected SplitContainer1 As SplitContainer

    ' --- Izquierda: Panel de listas (filtros + grilla + paginación) ---
    Protected pnlLeftContainer As Panel
    Protected tblLeftLayout As TableLayoutPanel
    Protected PanelFiltros As Panel
    Protected tblBusqueda As TableLayoutPanel
    Protected BtnBuscar As Button
    Protected TxtBuscar As TextBox
    Protected PanelListaItems As Panel
    Protected ListaItems As DataGridView
    Protected PanelPaginacion As Panel
    Protected btnFirst As Button
    Protected btnPrev As Button
    Protected lblPage As Label
    Protected btnNext As Button
    Protected btnLast As Button

    ' --- Derecha: Panel de detalle (campos + botones de acción) ---
    Protected pnlRightContent As Panel
    Protected tblDetalle As TableLayoutPanel
    Protected tabDetalle As TabControl
    Protected pnlTabHost As Panel
    Protected pnlActions As FlowLayoutPanel
    Protected BtnNuevo As Button
    Protected BtnGuardar As Button
    Protected BtnCancelar As Button
    Protected BtnEliminar As Button

    ' --- Footer ---
    Protected pnlFooter As Panel
    Protected lblTotal As Label
    Protected BtnCerrar As Button

    ''' <summary>
    ''' Next free row of tblDetalle. The AgregarCampo* helpers keep it equal to tblDetalle.RowCount.
    ''' </summary>
    Private _detalleRowCount As Integer = 0

#End Region

#Region "Estado interno del listado base"

    Protected _searchFilter As String = String.Empty
    Protected _lastSelectedItemId As Integer = -1
    Protected _lastSelectedClave As String = Nothing

#End Region

#Region "Propiedad de Servicio de Datos"

    ''' <summary>
    ''' Each access asks the factory again; this class keeps no reference to the service.
    ''' </summary>
    Protected ReadOnly Property DataService As IV15DataService
        Get
            Return V15DataServiceFactory.GetService()
        End Get
    End Property

#End Region

#Region "Control de proporción del SplitContainer"

    ''' <summary>
    ''' Proporción de pantalla para el panel LISTA (izquierda).
    ''' Default 0.5 → 50% Lista / 50% Detalle.
    ''' Sobrescribir en formularios con ListaItems muy ancha o muchas columnas.
    ''' </summary>
    Protected Overridable ReadOnly Property SplitRatio As Double
        Get
            ' The fraction of the split container's width given to the list; 0.5 on a 1078 px
            ' container gives 539 px.
            Return 0.5
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        DoubleBuffered = True
        ' CrearLayoutBase calls UsarDetalleConPestanas and TieneImagenDetalle while the base
        ' constructor is still running. Overrides therefore run before the derived class's own
        ' constructor and field initializers, so they must return values that do not depend on
        ' instance state.
        CrearLayoutBase()
        ' Ocultar tblRoot hasta que el formulario haya terminado de configurarse.
        tblRoot.Visible = False
        ' 144 is the same reference DPI that EscalaPagina144 divides by.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

#End Region

#Region "Personalización del menú de detalle"

    ''' <summary>
    ''' Cuando retorna True, el panel derecho usa pestañas (TabControl) en lugar del
    ''' único TableLayoutPanel de detalle. Sobrescribir en formularios CRUD
    ''' con varias secciones.
    ''' </summary>
    Protected Overridable Function UsarDetalleConPestanas() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Indica si el formulario tiene una imagen/nomenclatura en el detalle (ej. subgrupo).
    ''' Si es True, CrearPanelDerecho agrega una 3ra columna al tblDetalle.
    ''' </summary>
    Protected Overridable Function TieneImagenDetalle() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Configura el contenido de la imagen/nomenclatura en el detalle.
    ''' Solo se llama cuando TieneImagenDetalle() es True.
    ''' Usar AcomodarPictureBoxImagenDetalle para colocar el PictureBox.
    ''' </summary>
    Protected Overridable Sub ConfigurarImagenDetalle()
        ' Implementación vacía — sobrescribir en formularios con imagen en detalle
    End Sub

#End Region

#Region "Construcción del layout — listas izquierda, detalle derecha"

    Private Sub CrearLayoutBase()
        Me.SuspendLayout()

        ' WinForms auto-scaling is off. Sizes come from the constants, the Esc144 values and the
        ' DpiManager call in the constructor.
        Me.AutoScaleMode = AutoScaleMode.None
        Me.BackColor = Color.White
        Me.ClientSize = New Size(1078, 963)
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen

        CrearTblRoot()
        CrearTitleBar()
        CrearSplitContainer()
        CrearPanelIzquierdo()
        CrearPanelDerecho()
        CrearFooter()

        ' Row indices match the RowStyles from CrearTblRoot: fixed title, filling split container,
        ' fixed footer.
        tblRoot.Controls.Add(pnlTitleBar, 0, 0)
        tblRoot.Controls.Add(SplitContainer1, 0, 1)
        tblRoot.Controls.Add(pnlFooter, 0, 2)

        Me.Controls.Add(tblRoot)
        Me.ResumeLayout(False)
    End Sub

    Private Sub CrearTblRoot()
        tblRoot = New TableLayoutPanel()
        tblRoot.ColumnCount = 1
        tblRoot.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tblRoot.Dock = DockStyle.Fill
        tblRoot.Margin = New Padding(0)
        tblRoot.RowCount = 3
        tblRoot.RowStyles.Add(New RowStyle(SizeType.Absolute, TITLE_HEIGHT))
        tblRoot.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        tblRoot.RowStyles.Add(New RowStyle(SizeType.Absolute, FOOTER_HEIGHT))
    End Sub

    Private Sub CrearTitleBar()
        pnlTitleBar = New Panel()
        pnlTitleBar.Dock = DockStyle.Fill
        pnlTitleBar.Margin = New Padding(0)

        LblTitulo = New Label()
        LblTitulo.Font = FONT_TITLE
        LblTitulo.Dock = DockStyle.Fill
        LblTitulo.TextAlign = ContentAlignment.MiddleLeft
        LblTitulo.Padding = New Padding(DETAIL_PAD, 0, 0, 0)

        pnlTitleBar.Controls.Add(LblTitulo)
    End Sub

    Private Sub CrearSplitContainer()
        SplitContainer1 = New SplitContainer()
        SplitContainer1.Dock = DockStyle.Fill
        SplitContainer1.Margin = New Padding(0)
        SplitContainer1.SplitterWidth = 5
        SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.None
    End Sub

    ''' <summary>
    ''' Panel izquierdo = pnlLeftContainer (padding 16px general).
    ''' Adentro: filtros + grilla + paginación.
    ''' </summary>
    Private Sub CrearPanelIzquierdo()
        pnlLeftContainer = New Panel()
        pnlLeftContainer.Dock = DockStyle.Fill
        pnlLeftContainer.Padding = New Padding(LEFT_PADDING)

        tblLeftLayout = New TableLayoutPanel()
        tblLeftLayout.ColumnCount = 1
        tblLeftLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tblLeftLayout.Dock = DockStyle.Fill
        tblLeftLayout.Margin = New Padding(0)
        tblLeftLayout.RowCount = 3
        tblLeftLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, FILTER_HEIGHT))
        tblLeftLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        ' AutoSize lets the pager row grow to fit the DPI-scaled buttons instead of using a fixed
        ' height.
        tblLeftLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        CrearPanelFiltros()
        CrearPanelLista()
        CrearPanelPaginacion()
        tblLeftLayout.Controls.Add(PanelFiltros, 0, 0)
        tblLeftLayout.Controls.Add(PanelListaItems, 0, 1)
        tblLeftLayout.Controls.Add(PanelPaginacion, 0, 2)
        pnlLeftContainer.Controls.Add(tblLeftLayout)

        SplitContainer1.Panel1.Controls.Add(pnlLeftContainer)
    End Sub

    Private Sub CrearPanelFiltros()
        PanelFiltros = New Panel()
        PanelFiltros.Dock = DockStyle.Fill
        PanelFiltros.Margin = New Padding(0, 0, 0, 8)

        tblBusqueda = New TableLayoutPanel()
        tblBusqueda.ColumnCount = 2
        tblBusqueda.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, SEARCH_BTN_SIZE))
        tblBusqueda.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tblBusqueda.Dock = DockStyle.Fill
        tblBusqueda.Margin = New Padding(0)
        tblBusqueda.Padding = New Padding(4, 0, 4, 0)
        tblBusqueda.RowCount = 1
        ' Fila de 36px para el botón de búsqueda y el textbox
        tblBusqueda.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))

        BtnBuscar = New Button()
        BtnBuscar.Dock = DockStyle.Fill
        BtnBuscar.FlatStyle = FlatStyle.Flat
        BtnBuscar.Font = FONT_SEARCH_BTN
        BtnBuscar.Margin = New Padding(0)
        BtnBuscar.MinimumSize = New Size(SEARCH_BTN_SIZE, 36)
        ' The code point is above U+FFFF, so ConvertFromUtf32 returns a two-character surrogate
        ' pair. It is drawn with FONT_SEARCH_BTN.
        BtnBuscar.Text = Char.ConvertFromUtf32(&H1F50D)

        TxtBuscar = New TextBox()
        TxtBuscar.Dock = DockStyle.Fill
        TxtBuscar.Font = FONT_SEARCH
        TxtBuscar.Margin = New Padding(0)
        TxtBuscar.MinimumSize = New Size(0, 36)

        tblBusqueda.Controls.Add(BtnBuscar, 0, 0)
        tblBusqueda.Controls.Add(TxtBuscar, 1, 0)
        PanelFiltros.Controls.Add(tblBusqueda)
    End Sub

    Private Sub CrearPanelLista()
        PanelListaItems = New Panel()
        PanelListaItems.Dock = DockStyle.Fill
        PanelListaItems.Margin = New Padding(0, 0, 0, 8)

        ListaItems = New DataGridView()
        ListaItems.AllowUserToAddRows = False
        ListaItems.AllowUserToDeleteRows = False
        ListaItems.AllowUserToResizeColumns = False
        ListaItems.AllowUserToResizeRows = False
        ListaItems.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        ListaItems.BackgroundColor = Color.White
        ListaItems.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        ListaItems.ColumnHeadersHeight = 36
        ListaItems.Dock = DockStyle.Fill
        ListaItems.EnableHeadersVisualStyles = False
        ListaItems.Margin = New Padding(0)
        ListaItems.MultiSelect = False
        ListaItems.ReadOnly = True
        ListaItems.RowHeadersVisible = False
        ListaItems.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ListaItems.RowTemplate.Height = AlturaFilaGridCanonica()

        ' DoubleBuffered para reducir parpadeo durante el paginado.
        Dim pDouble As System.Reflection.PropertyInfo = GetType(DataGridView).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        ' DoubleBuffered is protected on Control, hence the reflection. If the lookup returns
        ' Nothing, the grid stays single-buffered without error.
        If pDouble IsNot Nothing Then pDouble.SetValue(ListaItems, True, Nothing)

        PanelListaItems.Controls.Add(ListaItems)
    End Sub

    Private Sub CrearPanelPaginacion()
        PanelPaginacion = New Panel()
        PanelPaginacion.BackColor = Color.Transparent
        PanelPaginacion.Dock = DockStyle.Top
        PanelPaginacion.AutoSize = True
        PanelPaginacion.AutoSizeMode = AutoSizeMode.GrowAndShrink
        PanelPaginacion.MinimumSize = New Size(0, PAGINATION_HEIGHT)
        PanelPaginacion.Margin = New Padding(0)
        ' Esc144(8) gives 5 px at 96 DPI, 8 at 144 and 11 at 192.
        PanelPaginacion.Padding = New Padding(Esc144(8))

        Dim tbl As New TableLayoutPanel()
        tbl.ColumnCount = 3
        ' Two equal percentage columns around an AutoSize column keep the pager centred.
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        tbl.Dock = DockStyle.Top
        tbl.AutoSize = True
        tbl.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tbl.Margin = New Padding(0)
        tbl.RowCount = 1
        tbl.RowStyles.Add(New RowStyle(SizeType.AutoSize))

        Dim flp As New FlowLayoutPanel()
        flp.AutoSize = True
        flp.AutoSizeMode = AutoSizeMode.GrowAndShrink
        flp.Margin = New Padding(0)
        flp.WrapContents = False
        ' Anchor None centres the pager inside its cell.
        flp.Anchor = AnchorStyles.None

        ' Botones con tamaño escalado a DPI (mismo factor que Esc144).
        btnFirst = CrearBotonPaginacion("<<")
        btnPrev = CrearBotonPaginacion("<")
        lblPage = New Label()
        ' Fuente del indicador "1/1" escalada (Esc144 no escala fuentes).
        Dim escala As Single = EscalaPagina144()
        ' 8 pt floor: 10 × 0.667 = 6.7 pt at 96 DPI is raised to 8.
        lblPage.Font = New Font(FONT_PAGER_LBL.FontFamily,
                                Math.Max(8, FONT_PAGER_LBL.Size * escala),
                                FONT_PAGER_LBL.Style)
        ' 70 × 44 at 144 DPI becomes 47 × 29 at 96 DPI.
        lblPage.MinimumSize = New Size(CInt(70 * escala), CInt(44 * escala))
        lblPage.Size = lblPage.MinimumSize
        lblPage.Text = "1/1"
        lblPage.TextAlign = ContentAlignment.MiddleCenter
        lblPage.Margin = New Padding(3, 0, 3, 0)
        btnNext = CrearBotonPaginacion(">")
        btnLast = CrearBotonPaginacion(">>")

        flp.Controls.AddRange(New Control() {btnFirst, btnPrev, lblPage, btnNext, btnLast})

        tbl.Controls.Add(flp, 1, 0)
        PanelPaginacion.Controls.Add(tbl)
    End Sub

    Private Function CrearBotonPaginacion(ByVal texto As String) As Button
        Dim btn As New Button()
        btn.FlatStyle = FlatStyle.Flat
        ' Tamaño escalado al DPI de pantalla con el mismo factor que usa Esc144()
        ' (DeviceDpi/144 del form).
        Dim escala As Single = EscalaPagina144()
        ' Texto vacío: la flecha se dibuja con precisión dentro del Paint handler.
        ' El texto original se guarda en Tag (ej: "<<", "<", ">", ">>").
        btn.Text = ""
        ' DibujarFlechaPager reads the arrow from Tag. Text stays empty so the button draws no
        ' glyph of its own.
        btn.Tag = texto
        btn.FlatAppearance.BorderSize = 1
        btn.Margin = New Padding(3, 0, 3, 0)
        ' 44 px at 144 DPI; at 96 DPI the factor is 0.667 and the button is 29 × 29.
        btn.MinimumSize = New Size(CInt(PAGER_BTN_SIZE * escala), CInt(PAGER_BTN_SIZE * escala))
        btn.Size = btn.MinimumSize
        ' Dibuja la flecha centrada de una forma que el Segoe UI no puede
        ' desplazar visualmente (generadas con Graphics.FillPolygon).
        AddHandler btn.Paint, AddressOf DibujarFlechaPager
        Return btn
    End Function

    ''' <summary>Dibuja flechas centradas en los botones de paginación.</summary>
    Private Shared Sub DibujarFlechaPager(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' Exceptions are swallowed, so a drawing error never escapes the Paint event.
        Try
            Dim b As Button = TryCast(sender, Button)
            If b Is Nothing Then Return
            Dim flecha As String = TryCast(b.Tag, String)
            If String.IsNullOrEmpty(flecha) Then Return
            Dim w As Integer = b.ClientSize.Width
            Dim h As Integer = b.ClientSize.Height
            ' At 4 px or less there is no room for the triangle, so nothing is drawn.
            If w <= 4 OrElse h <= 4 Then Return

            ' Any Tag that does not start with "<" draws right-pointing arrows. Two or more
            ' characters give a double arrow.
            Dim esIzquierda As Boolean = flecha.StartsWith("<")
            Dim dobles As Boolean = flecha.Length >= 2
            ' Flecha apunta HACIA AFUERA: izquierda = apunta al borde izquierdo,
            ' derecha = apunta al borde derecho. Para "<<" y ">>" se dibujan dos flechas contiguas.
            Dim size As Integer = Math.Min(w, h)
            ' For a 42 × 42 client area: tamFlecha = 9 (the triangle spans ±9 px around cy),
            ' grosor = 7, and a double arrow uses separacion = 8. Sizes follow the smaller side.
            Dim tamFlecha As Integer = Math.Max(3, CInt(size * 0.22))
            Dim grosor As Integer = Math.Max(2, CInt(size * 0.16))
            Dim cy As Integer = h \ 2
            ' Separación entre las 2 flechas en ">>" o "<<"
            Dim separacion As Integer = If(dobles, grosor + 1, 0)

            Using br As New SolidBrush(b.ForeColor)
                For i As Integer = 0 To If(dobles, 1, 0)
                    ' For "<<" at w = 42, cx is 25 for the first triangle and 17 for the second,
                    ' shifting the pair toward the left edge. ">>" mirrors this with 17 and 25.
                    Dim cx As Integer = (w \ 2) + If(esIzquierda, (separacion \ 2) - i * (grosor + 1), (-separacion \ 2) + i * (grosor + 1))
                    Dim pts() As Point
                    If esIzquierda Then
                        pts = New Point() {New Point(cx + grosor \ 2, cy - tamFlecha),
                                            New Point(cx + grosor \ 2, cy + tamFlecha),
                                            New Point(cx - grosor \ 2 - 2, cy)}
                    Else
                        pts = New Point() {New Point(cx - grosor \ 2, cy - tamFlecha),
                                            New Point(cx - grosor \ 2, cy + tamFlecha),
                                            New Point(cx + grosor \ 2 + 2, cy)}
                    End If
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                    e.Graphics.FillPolygon(br, pts)
                Next
            End Using
        Catch ex As Exception
            ' nunca tumbar el paint por error de dibujo
        End Try
    End Sub

    ''' <summary>Altura de fila canónica de grillas CALLAVIA (escala DPI).</summary>
    Protected Function AlturaFilaGridCanonica() As Integer
        ' At 96 DPI, Esc144(40) is 27, so the 28 px floor applies; at 144 DPI rows are 40 px.
        Return Math.Max(28, Esc144(GRID_ROW_HEIGHT))
    End Function

    ''' <summary>Escala global del paginador/paneles.</summary>
    Protected Function EscalaPagina144() As Single
        Try
            ' Gives 0.667 at 96 DPI, 1.0 at 144 and 1.333 at 192. The 0.6 floor applies below 86.4
            ' DPI. If reading DeviceDpi throws (Mono has no DeviceDpi), no scaling is applied.
            Return Math.Max(0.6F, CObj(Me).DeviceDpi / 144.0F)
        Catch
            Return 1.0F
        End Try
    End Function

    ''' <summary>Escala un valor pixel (base 144 DPI) al DPI actual.</summary>
    Protected Function Esc144(ByVal px As Integer) As Integer
        ' CInt rounds to nearest, with halves to even. At 96 DPI, Esc144(8) gives 5 and Esc144(24)
        ' gives 16.
        Return CInt(px * EscalaPagina144())
    End Function

    ''' <summary>
    ''' Zona B (filtros) vista con DPI: escala pura, sin mínimos.
    ''' Las columnas absolutas se reducen con el factor DPI; columnas en porcentuales
    ''' (combos) se adaptan solas al contenedor.
    ''' </summary>
    Protected Friend Sub EscalarZonaBFiltros144(ByVal tbl As TableLayoutPanel, Optional ByVal altoFila144 As Single = 0)
        If tbl Is Nothing Then Return
        Dim escala As Single = EscalaPagina144()
        ' Escalar columnas ABSOLUTAS (cada tabla de filtros crea anchos distintos según contexto).
        ' Se respetan anchos en porcentuales (combos) — ellos se adaptan solos.
        If escala < 0.999F Then
            For Each cs As ColumnStyle In tbl.ColumnStyles
                If cs.SizeType = SizeType.Absolute Then
                    cs.Width = CSng(Math.Round(cs.Width * escala))
                End If
            Next
        End If
        ' Escalar ALTO de la fila de filtros: px144 * escala, mínimo 60px.
        If altoFila144 > 0 AndAlso tblLeftLayout IsNot Nothing AndAlso tblLeftLayout.RowStyles.Count > 0 Then
            ' Row 0 of tblLeftLayout holds PanelFiltros. A value of 59 at 96 DPI scales to 39 and
            ' is raised to the 60 px minimum.
            tblLeftLayout.RowStyles(0).Height = CSng(Math.Max(60, Math.Round(altoFila144 * escala)))
        End If
    End Sub

    Private Sub CrearPanelDerecho()
        pnlRightContent = New Panel()
        pnlRightContent.Dock = DockStyle.Fill

        pnlActions = New FlowLayoutPanel()
        pnlActions.Dock = DockStyle.Top
        pnlActions.Padding = New Padding(ACTIONS_PAD)
        pnlActions.Size = New Size(0, ACTIONS_HEIGHT)
        pnlActions.WrapContents = False

        ' 4 botones en pnlActions (FlowLayoutPanel horizontal):
        ' Nuevo (principal) | Editar (principal) | Cancelar (secundario) | Eliminar (secundario)
        BtnNuevo = CrearBotonCRUD("Nuevo", BTN_PRIMARY_W)
        ' One button does both jobs. In view mode its text is "Editar" and a click enters edit
        ' mode; in create or edit mode it reads "Guardar" and saves.
        BtnGuardar = CrearBotonCRUD("Editar", BTN_PRIMARY_W)
        BtnCancelar = CrearBotonCRUD("Cancelar", BTN_SECONDARY_W)
        BtnEliminar = CrearBotonCRUD("Eliminar", BTN_SECONDARY_W)

        pnlActions.Controls.AddRange(New Control() {BtnNuevo, BtnGuardar, BtnCancelar, BtnEliminar})

        ' Decides which of tblDetalle or tabDetalle exists; the other stays Nothing. AgregarCampo*
        ' need tblDetalle, while CrearTablaEnPestaña needs tabDetalle.
        If UsarDetalleConPestanas() Then
            ' ── Layout con pestañas: TabControl ocupa todo el pnlRightContent ──
            pnlTabHost = New Panel()
            pnlTabHost.Dock = DockStyle.Fill
            pnlTabHost.Margin = New Padding(0)
            pnlTabHost.Padding = New Padding(10, 4, 28, 16)
            tabDetalle = New TabControl()
            tabDetalle.Dock = DockStyle.Fill
            ' Pestañas de tamaño fijo
            tabDetalle.Font = New Font("Segoe UI", 9, FontStyle.Regular)
            tabDetalle.Padding = New Point(6, 6)
            tabDetalle.SizeMode = TabSizeMode.Fixed
            ' With Fixed size mode and owner draw, every tab is 200 × 44 regardless of its text.
            tabDetalle.ItemSize = New Size(200, 44)
            tabDetalle.Appearance = TabAppearance.Normal
            ' Owner-draw para tabs visibles sin problemas de color del tema
            tabDetalle.SizeMode = TabSizeMode.Fixed
            tabDetalle.DrawMode = TabDrawMode.OwnerDrawFixed
            AddHandler tabDetalle.DrawItem, AddressOf OnDrawTabDetalleItem

            ' Fondo blanco en el host que rodea al tabDetalle
            pnlTabHost.BackColor = Color.White
            ' Color blanco en el tab
            tabDetalle.BackColor = Color.White

            pnlTabHost.Controls.Add(tabDetalle)

            pnlActions.Dock = DockStyle.Bottom
            pnlActions.Height = ACTIONS_HEIGHT
            pnlActions.Padding = New Padding(ACTIONS_PAD, 10, 28, ACTIONS_PAD)
            pnlRightContent.Controls.Add(pnlTabHost)
            pnlRightContent.Controls.Add(pnlActions)
        Else
            ' ── Layout clásico: una tabla de detalle ──
            '   Con imagen (nomenclatura) se agrega una 3ra columna
            Dim columnas As Integer = If(TieneImagenDetalle(), 3, 2)
            tblDetalle = New TableLayoutPanel()
            tblDetalle.ColumnCount = columnas
            tblDetalle.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, DETAIL_LABEL_W))
            tblDetalle.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
            If columnas = 3 Then
                tblDetalle.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, DETAIL_LABEL_W))
            End If
            tblDetalle.Dock = DockStyle.Top
            tblDetalle.AutoSize = True
            tblDetalle.AutoSizeMode = AutoSizeMode.GrowAndShrink
            tblDetalle.Margin = New Padding(0)
            tblDetalle.Padding = New Padding(DETAIL_PAD, 15, DETAIL_PAD, 15)
            ' Starts empty; each AgregarCampo* call adds one row.
            tblDetalle.RowCount = 0
            pnlRightContent.Controls.Add(pnlActions)
            pnlRightContent.Controls.Add(tblDetalle)
        End If

        SplitContainer1.Panel2.Controls.Add(pnlRightContent)
    End Sub

    ''' <summary>
    ''' Crea un botón CRUD con el ancho indicado y la altura estándar.
    ''' </summary>
    Private Function CrearBotonCRUD(ByVal texto As String, ByVal ancho As Integer) As Button
        ' BTN_HEIGHT for every button; the 8 px left margin spaces them apart in pnlActions.
        Return New Button() With {.Text = texto, .Size = New Size(ancho, BTN_HEIGHT), .Margin = New Padding(BTN_MARGIN, 0, 0, 0)}
    End Function

    ''' <summary>
    ''' Footer: total a la izquierda, botón Cerrar a la derecha.
    ''' Se ubican con anclaje para que no sea necesario sizing manual en evento Resize.
    ''' </summary>
    Private Sub CrearFooter()
        pnlFooter = New Panel()
        pnlFooter.Dock = DockStyle.Fill
        pnlFooter.Margin = New Padding(0)
        pnlFooter.Padding = New Padding(ACTIONS_PAD)

        ' Etiqueta de total
        lblTotal = New Label()
        ' Anchored bottom-left, so it keeps its distance from the footer's lower edge when the
        ' form resizes.
        lblTotal.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        lblTotal.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblTotal.Location = New Point(14, 32)
        lblTotal.MinimumSize = New Size(220, 32)
        lblTotal.AutoSize = True
        lblTotal.Text = "Total: 0"
        lblTotal.TextAlign = ContentAlignment.MiddleLeft

        ' Botón Cerrar — anclado abajo a la derecha del footer
        BtnCerrar = CrearBotonCRUD("Cerrar", BTN_SECONDARY_W)
        BtnCerrar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

        pnlFooter.Controls.Add(lblTotal)
        pnlFooter.Controls.Add(BtnCerrar)
    End Sub

#End Region

#Region "Helpers para construir campos de detalle"

    Protected Function AgregarCampoTexto(ByVal labelText As String) As TextBox
        Dim lbl As New Label()
        lbl.Text = labelText
        lbl.Font = FONT_LABEL
        lbl.Dock = DockStyle.Fill
        lbl.Margin = New Padding(4, 0, 4, 0)
        lbl.Tag = "Titulo Control"
        lbl.TextAlign = ContentAlignment.MiddleLeft

        Dim txt As New TextBox()
        txt.Font = FONT_FIELD
        txt.Dock = DockStyle.Fill
        txt.Margin = New Padding(4, 8, 4, 8)

        tblDetalle.RowCount += 1
        ' Classic rows use the unscaled DETAIL_ROW_H (50 px), unlike the tab helpers, which pass
        ' it through Esc144.
        tblDetalle.RowStyles.Add(New RowStyle(SizeType.Absolute, DETAIL_ROW_H))
        tblDetalle.Controls.Add(lbl, 0, _detalleRowCount)
        tblDetalle.Controls.Add(txt, 1, _detalleRowCount)
        _detalleRowCount += 1

        ActualizarAlturaDetalle()
        Return txt
    End Function

    Protected Function AgregarCampoCombo(ByVal labelText As String) As ComboBox
        Dim lbl As New Label()
        lbl.Text = labelText
        lbl.Font = FONT_LABEL
        lbl.Dock = DockStyle.Fill
        lbl.Margin = New Padding(4, 0, 4, 0)
        lbl.Tag = "Titulo Control"
        lbl.TextAlign = ContentAlignment.MiddleLeft

        Dim cmb As New NxComboBoxLegible()
        cmb.Font = FONT_FIELD
        cmb.Dock = DockStyle.Fill
        ' With 12 px above and below, a 50 px row leaves 26 px for the combo.
        cmb.Margin = New Padding(4, ACTIONS_PAD, 4, ACTIONS_PAD)
        AplicarEstiloComboLegible(cmb)

        tblDetalle.RowCount += 1
        tblDetalle.RowStyles.Add(New RowStyle(SizeType.Absolute, DETAIL_ROW_H))
        tblDetalle.Controls.Add(lbl, 0, _detalleRowCount)
        tblDetalle.Controls.Add(cmb, 1, _detalleRowCount)
        _detalleRowCount += 1

        ActualizarAlturaDetalle()
        Return cmb
    End Function

    Protected Function AgregarCampoNumerico(ByVal labelText As String, ByVal minimo As Decimal, ByVal maximo As Decimal, Optional ByVal valorInicial As Decimal = -1) As NumericUpDown
        Dim lbl As New Label()
        lbl.Text = labelText
        lbl.Font = FONT_LABEL
        lbl.Dock = DockStyle.Fill
        lbl.Margin = New Padding(4, 0, 4, 0)
        lbl.Tag = "Titulo Control"
        lbl.TextAlign = ContentAlignment.MiddleLeft

        Dim num As New NumericUpDown()
        num.Font = FONT_FIELD
        num.Dock = DockStyle.Fill
        num.Margin = New Padding(4, 8, 4, 8)
        num.Minimum = minimo
        num.Maximum = maximo
        ' An out-of-range start falls back to maximo. With the default -1 and minimo ≥ 0, a field
        ' created with (0, 100) starts at 100.
        num.Value = If(valorInicial >= minimo AndAlso valorInicial <= maximo, valorInicial, maximo)
        num.TextAlign = HorizontalAlignment.Center

        tblDetalle.RowCount += 1
        tblDetalle.RowStyles.Add(New RowStyle(SizeType.Absolute, DETAIL_ROW_H))
        tblDetalle.Controls.Add(lbl, 0, _detalleRowCount)
        tblDetalle.Controls.Add(num, 1, _detalleRowCount)
        _detalleRowCount += 1

        ActualizarAlturaDetalle()
        Return num
    End Function

    Protected Function AgregarCampoCheckBox(ByVal labelText As String) As CheckBox
        Dim lbl As New Label()
        lbl.Text = labelText
        lbl.Font = FONT_LABEL
        lbl.Dock = DockStyle.Fill
        lbl.Margin = New Padding(4, 0, 4, 0)
        lbl.Tag = "Titulo Control"
        lbl.TextAlign = ContentAlignment.MiddleLeft

        Dim chk As New CheckBox()
        chk.Font = FONT_FIELD
        chk.Dock = DockStyle.Fill
        chk.Margin = New Padding(4, 8, 4, 8)
        chk.Text = ""

        tblDetalle.RowCount += 1
        tblDetalle.RowStyles.Add(New RowStyle(SizeType.Absolute, DETAIL_ROW_H))
        tblDetalle.Controls.Add(lbl, 0, _detalleRowCount)
        tblDetalle.Controls.Add(chk, 1, _detalleRowCount)
        _detalleRowCount += 1

        ActualizarAlturaDetalle()
        Return chk
    End Function

    ''' <summary>
    ''' Posiciona el PictureBox en la columna derecha (col 2) del tblDetalle,
    ''' ocupando todas las filas. Se usa en formularios con imagen/nomenclatura.
    ''' El PictureBox es cuadrado y su lado depende del alto de las filas.
    ''' </summary>
    Protected Sub AcomodarPictureBoxImagenDetalle(ByVal pb As PictureBox)
        ' El PictureBox se coloca en la columna derecha (col 2), ocupando
        ' todas las filas del tblDetalle.
        ' Se usa Anchor Top|Right para que quede arriba a la derecha.
        pb.Dock = DockStyle.None
        ' Calcular el alto total de las filas actuales para un tamaño cuadrado
        Dim altoTotal As Integer = 0
        ' Hidden rows (height 0) add nothing. Call this after all fields are added, because the
        ' size and row span come from the rows present now.
        For i As Integer = 0 To tblDetalle.RowCount - 1
            If i < tblDetalle.RowStyles.Count Then
                altoTotal += CInt(tblDetalle.RowStyles(i).Height)
            End If
        Next
        ' Clamped to 48..150: three 50 px rows give 150, one row gives 50, and no rows give 48.
        Dim tam As Integer = Math.Min(DETAIL_IMAGE_SIZE_PX, Math.Max(48, altoTotal))
        Dim tamCuadrado As Size = New Size(tam, tam)
        pb.Size = tamCuadrado
        pb.MinimumSize = tamCuadrado
        pb.MaximumSize = tamCuadrado
        pb.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        pb.Margin = New Padding(4, 0, 4, 0)
        tblDetalle.Controls.Add(pb, 2, 0)
        ' Spans every current row; rows added later are not covered.
        tblDetalle.SetRowSpan(pb, Math.Max(1, tblDetalle.RowCount))
    End Sub

    Private Sub ActualizarAlturaDetalle()
        If tblDetalle IsNot Nothing Then
            Dim alturaTotal As Integer = 0
            For i As Integer = 0 To tblDetalle.RowStyles.Count - 1
                ' Four 50 px rows sum to 200, so the table is set to 230 px.
                alturaTotal += CInt(tblDetalle.RowStyles(i).Height)
            Next
            ' Incrementar 30px para evitar superposición con los botones de acción
            tblDetalle.Size = New Size(tblDetalle.Size.Width, alturaTotal + 30)
            pnlActions.Location = New Point(0, tblDetalle.Size.Height)
        End If
    End Sub

    Protected Sub OcultarFilaDetalle(ByVal rowIndex As Integer, ByVal ocultar As Boolean)
        If tblDetalle IsNot Nothing AndAlso rowIndex >= 0 AndAlso rowIndex < tblDetalle.RowStyles.Count Then
            ' Showing a row again restores DETAIL_ROW_H, whatever its earlier height was. The
            ' row's controls also become invisible so they cannot take focus.
            tblDetalle.RowStyles(rowIndex).Height = If(ocultar, 0, DETAIL_ROW_H)
            For Each ctrl As Control In tblDetalle.Controls
                If tblDetalle.GetRow(ctrl) = rowIndex Then
                    ctrl.Visible = Not ocultar
                End If
            Next
            ActualizarAlturaDetalle()
        End If
    End Sub

#End Region

#Region "Helpers para construir campos de detalle en pestañas"

    ''' <summary>
    ''' Crea una TabPage con un TableLayoutPanel interno con padding interior,
    ''' agrega la pestaña al TabControl y devuelve el TLP interno.
    ''' El TLP tiene 2 columnas: Label (col 0) + Control (col 1).
    ''' </summary>
    Protected Function CrearTablaEnPestaña(ByVal nombrePestaña As String) As TableLayoutPanel
        Dim tab As New TabPage(nombrePestaña)
        tab.AutoScroll = True
        tab.BackColor = Color.White
        Dim tlp As New TableLayoutPanel()
        tlp.ColumnCount = 2
        ' The label column is 260 px at 144 DPI and 173 at 96.
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, Esc144(DETAIL_LABEL_W_TABS)))
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tlp.Dock = DockStyle.Top
        tlp.AutoSize = True
        tlp.AutoSizeMode = AutoSizeMode.GrowAndShrink
        ' With FixedSize, Controls.Add throws once no free cell is left, so every helper raises
        ' RowCount before it adds a row's controls.
        tlp.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        tlp.Margin = New Padding(0)
        tlp.Padding = New Padding(30, ACTIONS_PAD, 32, ACTIONS_PAD)
        tlp.BackColor = Color.White
        tlp.RowCount = 0
        tab.Controls.Add(tlp)
        tabDetalle.TabPages.Add(tab)
        Return tlp
    End Function

    ''' <summary>
    ''' Agrega un campo TextBox en un TableLayoutPanel interno de pestaña.
    ''' Label en columna 0 y TextBox en columna 1 (dock Fill).
    ''' </summary>
    Protected Function AgregarCampoTextoEnTabla(ByVal tbl As TableLayoutPanel, ByVal labelText As String) As TextBox
        Dim txt As New TextBox()
        txt.Font = FONT_FIELD
        AgregarFilaControlEnTabla(tbl, labelText, txt)
        Return txt
    End Function

    ''' <summary>
    ''' Agrega un campo NxComboBoxLegible en un TableLayoutPanel interno de pestaña.
    ''' </summary>
    Protected Function AgregarCampoComboEnTabla(ByVal tbl As TableLayoutPanel, ByVal labelText As String) As ComboBox
        Dim cmb As New NxComboBoxLegible()
        cmb.Font = FONT_FIELD
        AgregarFilaControlEnTabla(tbl, labelText, cmb)
        Return cmb
    End Function

    ''' <summary>
    ''' Helper genérico para agregar una fila Label + control en un TableLayoutPanel de pestaña.
    ''' </summary>
    Protected Sub AgregarFilaControlEnTabla(ByVal tbl As TableLayoutPanel, ByVal labelText As String, ByVal ctrl As Control)
        Dim lbl As New Label()
        lbl.Text = labelText
        lbl.Font = FONT_LABEL
        lbl.AutoSize = False
        lbl.AutoEllipsis = True
        lbl.Dock = DockStyle.Fill
        lbl.Margin = New Padding(4, 0, 4, 0)
        lbl.Tag = "Titulo Control"
        lbl.TextAlign = ContentAlignment.MiddleLeft

        ' Forzar Fill en el control pasado
        ctrl.Dock = DockStyle.Fill
        If TypeOf ctrl Is ComboBox Then
            Dim combo As ComboBox = DirectCast(ctrl, ComboBox)
            combo.Font = FONT_FIELD
            ' With IntegralHeight off, the list height is not snapped to whole items.
            combo.IntegralHeight = False
            ' Aumentar el padding vertical para que el combo no quede pegado al borde
            combo.Margin = New Padding(4, Esc144(ACTIONS_PAD), 4, Esc144(ACTIONS_PAD))
            AplicarEstiloComboLegible(combo)
        ElseIf TypeOf ctrl Is DateTimePicker Then
            Dim dts As DateTimePicker = DirectCast(ctrl, DateTimePicker)
            dts.Font = FONT_FIELD
            dts.Margin = New Padding(4, Esc144(10), 4, Esc144(10))
        ElseIf TypeOf ctrl Is TextBox Then
            Dim txtControl As TextBox = DirectCast(ctrl, TextBox)
            ' A TextBox keeps its own font when that font is 11 pt or larger.
            If txtControl.Font Is Nothing OrElse txtControl.Font.Size < 11 Then
                txtControl.Font = FONT_FIELD
            End If
            ctrl.Margin = New Padding(4, Esc144(8), 4, Esc144(8))
        Else
            ctrl.Margin = New Padding(4, Esc144(8), 4, Esc144(8))
        End If

        ' RowCount grows first; a FixedSize table rejects controls placed beyond RowCount.
        tbl.RowCount += 1
        ' 56 px at 144 DPI; at 96 DPI Esc144 gives 37, which is raised to the 38 px floor.
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, Math.Max(38, Esc144(DETAIL_ROW_H_TABS))))
        Dim rIdx As Integer = tbl.RowCount - 1
        tbl.Controls.Add(lbl, 0, rIdx)
        tbl.Controls.Add(ctrl, 1, rIdx)
    End Sub

    ''' <summary>
    ''' Owner-draw para los tabs del TabControl de detalle.
    ''' Fuerza: fondo blanco, barra debajo del tab seleccionado con el color de título del tema.
    ''' </summary>
    Private Sub OnDrawTabDetalleItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        Dim tabs As TabControl = DirectCast(sender, TabControl)
        ' Indexes outside TabPages draw nothing.
        If e.Index < 0 OrElse e.Index >= tabs.TabPages.Count Then Return

        Dim page As TabPage = tabs.TabPages(e.Index)
        Dim isSelected As Boolean = (e.Index = tabs.SelectedIndex)
        Dim bgColor As Color = Color.White
        Dim textColor As Color = If(isSelected,
            Callavia.CallaviaStyleManager.Instance.ObtenerColor(Callavia.CallaviaStyleManager.Instance.ObtenerTemaActual(), TypeDefinitions.CallaviaElementType.Titulo),
            Color.FromArgb(90, 90, 90))

        ' 1. Dibujar fondo del tab
        Using bgBrush As New SolidBrush(bgColor)
            e.Graphics.FillRectangle(bgBrush, e.Bounds)
        End Using

        ' 2. Barra debajo del tab seleccionado
        If isSelected Then
            Using barPen As New Pen(textColor, 2.5F)
                ' A 2.5 px line drawn 2 px above the tab's bottom edge, inset 8 px at each end.
                e.Graphics.DrawLine(barPen,
                                    e.Bounds.Left + 8, e.Bounds.Bottom - 2,
                                    e.Bounds.Right - 8, e.Bounds.Bottom - 2)
            End Using
        End If

        ' 3. Dibujar texto centrado
        Dim sf As New StringFormat() With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
        Using textBrush As New SolidBrush(textColor)
            ' The bold font is created per draw and disposed below. tabs.Font is shared and is not
            ' disposed here.
            Dim tabFont As Font = If(isSelected, New Font(tabs.Font, FontStyle.Bold), tabs.Font)
            e.Graphics.DrawString(page.Text, tabFont, textBrush, e.Bounds, sf)
            If isSelected Then tabFont.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Estiliza un ComboBox con OwnerDraw para texto legible.
    ''' Fondo blanco, texto oscuro, alto de item aumentado para comodidad.
    ''' </summary>
    Protected Sub AplicarEstiloComboLegible(ByVal cmb As ComboBox)
        ' Si ya es un NxComboBoxLegible, el propio control maneja su estilo.
        ' No pisamos nada: evita conflictos con FlatStyle,
        ' altura de item y manejo del handle.
        If TypeOf cmb Is NxComboBoxLegible Then Return

        ' Fallback para ComboBox "planos" creados por código: estilo legado.
        cmb.DropDownStyle = ComboBoxStyle.DropDown
        cmb.FlatStyle = FlatStyle.Flat
        cmb.BackColor = Color.White
        cmb.ForeColor = Color.FromArgb(30, 30, 30)
        cmb.DrawMode = DrawMode.OwnerDrawFixed
        cmb.ItemHeight = 28
        cmb.Tag = "NX_LEGIBLE"
        ' Each call attaches another full set of handlers, so call this once per combo. Tag is
        ' overwritten with "NX_LEGIBLE", replacing any earlier Tag.
        AddHandler cmb.DrawItem, AddressOf OnDrawComboItemReadable
        ' Se bloquea toda escritura: el valor solo se elige de la lista.
        AddHandler cmb.KeyPress, Sub(s, ke)
                                     ' Every KeyPress character, Backspace included, is discarded,
                                     ' so the text changes only through the list.
                                     ke.Handled = True
                                 End Sub

        ' Anula la selección del texto y repinta el ComboBox
        Dim forzarSinSeleccion As Action =
            Sub()
                Try
                    If cmb Is Nothing OrElse cmb.IsDisposed Then Return
                    cmb.Select(0, 0)   ' Deselecciona el texto (evita fondo azul)
                    cmb.Invalidate()   ' Fuerza repintado del ComboBox
                Catch
                End Try
            End Sub

        ' BeginInvoke posts the deselect to run after the combo finishes the current event.
        ' BeginInvoke needs a created handle, so without one the deselect runs at once.
        Dim programarFallback As Action =
            Sub()
                Try
                    If cmb Is Nothing OrElse cmb.IsDisposed Then Return
                    If cmb.IsHandleCreated Then
                        ' BeginInvoke desacopla el procesamiento de mensajes del ComboBox
                        cmb.BeginInvoke(forzarSinSeleccion)
                    Else
                        forzarSinSeleccion.Invoke()
                    End If
                Catch
                End Try
            End Sub

        ' Forzar cuando se crea el handle
        AddHandler cmb.HandleCreated, Sub(s, ea) programarFallback.Invoke()

        ' Forzar cuando el item seleccionado cambia
        AddHandler cmb.SelectedIndexChanged, Sub(s, ea) programarFallback.Invoke()

        ' Forzar cuando el texto cambia
        AddHandler cmb.TextChanged, Sub(s, ea) programarFallback.Invoke()

        ' Quitar selección de azul al recibir/perder foco o cerrar el dropdown
        AddHandler cmb.Enter, Sub(s, ea) forzarSinSeleccion.Invoke()
        AddHandler cmb.LostFocus, Sub(s, ea) forzarSinSeleccion.Invoke()
        AddHandler cmb.DropDownClosed, Sub(s, ea) forzarSinSeleccion.Invoke()
    End Sub

    ''' <summary>
    ''' Owner-draw para leer texto legible dentro de ComboBox y sus items.
    ''' Evita que el fondo del ComboBox (dark theme) interfiera con el texto.
    ''' </summary>
    Private Sub OnDrawComboItemReadable(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        ' Index -1 gets only its background; no text is drawn.
        If e.Index < 0 Then
            ' Area del texto editable (sin selección)
            e.DrawBackground()
            Return
        End If

        ' ComboBoxEdit marks the closed combo's own text area, which stays white even while
        ' selected.
        Dim isEditArea As Boolean = (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit
        Dim isSelected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected

        Dim bgColor As Color
        If isEditArea Then
            bgColor = Color.White
        ElseIf isSelected Then
            bgColor = Color.FromArgb(230, 238, 250)
        Else
            bgColor = Color.White
        End If
        Dim textColor As Color = Color.FromArgb(30, 30, 30)

        ' Fondo
        Using bgBrush As New SolidBrush(bgColor)
            e.Graphics.FillRectangle(bgBrush, e.Bounds)
        End Using

        ' Texto centrado verticalmente con padding izquierdo agradable
        Dim txt As String = If(cmb.GetItemText(cmb.Items(e.Index)), String.Empty)
        Using txtBrush As New SolidBrush(textColor)
            Dim txtRect As New Rectangle(e.Bounds.Left + 6, e.Bounds.Top + 2, e.Bounds.Width - 8, e.Bounds.Height - 2)
            Dim sf As New StringFormat() With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Near}
            e.Graphics.DrawString(txt, cmb.Font, txtBrush, txtRect, sf)
        End Using

        ' Borde de foco solo en los items de la lista
        If isSelected AndAlso Not isEditArea Then
            e.DrawFocusRectangle()
        End If
    End Sub

    ''' <summary>
    ''' Reconoce Labels de campo que deban respetar el color de TITULO del tema:
    ''' tanto el tag estándar "Titulo Control" como el
    ''' "Titulo Campo" que usan los formularios dentro de pestañas.
    ''' </summary>
    Protected Function EsTagTituloParaTema(ByVal tag As Object) As Boolean
        If tag Is Nothing Then Return False
        Dim t As String = tag.ToString()
        ' With Option Compare Text at the top of the file, this = comparison ignores case, so
        ' "titulo control" also counts as a title tag.
        Return t = "Titulo Control" OrElse t = TAG_TITULO_CAMPO_PESTANA
    End Function

    ''' <summary>
    ''' Agrega una fila (control completo) en un TableLayoutPanel de pestaña con RowStyle personalizado.
    ''' El control ocupa las dos columnas (útil para DataGridView, TextBox multilinea, etc.).
    ''' </summary>
    Protected Sub AgregarControlEnPestaña(ByVal tbl As TableLayoutPanel, ByVal ctrl As Control, ByVal rowStyle As RowStyle)
        tbl.RowCount += 1
        tbl.RowStyles.Add(rowStyle)
        Dim rIdx As Integer = tbl.RowCount - 1
        ctrl.Dock = DockStyle.Fill
        ' The control spans both columns, starting at column 0 of the new row.
        tbl.SetColumnSpan(ctrl, 2)
        tbl.Controls.Add(ctrl, 0, rIdx)
    End Sub

    ''' <summary>Aplica titulo de tema a un Label según su tag (Titulo Control / Titulo Campo).</summary>
    Private Sub AplicarTemaLabelSegunTag(ByVal lbl As Label, ByVal applicator As CallaviaFormStyleApplicator, ByVal tema As TypeDefinitions.CallaviaTema)
        If lbl.Tag Is Nothing Then Return
        Dim t As String = lbl.Tag.ToString()
        ' The two tags are themed differently. "Titulo Campo" gets the theme's title colour and
        ' FONT_LABEL directly; "Titulo Control" goes through CallaviaFormStyleApplicator.
        If t = TAG_TITULO_CAMPO_PESTANA Then
            lbl.ForeColor = Callavia.CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Titulo)
            lbl.Font = FONT_LABEL
            lbl.BackColor = Color.Transparent
        ElseIf t = "Titulo Control" Then
            applicator.ApplyTitleTheme(lbl, tema)
            lbl.BackColor = Color.Transparent
        End If
    End Sub

    ''' <summary>
    ''' Recorre recursivamente un contenedor buscando Labels con tag de título
    ''' (Titulo Control / Titulo Campo) y les aplica el color/fuente del tema actual.
    ''' </summary>
    Protected Sub AplicarTitulosTemaEnControl(ByVal root As Control, ByVal applicator As CallaviaFormStyleApplicator, ByVal tema As TypeDefinitions.CallaviaTema)
        For Each c As Control In root.Controls
            If TypeOf c Is Label AndAlso EsTagTituloParaTema(c.Tag) Then
                AplicarTemaLabelSegunTag(CType(c, Label), applicator, tema)
            End If
            ' Recurses into every container, so labels at any depth inside tab pages are reached.
            If c.HasChildren Then
                AplicarTitulosTemaEnControl(c, applicator, tema)
            End If
        Next
    End Sub

#End Region

#Region "Hooks abstracts (implementados por el formulario CRUD concreto)"

    Protected MustOverride Function ObtenerTituloFormulario() As String
    Protected MustOverride Sub ConfigurarCamposDetalle()
    Protected MustOverride Sub ConfigurarColumnasGrid()
    Protected MustOverride Sub CargarDatosDesdeFila(ByVal row As DataGridViewRow)
    Protected MustOverride Function ValidarCamposRequeridos() As String
    Protected MustOverride Function ObtenerNombreItem() As String
    Protected MustOverride Sub LimpiarCamposDetalle()
    Protected MustOverride Sub SetCamposDetalleHabilitados(ByVal habilitado As Boolean)

#End Region

#Region "Helpers adicionales"

    ''' <summary>
    ''' Selecciona en la grilla una fila por valor de columna específica, no por ID.
    ''' </summary>
    Protected Sub RestoreSelectionByColumnValue(ByVal columnName As String, ByVal value As String)
        If ListaItems IsNot Nothing AndAlso Not ListaItems.IsDisposed AndAlso
           Not String.IsNullOrEmpty(value) AndAlso ListaItems.Columns.Contains(columnName) Then
            For Each row As DataGridViewRow In ListaItems.Rows
                If Not row.IsNewRow AndAlso
                   row.Cells(columnName).Value IsNot Nothing AndAlso
                   row.Cells(columnName).Value.ToString() = value Then
                    row.Selected = True
                    Try
                        ' Selecting the row and moving CurrentCell can raise SelectionChanged,
                        ' which in view mode loads the row through OnListaSelectionChanged.
                        If row.Cells.Count > 0 Then ListaItems.CurrentCell = row.Cells(0)
                    Catch
                    End Try
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Refresca la Lista, entra a modo visualización y restaura selección.
    ''' Hook: sobreescribir en formularios que tengan comportamiento post-guardado distinto.
    ''' </summary>
    Protected Overridable Sub DespuesDeGuardarExitoso(ByVal idGuardado As Integer)
        ' The page is reloaded before restoring, and the saved row is searched only among the rows
        ' now in the grid.
        LoadPage(_pageIndex)
        EnterViewMode()
        ' EnterViewMode runs LimpiarCamposDetalle, so the saved item's details must be loaded
        ' after it. Loading them earlier would leave the fields empty.
        If idGuardado > 0 Then
            RestoreSelection(idGuardado, ListaItems, "ID")
            LoadItemDetails(idGuardado)
        End If
    End Sub

    ''' <summary>
    ''' Hook para formularios cuyo ID de fila es la clave primaria de texto (ej. DeviceCode).
    ''' El flujo btnEliminar intenta primero DeleteItem(Integer) y, si la columna "ID"
    ''' no tiene valor numérico, cae a este hook con el valor en crudo de "ID".
    ''' </summary>
    Protected Overridable Sub DeleteItemClaveString(ByVal clave As String)
        ' An override reports failure by throwing. OnEliminarClick treats any normal return,
        ' including this default message, as a successful deletion and reloads page 1.
        MessageBox.Show("Este formulario no admite eliminar por clave de texto.", "Sistema", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "Inicialización del formulario (llamado desde el concreto)"

    Protected Sub InicializarFormularioBase()
        ' Suspender layout mientras se configuran los contenidos
        Me.SuspendLayout()

        ' Icono de la aplicación
        Try
            ' A failure to read the icon is ignored, and the form keeps its default icon.
            Me.Icon = System.Drawing.Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        Catch
        End Try

        Me.Text = ObtenerTituloFormulario()
        Me.LblTitulo.Text = ObtenerTituloFormulario()

        ' Si el formulario está embebido (TopLevel = False), se oculta el botón Cerrar.
        If Not Me.TopLevel Then
            BtnCerrar.Visible = False
        End If

        ' Fields must exist before the image (its row span counts them) and before
        ' AplicarTemaCallaviaUnificado, which themes the labels it finds.
        ConfigurarCamposDetalle()

        ' Si el formulario tiene imagen/nomenclatura en el detalle, configurarla
        ' después de los campos normales (la imagen se ubica en la columna derecha
        ' ocupando todas las filas, independientemente de cuántos campos tenga).
        If Not UsarDetalleConPestanas() AndAlso TieneImagenDetalle() Then
            ConfigurarImagenDetalle()
        End If

        ' Every call adds all handlers again, so running InicializarFormularioBase twice would
        ' fire each handler twice.
        ConectarEventosBase()
        AplicarTemaCallaviaUnificado()

        AjustarProporcionSplit()

        ' Reanudar layout
        Me.ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' Muestra el formulario. Hace visible tblRoot (que Me.New ocultó) y
    ''' ajusta la proporción del SplitContainer. Si el handle ya existe,
    ''' lo hace de forma diferida con BeginInvoke.
    ''' </summary>
    Protected Sub MostrarFormularioBase()
        ' With a handle, the change is posted through BeginInvoke and runs after pending messages.
        ' Without one, tblRoot is shown now, and the split keeps the ratio set in
        ' InicializarFormularioBase until the next resize.
        If Me.IsHandleCreated Then
            Me.BeginInvoke(
                CType(Sub()
                          Me.SuspendLayout()
                          tblRoot.Visible = True
                          AjustarProporcionSplit()
                          Me.ResumeLayout(True)
                      End Sub, MethodInvoker))
        Else
            tblRoot.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Aplica SplitterDistance respetando SplitRatio (0.5 → 50% Lista/50% Detalle).
    ''' </summary>
    Private Sub AjustarProporcionSplit()
        Try
            ' Skipped while the container is 100 px wide or less. Errors from SplitterDistance,
            ' such as a value outside the panels' allowed range, are ignored. For example, 1078 px
            ' × 0.5 gives 539.
            If SplitContainer1 IsNot Nothing AndAlso SplitContainer1.Width > 100 Then
                SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width * SplitRatio)
            End If
        Catch
        End Try
    End Sub

    Private Sub ConectarEventosBase()
        AddHandler BtnBuscar.Click, AddressOf OnBuscarClick
        AddHandler TxtBuscar.KeyDown, AddressOf OnBuscarKeyDown

        ' _pageIndex and _totalPages are read at click time, not when the handler is attached.
        AddHandler btnFirst.Click, Sub(s, e) SafeRun("btnFirst", Sub() LoadPage(1))
        AddHandler btnPrev.Click, Sub(s, e) SafeRun("btnPrev", Sub() LoadPage(_pageIndex - 1))
        AddHandler btnNext.Click, Sub(s, e) SafeRun("btnNext", Sub() LoadPage(_pageIndex + 1))
        AddHandler btnLast.Click, Sub(s, e) SafeRun("btnLast", Sub() LoadPage(_totalPages))

        AddHandler BtnNuevo.Click, AddressOf OnNuevoClick
        AddHandler BtnGuardar.Click, AddressOf OnGuardarClick
        AddHandler BtnCancelar.Click, AddressOf OnCancelarClick
        AddHandler BtnEliminar.Click, AddressOf OnEliminarClick
        AddHandler BtnCerrar.Click, Sub(s, e) Me.Close()

        AddHandler ListaItems.SelectionChanged, AddressOf OnListaSelectionChanged
        ' DataBindingComplete: re-aplica el tema de la grilla cuando el binding termina.
        AddHandler ListaItems.DataBindingComplete, AddressOf OnDataBindingCompleteBase

        ' SplitContainer: ajustar proporción cuando el tamaño del form cambie.
        AddHandler Me.Resize, AddressOf AjustarProporcionSplit
    End Sub

#End Region

#Region "Aplicación de estilo CALLAVIA"

    Protected Sub AplicarTemaCallaviaUnificado()
        ' A failure in any step silently skips all the steps after it.
        Try

            Dim applicator As New CallaviaFormStyleApplicator()
            Dim tema As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()

            ' ── Paleta de color base: fondo blanco ──
            Me.BackColor = Color.White
            If pnlTitleBar IsNot Nothing Then pnlTitleBar.BackColor = Color.White
            If pnlLeftContainer IsNot Nothing Then pnlLeftContainer.BackColor = Color.White
            If PanelFiltros IsNot Nothing Then PanelFiltros.BackColor = Color.White
            If PanelListaItems IsNot Nothing Then PanelListaItems.BackColor = Color.White
            If PanelPaginacion IsNot Nothing Then PanelPaginacion.BackColor = Color.White
            If pnlRightContent IsNot Nothing Then pnlRightContent.BackColor = Color.White
            If pnlTabHost IsNot Nothing Then pnlTabHost.BackColor = Color.White

            ' ── Botones CRUD ──
            applicator.ApplyButtonTheme(BtnNuevo, ButtonThemeType.Primary, tema)
            applicator.ApplyButtonTheme(BtnGuardar, ButtonThemeType.Primary, tema)
            applicator.ApplyButtonTheme(BtnCancelar, ButtonThemeType.Secondary, tema)
            applicator.ApplyButtonTheme(BtnEliminar, ButtonThemeType.Danger, tema)
            applicator.ApplyButtonTheme(BtnCerrar, ButtonThemeType.Secondary, tema)
            ' Set after ApplyButtonTheme: the CRUD buttons' scaled height, centred in the footer.
            BtnCerrar.Height = BtnNuevo.Height
            BtnCerrar.Top = (pnlFooter.Height - BtnCerrar.Height) \ 2
            ' Labels de detalle: color de TITULO del tema.
            If tblDetalle IsNot Nothing Then
                For Each c As Control In tblDetalle.Controls
                    If TypeOf c Is Label AndAlso EsTagTituloParaTema(c.Tag) Then
                        AplicarTemaLabelSegunTag(DirectCast(c, Label), applicator, tema)
                    End If
                Next
            ElseIf tabDetalle IsNot Nothing Then
                ' ── Labels de campo en pestañas (tabDetalle multi-pestaña) ──
                ' Se recolectan recursivamente para manejar cualquier número de pestañas/paneles.
                AplicarTitulosTemaEnControl(tabDetalle, applicator, tema)
            End If

            ' ── Fuentes estándar ──
            applicator.ApplyStandardFonts(Me)

            ' ── Búsqueda, paginación y grilla ──
            AplicarEstiloBusqueda(tema)
            AplicarEstiloPaginacion(tema)
            AplicarTemaDataGridViewCompleto()

            ' ── Footer: color y fuente del total ──
            If lblTotal IsNot Nothing Then
                lblTotal.ForeColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                ' Set after ApplyStandardFonts, so the total keeps this bold 12 pt font.
                lblTotal.Font = New Font("Segoe UI", 12, FontStyle.Bold)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Aplica estilo CALLAVIA a botones de paginación (borde + texto color del tema).</summary>
    Private Sub AplicarEstiloPaginacion(ByVal tema As TypeDefinitions.CallaviaTema)
        Try
            Dim colorPrimario As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            For Each btnPag As Button In {btnFirst, btnPrev, btnNext, btnLast}
                If btnPag IsNot Nothing Then
                    btnPag.FlatStyle = FlatStyle.Flat
                    btnPag.FlatAppearance.BorderSize = 1
                    btnPag.FlatAppearance.BorderColor = colorPrimario
                    ' The pager arrows are painted with ForeColor, so this also sets the arrow
                    ' colour.
                    btnPag.ForeColor = colorPrimario
                    btnPag.BackColor = Color.White
                    ' Alpha 30 of 255 gives a light tint, about 12%, of the theme colour on hover.
                    btnPag.FlatAppearance.MouseOverBackColor = Color.FromArgb(30, colorPrimario.R, colorPrimario.G, colorPrimario.B)
                End If
            Next
            If lblPage IsNot Nothing Then
                lblPage.ForeColor = Color.FromArgb(80, 80, 80)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Estiliza el botón Buscar del panel izquierdo.
    ''' Sin borde (flat limpio), fondo con el color de botón del tema y texto blanco.
    ''' Hover/MouseDown con los colores del tema.
    ''' </summary>
    Private Sub AplicarEstiloBusqueda(ByVal tema As TypeDefinitions.CallaviaTema)
        Try
            Dim colorPrimario As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim colorHover As Color = CallaviaStyleManager.Instance.ObtenerColorHover(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim colorPressed As Color = CallaviaStyleManager.Instance.ObtenerColorPressed(tema, TypeDefinitions.CallaviaElementType.Boton)

            BtnBuscar.FlatStyle = FlatStyle.Flat
            BtnBuscar.FlatAppearance.BorderSize = 0
            BtnBuscar.UseVisualStyleBackColor = False
            BtnBuscar.BackColor = colorPrimario
            BtnBuscar.ForeColor = Color.White
            BtnBuscar.FlatAppearance.MouseOverBackColor = colorHover
            BtnBuscar.FlatAppearance.MouseDownBackColor = colorPressed
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Guard contra reentrada: si el tema de la grilla ya se está aplicando,
    ''' una segunda llamada se sale inmediatamente. El flag vuelve a False en el Finally.
    ''' </summary>
    Private _aplicandoTemaDataGridView As Boolean = False

    ''' <summary>
    ''' Estilo CALLAVIA coherente para el DataGridView: headers Segoe UI 10 negrita en blanco
    ''' sobre el color primario oscurecido, selección con el color primario.
    ''' </summary>
    Protected Sub AplicarTemaDataGridViewCompleto()
        If _aplicandoTemaDataGridView Then Return
        Try
            ' Before columns exist, nothing is styled. OnDataBindingCompleteBase calls this again
            ' once binding has produced columns.
            If ListaItems Is Nothing OrElse ListaItems.IsDisposed OrElse ListaItems.Columns.Count = 0 Then Return
            ' Set only after the early exits. The Finally clears it on every path, including the
            ' Return inside the Try.
            _aplicandoTemaDataGridView = True
            ListaItems.EnableHeadersVisualStyles = False
            Dim tema As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim applicator As New CallaviaFormStyleApplicator()
            applicator.ApplyDataGridViewTheme(ListaItems, tema)

            ' ── Paleta, layout y headers ──
            Dim colorPrimario As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            ListaItems.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            ListaItems.DefaultCellStyle.WrapMode = DataGridViewTriState.False
            ' Row heights are set after ApplyDataGridViewTheme, so these values are the ones that
            ' remain.
            ListaItems.RowTemplate.Height = AlturaFilaGridCanonica()
            ListaItems.RowTemplate.MinimumHeight = AlturaFilaGridCanonica()
            Dim selBg As Color = colorPrimario
            ' Perceived luminance check. (0,120,215) gives (0 + 70.4 + 24.5) / 255 ≈ 0.37, below
            ' 0.7, so selected text is white. A light colour such as (255,235,160) gives ≈ 0.91
            ' and black text.
            Dim selFg As Color = If((0.299 * selBg.R + 0.587 * selBg.G + 0.114 * selBg.B) / 255 > 0.7, Color.Black, Color.White)
            ListaItems.DefaultCellStyle.SelectionBackColor = selBg
            ListaItems.DefaultCellStyle.SelectionForeColor = selFg
            For Each c As DataGridViewColumn In ListaItems.Columns
                If c.DefaultCellStyle IsNot Nothing Then
                    c.DefaultCellStyle.SelectionBackColor = selBg
                    c.DefaultCellStyle.SelectionForeColor = selFg
                End If
            Next
            If ListaItems.AlternatingRowsDefaultCellStyle IsNot Nothing Then
                ListaItems.AlternatingRowsDefaultCellStyle.SelectionBackColor = selBg
                ListaItems.AlternatingRowsDefaultCellStyle.SelectionForeColor = selFg
            End If

            Dim headerBg As Color = colorPrimario
            If USE_DARKER_HEADER Then
                ' Keeps 82% of each channel: (0,120,215) becomes (0,98,176). Alpha is forced to
                ' 255.
                headerBg = Color.FromArgb(255, Math.Max(0, CInt(headerBg.R * (1.0F - DARKER_HEADER_FACTOR))), Math.Max(0, CInt(headerBg.G * (1.0F - DARKER_HEADER_FACTOR))), Math.Max(0, CInt(headerBg.B * (1.0F - DARKER_HEADER_FACTOR))))
            End If
            ListaItems.ColumnHeadersDefaultCellStyle.BackColor = headerBg
            ListaItems.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            ListaItems.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10, FontStyle.Bold)
            ListaItems.ColumnHeadersHeight = 36
            ListaItems.ColumnHeadersDefaultCellStyle.Padding = New Padding(4, 6, 4, 6)
            For Each col As DataGridViewColumn In ListaItems.Columns
                ' Per-column header styles take precedence over ColumnHeadersDefaultCellStyle, so
                ' both are given the same colours.
                If col.HeaderCell.Style Is Nothing Then col.HeaderCell.Style = New DataGridViewCellStyle()
                col.HeaderCell.Style.BackColor = headerBg
                col.HeaderCell.Style.ForeColor = Color.White
            Next

            ListaItems.Invalidate()
        Catch ex As Exception
        Finally
            _aplicandoTemaDataGridView = False
        End Try
    End Sub

    ''' <summary>
    ''' Después que el binding completa, se re-aplica el tema de la grilla.
    ''' </summary>
    Private Sub OnDataBindingCompleteBase(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs)
        ' Skips the call when binding completes while the grid theme is already being applied.
        If ListaItems IsNot Nothing AndAlso ListaItems.Columns.Count > 0 AndAlso Not _aplicandoTemaDataGridView Then
            AplicarTemaDataGridViewCompleto()
        End If
    End Sub

#End Region

#Region "Herramienta: aplicar estilo secundario a botones y DataGridView (NO general)"

    ''' <summary>
    ''' Aplica a un botón el mismo estilo que el botón de búsqueda:
    ''' flat sin borde, fondo con el color de botón del tema y texto blanco.
    ''' </summary>
    Protected Sub AplicarEstiloBotonBusquedaSecundario(ByVal btn As Button)
        If btn Is Nothing OrElse btn.IsDisposed Then Return
        Try
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim colorBase = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim colorHover = CallaviaStyleManager.Instance.ObtenerColorHover(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim colorPressed = CallaviaStyleManager.Instance.ObtenerColorPressed(tema, TypeDefinitions.CallaviaElementType.Boton)
            btn.FlatStyle = FlatStyle.Flat
            btn.FlatAppearance.BorderSize = 0
            btn.UseVisualStyleBackColor = False
            btn.BackColor = colorBase
            btn.ForeColor = Color.White
            btn.FlatAppearance.MouseOverBackColor = colorHover
            btn.FlatAppearance.MouseDownBackColor = colorPressed
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub AplicarEstiloDgvSecundario(ByVal dgv As DataGridView)
        If dgv Is Nothing OrElse dgv.IsDisposed Then Return
        Try
            dgv.EnableHeadersVisualStyles = False
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim applicator As New CallaviaFormStyleApplicator()
            applicator.ApplyDataGridViewTheme(dgv, tema)

            ' ── Selección con el color secundario y headers más oscuros que la grilla principal ──
            Dim colorPrimario As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim selBg As Color = SEL_SECUNDARIA
            ' For SEL_SECUNDARIA, (0,120,215), this gives ≈ 0.37, so selected text is white.
            Dim selFg As Color = If((0.299 * selBg.R + 0.587 * selBg.G + 0.114 * selBg.B) / 255 > 0.7, Color.Black, Color.White)
            dgv.DefaultCellStyle.SelectionBackColor = selBg
            dgv.DefaultCellStyle.SelectionForeColor = selFg
            For Each c As DataGridViewColumn In dgv.Columns
                If c.DefaultCellStyle IsNot Nothing Then
                    c.DefaultCellStyle.SelectionBackColor = selBg
                    c.DefaultCellStyle.SelectionForeColor = selFg
                End If
            Next
            If dgv.AlternatingRowsDefaultCellStyle IsNot Nothing Then
                dgv.AlternatingRowsDefaultCellStyle.SelectionBackColor = selBg
                dgv.AlternatingRowsDefaultCellStyle.SelectionForeColor = selFg
            End If
            Dim headerBg As Color = colorPrimario
            If USE_DARKER_HEADER Then
                ' The same darkening with 0.55: (0,120,215) becomes (0,66,118), darker than the
                ' main grid's header.
                headerBg = Color.FromArgb(255, Math.Max(0, CInt(headerBg.R * (1.0F - SECONDARY_HEADER_DARKER_FACTOR))), Math.Max(0, CInt(headerBg.G * (1.0F - SECONDARY_HEADER_DARKER_FACTOR))), Math.Max(0, CInt(headerBg.B * (1.0F - SECONDARY_HEADER_DARKER_FACTOR))))
            End If
            dgv.ColumnHeadersDefaultCellStyle.BackColor = headerBg
            dgv.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            dgv.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
            dgv.ColumnHeadersHeight = 32
            dgv.ColumnHeadersDefaultCellStyle.Padding = New Padding(4, 6, 4, 6)
            dgv.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            For Each col As DataGridViewColumn In dgv.Columns
                If col.HeaderCell.Style Is Nothing Then col.HeaderCell.Style = New DataGridViewCellStyle()
                col.HeaderCell.Style.BackColor = headerBg
                col.HeaderCell.Style.ForeColor = Color.White
            Next
            dgv.Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Aplica el highlighting del DataGridView hijo con owner-draw completo.
    ''' Evita que el renderer nativo de Windows pinte sobre el color de selección.
    ''' </summary>
    Protected Sub AplicarSeleccionOwnerDrawSecundario(ByVal dgv As DataGridView)
        If dgv Is Nothing OrElse dgv.IsDisposed Then Return
        Try
            ' Estilos de celda y fila
            dgv.DefaultCellStyle.SelectionForeColor = Color.White
            dgv.RowsDefaultCellStyle.SelectionForeColor = Color.White
            If dgv.AlternatingRowsDefaultCellStyle IsNot Nothing Then
                dgv.AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.White
            End If

            ' Activar DoubleBuffered (reduce parpadeo al cambiar selección)
            Try
                Dim pDouble As System.Reflection.PropertyInfo = GetType(DataGridView).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
                If pDouble IsNot Nothing Then pDouble.SetValue(dgv, True, Nothing)
            Catch
            End Try

            ' Desuscribir y volver a suscribir para evitar acumulaciones
            RemoveHandler dgv.RowPrePaint, AddressOf OwnerDrawSeleccionSecundaria
            AddHandler dgv.RowPrePaint, AddressOf OwnerDrawSeleccionSecundaria
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pinta manualmente el fondo completo cuando una fila tiene selección,
    ''' luego pinta el contenido de las celdas encima.
    ''' </summary>
    Private Sub OwnerDrawSeleccionSecundaria(ByVal sender As Object, ByVal e As DataGridViewRowPrePaintEventArgs)
        Try
            ' Unselected rows return here and are painted by the grid as usual.
            If (e.State And DataGridViewElementStates.Selected) = 0 Then Return
            Using brush As New SolidBrush(SEL_SECUNDARIA)
                e.Graphics.FillRectangle(brush, e.RowBounds)
            End Using
            ' Over the filled row only the content foreground is painted, so cell backgrounds,
            ' borders and grid lines of a selected row are not drawn. Handled = True stops the
            ' default row painting.
            e.PaintCells(e.RowBounds, DataGridViewPaintParts.ContentForeground)
            e.Handled = True
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Eventos de búsqueda"

    Private Sub OnBuscarClick(ByVal sender As Object, ByVal e As EventArgs)
        SafeRun("BtnBuscar", Sub()
                                 _searchFilter = TxtBuscar.Text.Trim()
                                 _pageIndex = 1
                                 LoadPage(1)
                             End Sub)
    End Sub

    Private Sub OnBuscarKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps the Enter from reaching the TextBox, so it neither beeps nor
            ' inserts text. The remaining steps match OnBuscarClick.
            e.SuppressKeyPress = True
            _searchFilter = TxtBuscar.Text.Trim()
            _pageIndex = 1
            LoadPage(1)
        End If
    End Sub

#End Region

#Region "Eventos del DataGridView"

    Private Sub OnListaSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Ignored outside view mode, so row changes cannot overwrite fields being created or
            ' edited.
            If _mode <> UiMode.View Then Return
            If ListaItems.CurrentRow Is Nothing Then Return
            If ListaItems.Columns.Contains("ID") AndAlso
           ListaItems.CurrentRow.Cells("ID") IsNot Nothing AndAlso
           ListaItems.CurrentRow.Cells("ID").Value IsNot Nothing Then
                Dim idTexto As String = ListaItems.CurrentRow.Cells("ID").Value.ToString()
                ' The raw text is kept for non-numeric keys, and _lastSelectedItemId becomes -1
                ' for them. OnCancelarClick uses this to choose how to restore the selection.
                _lastSelectedClave = idTexto
                Dim idNum As Integer
                If Integer.TryParse(idTexto, idNum) Then
                    _lastSelectedItemId = idNum
                Else
                    _lastSelectedItemId = -1
                End If
            End If
            ' Runs even without an "ID" column; the remembered keys then keep their previous
            ' values.
            CargarDatosDesdeFila(ListaItems.CurrentRow)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("OnListaSelectionChanged", ex, Nothing)
        End Try
    End Sub

#End Region

#Region "Eventos de botones CRUD"

    Protected Overridable Sub OnNuevoClick(ByVal sender As Object, ByVal e As EventArgs)
        SafeRun("BtnNuevo", Sub()
                                ' Remembers the current row before switching, so Cancelar can
                                ' return to it.
                                If ValidateCurrentRow(ListaItems) AndAlso ListaItems.CurrentRow.Cells("ID") IsNot Nothing AndAlso ListaItems.CurrentRow.Cells("ID").Value IsNot Nothing Then
                                    Dim idValor As Object = ListaItems.CurrentRow.Cells("ID").Value
                                    Dim idNum As Integer
                                    If Integer.TryParse(idValor.ToString(), idNum) Then
                                        _lastSelectedItemId = idNum
                                    Else
                                        _lastSelectedItemId = -1
                                    End If
                                    _lastSelectedClave = idValor.ToString()
                                End If

                                EnterCreateMode()
                            End Sub)
    End Sub

    Protected Overridable Sub OnGuardarClick(ByVal sender As Object, ByVal e As EventArgs)
        SafeRun("BtnGuardar", Sub()
                                  ' In view mode this button means edit: it records the row and
                                  ' switches mode without saving.
                                  If _mode = UiMode.View Then
                                      If ValidateCurrentRow(ListaItems) Then
                                          ' Capture the item ID before changing mode
                                          Dim itemIdValor As Object = ListaItems.CurrentRow.Cells("ID").Value
                                          If itemIdValor IsNot Nothing Then
                                              Dim idNum As Integer
                                              If Integer.TryParse(itemIdValor.ToString(), idNum) Then
                                                  _lastSelectedItemId = idNum
                                              Else
                                                  _lastSelectedItemId = -1
                                              End If
                                              _lastSelectedClave = itemIdValor.ToString()
                                          End If
                                          EnterEditMode()
                                      End If
                                      Return
                                  End If

                                  Dim errorMsg = ValidarCamposRequeridos()
                                  If Not String.IsNullOrEmpty(errorMsg) Then
                                      ' El valor "SKIP" indica que el formulario ya manejó el error: no se muestra nada.
                                      If errorMsg <> "SKIP" Then
                                          ' The title falls back to "Sistema" only when
                                          ' Nombre_Empresa is Nothing; an empty string is used as
                                          ' it is.
                                          MsgBox(errorMsg, MsgBoxStyle.Critical, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                      End If
                                      Return
                                  End If

                                  Dim result As Integer = SaveItem()
                                  ' SaveItem returns the saved ID. Zero or less is a failure: the
                                  ' form stays in its current mode with the fields intact.
                                  If result <= 0 Then
                                      MsgBox(String.Format("Error al guardar el {0}.", ObtenerNombreItem()), MsgBoxStyle.Critical, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                      Return
                                  End If

                                  ' _mode is read here, before DespuesDeGuardarExitoso calls
                                  ' EnterViewMode.
                                  Dim accion As String = If(_mode = UiMode.Create, "agregado", "actualizado")
                                  ' ProperCase capitalises every word, so "tipo de pago" shows as
                                  ' "Tipo De Pago".
                                  MsgBox(String.Format("{0} {1} correctamente", StrConv(ObtenerNombreItem(), VbStrConv.ProperCase), accion), MsgBoxStyle.Information, If(Variables_Generales.Nombre_Empresa, "Sistema"))

                                  DespuesDeGuardarExitoso(result)
                              End Sub)
    End Sub

    Protected Overridable Sub OnCancelarClick(ByVal sender As Object, ByVal e As EventArgs)
        SafeRun("BtnCancelar", Sub()
                                   LoadPage(_pageIndex)
                                   EnterViewMode()

                                   ' A numeric ID is restored first; the text key is tried only
                                   ' when no numeric ID was recorded.
                                   If _lastSelectedItemId > 0 Then
                                       RestoreSelection(_lastSelectedItemId, ListaItems, "ID")
                                       LoadItemDetails(_lastSelectedItemId)
                                   ElseIf Not String.IsNullOrEmpty(_lastSelectedClave) Then
                                       RestoreSelectionByColumnValue("ID", _lastSelectedClave)
                                       ' Details come from the grid row found by the text key.
                                       If ListaItems.CurrentRow IsNot Nothing Then CargarDatosDesdeFila(ListaItems.CurrentRow)
                                   End If
                               End Sub)
    End Sub

    Protected Overridable Sub OnEliminarClick(ByVal sender As Object, ByVal e As EventArgs)
        SafeRun("BtnEliminar", Sub()
                                   If ValidateCurrentRow(ListaItems) Then
                                       Dim idValor As Object = ListaItems.CurrentRow.Cells("ID").Value
                                       If idValor IsNot Nothing Then
                                           Dim idNum As Integer
                                           Dim msgConfirmar As String = $"¿Está seguro que desea eliminar este {ObtenerNombreItem()}?"
                                           ' Numeric IDs go to DeleteItem and anything else to
                                           ' DeleteItemClaveString. Both paths ask the same
                                           ' confirmation first.
                                           If Integer.TryParse(idValor.ToString(), idNum) Then
                                               Dim confirm As MsgBoxResult = MsgBox(msgConfirmar, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                               If confirm = MsgBoxResult.Yes Then
                                                   Try
                                                       DeleteItem(idNum)
                                                       MsgBox(String.Format("{0} eliminado correctamente", StrConv(ObtenerNombreItem(), VbStrConv.ProperCase)), MsgBoxStyle.Information, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                                       ' After a deletion, the list returns to page 1 and
                                                       ' no row is reselected.
                                                       _pageIndex = 1
                                                       LoadPage(1)
                                                   Catch ex As Exception
                                                       MsgBox("Error al eliminar: " & ex.Message, MsgBoxStyle.Critical, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                                   End Try
                                               End If
                                           Else
                                               Dim confirm As MsgBoxResult = MsgBox(msgConfirmar, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                               If confirm = MsgBoxResult.Yes Then
                                                   Try
                                                       DeleteItemClaveString(idValor.ToString())
                                                       MsgBox(String.Format("{0} eliminado correctamente", StrConv(ObtenerNombreItem(), VbStrConv.ProperCase)), MsgBoxStyle.Information, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                                       _pageIndex = 1
                                                       LoadPage(1)
                                                   Catch ex As Exception
                                                       MsgBox("Error al eliminar: " & ex.Message, MsgBoxStyle.Critical, If(Variables_Generales.Nombre_Empresa, "Sistema"))
                                                   End Try
                                               End If
                                           End If
                                       End If
                                   End If
                               End Sub)
    End Sub

#End Region

#Region "Control de modos (View / Create / Edit)"

    Protected Overrides Sub EnterViewMode()
        MyBase.EnterViewMode()
        SetCamposDetalleHabilitados(False)
        ' Fields are cleared on every return to view mode, so callers that want details shown must
        ' load them after this.
        LimpiarCamposDetalle()
        SetDataGridViewEnabled(True, ListaItems)

        BtnNuevo.Enabled = True
        BtnGuardar.Text = "Editar"
        ' Rows.Count covers only the rows loaded in the grid.
        BtnGuardar.Enabled = ListaItems.Rows.Count > 0
        BtnCancelar.Enabled = False
        BtnEliminar.Enabled = ListaItems.Rows.Count > 0
    End Sub

    Protected Overrides Sub EnterCreateMode()
        MyBase.EnterCreateMode()
        LimpiarCamposDetalle()
        SetCamposDetalleHabilitados(True)
        SetDataGridViewEnabled(False, ListaItems)

        BtnNuevo.Enabled = False
        BtnGuardar.Text = "Guardar"
        BtnGuardar.Enabled = True
        BtnCancelar.Enabled = True
        BtnEliminar.Enabled = False
    End Sub

    Protected Overrides Sub EnterEditMode()
        ' Checked before MyBase.EnterEditMode, so with no current row the mode and buttons stay as
        ' they were.
        If Not ValidateCurrentRow(ListaItems) Then
            MsgBox(String.Format("Debe seleccionar un {0} para editar", ObtenerNombreItem()), MsgBoxStyle.Information, If(Variables_Generales.Nombre_Empresa, "Sistema"))
            Return
        End If

        MyBase.EnterEditMode()
        SetCamposDetalleHabilitados(True)
        SetDataGridViewEnabled(False, ListaItems)

        BtnNuevo.Enabled = False
        BtnGuardar.Text = "Guardar"
        BtnGuardar.Enabled = True
        BtnCancelar.Enabled = True
        BtnEliminar.Enabled = False
    End Sub

#End Region

#Region "Helpers de paginación"

    Protected Sub ActualizarPaginacion()
        UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)
    End Sub

    ''' <summary>
    ''' Construye una consulta paginada compatible tanto SQLite como MS Access.
    ''' </summary>
    Protected Function BuildPagedQuery(ByVal columns As String, ByVal tableName As String, ByVal whereClause As String,
                                       ByVal orderColumn As String, ByVal pageIndex As Integer, ByVal pageSize As Integer) As String
        ' For example, pageIndex 3 with pageSize 20 gives offset 40; SQLite then gets LIMIT 20
        ' OFFSET 40.
        Dim offsetCount = (pageIndex - 1) * pageSize

        ' Option Compare Text makes this comparison ignore case. Every other database type takes
        ' the TOP path below.
        If DataService.DatabaseType = "SQLite" Then
            Return $"SELECT {columns} FROM {tableName}{whereClause} ORDER BY {orderColumn} LIMIT {pageSize} OFFSET {offsetCount}"
        End If

        ' The first page skips no rows, so a plain TOP is enough.
        If pageIndex = 1 Then
            Return $"SELECT TOP {pageSize} {columns} FROM {tableName}{whereClause} ORDER BY {orderColumn}"
        End If

        ' whereClause is appended right after the table name, so it must be empty or start with a
        ' space and WHERE. The connector then adds the ID filter as a further condition.
        Dim connector = If(String.IsNullOrWhiteSpace(whereClause), " WHERE ", " AND ")
        ' Skips the rows whose ID is among the first offsetCount in orderColumn order. For page 3
        ' of 20, that is the first 40. The table needs an ID column, and the same whereClause and
        ' orderColumn are used in both queries so the two orderings agree.
        Return $"SELECT TOP {pageSize} {columns} FROM {tableName}{whereClause}{connector}ID NOT IN (SELECT TOP {offsetCount} ID FROM {tableName}{whereClause} ORDER BY {orderColumn}) ORDER BY {orderColumn}"
    End Function

    ''' <summary>
    ''' Carga página suspendiendo redibujo para evitar parpadeo visual durante el relleno de filas.
    ''' </summary>
    Protected Sub CargarPaginaSinParpadeo(ByVal action As Action)
        If ListaItems Is Nothing OrElse ListaItems.IsDisposed Then
            ' Without a live grid, the action still runs, only without redraw suppression.
            action.Invoke()
            Return
        End If

        Try
            ' wParam 0 stops redrawing the grid and its parent while rows are filled. The Finally
            ' turns redraw back on even if the action throws.
            SendMessage(ListaItems.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
            If ListaItems.Parent IsNot Nothing Then
                SendMessage(ListaItems.Parent.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
            End If
            ListaItems.SuspendLayout()
            action.Invoke()
        Finally
            ListaItems.ResumeLayout(False)
            SendMessage(ListaItems.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
            If ListaItems.Parent IsNot Nothing Then
                SendMessage(ListaItems.Parent.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
                ' Turning WM_SETREDRAW back on does not repaint by itself, so both controls are
                ' refreshed explicitly.
                ListaItems.Parent.Refresh()
            End If
            ListaItems.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Limita la entrada de texto SOLO a dígitos (0-9) y teclas de control.
    ''' Aplica a todos los TextBox pasados como parametros.
    ''' </summary>
    Protected Sub AgregarValidacionNumerica(ByVal ParamArray controles() As TextBox)
        For Each ctrl As TextBox In controles
            AddHandler ctrl.KeyPress,
                Sub(s As Object, e As KeyPressEventArgs)
                    ' Only typed characters are filtered. Control characters such as Backspace and
                    ' Ctrl+V pass, and text that arrives by paste or from code is not checked.
                    ' Minus signs and separators are rejected.
                    If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                        e.Handled = True
                    End If
                End Sub
        Next
    End Sub

#End Region

#Region "Helpers de formateo de pesos (punto como separador de miles)"

    ''' <summary>
    ''' Formatea un string a formato pesos chilenos: $1.500.000
    ''' Separador de MILES = punto (.). SIN decimales.
    ''' </summary>
    Protected Shared Function FormatearPesos(ByVal valor As String) As String
        Try
            Dim limpio As String = LimpiarFormatoPesos(valor)
            ' Reached when the text held only symbols, for example "$ ." cleans to an empty
            ' string.
            If String.IsNullOrWhiteSpace(limpio) Then Return "$0"

            Dim numero As Long
            If Long.TryParse(limpio, numero) Then
                ' "N0" uses the current culture's group separator, so the dot appears only under a
                ' culture that groups with dots. es-CL gives $1.500.000, en-US gives $1,500,000,
                ' and -5000 under es-CL gives $-5.000.
                Return "$" & numero.ToString("N0")
            End If
        Catch
        End Try
        ' Text that is not a whole number within Long range, such as letters or more than 19
        ' digits, comes back unchanged.
        Return valor
    End Function

    ''' <summary>
    ''' Quita formato de pesos: elimina $ y punto de miles, retorna numero puro (ej: "1500000")
    ''' </summary>
    Protected Shared Function LimpiarFormatoPesos(ByVal texto As String) As String
        If String.IsNullOrWhiteSpace(texto) Then Return "0"
        ' Dots and commas are both dropped as separators, so any decimal part joins the integer:
        ' "1500,50" becomes "150050". Blank input becomes "0".
        Return texto.Replace("$", "").Replace(".", "").Replace(",", "").Replace(" ", "").Trim()
    End Function

    ''' <summary>
    ''' Agrega formato visual pesos a TextBoxes cuando pierden foco.
    ''' </summary>
    Protected Sub AplicarFormatoPesos(ByVal ParamArray controles() As TextBox)
        For Each ctrl As TextBox In controles
            If ctrl IsNot Nothing Then ctrl.Text = FormatearPesos(ctrl.Text)
        Next
    End Sub

    ''' <summary>
    ''' Quita formato visual pesos de TextBoxes para editar cuando obtienen foco.
    ''' </summary>
    Protected Sub QuitarFormatoPesos(ByVal ParamArray controles() As TextBox)
        For Each ctrl As TextBox In controles
            If ctrl IsNot Nothing Then ctrl.Text = LimpiarFormatoPesos(ctrl.Text)
        Next
    End Sub

#End Region

#Region "Helpers de filtros horizontales (ComboBoxes encima/debajo de grilla)"
    ''' <summary>
    ''' Crea un ComboBox para ser ubicado en la zona de filtros horizontales
    ''' (arriba o abajo del DataGridView). El dev puede cambiar ItemHeight,
    ''' alineación u otro comportamiento antes de insertarlo.
    ''' </summary>
    Protected Friend Function MakeFiltroCombo(ByVal items As String(), Optional ByVal defaultIndex As Integer = 0) As ComboBox
        Dim cmb As New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Font = New Font("Segoe UI", 9.5F)
        }
        If items IsNot Nothing AndAlso items.Length > 0 Then
            cmb.Items.AddRange(items)
            If defaultIndex >= 0 AndAlso defaultIndex < items.Length Then
                ' An out-of-range defaultIndex leaves nothing selected (SelectedIndex -1).
                cmb.SelectedIndex = defaultIndex
            End If
        End If
        Return cmb
    End Function

    ''' <summary>
    ''' Wrapper para inyectar un filtro (label + control) en una columna de un TableLayoutPanel.
    ''' Estilo consistente de todos los filtros de la app: label arriba (bold gris),
    ''' control debajo. No asume alineación: respeta lo que ponga el dev.
    ''' </summary>
    Protected Friend Sub AgregarFiltroEnTabla(ByVal tbl As TableLayoutPanel, ByVal col As Integer, ByVal lblText As String, ByVal ctrl As Control)
        Dim pnl As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2,
            .Margin = New Padding(0), .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }
        ' The label row is 24 px at 144 DPI; at 96 DPI that is 16, raised to 18.
        pnl.RowStyles.Add(New RowStyle(SizeType.Absolute, Math.Max(18, Esc144(24))))
        pnl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        pnl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))

        Dim lbl As New Label() With {
            .Text = lblText, .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .TextAlign = ContentAlignment.BottomLeft,
            .Margin = New Padding(2, 0, 2, 4)
        }

        pnl.Controls.Add(lbl, 0, 0)
        pnl.Controls.Add(ctrl, 0, 1)
        ' Always placed in row 0 of tbl; col picks the column.
        tbl.Controls.Add(pnl, col, 0)
    End Sub

#End Region
End Class
