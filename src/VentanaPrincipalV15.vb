Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports System.Text.Json
Imports System.Security.Cryptography
Imports System.Text
Imports System.Deployment.Application
Imports System.Windows.Forms.Application

Partial Public Class VentanaPrincipalV15
    Inherits DpiFormBaseOptimized

    ' Pausa el repintado de PanelContent mientras se embebe un formulario
    ' para evitar parpadeos visibles cuando el operador navega entre formularios.
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function
    Private Const WM_SETREDRAW As Integer = &HB

    ' --- Controles del Shell ---
    Private PanelNav As Panel
    Private PanelContent As Panel
    Private PanelHeader As Panel

    ' Overlay de inicializacion (mientras InicializarBaseDatos corre en el primer arranque)
    Private _bdInicializada As Boolean = False
    Private _overlayInit As Panel = Nothing
    Private _overlayLabelEstado As Label = Nothing
    Private _overlayMarquee As ProgressBar = Nothing

    ' Resumen de la migracion legacy (Access -> v1.5). Lo llenan los handlers del
    ' servicio de migracion y se escribe al log por-tabla via LogMigDetalle.
    Private _migResumen As System.Text.StringBuilder = Nothing
    Private LblTitulo As Label
    Private LblEntorno As Label
    Private LblVersion As Label
    Private LblUsuarioHeader As Label
    Private PanelHeaderDerecha As FlowLayoutPanel
    Private WithEvents BtnCambiarUsuario As Button
    Private PanelBienvenida As Panel

    ' Formulario embebido actualmente visible en PanelContent (Nothing si ninguno)
    Private _currentEmbeddedForm As Form = Nothing

    ' --- Botones del nav lateral ---
    Private WithEvents BtnHome As Button
    Private WithEvents BtnReferencias As Button
    Private PanelSubReferencias As Panel
    Private WithEvents BtnRefProductos As Button
    Private WithEvents BtnRefAlquiler As Button
    Private WithEvents BtnRefInsumos As Button
    Private BtnRefServicios As Button
    Private SepNavInferior As Panel
    Private _referenciasExpandido As Boolean = False
    ' Estado de los modulos AM activables (leidos de configuracion en runtime)
    Private _modAlquilerOn As Boolean = False
    Private _modServiciosOn As Boolean = False
    Private WithEvents BtnGestion As Button
    Private PanelSubGestion As Panel
    Private WithEvents BtnGesUsuarios As Button
    Private WithEvents BtnGesClientes As Button
    Private WithEvents BtnGesCategorias As Button
    Private WithEvents BtnGesCapacitacion As Button
    Private WithEvents BtnGesNotificaciones As Button
    Private _notificacionesVisible As Boolean = True
    Private _gestionExpandido As Boolean = False
    Private WithEvents BtnInventario As Button
    Private PanelSubInventario As Panel
    Private WithEvents BtnInvInventario As Button
    Private WithEvents BtnInvMovimientos As Button
    Private WithEvents BtnInvVerificacion As Button
    Private WithEvents BtnInvAsignador As Button
    Private _inventarioExpandido As Boolean = False
    Private WithEvents BtnFinanciero As Button
    Private PanelSubFinanciero As Panel
    Private WithEvents BtnFinEgresos As Button
    Private WithEvents BtnFinIngresos As Button
    Private WithEvents BtnFinCreditos As Button
    Private WithEvents BtnFinArqueo As Button
    Private _financieroExpandido As Boolean = False
    Private WithEvents BtnPedidosPanel As Button
    Private PanelSubPedidos As Panel
    Private WithEvents BtnPedPlanoSalon As Button
    Private WithEvents BtnPedRemotos As Button
    Private _pedidosExpandido As Boolean = False
    Private _lblGrupoPedidos As String = "Pedidos"
    Private WithEvents BtnRubros As Button
    Private WithEvents BtnAyuda As Button
    Private PanelSubAyuda As Panel
    Private WithEvents BtnAyudaRemota As Button
    Private WithEvents BtnAyudaActualizar As Button
    Private _ayudaExpandido As Boolean = False
    Private WithEvents BtnConfigGeneral As Button
    Private WithEvents BtnConfigDesarrollo As Button
    Private WithEvents BtnVolverV1 As Button

    ' Boton del modulo de campo activo (para resaltarlo sin que quede marcado "Inicio")
    Private _activeNavButton As Button = Nothing

    ' --- Constantes de medidas del panel lateral (alineadas con el rediseno A de la v1.0) ---
    Private Const NAV_WIDTH As Integer = 230
    Private Const HEADER_HEIGHT As Integer = 56
    Private Const BTN_HEIGHT As Integer = 44
    Private Const BTN_MARGIN As Integer = 6
    Private Const ALTURA_FILA_SUB_REF As Integer = 42        ' altura de cada sub-item de Referencias / Inventario / alquiler / servicios
    Private Const ALTURA_PANEL_SUB_GEST As Integer = 178     ' 4 sub-items (Usuarios, Clientes, Categorias, Capacitación) × 42 + 10 padding (variante sin Notificaciones)
    Private Const ALTURA_PANEL_SUB_GEST_CON_NOTIF As Integer = 220 ' 5 sub-items (incluye Notificaciones para propietario/gerente global)
    Private Const ALTURA_PANEL_SUB_FIN As Integer = 220      ' 5 sub-items (Egresos, Ingresos, Créditos, Rubros, Arqueo) × 42 + 10
    Private Const ALTURA_PANEL_SUB_INV As Integer = 168      ' 4 sub-items × 42
    Private Const ALTURA_PANEL_SUB_PED As Integer = 94       ' 2 sub-items (Plano de Salón, Pedidos desde Panel) × 42 + 10 padding
    Private Const ALTURA_PANEL_SUB_AYUDA As Integer = 94     ' 2 sub-items (Ayuda remota, Actualizar sistema) × 42 + 10 padding
    Private Const EXTRA_GAP_ANTES_SEP As Integer = 16

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        BuildUI()
    End Sub

    Private Sub BuildUI()
        ' --- Form properties ---
        Me.Text = "Callavia Desktop V1.5"
        Me.MinimumSize = New Size(800, 550)
        Me.WindowState = FormWindowState.Maximized
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.FromArgb(245, 245, 248)
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.MaximizeBox = True

        ' === HEADER ===
        PanelHeader = New Panel() With {
            .Dock = DockStyle.Top,
            .Height = HEADER_HEIGHT,
            .BackColor = Color.FromArgb(30, 39, 46)
        }

        LblTitulo = New Label() With {
            .Text = "Callavia Desktop V1.5",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = Color.White,
            .AutoSize = True,
            .Location = New Point(250, 14)
        }
        PanelHeader.Controls.Add(LblTitulo)

        ' Header derecho en un FlowLayoutPanel con RightToLeft: garantiza el orden
        ' boton -> entorno -> usuario de izquierda a derecha sin pisarse (vs. setear
        ' Location absoluta que se acumulaba mal cuando el label de usuario era largo
        ' y terminaba tapando el boton Cambiar). Al ser Dock=Right dentro del header
        ' y AutoSize centrado verticalmente, queda alineado con el titulo aunque el
        ' label de usuario cambie de ancho al alternar entre usuarios.
        PanelHeaderDerecha = New FlowLayoutPanel() With {
            .Dock = DockStyle.Right,
            .FlowDirection = FlowDirection.RightToLeft,
            .WrapContents = False,
            .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .BackColor = Color.Transparent,
            .Padding = New Padding(0, 0, 16, 0)
        }
        PanelHeader.Controls.Add(PanelHeaderDerecha)

        LblEntorno = New Label() With {
            .Font = New Font("Segoe UI", 9.5, FontStyle.Bold),
            .AutoSize = True,
            .Margin = New Padding(18, 0, 18, 0),
            .Anchor = AnchorStyles.None
        }

        LblUsuarioHeader = New Label() With {
            .Font = New Font("Segoe UI", 9.5, FontStyle.Regular),
            .ForeColor = Color.FromArgb(236, 240, 241),
            .AutoSize = True,
            .Margin = New Padding(18, 0, 0, 0),
            .Anchor = AnchorStyles.None
        }

        BtnCambiarUsuario = New Button()
        ' ConvertFromUtf32 is needed because the code point lies outside the Basic Multilingual
        ' Plane and becomes a two-character surrogate pair.
        BtnCambiarUsuario.Text = Char.ConvertFromUtf32(&H1F512)
        BtnCambiarUsuario.Font = New Font("Segoe UI Symbol", 14, FontStyle.Regular)
        BtnCambiarUsuario.ForeColor = Color.White
        BtnCambiarUsuario.BackColor = Color.FromArgb(41, 128, 185)
        BtnCambiarUsuario.FlatStyle = FlatStyle.Flat
        BtnCambiarUsuario.FlatAppearance.BorderSize = 0
        BtnCambiarUsuario.FlatAppearance.MouseOverBackColor = Color.FromArgb(52, 152, 219)
        BtnCambiarUsuario.Cursor = Cursors.Hand
        BtnCambiarUsuario.Size = New Size(BTN_HEIGHT, 34)
        BtnCambiarUsuario.TextAlign = ContentAlignment.MiddleCenter
        BtnCambiarUsuario.Margin = New Padding(0, 0, 0, 0)
        BtnCambiarUsuario.Anchor = AnchorStyles.None
        Dim ttCambiarUsuario As New ToolTip()
        ttCambiarUsuario.SetToolTip(BtnCambiarUsuario, "Cambiar usuario")

        ' Orden de adicion: cada nuevo control se pone A LA IZQUIERDA (porque RTL).
        PanelHeaderDerecha.Controls.Add(BtnCambiarUsuario)
        PanelHeaderDerecha.Controls.Add(LblEntorno)
        PanelHeaderDerecha.Controls.Add(LblUsuarioHeader)

        ' Cuando cambia el ancho del header (fullscreen / restaurar / mandar a pantalla
        ' extra / cambiar resolucion) hay que recalcular el padding top para mantener
        ' el bloque bien centrado verticalmente.
        AddHandler PanelHeader.Resize, Sub(s, ev) PosicionarHeaderDerecha()

        ' === NAV LATERAL (rediseno A con dock = Left, padding y accent, alineado con la v1.0) ===
        PanelNav = New Panel() With {
            .Dock = DockStyle.Left,
            .Width = NAV_WIDTH,
            .BackColor = Color.FromArgb(44, 62, 80),
            .Padding = New Padding(12, 12, 12, 12)
        }
        ' Habilita buffer doble para evitar tirones al expandir sub-menus
        SetDoubleBuffered(PanelNav)

        Dim lblAppName As New Label() With {
            .Text = "CALLAVIA V1.5",
            .Font = New Font("Segoe UI", 12, FontStyle.Bold),
            .ForeColor = Color.FromArgb(236, 240, 241),
            .Location = New Point(12, 16),
            .AutoSize = True
        }
        PanelNav.Controls.Add(lblAppName)

        Dim lblSubtitle As New Label() With {
            .Text = "Entorno de desarrollo",
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Regular),
            .ForeColor = Color.FromArgb(189, 195, 199),
            .Location = New Point(12, 42),
            .AutoSize = True
        }
        PanelNav.Controls.Add(lblSubtitle)

        ' Separador debajo del titulo
        Dim sepTop As New Panel() With {
            .Location = New Point(12, 64),
            .Size = New Size(NAV_WIDTH - 24, 1),
            .BackColor = Color.FromArgb(52, 73, 94)
        }
        PanelNav.Controls.Add(sepTop)

        ' Acceso rapido a Home (funciona desde cualquier modulo)
        BtnHome = CrearBotonNav("  🏠", 78)
        Dim ttHome As New ToolTip()
        ttHome.SetToolTip(BtnHome, "Inicio")

        ' Botones de modulo con submenu (patron copiado de la v1.0: toggle de visibilidad en el padre)
        BtnReferencias = CrearBotonNav("  Referencias  ▾", 78)
        PanelSubReferencias = New Panel() With {
            .BackColor = Color.FromArgb(44, 62, 80),
            .Visible = False,
            .Height = 0
        }
        SetDoubleBuffered(PanelSubReferencias)
        PanelNav.Controls.Add(PanelSubReferencias)

        ' 214 equals NAV_WIDTH − 16, the width of the main nav buttons. Buttons that are 40 px
        ' tall on 42 px rows leave a 2 px gap between items.
        Dim subRefWidth As Integer = 214
        Dim subRefHeight As Integer = 40
        BtnRefProductos = CrearBotonSubNav("     Productos", 0, subRefWidth, subRefHeight)
        BtnRefAlquiler = CrearBotonSubNav("     Productos alquiler", ALTURA_FILA_SUB_REF, subRefWidth, subRefHeight)
        BtnRefInsumos = CrearBotonSubNav("     Insumos (MP)", ALTURA_FILA_SUB_REF * 2, subRefWidth, subRefHeight)
        BtnRefServicios = CrearBotonSubNav("     Servicios (próximamente)", ALTURA_FILA_SUB_REF * 3, subRefWidth, subRefHeight)
        BtnRefServicios.Enabled = False
        BtnRefServicios.ForeColor = Color.FromArgb(149, 165, 166)
        BtnRefServicios.Cursor = Cursors.Default
        ' Visibilidad de modulos activables: Alquiler y Servicios arrancan ocultos
        ' hasta que la config de Desarrollo los encienda (patron consistente con V1.0).
        ' Visibilidad y posiciones de los 4 sub-items de Referencias se aplican luego via
        ' AplicarModulosActivables + CompactarSubRef.
        BtnRefAlquiler.Visible = False
        BtnRefServicios.Visible = False
        PanelSubReferencias.Controls.AddRange(New Control() {BtnRefProductos, BtnRefAlquiler, BtnRefInsumos, BtnRefServicios})
        ' Places the sub-items at unscaled design offsets. At this point only Productos and
        ' Insumos count as visible.
        CompactarSubRef(False)

        BtnGestion = CrearBotonNav("  Gestión  ▾", 0)
        PanelSubGestion = New Panel() With {
            .BackColor = Color.FromArgb(44, 62, 80),
            .Visible = False,
            .Height = 0
        }
        SetDoubleBuffered(PanelSubGestion)
        PanelNav.Controls.Add(PanelSubGestion)

        BtnGesUsuarios = CrearBotonSubNav("     Usuarios", 0, subRefWidth, subRefHeight)
        BtnGesClientes = CrearBotonSubNav("     Clientes", ALTURA_FILA_SUB_REF, subRefWidth, subRefHeight)
        BtnGesCategorias = CrearBotonSubNav("     Categorias", ALTURA_FILA_SUB_REF * 2, subRefWidth, subRefHeight)
        BtnGesCapacitacion = CrearBotonSubNav("     Capacitación", ALTURA_FILA_SUB_REF * 3, subRefWidth, subRefHeight)
        BtnGesNotificaciones = CrearBotonSubNav("     Notificaciones", ALTURA_FILA_SUB_REF * 4, subRefWidth, subRefHeight)
        PanelSubGestion.Controls.AddRange(New Control() {BtnGesUsuarios, BtnGesClientes, BtnGesCategorias, BtnGesCapacitacion, BtnGesNotificaciones})

        BtnInventario = CrearBotonNav("  Inventario  ▾", 0)
        PanelSubInventario = New Panel() With {
            .BackColor = Color.FromArgb(44, 62, 80),
            .Visible = False,
            .Height = 0
        }
        SetDoubleBuffered(PanelSubInventario)
        PanelNav.Controls.Add(PanelSubInventario)

        BtnInvInventario = CrearBotonSubNav("     Inventario", 0, subRefWidth, subRefHeight)
        BtnInvMovimientos = CrearBotonSubNav("     Movimientos", ALTURA_FILA_SUB_REF, subRefWidth, subRefHeight)
        BtnInvVerificacion = CrearBotonSubNav("     Verificacion", ALTURA_FILA_SUB_REF * 2, subRefWidth, subRefHeight)
        BtnInvAsignador = CrearBotonSubNav("     Asignacion", ALTURA_FILA_SUB_REF * 3, subRefWidth, subRefHeight)
        PanelSubInventario.Controls.AddRange(New Control() {BtnInvInventario, BtnInvMovimientos, BtnInvVerificacion, BtnInvAsignador})

        BtnFinanciero = CrearBotonNav("  Financiero  ▾", 0)
        PanelSubFinanciero = New Panel() With {
            .BackColor = Color.FromArgb(44, 62, 80),
            .Visible = False,
            .Height = 0
        }
        SetDoubleBuffered(PanelSubFinanciero)
        PanelNav.Controls.Add(PanelSubFinanciero)

        BtnFinEgresos = CrearBotonSubNav("     Egresos", 0, subRefWidth, subRefHeight)
        BtnFinIngresos = CrearBotonSubNav("     Ingresos", ALTURA_FILA_SUB_REF, subRefWidth, subRefHeight)
        BtnFinCreditos = CrearBotonSubNav("     Créditos", ALTURA_FILA_SUB_REF * 2, subRefWidth, subRefHeight)
        BtnRubros = CrearBotonSubNav("     Rubros", ALTURA_FILA_SUB_REF * 3, subRefWidth, subRefHeight)
        BtnFinArqueo = CrearBotonSubNav("     Arqueo", ALTURA_FILA_SUB_REF * 4, subRefWidth, subRefHeight)
        PanelSubFinanciero.Controls.AddRange(New Control() {BtnFinEgresos, BtnFinIngresos, BtnFinCreditos, BtnRubros, BtnFinArqueo})

        ' Boton Pedidos/Ventas (variable segun modo) — agrupa herramientas operativas de venta.
        ' Su sub-menu muestra 2 opciones (Plano de Salón y Pedidos desde Panel).
        BtnPedidosPanel = CrearBotonNav("  Pedidos  ▾", 0)
        BtnPedidosPanel.BackColor = Color.FromArgb(41, 128, 185)
        BtnPedidosPanel.FlatAppearance.MouseOverBackColor = Color.FromArgb(52, 152, 219)
        PanelSubPedidos = New Panel() With {
            .BackColor = Color.FromArgb(44, 62, 80),
            .Visible = False,
            .Height = 0
        }
        SetDoubleBuffered(PanelSubPedidos)
        PanelNav.Controls.Add(PanelSubPedidos)

        BtnPedPlanoSalon = CrearBotonSubNav("     Plano de Salón", 0, subRefWidth, subRefHeight)
        BtnPedRemotos = CrearBotonSubNav("     Pedidos desde Panel", ALTURA_FILA_SUB_REF, subRefWidth, subRefHeight)

        PanelSubPedidos.Controls.AddRange(New Control() {BtnPedPlanoSalon, BtnPedRemotos})

        ' Boton Ayuda (al lado de Pedidos en el orden visual de navegacion)
        BtnAyuda = CrearBotonNav("  Ayuda  ▾", 0)
        PanelSubAyuda = New Panel() With {
            .BackColor = Color.FromArgb(44, 62, 80),
            .Visible = False,
            .Height = 0
        }
        SetDoubleBuffered(PanelSubAyuda)
        PanelNav.Controls.Add(PanelSubAyuda)

        BtnAyudaRemota = CrearBotonSubNav("     Ayuda remota", 0, subRefWidth, subRefHeight)
        BtnAyudaActualizar = CrearBotonSubNav("     Actualizar sistema", ALTURA_FILA_SUB_REF, subRefWidth, subRefHeight)

        PanelSubAyuda.Controls.AddRange(New Control() {BtnAyudaRemota, BtnAyudaActualizar})

        BtnConfigGeneral = CrearBotonNav("  Config General", 0)
        BtnConfigGeneral.Visible = False
        BtnConfigDesarrollo = CrearBotonNav("  Configuracion", 0)

        SepNavInferior = New Panel() With {
            .Size = New Size(NAV_WIDTH - 24, 1),
            .BackColor = Color.FromArgb(52, 73, 94)
        }
        PanelNav.Controls.Add(SepNavInferior)

        BtnVolverV1 = CrearBotonNav("  Volver a V1", 0)
        BtnVolverV1.BackColor = Color.FromArgb(192, 57, 43)
        BtnVolverV1.FlatAppearance.MouseOverBackColor = Color.FromArgb(231, 76, 60)
        ' En modo direct-boot V1.5 no se permite volver al shell de favoritos
        BtnVolverV1.Visible = Not Variables_Generales.DirectBootV15

        ' Posicionamiento inicial que respeta la visibilidad condicional
        LayoutNavLateral(escalarDpi:=False)

        ' === CONTENIDO ===
        PanelContent = New Panel() With {
            .Dock = DockStyle.Fill,
            .BackColor = Color.FromArgb(245, 245, 248)
        }

        BuildPanelBienvenida()

        ' === VERSION ===
        LblVersion = New Label() With {
            .Font = New Font("Segoe UI", 9, FontStyle.Regular),
            .ForeColor = Color.FromArgb(149, 165, 166),
            .Dock = DockStyle.Bottom,
            .TextAlign = ContentAlignment.MiddleRight,
            .Height = 28,
            .Padding = New Padding(0, 0, 12, 0),
            .BackColor = Color.FromArgb(236, 240, 241)
        }
        ' LblVersion is added after PanelBienvenida, so it docks first and the welcome panel fills
        ' only the space above the version bar.
        PanelContent.Controls.Add(LblVersion)

        ' Orden: Header -> Nav -> Content (fill al final)
        Me.Controls.Add(PanelContent)
        Me.Controls.Add(PanelNav)
        Me.Controls.Add(PanelHeader)
    End Sub

    Private Sub BuildPanelBienvenida()
        PanelBienvenida = New Panel() With {
            .Dock = DockStyle.Fill,
            .BackColor = Color.FromArgb(245, 245, 248),
            .Padding = New Padding(40, 30, 40, 30)
        }

        Dim lblBienvenidaTitulo As New Label() With {
            .Text = "Bienvenido a Callavia Desktop V1.5",
            .Font = New Font("Segoe UI", 20, FontStyle.Bold),
            .ForeColor = Color.FromArgb(44, 62, 80),
            .Dock = DockStyle.Top,
            .Height = 60,
            .Padding = New Padding(0, 0, 0, 10)
        }

        Dim lblBienvenidaTexto As New Label() With {
            .Text = "Este es el entorno experimental para probar los formularios nuevos." & vbCrLf &
                    "Los cambios que hagas aqui afectan la misma base de datos que la V1." & vbCrLf & vbCrLf &
                    "Selecciona un formulario en el panel lateral izquierdo para comenzar." & vbCrLf & vbCrLf &
                    "Formularios disponibles:" & vbCrLf &
                    "  - Referencias: Productos, Alquiler, Insumos" & vbCrLf &
                    "  - Gestión: Usuarios V1.5 y Clientes V1.5 (pestañas)" & vbCrLf &
                    "  - Rubros V1.5 (FrmRubrosV15, tabla en Registros.accdb)" & vbCrLf &
                    "  - Config General (formulario actual con tab Modulo)" & vbCrLf &
                    "  - Config Desarrollo V1.5 (version simplificada)",
            .Font = New Font("Segoe UI", 10.5, FontStyle.Regular),
            .ForeColor = Color.FromArgb(100, 100, 100),
            .Dock = DockStyle.Fill,
            .Padding = New Padding(0, 10, 0, 0)
        }
        ' The Fill text label is added before the Top title, so the title docks first and the text
        ' takes the rest.
        PanelBienvenida.Controls.Add(lblBienvenidaTexto)
        PanelBienvenida.Controls.Add(lblBienvenidaTitulo)
        PanelContent.Controls.Add(PanelBienvenida)
    End Sub

    Private Function CrearBotonNav(texto As String, y As Integer) As Button
        Dim btn As New Button() With {
            .Text = texto,
            .Location = New Point(8, y),
            .Size = New Size(NAV_WIDTH - 16, BTN_HEIGHT)
        }
        AplicarEstiloBotonNav(btn)
        PanelNav.Controls.Add(btn)
        Return btn
    End Function

    Private Sub AplicarEstiloBotonNav(btn As Button)
        btn.Font = New Font("Segoe UI", 10.5, FontStyle.Regular)
        btn.ForeColor = Color.White
        btn.BackColor = Color.FromArgb(52, 73, 94)
        btn.FlatStyle = FlatStyle.Flat
        btn.FlatAppearance.BorderSize = 0
        btn.FlatAppearance.MouseOverBackColor = Color.FromArgb(41, 128, 185)
        btn.Cursor = Cursors.Hand
        btn.TextAlign = ContentAlignment.MiddleLeft
        btn.Padding = New Padding(12, 0, 0, 0)
    End Sub

    Private Function CrearBotonSubNav(texto As String, y As Integer, ancho As Integer, alto As Integer) As Button
        Dim btn As New Button() With {
            .Text = texto,
            .Location = New Point(0, y),
            .Size = New Size(ancho, alto),
            .Font = New Font("Segoe UI", 10, FontStyle.Regular),
            .ForeColor = Color.White,
            .BackColor = Color.FromArgb(52, 73, 94),
            .FlatStyle = FlatStyle.Flat,
            .Cursor = Cursors.Hand,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Padding = New Padding(8, 0, 0, 0)
        }
        btn.FlatAppearance.BorderSize = 0
        btn.FlatAppearance.MouseOverBackColor = Color.FromArgb(41, 128, 185)
        Return btn
    End Function

    ' Activa el double buffer para eliminar tirones al expandir paneles con muchos controles
    Private Shared Sub SetDoubleBuffered(pnl As Panel)
        Try
            ' If the property cannot be found or set, the panel simply has no double buffering.
            Dim pi As System.Reflection.PropertyInfo = GetType(Control).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
            pi?.SetValue(pnl, True, Nothing)
        Catch
        End Try
    End Sub

    ' --- Layout: posiciones del panel lateral en modo diseno (sin escalar por DPI) ---
    ' En el disenador el form vive en 96 DPI; las constantes son valores logicos. Se aplican
    ' raw y recien el OnLoad override de DpiFormBaseOptimized escala todo en una sola pasada.

    Private Function Px(designPx As Integer, escalarDpi As Boolean) As Integer
        ' CInt rounds the scaled value to the nearest integer. At a scale of 1.5, a 44 px button
        ' becomes 66 px, and 42 px rows become 63 px.
        Return If(escalarDpi, CInt(designPx * DpiScale), designPx)
    End Function

    ' Espacio vertical que ocupan los sub-items de Referencias considerando que la visibilidad
    ' es determinada por modulos activables (BtnRefAlquiler y BtnRefServicios se ocultan por
    ' default y se muestran segun configuracion). Asi, modulos apagados no dejan
    ' huecos en el nav lateral.
    Private Function AlturaDisenoSubRef() As Integer
        ' At least one row of height is reserved, even if no sub-item were visible. With Productos
        ' and Insumos only, the panel is 2 × 42 = 84. With Alquiler and Servicios both on, it is 4
        ' × 42 = 168.
        Return Math.Max(1, SubRefVisiblesLogicos().Count) * ALTURA_FILA_SUB_REF
    End Function

    ''' <summary>
    ''' The order of this list is the top-to-bottom order of the Referencias sub-items.
    ''' CompactarSubRef stacks them with no gaps for modules that are turned off.
    ''' </summary>
    Private Function SubRefVisiblesLogicos() As List(Of Button)
        ' Productos e Insumos siempre visibles. Alquiler y Servicios segun _modAlquilerOn/_modServiciosOn.
        Dim visibles As New List(Of Button)
        If BtnRefProductos IsNot Nothing Then visibles.Add(BtnRefProductos)
        If _modAlquilerOn AndAlso BtnRefAlquiler IsNot Nothing Then visibles.Add(BtnRefAlquiler)
        If BtnRefInsumos IsNot Nothing Then visibles.Add(BtnRefInsumos)
        If _modServiciosOn AndAlso BtnRefServicios IsNot Nothing Then visibles.Add(BtnRefServicios)
        Return visibles
    End Function

    Private Sub CompactarSubRef(escalarDpi As Boolean)
        Dim idx As Integer = 0
        For Each btn In SubRefVisiblesLogicos()
            ' The row index times 42 gives each visible button its Top. For example, with Alquiler
            ' off, Insumos moves from 84 up to 42.
            btn.Top = Px(idx * ALTURA_FILA_SUB_REF, escalarDpi)
            idx += 1
        Next
    End Sub

    ' Aplica lectura de modulos activables (Productos Alquiler & Servicios) y reposiciona
    ' los sub-items de Referencias + recalcula nav.
    Private Sub AplicarModulosActivables()
        Try
            ' Both flags default to off when the key is missing. Only the text "true", in any
            ' case, turns a module on.
            _modAlquilerOn = ConfigurationService.Instance.GetConfigValue("Mod_ModuloAlquiler", "False").ToLower() = "true"
            _modServiciosOn = ConfigurationService.Instance.GetConfigValue("Mod_ModuloServicios", "False").ToLower() = "true"
            BtnRefAlquiler.Visible = _modAlquilerOn
            BtnRefServicios.Visible = _modServiciosOn
            ' The buttons were already scaled by DPI in OnLoad at this point, so the row offsets
            ' are scaled too. In the constructor the same call uses raw design pixels.
            CompactarSubRef(True)
            LayoutNavLateral()
        Catch ex As Exception
            ' Si no se pudo leer config, dejar los botones como estaban.
        End Try
    End Sub

    ' Reubica todos los botones del panel lateral en cascada (sin huecos por sub-paneles
    ' cerrados). Cada toggle actualiza su flecha (▴/▾); cada submenu se ubica
    ' justo a continuacion de su padre antes de calcular el siguiente boton.
    ' Usado tanto en OnLoad como en cada toggle.
    Private Sub LayoutNavLateral(Optional escalarDpi As Boolean = True)
        ' Layout is suspended on PanelNav while every button moves, and the Finally resumes it
        ' even if a control reference is Nothing. ResumeLayout(False) does not force an extra
        ' layout pass.
        Dim layoutAbierto As Boolean = (PanelNav IsNot Nothing)
        If layoutAbierto Then PanelNav.SuspendLayout()
        Try
            BtnHome.Location = New Point(Px(8, escalarDpi), Px(78, escalarDpi))

            ' The first group button starts below Home: 78 + 44 + 6 = 128 at 96 DPI.
            Dim y As Integer = Px(78, escalarDpi) + Px(BTN_HEIGHT, escalarDpi) + Px(BTN_MARGIN, escalarDpi)

            ' --- Referencias ---
            BtnReferencias.Text = If(_referenciasExpandido, "  Referencias  ▴", "  Referencias  ▾")
            BtnReferencias.Location = New Point(Px(8, escalarDpi), y)
            Dim offsetSub As Integer = y + Px(BTN_HEIGHT, escalarDpi)
            PanelSubReferencias.Location = New Point(Px(8, escalarDpi), offsetSub)
            PanelSubReferencias.Width = Px(214, escalarDpi)
            Dim altoDisenoSubRef As Integer = AlturaDisenoSubRef()
            If _referenciasExpandido Then
                PanelSubReferencias.Visible = True
                PanelSubReferencias.Height = Px(altoDisenoSubRef, escalarDpi)
            Else
                PanelSubReferencias.Visible = False
                PanelSubReferencias.Height = 0
            End If
            ' The next button goes below the submenu when it is open, or directly below the parent
            ' button when it is closed. The sequence is parent height + submenu height (or 0) + 6
            ' margin.
            y = offsetSub + If(_referenciasExpandido, Px(altoDisenoSubRef, escalarDpi), 0) + Px(BTN_MARGIN, escalarDpi)

            ' --- Inventario ---
            BtnInventario.Text = If(_inventarioExpandido, "  Inventario  ▴", "  Inventario  ▾")
            BtnInventario.Location = New Point(Px(8, escalarDpi), y)
            Dim offsetSubInv As Integer = y + Px(BTN_HEIGHT, escalarDpi)
            PanelSubInventario.Location = New Point(Px(8, escalarDpi), offsetSubInv)
            PanelSubInventario.Width = Px(214, escalarDpi)
            If _inventarioExpandido Then
                PanelSubInventario.Visible = True
                PanelSubInventario.Height = Px(ALTURA_PANEL_SUB_INV, escalarDpi)
            Else
                PanelSubInventario.Visible = False
                PanelSubInventario.Height = 0
            End If
            y = offsetSubInv + If(_inventarioExpandido, Px(ALTURA_PANEL_SUB_INV, escalarDpi), 0) + Px(BTN_MARGIN, escalarDpi)

            ' --- Gestión ---
            BtnGestion.Text = If(_gestionExpandido, "  Gestión  ▴", "  Gestión  ▾")
            BtnGestion.Location = New Point(Px(8, escalarDpi), y)
            Dim offsetSubGes As Integer = y + Px(BTN_HEIGHT, escalarDpi)
            PanelSubGestion.Location = New Point(Px(8, escalarDpi), offsetSubGes)
            PanelSubGestion.Width = Px(214, escalarDpi)
            Dim altoDisenoSubGes As Integer = AlturaPanelSubGestion()
            If _gestionExpandido Then
                PanelSubGestion.Visible = True
                PanelSubGestion.Height = Px(altoDisenoSubGes, escalarDpi)
            Else
                PanelSubGestion.Visible = False
                PanelSubGestion.Height = 0
            End If
            y = offsetSubGes + If(_gestionExpandido, Px(altoDisenoSubGes, escalarDpi), 0) + Px(BTN_MARGIN, escalarDpi)

            ' --- Financiero ---
            BtnFinanciero.Text = If(_financieroExpandido, "  Financiero  ▴", "  Financiero  ▾")
            BtnFinanciero.Location = New Point(Px(8, escalarDpi), y)
            Dim offsetSubFin As Integer = y + Px(BTN_HEIGHT, escalarDpi)
            PanelSubFinanciero.Location = New Point(Px(8, escalarDpi), offsetSubFin)
            PanelSubFinanciero.Width = Px(214, escalarDpi)
            If _financieroExpandido Then
                PanelSubFinanciero.Visible = True
                PanelSubFinanciero.Height = Px(ALTURA_PANEL_SUB_FIN, escalarDpi)
            Else
                PanelSubFinanciero.Visible = False
                PanelSubFinanciero.Height = 0
            End If
            y = offsetSubFin + If(_financieroExpandido, Px(ALTURA_PANEL_SUB_FIN, escalarDpi), 0) + Px(BTN_MARGIN, escalarDpi)

            ' --- Pedidos/Ventas ---
            BtnPedidosPanel.Text = If(_pedidosExpandido, $"  {_lblGrupoPedidos}  ▴", $"  {_lblGrupoPedidos}  ▾")
            BtnPedidosPanel.Location = New Point(Px(8, escalarDpi), y)
            Dim offsetSubPed As Integer = y + Px(BTN_HEIGHT, escalarDpi)
            PanelSubPedidos.Location = New Point(Px(8, escalarDpi), offsetSubPed)
            PanelSubPedidos.Width = Px(214, escalarDpi)
            If _pedidosExpandido Then
                PanelSubPedidos.Visible = True
                PanelSubPedidos.Height = Px(ALTURA_PANEL_SUB_PED, escalarDpi)
            Else
                PanelSubPedidos.Visible = False
                PanelSubPedidos.Height = 0
            End If
            y = offsetSubPed + If(_pedidosExpandido, Px(ALTURA_PANEL_SUB_PED, escalarDpi), 0) + Px(BTN_MARGIN, escalarDpi)

            ' --- Ayuda ---
            BtnAyuda.Text = If(_ayudaExpandido, "  Ayuda  ▴", "  Ayuda  ▾")
            BtnAyuda.Location = New Point(Px(8, escalarDpi), y)
            Dim offsetSubAyu As Integer = y + Px(BTN_HEIGHT, escalarDpi)
            PanelSubAyuda.Location = New Point(Px(8, escalarDpi), offsetSubAyu)
            PanelSubAyuda.Width = Px(214, escalarDpi)
            If _ayudaExpandido Then
                PanelSubAyuda.Visible = True
                PanelSubAyuda.Height = Px(ALTURA_PANEL_SUB_AYUDA, escalarDpi)
            Else
                PanelSubAyuda.Visible = False
                PanelSubAyuda.Height = 0
            End If
            y = offsetSubAyu + If(_ayudaExpandido, Px(ALTURA_PANEL_SUB_AYUDA, escalarDpi), 0) + Px(BTN_MARGIN, escalarDpi)

            ' --- Config General (oculto; launcher) ---
            BtnConfigGeneral.Location = New Point(Px(8, escalarDpi), y)
            y += Px(BTN_HEIGHT, escalarDpi) + Px(BTN_MARGIN, escalarDpi)

            ' --- Config Desarrollo ---
            BtnConfigDesarrollo.Location = New Point(Px(8, escalarDpi), y)
            ' The extra 16 px gap separates the configuration buttons from the bottom separator.
            y += Px(BTN_HEIGHT, escalarDpi) + Px(BTN_MARGIN, escalarDpi) + Px(EXTRA_GAP_ANTES_SEP, escalarDpi)

            ' --- Separador + Volver a V1 ---
            SepNavInferior.Location = New Point(Px(12, escalarDpi), y)
            ' Volver a V1 sits 12 px below the top of the 1 px separator.
            y += Px(12, escalarDpi)

            BtnVolverV1.Location = New Point(Px(8, escalarDpi), y)
        Finally
            If layoutAbierto Then PanelNav.ResumeLayout(False)
        End Try
    End Sub

    ' Se ejecuta despues del OnLoad del padre, sobre los controles ya escalados por DPI.
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        LayoutNavLateral()
    End Sub

    Private Sub VentanaPrincipalV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' If the icon cannot be extracted, the default icon is kept.
            Me.Icon = System.Drawing.Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        Catch
        End Try

        ActualizarEntorno()
        ActualizarUsuarioHeader()

        ' Direct-boot V1.5: el nav y el header quedan bloqueados hasta que el init async
        ' pida el login; la habilitacion se hace al final de InicializarBaseDatosAsync.
        If Variables_Generales.DirectBootV15 Then
            ' Until login finishes the user cannot navigate or switch users.
            PanelNav.Enabled = False
            PanelHeader.Enabled = False
        End If
    End Sub

    ' Muestra el dialogo de login embebido en el shell V1.5 por primera vez en el arranque.
    ' Si se cancela, la aplicacion se cierra (no hay nada que mostrar sin sesion activa).
    Private Function MostrarLoginInicialV15() As Boolean
        Try
            Do
                ' Each attempt uses a new dialog that is disposed at the end of the Using block.
                ' Cancelling asks whether to exit, and answering anything but Yes shows the login
                ' again.
                Using dlg As New FrmCambioUsuarioV15(True)
                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        Return True
                    End If
                End Using
            Loop While MessageBox.Show(
                "Debes iniciar sesion para usar Callavia." & Environment.NewLine &
                "¿Salir de la aplicacion?",
                "Inicio de sesion",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question) <> DialogResult.Yes
            ' Reached only when the user confirms exit. The caller then ends the application.
            Return False
        Catch ex As Exception
            MessageBox.Show(
                "Error mostrando el inicio de sesion: " & ex.Message & Environment.NewLine &
                "La aplicacion se cerrara.",
                "Inicio de sesion",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ' Determina si hay que correr la migracion legacy en este arranque: la base local
    ' no existe, o le faltan productos / transacciones y hay un .accdb de donde traerlos.
    Private Function RequiereMigracionArranque() As Boolean
        Try
            ' Trailing separators are trimmed so Path.Combine does not produce a doubled
            ' separator. An empty Ruta falls back to the executable folder.
            Dim rutaBase As String = If(Variables_Generales.Ruta, "").TrimEnd("\"c, "/"c)
            Dim dirBase As String = If(String.IsNullOrEmpty(rutaBase), System.AppDomain.CurrentDomain.BaseDirectory, rutaBase)
            Dim dbPath As String = System.IO.Path.Combine(dirBase, "callavia.db")
            ' A missing callavia.db always asks for migration, even if there are no .accdb files.
            ' In that case CorrerMigracionLegacyCompletaAsync returns "migracion_skip(sin_accdb)".
            If Not System.IO.File.Exists(dbPath) Then
                Return True
            End If
            Dim sinProductos As Boolean
            Dim sinTransacciones As Boolean
            Using con As New System.Data.SQLite.SQLiteConnection($"Data Source={dbPath};Version=3;")
                con.Open()
                ' Con el marcador de MarcarMigracionLegacyHecha la migracion ya corrio: no se repite.
                Try
                    Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM configuracion WHERE clave = 'migracion_legacy_completa'", con)
                        If CInt(cmd.ExecuteScalar()) > 0 Then Return False
                    End Using
                Catch
                End Try
                sinProductos = ContarTablaSegura(con, "productos") = 0
                ' Transactions count as missing only when ventas, egresos and arqueos are all
                ' empty. One row in any of them is enough to skip this reason.
                sinTransacciones = ContarTablaSegura(con, "ventas") = 0 AndAlso ContarTablaSegura(con, "egresos") = 0 AndAlso ContarTablaSegura(con, "arqueos") = 0
            End Using
            ' An empty table triggers migration only if its Access source file exists. Otherwise
            ' there is nothing to bring over.
            If sinProductos AndAlso System.IO.File.Exists(System.IO.Path.Combine(dirBase, "Datos.accdb")) Then
                Return True
            End If
            If sinTransacciones AndAlso System.IO.File.Exists(System.IO.Path.Combine(dirBase, "Registros.accdb")) Then
                Return True
            End If
            Return False
        Catch
            ' Any failure to open or read the database is treated as needing migration.
            Return True
        End Try
    End Function

    ' Cuenta las filas de una tabla; si la tabla no existe o falla la consulta devuelve 0.
    Private Shared Function ContarTablaSegura(conn As System.Data.SQLite.SQLiteConnection, tabla As String) As Integer
        Try
            ' The table name is placed inside brackets in the SQL text; only the fixed literals
            ' above are passed here. A missing table or a failed query counts as 0 rows, which
            ' RequiereMigracionArranque reads as empty.
            Using cmd As New System.Data.SQLite.SQLiteCommand($"SELECT COUNT(*) FROM [{tabla}]", conn)
                Return CInt(cmd.ExecuteScalar())
            End Using
        Catch
            Return 0
        End Try
    End Function

    Private Async Sub VentanaPrincipalV15_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Guards against running the startup initialization more than once for this window.
        If _bdInicializada Then Return
        _bdInicializada = True
        Await InicializarBaseDatosAsync()
    End Sub

    ' Se asegura que SQLite local este sembrado y migrado antes de operar el shell.
    ' Sin esto, abrirse ANTES de V1.0 hace que Callavia arranque con datos vacios en SQLite.
    Private Async Function InicializarBaseDatosAsync() As Task
        ' 1) Detectar si esta BD es nueva (o le faltan datos) para mostrar el overlay SOLO
        ' en el primer arranque. En arranques normales el operador no ve nada de esto.
        Dim necesitaMigLegacy As Boolean = RequiereMigracionArranque()
        ' The overlay is shown only on the same condition that triggers the migration.
        Dim mostrarBarras As Boolean = necesitaMigLegacy
        If mostrarBarras Then
            MostrarOverlayInicializacion(True)
            ActualizarOverlayProgreso("Preparando base de datos...", 5)
            ' Stops the data service from running its own automatic migration the first time it is
            ' created, because this method runs the full legacy migration itself. The flag is
            ' cleared right after GetService and again in Finally, so an exception cannot leave it
            ' set for later callers.
            SQLiteV15DataService.SuppressAutoMigrationOnce = True
        End If

        ' The measured time covers service startup and any migration, and goes to the init log.
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Dim resultadoInit As String = "OK"
        Try
            ' GetService runs on a worker thread so the overlay keeps painting. Every failure
            ' comes back as a string instead of an exception. Only results that start with "OK"
            ' let the migration run, so new outcomes must keep that prefix convention.
            resultadoInit = Await Task.Run(Function()
                                               Try
                                                   Dim s = V15DataServiceFactory.GetService()
                                                   If s Is Nothing Then Return "ERROR: GetService devolvio Nothing"
                                                   If Not s.IsAvailable Then
                                                       Dim sqlSvc = TryCast(s, SQLiteV15DataService)
                                                       Return "NO_DISPONIBLE: " & If(sqlSvc IsNot Nothing, sqlSvc.LastError, "(motor " & s.DatabaseType & ")")
                                                   End If
                                                   Return "OK (" & s.DatabaseType & ")"
                                               Catch ex As Exception
                                                   Return "ERROR: " & ex.Message
                                               End Try
                                           End Function)
            SQLiteV15DataService.SuppressAutoMigrationOnce = False

            ' Correr la migracion legacy COMPLETA (SQLite directo desde Access)
            ' para TODAS las tablas, no solo Productos+Insumos. Esto deja los
            ' formularios leyendo de SQLite con datos completos sin abrir Access.
            If resultadoInit.StartsWith("OK") AndAlso necesitaMigLegacy Then
                ActualizarOverlayProgreso("Preparando configuracion...", 8)
                Try
                    ' Default settings are seeded before the migration. A failure here is ignored.
                    FrmConfigDesarrolloV15.SembrarDefaultsV15()
                Catch ex As Exception
                    ' No bloquea el init
                End Try

                Dim r1 = resultadoInit
                Dim r2 = Await CorrerMigracionLegacyCompletaAsync()
                ' The combined result goes to the log, for example "OK (SQLite) +
                ' migracion(ok_mig=True,ok_res=True)".
                resultadoInit = r1 & " + " & r2
            End If

            ' Marcar overlay al final
            If mostrarBarras Then
                ActualizarOverlayProgreso("Listo.", 100)
            End If
        Catch ex As Exception
            resultadoInit = "ERROR (await): " & ex.Message
        Finally
            sw.Stop()
            ' Limpiar flag de supresion por si nadie lo consumio
            SQLiteV15DataService.SuppressAutoMigrationOnce = False
            ' Ocultar overlay SIEMPRE (sea por resultado bueno o malo al init)
            If mostrarBarras Then
                ' The overlay is removed in Finally, so it disappears whether startup succeeded or
                ' failed.
                MostrarOverlayInicializacion(False)
            End If
            ' El log queda activo siempre para diagnostico
            LogInitBD(resultadoInit, sw.ElapsedMilliseconds)
        End Try

        ' Arrancar listener de pedidos remotos. No bloqueante.
        IniciarServicioPedidosRemotos()

        ' Arrancar poll de inbox (egresos + movimientos_inventario pendientes). No bloqueante.
        IniciarServicioInboxSync()

        ' Enriquecer clientes en background mientras el shell arma la UI.
        Task.Run(Sub()
                     Try
                         ClientesEnriquecimientoService.Enriquecer()
                     Catch
                     End Try
                 End Sub)

        ' Direct-boot V1.5: el shell V1.5 toma el control directo de la sesion.
        ' Ahora tenemos DB local + migracion completa, asi que podemos pedir login.
        If Variables_Generales.DirectBootV15 Then
            ' Si SQLite local no esta disponible no podemos loguear ni operar. En vez de
            ' dejar al usuario en una app inutilizable mostramos error claro y cerramos.
            Dim sqliteOk As Boolean = False
            Try
                ' Login requires the active service to report SQLite, compared case-insensitively.
                ' An exception or a Nothing service counts as not available.
                sqliteOk = (String.Equals(V15DataServiceFactory.GetService()?.DatabaseType, "SQLite", StringComparison.OrdinalIgnoreCase))
            Catch
            End Try
            If Not sqliteOk Then
                MessageBox.Show(
                    "La base de datos local V1.5 (callavia.db) no esta disponible y no es posible iniciar sesion." & Environment.NewLine & Environment.NewLine &
                    "La aplicacion se cerrara. Soporte: verificar callavia.db en la carpeta del negocio, o sembrar" & Environment.NewLine &
                    "Shell_V15 = 'No' en Configuracion_Sistema (Datos.accdb) para volver temporalmente a V1.0.",
                    "Callavia V1.5 — Base de datos no disponible",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Return after Exit so no login is shown and no Home is opened.
                Application.Exit()
                Return
            End If
            If Not MostrarLoginInicialV15() Then
                Application.Exit()
                Return
            End If
            ' The nav and header were disabled in the Load handler for direct-boot and are enabled
            ' again only after a successful login.
            PanelNav.Enabled = True
            PanelHeader.Enabled = True
            CerrarFormularioEmbebido()
            ActualizarUsuarioHeader()
        End If

        Try
            ' The group label has to be set before AplicarModulosActivables, because that call
            ' ends in LayoutNavLateral, which writes the label into the button text. "Ventas" is
            ' used for AM/TD and "Pedidos" for every other mode.
            _lblGrupoPedidos = If(Variables_Generales.Modo_Instalador = "AM" OrElse Variables_Generales.Modo_Instalador = "TD", "Ventas", "Pedidos")
            ' Aplicar lectura de modulos activables (idempotente). AplicarModulosActivables
            ' re-entra LayoutNavLateral al final, asi aplicamos el cascading del nav UNA vez.
            AplicarModulosActivables()
            ' Opens Home only when nothing is embedded yet. In direct-boot,
            ' CerrarFormularioEmbebido has just emptied the content, so Home always opens after
            ' login.
            If _currentEmbeddedForm Is Nothing Then AbrirHome()
        Catch ex As Exception
        End Try
    End Function

    ' Migracion COMPLETA legacy Access → SQLite para todas las tablas soportadas.
    ' Lee directo de Datos.accdb + Registros.accdb y deja SQLite completo. Asi los
    ' formularios V1.5 leen de SQLite y no dependen de Access despues del primer arranque.
    '
    ' Devuelve resumen string para el log de arranque.
    Private Async Function CorrerMigracionLegacyCompletaAsync() As Task(Of String)
        Try
            ' Ruta: si Variables_Generales.Ruta viene con backslash final, Path.Combine
            ' produce doble backslash que el OleDb interpreta como ruta de red UNC
            ' y rechaza. Normalizamos recortando backslashes finales.
            Dim dirBase As String = (Variables_Generales.Ruta & "").TrimEnd("\"c, "/"c)
            If String.IsNullOrEmpty(dirBase) Then
                Return "migracion_skip(ruta_vacia)"
            End If
            Dim accdb As String = System.IO.Path.Combine(dirBase, "Datos.accdb")
            Dim regAccdb As String = System.IO.Path.Combine(dirBase, "Registros.accdb")
            ' The migration goes ahead when either Access file is present. The service receives
            ' both paths.
            If Not System.IO.File.Exists(accdb) AndAlso Not System.IO.File.Exists(regAccdb) Then
                Return "migracion_skip(sin_accdb)"
            End If

            ' Detectar SQLite
            Dim sqlSvc = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
            If sqlSvc Is Nothing Then
                Return "migracion_skip(sin_sqlite)"
            End If

            ' Takes the file path out of the connection string by removing its two fixed pieces.
            ' For example, "Data Source=C:\N\callavia.db;Version=3;" becomes "C:\N\callavia.db".
            ' Any other keyword in the string would stay in the path.
            Dim sqlitePath = sqlSvc.ConnectionString.Replace("Data Source=", "").Replace(";Version=3;", "").Trim()

            ' Overlay: arrancando migracion
            ActualizarOverlayProgreso("Migrando informacion del negocio...", 10)

            ' Preparar acumulador del resumen para el log de detalle al final.
            _migResumen = New StringBuilder()

            ' Migrar todo con el servicio completo
            Dim fullSvc As New CallaviaFullMigrationService()
            AddHandler fullSvc.ProgressChanged, AddressOf OnInitMigProgress
            AddHandler fullSvc.RowBatchProgress, AddressOf OnInitMigRowBatch
            AddHandler fullSvc.TableMigrated, AddressOf OnInitMigTableMigrated
            AddHandler fullSvc.TableError, AddressOf OnInitMigTableError
            ' The await resumes on the UI thread. The progress events may fire on other threads,
            ' which is why their handlers marshal to the UI thread.
            Dim migOk As Boolean = Await fullSvc.MigrateAll(accdb, regAccdb, sqlitePath)

            ' Resolver referencias (cliente/usuario/rubro) ahora que clientes/usuarios/rubros
            ' estan migrados.
            ActualizarOverlayProgreso("Resolviendo referencias...", 92)
            ' References are resolved after MigrateAll because they point to clientes, usuarios
            ' and rubros that must already be in SQLite.
            Dim refOk As Boolean = Await fullSvc.ResolveReferences(sqlitePath, regAccdb, accdb)

            RemoveHandler fullSvc.ProgressChanged, AddressOf OnInitMigProgress
            RemoveHandler fullSvc.RowBatchProgress, AddressOf OnInitMigRowBatch
            RemoveHandler fullSvc.TableMigrated, AddressOf OnInitMigTableMigrated
            RemoveHandler fullSvc.TableError, AddressOf OnInitMigTableError

            ' Reset el factory para que la proxima llamada tome el SQLite con datos
            V15DataServiceFactory.Reset()

            ' Marcar que la migracion COMPLETA termino OK.
            If migOk Then
                ' Only a successful MigrateAll writes the marker. A failure in ResolveReferences
                ' does not prevent it.
                MarcarMigracionLegacyHecha(sqlitePath)
            End If

            ' Log detallado por tabla: conserva una entrada por tabla con su cantidad de filas.
            LogMigDetalle(_migResumen.ToString())

            Return $"migracion(ok_mig={migOk},ok_res={refOk})"
        Catch ex As Exception
            Return "migracion_error: " & ex.Message
        End Try
    End Function

    ' --- Handlers de progreso del CallaviaFullMigrationService durante el init ---
    ' Pueden correr fuera del hilo de UI; usamos BeginInvoke para actualizar el overlay.
    Private Sub OnInitMigProgress(tableName As String, percent As Double)
        ' Maps the service's 0-100 percent into the 10-90 band of the overlay: 10 + percent × 0.8,
        ' clamped. 0 gives 10, 50 gives 50 and 100 gives 90. That leaves 5-8 for preparation, 92
        ' for reference resolution and 100 for "Listo".
        Dim pctGlobal As Integer = CInt(Math.Max(10, Math.Min(90, 10 + (percent * 0.8))))
        Dim txt = $"Migrando {NombreAmigableTabla(tableName)}..."
        ' BeginInvoke queues the overlay update without blocking the migration thread. Calls
        ' already on the UI thread update directly.
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() ActualizarOverlayProgreso(txt, pctGlobal))
        Else
            ActualizarOverlayProgreso(txt, pctGlobal)
        End If
    End Sub

    ' Progreso detallado fila por fila (o por sub-batch de transaccion).
    Private Sub OnInitMigRowBatch(tableName As String, rowsDone As Integer, totalRows As Integer, overallPercent As Double)
        ' Mapeamos overallPercent (0-100) al bloque 10%..90% del init, para ver avance
        ' continuo incluso en tablas grandes.
        Dim pctGlobal As Integer = CInt(Math.Max(10, Math.Min(90, 10 + (overallPercent * 0.8))))
        Dim nombre = NombreAmigableTabla(tableName)
        ' The N0 format adds thousands separators from the current culture and no decimals.
        Dim txt = $"Migrando {nombre}: {rowsDone:N0} de {totalRows:N0}..."
        If Me.InvokeRequired Then
            Me.BeginInvoke(Sub() ActualizarOverlayProgreso(txt, pctGlobal))
        Else
            ActualizarOverlayProgreso(txt, pctGlobal)
        End If
    End Sub

    ' Traduce el nombre fisico de la tabla Access al nombre funcional que el
    ' operador reconoce.
    Private Shared Function NombreAmigableTabla(accessTable As String) As String
        ' Matching is trimmed and case-insensitive. A Nothing name becomes "", and unknown names
        ' are returned exactly as received.
        Dim raw As String = If(accessTable, "").Trim().ToLowerInvariant()
        Select Case raw
            Case "ingresos" : Return "ventas"
            Case "egresos" : Return "egresos"
            Case "creditos" : Return "creditos"
            Case "arqueo" : Return "arqueos"
            Case "productos" : Return "productos"
            Case "insumos" : Return "insumos"
            Case "usuarios" : Return "usuarios"
            Case "movimientos_inventario" : Return "movimientos de inventario"
            Case "verificacion_inventario" : Return "inventario"
            Case Else : Return accessTable
        End Select
    End Function

    ' Cada tabla completada suma una linea al resumen de migracion. Al terminar el
    ' init escribimos el detalle al log para auditar cuantas filas se trajeron de Access.
    Private Sub OnInitMigTableMigrated(tableName As String, rowCount As Integer)
        ' Events that arrive before the migration creates the builder are ignored.
        If _migResumen IsNot Nothing Then
            _migResumen.AppendLine($"  {tableName}: {rowCount} filas")
        End If
    End Sub

    Private Sub OnInitMigTableError(tableName As String, errorMsg As String)
        If _migResumen IsNot Nothing Then
            _migResumen.AppendLine($"  {tableName}: ERROR {errorMsg}")
        End If
    End Sub

    ' Escribe el resumen detallado al log de init. Best-effort: si Logs no esta
    ' accesible, no bloquea nada.
    Private Shared Sub LogMigDetalle(detalle As String)
        Try
            ' Nothing is written when no table reported a row count or an error.
            If String.IsNullOrWhiteSpace(detalle) Then Return
            Dim baseDir As String = If(Not String.IsNullOrEmpty(Variables_Generales.Ruta),
                                        Variables_Generales.Ruta.TrimEnd("\"c, "/"c),
                                        System.AppDomain.CurrentDomain.BaseDirectory)
            Dim logsDir As String = System.IO.Path.Combine(baseDir, "Logs")
            ' The Logs folder is created on demand. AppendAllText creates v15_init.log if it does
            ' not exist.
            If Not System.IO.Directory.Exists(logsDir) Then System.IO.Directory.CreateDirectory(logsDir)
            Dim logFile As String = System.IO.Path.Combine(logsDir, "v15_init.log")
            ' The timestamp is local time with milliseconds, for example "2001-02-03 04:05:06.789"
            ' in the pattern shown.
            Dim ts As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
            Dim linea As String = $"[{ts}] Migracion legacy detalle por tabla:{Environment.NewLine}{detalle}"
            System.IO.File.AppendAllText(logFile, linea)
        Catch
            ' silencioso
        End Try
    End Sub

    ' Inserta el marcador 'migracion_legacy_completa' en SQLite para que los arranques
    ' siguientes no re-migren.
    Friend Shared Sub MarcarMigracionLegacyHecha(sqlitePath As String)
        Try
            Using con As New System.Data.SQLite.SQLiteConnection($"Data Source={sqlitePath};Version=3;")
                con.Open()
                ' INSERT OR REPLACE replaces an existing row only when a uniqueness constraint on
                ' the inserted columns conflicts. Running this again keeps the value at '1'.
                Using cmd As New System.Data.SQLite.SQLiteCommand(
                    "INSERT OR REPLACE INTO configuracion (clave, valor, tipo, descripcion) VALUES ('migracion_legacy_completa', '1', 'texto', 'Migracion legacy completa ejecutada en primer arranque')", con)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' Fallo silencioso. Peor caso: re-migra en proximo arranque.
        End Try
    End Sub

    ' Overlay de inicializacion. Cubre toda la ventana mientras InicializarBaseDatos corre
    ' para evitar el flash de la ventana vacia durante el primer arranque.
    Private Sub MostrarOverlayInicializacion(mostrar As Boolean)
        Try
            If mostrar Then
                ' The overlay and its children are built once and reused. Hiding it only removes
                ' it from Controls without disposing it.
                If _overlayInit Is Nothing Then
                    _overlayInit = New Panel() With {
                        .BackColor = Color.FromArgb(245, 248, 250)
                    }
                    _overlayLabelEstado = New Label() With {
                        .Text = "Preparando Callavia...",
                        .Dock = DockStyle.Fill,
                        .TextAlign = ContentAlignment.MiddleCenter,
                        .Font = New Font("Segoe UI", 13, FontStyle.Bold),
                        .ForeColor = Color.FromArgb(50, 70, 90)
                    }
                    _overlayMarquee = New ProgressBar() With {
                        .Style = ProgressBarStyle.Marquee,
                        .MarqueeAnimationSpeed = 30,
                        .Width = 360,
                        .Height = 18
                    }
                    ' The marquee is added before the label that fills the panel. BringToFront
                    ' below keeps the bar drawn above the label.
                    _overlayInit.Controls.Add(_overlayMarquee)
                    _overlayInit.Controls.Add(_overlayLabelEstado)
                    AddHandler _overlayInit.Resize, Sub(s, ev) CentrarMarquee()
                End If
                ' The overlay has no Dock, so it covers the client area measured when this runs.
                _overlayInit.Bounds = Me.ClientRectangle
                If Not Me.Controls.Contains(_overlayInit) Then
                    Me.Controls.Add(_overlayInit)
                End If
                _overlayInit.BringToFront()
                CentrarMarquee()
                _overlayMarquee.BringToFront()
                ' Refresh paints right away, before the next startup step.
                _overlayInit.Refresh()
            Else
                If _overlayInit IsNot Nothing AndAlso Me.Controls.Contains(_overlayInit) Then
                    Me.Controls.Remove(_overlayInit)
                End If
            End If
        Catch ex As Exception
            ' Fallo silencioso
        End Try
    End Sub

    Private Sub CentrarMarquee()
        Try
            If _overlayMarquee Is Nothing OrElse _overlayInit Is Nothing Then Return
            ' The bar is centered horizontally and never placed left of 0. For a 900 px wide
            ' overlay: (900 − 360) \ 2 = 270.
            _overlayMarquee.Left = Math.Max(0, (_overlayInit.ClientSize.Width - _overlayMarquee.Width) \ 2)
            ' The bar goes 90 px below the middle but at least 40 px above the bottom. At 600 px
            ' height: min(560, 390) = 390.
            _overlayMarquee.Top = Math.Min(_overlayInit.ClientSize.Height - 40, (_overlayInit.ClientSize.Height \ 2) + 90)
        Catch
        End Try
    End Sub

    Private Sub ActualizarOverlayProgreso(mensaje As String, percent As Integer)
        Try
            If _overlayLabelEstado IsNot Nothing Then
                ' The percent shown is clamped to 0-100 whatever the caller passes.
                _overlayLabelEstado.Text = "Preparando Callavia..." & vbCrLf & vbCrLf & mensaje & vbCrLf & vbCrLf & $"{Math.Max(0, Math.Min(100, percent))}%"
            End If
            If _overlayInit IsNot Nothing Then _overlayInit.Refresh()
        Catch
        End Try
    End Sub

    Private Shared Sub LogInitBD(estado As String, ms As Long)
        Try
            Dim baseDir As String = If(Not String.IsNullOrEmpty(Variables_Generales.Ruta), Variables_Generales.Ruta.TrimEnd("\"c, "/"c), System.AppDomain.CurrentDomain.BaseDirectory)
            Dim logsDir As String = System.IO.Path.Combine(baseDir, "Logs")
            If Not System.IO.Directory.Exists(logsDir) Then System.IO.Directory.CreateDirectory(logsDir)
            Dim logFile As String = System.IO.Path.Combine(logsDir, "v15_init.log")
            Dim ts As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
            ' A Nothing Ruta is logged as "(vacio)", so an empty path can be told apart from a
            ' real one.
            Dim linea As String = $"[{ts}] InicializarBaseDatos | estado={estado} | tiempo_ms={ms} | Ruta={If(Variables_Generales.Ruta, "(vacio)")}{Environment.NewLine}"
            System.IO.File.AppendAllText(logFile, linea)
        Catch
        End Try
    End Sub

    Private Sub IniciarServicioPedidosRemotos()
        Try
            Dim apiBase As String = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            Dim webhookToken As String = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            ' The configured Business_Id wins. The session value is only its default.
            Dim businessId As String = ConfigurationService.Instance.GetConfigValue("Business_Id", If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "", Variables_Generales.Business_Id))
            ' The listener starts only with an API URL and a real business id. An empty id or
            ' "default" leaves remote orders off.
            If String.IsNullOrEmpty(apiBase) OrElse String.IsNullOrEmpty(businessId) OrElse businessId = "default" Then Return
            RemoteOrderService.Instance.Configure(apiBase, businessId, webhookToken)
            ' InicializarBaseDatosAsync runs once per window because of the Shown guard, so this
            ' handler is added once.
            AddHandler RemoteOrderService.Instance.NewOrderReceived, AddressOf OnPedidoRemotoRecibido
            RemoteOrderService.Instance.Start()
        Catch ex As Exception
        End Try
    End Sub

    ' Descarga pendientes de egresos y movimientos_inventario del backend.
    ' Sin URL de API o sin negocio configurado no se arranca.
    Private Sub IniciarServicioInboxSync()
        Try
            Dim apiBase As String = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            Dim webhookToken As String = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            Dim businessId As String = ConfigurationService.Instance.GetConfigValue("Business_Id", If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "", Variables_Generales.Business_Id))
            ' The same conditions as for remote orders apply. Without them no inbox polling starts
            ' and no inbox handlers are attached.
            If String.IsNullOrEmpty(apiBase) OrElse String.IsNullOrEmpty(businessId) OrElse businessId = "default" Then Return
            RemoteInboxSyncService.Instance.Configure(apiBase, businessId, webhookToken, "")
            AddHandler RemoteInboxSyncService.Instance.EgresoRecibido, AddressOf OnEgresoSyncRecibido
            AddHandler RemoteInboxSyncService.Instance.MovInventarioRecibido, AddressOf OnMovInvSyncRecibido
            RemoteInboxSyncService.Instance.Start()
        Catch ex As Exception
        End Try
    End Sub

    ' Pedidos remotos llegan desde otro thread -> marshalla a UI. Aqui solo se
    ' notifica al operador que hay algo nuevo.
    Private Sub OnPedidoRemotoRecibido(pedido As RemoteOrderService.PedidoRemoto)
        Try
            ' Events can arrive before the handle exists or after the window closes. Invoke would
            ' throw in those cases.
            If IsDisposed OrElse Not IsHandleCreated Then Return
            ' Invoke blocks the service thread until the notification has been handed to the UI
            ' thread. The second IsDisposed check covers a close that happens between the two
            ' checks.
            Me.Invoke(Sub()
                          If IsDisposed Then Return
                          ' The order count and total, formatted without decimals, go into one
                          ' notification per order.
                          Dim msg As String = $"Pedido de {pedido.UsuarioPanel}: {pedido.Items.Count} items - ${pedido.Total:N0}"
                          Try
                              AdvancedNotificationService.Instance.ShowInfo(msg, "Pedido desde Panel")
                          Catch
                          End Try
                      End Sub)
        Catch
        End Try
    End Sub

    ' --- Handlers de inbox (egresos + movimientos_inventario en pendiente) ---
    '
    ' Los items se bufferean en memoria y cada nueva llegada reinicia un Timer de 800ms.
    ' Cuando hay 800ms de silencio, el Timer dispara y vacia el buffer en UN batch:
    '   - hasta 5 items -> 1 notif por cada uno
    '   - >5 items      -> 1 notif resumen "X egresos recibidos, total $Y"
    '                      (para movimientos: una notif por egreso al que pertenecen)
    Private _egresoBuffer As New List(Of EgresoSyncDto)
    ''' <summary>
    ''' With these imports, Timer is the Windows Forms timer. Tick runs on the UI thread, so the
    ''' buffers are only touched on that thread and need no lock.
    ''' </summary>
    Private WithEvents _egresoDebounceTimer As New Timer() With {.Interval = 800}
    Private _movInvBuffer As New List(Of MovimientoInventarioSyncDto)
    Private WithEvents _movInvDebounceTimer As New Timer() With {.Interval = 800}

    Private Sub OnEgresoSyncRecibido(egreso As EgresoSyncDto)
        Try
            If IsDisposed OrElse Not IsHandleCreated Then Return
            Me.Invoke(Sub()
                          If IsDisposed Then Return
                          ' Debounce example: items at 0, 300 and 600 ms produce one flush at
                          ' about 1400 ms with three items.
                          _egresoBuffer.Add(egreso)
                          ' Reset del debounce: cada item que llega pospone el flush 800ms
                          _egresoDebounceTimer.Stop()
                          _egresoDebounceTimer.Start()
                      End Sub)
        Catch
        End Try
    End Sub

    ' Flush del buffer de egresos. Decide batch vs notifs individuales segun cantidad.
    Private Sub _egresoDebounceTimer_Tick(sender As Object, e As EventArgs) Handles _egresoDebounceTimer.Tick
        Try
            ' Stopping first keeps the timer from firing again on an empty buffer. The copy is
            ' taken before Clear, so items that arrive during the notifications start a new batch.
            _egresoDebounceTimer.Stop()
            If _egresoBuffer.Count = 0 Then Return
            Dim batch = _egresoBuffer.ToList()
            _egresoBuffer.Clear()

            ' Five or fewer items give one notification each. From six on, a single summary shows
            ' the count and the summed Total.
            If batch.Count > 5 Then
                ' BATCH: 1 notif resumen
                Dim totalGeneral As Decimal = batch.Sum(Function(x) x.Total)
                Dim msg As String = $"{batch.Count} egresos recibidos del Panel (total ${totalGeneral:N0})"
                AdvancedNotificationService.Instance.ShowInfo(msg, "Egresos desde Panel (batch)")
            Else
                ' INDIVIDUAL: 1 notif por item
                For Each e2 In batch
                    Dim msg As String = $"Egreso ${e2.Total:N0} ({e2.NumeroFactura}) - {e2.Concepto}"
                    Try
                        ' Each notification has its own Try, so one failure does not hide the rest
                        ' of the batch.
                        AdvancedNotificationService.Instance.ShowInfo(msg, "Egreso desde Panel")
                    Catch
                    End Try
                Next
            End If
        Catch
        End Try
    End Sub

    Private Sub OnMovInvSyncRecibido(mov As MovimientoInventarioSyncDto)
        Try
            If IsDisposed OrElse Not IsHandleCreated Then Return
            Me.Invoke(Sub()
                          If IsDisposed Then Return
                          _movInvBuffer.Add(mov)
                          _movInvDebounceTimer.Stop()
                          _movInvDebounceTimer.Start()
                      End Sub)
        Catch
        End Try
    End Sub

    ' Flush del buffer de movimientos. Agrupa por egreso_sync_id (el egreso al que
    ' pertenece el movimiento) y emite una notif por grupo.
    Private Sub _movInvDebounceTimer_Tick(sender As Object, e As EventArgs) Handles _movInvDebounceTimer.Tick
        Try
            _movInvDebounceTimer.Stop()
            If _movInvBuffer.Count = 0 Then Return
            Dim batch = _movInvBuffer.ToList()
            _movInvBuffer.Clear()

            ' Agrupar por egreso al que pertenecen (puede haber movimientos sin egreso, raro).
            Dim grupos = batch.GroupBy(Function(m) If(m.EgresoSyncId, ""))
            For Each g In grupos.ToList()
                Try
                    ' A group with a single movement always gets the per-item message, whatever
                    ' its key.
                    If g.Count() = 1 Then
                        ' Single -> notif individual del item unico.
                        Dim m = g.First()
                        Dim msg As String = $"Mov inventario {m.Tipo} cant={m.Cantidad} precio_u=${m.PrecioUnitario:N0}"
                        AdvancedNotificationService.Instance.ShowInfo(msg, "Movimiento desde Panel")
                    Else
                        ' Batch resumen por egreso al que pertenecen.
                        Dim totalCostoEgreso As Decimal = g.Sum(Function(m) m.CostoTotal)
                        Dim egresoCorto As String = g.Key
                        ' The empty key is shown as "(manual)", and longer ids are cut to their
                        ' first 8 characters.
                        If String.IsNullOrEmpty(egresoCorto) Then egresoCorto = "(manual)"
                        If egresoCorto.Length > 8 Then egresoCorto = egresoCorto.Substring(0, 8)
                        Dim msg As String = $"{g.Count()} movimientos del egreso {egresoCorto}... total ${totalCostoEgreso:N0}"
                        AdvancedNotificationService.Instance.ShowInfo(msg, "Movimientos desde Panel (batch)")
                    End If
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

    Private Sub ActualizarEntorno()
        Dim esDev As Boolean = (Variables_Generales.API_MODE = "Development")
        ' Option Compare Text makes this = comparison case-insensitive, so "development" also
        ' counts as development. The same applies to the Modo_Instalador checks and to businessId
        ' = "default".
        LblEntorno.Text = If(esDev, "DEVELOPMENT", "PRODUCTION")
        LblEntorno.ForeColor = If(esDev, Color.FromArgb(243, 156, 18), Color.FromArgb(39, 174, 96))
        Dim dpiInfo As String = ""
        ' The DPI text is optional. If CurrentDpi cannot be read, the version line is shown
        ' without it.
        Try : dpiInfo = $"  |  DPI: {CurrentDpi}" : Catch : End Try
        LblVersion.Text = $"Modo: {Variables_Generales.API_MODE}  |  V1.5 Shell{dpiInfo}"
        ' El entorno puede cambiar de ancho al cambiar el modo -> reposicionar
        PosicionarHeaderDerecha()
    End Sub

    Private Sub ActualizarUsuarioHeader()
        ' An empty or blank user shows "Sin usuario".
        Dim usuario = If(String.IsNullOrWhiteSpace(Variables_Generales.Usuario), "Sin usuario", Variables_Generales.Usuario)
        Dim rol As String = ""
        Try
            ' The role comes from the "Rol" column of the first permissions row. A missing table,
            ' column or row, or a DBNull value, leaves the header without a role.
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso
               Variables_Generales.Usuario_Permisos.Rows.Count > 0 AndAlso
               Variables_Generales.Usuario_Permisos.Columns.Contains("Rol") Then
                Dim val = Variables_Generales.Usuario_Permisos.Rows(0)("Rol")
                If val IsNot Nothing AndAlso val IsNot DBNull.Value Then
                    rol = Convert.ToString(val).Trim()
                End If
            End If
        Catch
        End Try

        LblUsuarioHeader.Text = If(rol.Length > 0,
                                    $"👤 {usuario}  ·  {rol}",
                                    $"👤 {usuario}")
        ' El nombre del usuario cambia de ancho al alternar entre usuarios -> reposicionar
        PosicionarHeaderDerecha()

        ' El usuario cambio: re-evaluar si tiene permiso para ver Notificaciones
        AplicarVisibilidadNotificaciones()
    End Sub

    ' Reposiciona el bloque derecho del header (BtnCambiarUsuario + LblEntorno + LblUsuarioHeader)
    ' centrado verticalmente y pegado al borde derecho. Se invoca cuando el contenido cambia
    ' (cambio de entorno / usuario) o el header cambia de tamano. Al ser PanelHeaderDerecha un
    ' FlowLayoutPanel RightToLeft, el orden entre los 3 controles queda fijo (no se pisan).
    Private Sub PosicionarHeaderDerecha()
        Try
            If PanelHeader Is Nothing OrElse PanelHeaderDerecha Is Nothing Then Return
            Dim alto = PanelHeaderDerecha.PreferredSize.Height
            ' The padding centers the block vertically with integer division. A block taller than
            ' the header gets 0 top padding.
            Dim padTop = Math.Max(0, (PanelHeader.ClientSize.Height - alto) \ 2)
            ' El padding derecho de 16 mantiene el boton separado del borde derecho.
            PanelHeaderDerecha.Padding = New Padding(0, padTop, 16, 0)
            ' LblTitulo sits at an absolute position. BringToFront keeps the right-hand block
            ' drawn above the title when the header gets narrow.
            PanelHeaderDerecha.BringToFront()
        Catch
            ' Silencioso por si llega a invocarse durante el constructor antes de inicializar
        End Try
    End Sub

    Private Sub BtnCambiarUsuario_Click(sender As Object, e As EventArgs) Handles BtnCambiarUsuario.Click
        Try
            Using frm As New FrmCambioUsuarioV15(False)
                If frm.ShowDialog(Me) = DialogResult.OK Then
                    ActualizarUsuarioHeader()
                    CerrarFormularioEmbebido()
                    AbrirHome()
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Error en cambio de usuario: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Embebe un formulario en PanelContent (reemplazando al actual) y resalta el
    ' boton de navegacion asociado.
    Private Sub AbrirFormularioEmbebido(frm As Form, botonNav As Button)
        Try
            CerrarFormularioEmbebido()
            ' The welcome panel is hidden rather than removed. MostrarBienvenida shows it again.
            If PanelBienvenida IsNot Nothing Then PanelBienvenida.Visible = False

            ' Pausar el repintado del contenedor mientras creamos el formulario
            ' embebido. Sin esto el usuario ve parpadeos de redibujo.
            SendMessage(PanelContent.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
            Try
                ' Setup del form ANTES de agregarlo al contenedor (mismo patron que v1.0)
                frm.TopLevel = False
                frm.FormBorderStyle = FormBorderStyle.None
                frm.Dock = DockStyle.Fill

                ' Agregar al contenedor DESPUES de configurar
                PanelContent.Controls.Add(frm)
                ' BringToFront makes the embedded form dock last inside PanelContent. LblVersion
                ' (Dock=Bottom) therefore keeps its strip, and the form fills the space above it.
                frm.BringToFront()
                frm.Show()
            Finally
                SendMessage(PanelContent.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
                ' Re-enabling redraw does not repaint by itself. Refresh draws the new content at
                ' once.
                PanelContent.Refresh()
            End Try

            ' The shell owns the form from here on. The next CerrarFormularioEmbebido removes,
            ' closes and disposes it.
            _currentEmbeddedForm = frm
            SetActiveNavButton(botonNav)
        Catch ex As Exception
            MessageBox.Show("Error abriendo formulario: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CerrarFormularioEmbebido()
        If _currentEmbeddedForm IsNot Nothing Then
            ' The field is cleared before Close so that the FormClosed handler in
            ' AbrirVentaDesdePlano sees that its venta is no longer current. A venta closed by
            ' navigating away therefore does not reopen the plano; only a venta that closes itself
            ' while still embedded brings the plano back.
            Dim viejo = _currentEmbeddedForm
            _currentEmbeddedForm = Nothing
            Try
                PanelContent.Controls.Remove(viejo)
                ' Close and Dispose are skipped for a form that has already been disposed.
                If Not viejo.IsDisposed Then
                    viejo.Close()
                    viejo.Dispose()
                End If
            Catch
            End Try
        End If
    End Sub

    ' Resalta el boton activo pintado con el color primario del tema
    Private Sub SetActiveNavButton(btn As Button)
        Dim colorNormal As Color = Color.FromArgb(52, 73, 94)
        Dim colorActivo As Color
        Try
            colorActivo = CallaviaStyleManager.Instance.ObtenerColor(
                CallaviaStyleManager.Instance.ObtenerTemaActual(), TypeDefinitions.CallaviaElementType.Boton)
        Catch
            colorActivo = Color.FromArgb(41, 128, 185)
        End Try

        ' Only these six buttons are reset to the normal color. Any other button keeps the color
        ' it already had.
        For Each b In {BtnHome, BtnReferencias, BtnInventario, BtnGestion, BtnFinanciero, BtnConfigDesarrollo}
            If b IsNot Nothing Then b.BackColor = colorNormal
        Next

        ' BtnVolverV1 es navegacion/salida, no contextual -> queda siempre rojo
        If btn IsNot Nothing AndAlso btn IsNot BtnVolverV1 Then
            btn.BackColor = colorActivo
        End If
        _activeNavButton = btn
    End Sub

    Private Sub MostrarBienvenida()
        CerrarFormularioEmbebido()
        If PanelBienvenida IsNot Nothing Then PanelBienvenida.Visible = True
        SetActiveNavButton(Nothing)
    End Sub

    Private Sub BtnReferencias_Click(sender As Object, e As EventArgs) Handles BtnReferencias.Click
        _referenciasExpandido = Not _referenciasExpandido
        LayoutNavLateral()
        RefrescarResaltadoNavActivo()
    End Sub

    Private Sub BtnGestion_Click(sender As Object, e As EventArgs) Handles BtnGestion.Click
        _gestionExpandido = Not _gestionExpandido
        LayoutNavLateral()
        RefrescarResaltadoNavActivo()
    End Sub

    ' Re-aplica el color del nav-active al boton del modulo actual despues de un toggle,
    ' para que su resaltado no desaparezca hasta la proxima apertura.
    Private Sub RefrescarResaltadoNavActivo()
        ' Toggling a group only moves buttons around. This call paints the active module's button
        ' again.
        If _activeNavButton IsNot Nothing Then
            SetActiveNavButton(_activeNavButton)
        End If
    End Sub

    Private Sub BtnRefProductos_Click(sender As Object, e As EventArgs) Handles BtnRefProductos.Click
        Try
            Dim frm As New FrmProductosV15()
            AbrirFormularioEmbebido(frm, BtnReferencias)
            _referenciasExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Productos V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnRefAlquiler_Click(sender As Object, e As EventArgs) Handles BtnRefAlquiler.Click
        Try
            Dim frm As New FrmArticulosAlquilerV15()
            AbrirFormularioEmbebido(frm, BtnReferencias)
            _referenciasExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo artículos de alquiler: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnRefInsumos_Click(sender As Object, e As EventArgs) Handles BtnRefInsumos.Click
        Try
            Dim frm As New FrmInsumosV15()
            AbrirFormularioEmbebido(frm, BtnReferencias)
            _referenciasExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Insumos: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnGesUsuarios_Click(sender As Object, e As EventArgs) Handles BtnGesUsuarios.Click
        Try
            Dim frm As New FrmUsuariosV15()
            AbrirFormularioEmbebido(frm, BtnGestion)
            _gestionExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Usuarios V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnGesClientes_Click(sender As Object, e As EventArgs) Handles BtnGesClientes.Click
        Try
            Dim frm As New FrmClientesV15()
            AbrirFormularioEmbebido(frm, BtnGestion)
            _gestionExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Clientes V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnGesCategorias_Click(sender As Object, e As EventArgs) Handles BtnGesCategorias.Click
        Try
            Dim frm As New FrmGestion_CategoriasV15()
            AbrirFormularioEmbebido(frm, BtnGestion)
            _gestionExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Categorias V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Calcula la altura del PanelSubGestion en base a si el boton de Notificaciones
    ' esta visible (depende de si el usuario actual tiene rol para verla). Cuando
    ' esta visible la altura pasa de 4 a 5 sub-items.
    Private Function AlturaPanelSubGestion() As Integer
        ' 4 × 42 + 10 = 178 without Notificaciones, and 5 × 42 + 10 = 220 with it.
        Try
            If BtnGesNotificaciones IsNot Nothing AndAlso _notificacionesVisible Then
                Return ALTURA_PANEL_SUB_GEST_CON_NOTIF
            End If
        Catch
        End Try
        Return ALTURA_PANEL_SUB_GEST
    End Function

    ' Evalua si el usuario logueado tiene permiso para ver el boton "Notificaciones"
    ' y reposiciona el menu si cambio el alto del PanelSubGestion. Se invoca cada vez
    ' que se actualiza el usuario del header.
    Private Sub AplicarVisibilidadNotificaciones()
        Try
            If BtnGesNotificaciones Is Nothing Then Return
            Dim estabaVisible As Boolean = _notificacionesVisible
            _notificacionesVisible = NotificacionesPropietarioService.PuedeVerBandeja()
            BtnGesNotificaciones.Visible = _notificacionesVisible
            ' The nav is laid out again only if visibility actually changed while Gestión is open.
            ' A closed panel picks up the new height on its next layout.
            If estabaVisible <> _notificacionesVisible AndAlso _gestionExpandido Then
                LayoutNavLateral()
            End If
        Catch
            Try
                ' If the permission check fails, the button is hidden.
                _notificacionesVisible = False
                BtnGesNotificaciones.Visible = False
            Catch
            End Try
        End Try
    End Sub

    Private Sub BtnGesNotificaciones_Click(sender As Object, e As EventArgs) Handles BtnGesNotificaciones.Click
        Try
            Dim frm As New FrmNotificacionesV15()
            AbrirFormularioEmbebido(frm, BtnGestion)
            _gestionExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Notificaciones: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnGesCapacitacion_Click(sender As Object, e As EventArgs) Handles BtnGesCapacitacion.Click
        Try
            Dim frm As New FrmCapacitacionV15()
            AbrirFormularioEmbebido(frm, BtnGestion)
            _gestionExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Capacitación: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' --- Handlers de Inventario ---

    Private Sub BtnInventario_Click(sender As Object, e As EventArgs) Handles BtnInventario.Click
        _inventarioExpandido = Not _inventarioExpandido
        LayoutNavLateral()
    End Sub

    Private Sub BtnInvInventario_Click(sender As Object, e As EventArgs) Handles BtnInvInventario.Click
        Try
            _inventarioExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmInventarioHubV15()
            AbrirFormularioEmbebido(frm, BtnInventario)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Inventario V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnInvMovimientos_Click(sender As Object, e As EventArgs) Handles BtnInvMovimientos.Click
        Try
            _inventarioExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmMovInventarioV15()
            AbrirFormularioEmbebido(frm, BtnInventario)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Movimientos de Inventario V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnInvVerificacion_Click(sender As Object, e As EventArgs) Handles BtnInvVerificacion.Click
        Try
            _inventarioExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmVerificacionInventarioV15()
            AbrirFormularioEmbebido(frm, BtnInventario)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Verificacion de Inventario V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnInvAsignador_Click(sender As Object, e As EventArgs) Handles BtnInvAsignador.Click
        Try
            _inventarioExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmAsignadorMasivoV15()
            AbrirFormularioEmbebido(frm, BtnInventario)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Asignacion Masiva V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' --- Handlers de Financiero ---

    Private Sub BtnFinanciero_Click(sender As Object, e As EventArgs) Handles BtnFinanciero.Click
        _financieroExpandido = Not _financieroExpandido
        LayoutNavLateral()
        RefrescarResaltadoNavActivo()
    End Sub

    Private Sub BtnFinEgresos_Click(sender As Object, e As EventArgs) Handles BtnFinEgresos.Click
        Try
            _financieroExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmEgresosV15()
            AbrirFormularioEmbebido(frm, BtnFinanciero)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Egresos V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnFinIngresos_Click(sender As Object, e As EventArgs) Handles BtnFinIngresos.Click
        Try
            _financieroExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmIngresosV15()
            AbrirFormularioEmbebido(frm, BtnFinanciero)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Ingresos V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnFinCreditos_Click(sender As Object, e As EventArgs) Handles BtnFinCreditos.Click
        Try
            _financieroExpandido = False
            LayoutNavLateral()
            Dim frm As New FrmCreditosV15()
            AbrirFormularioEmbebido(frm, BtnFinanciero)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Creditos V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnPedidosPanel_Click(sender As Object, e As EventArgs) Handles BtnPedidosPanel.Click
        _pedidosExpandido = Not _pedidosExpandido
        LayoutNavLateral()
        RefrescarResaltadoNavActivo()
    End Sub

    Private Sub BtnPedPlanoSalon_Click(sender As Object, e As EventArgs) Handles BtnPedPlanoSalon.Click
        Try
            ' A new plano is built each time, so each instance carries its own VentaSolicitada
            ' subscription.
            AbrirFormularioEmbebido(CrearPlanoSalon(), BtnPedidosPanel)
            _pedidosExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Plano de Salón: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnAyuda_Click(sender As Object, e As EventArgs) Handles BtnAyuda.Click
        _ayudaExpandido = Not _ayudaExpandido
        LayoutNavLateral()
        RefrescarResaltadoNavActivo()
    End Sub

    ' Lanza la herramienta de ayuda remota (ver Funciones.LanzarAyudaRemota).
    Private Sub BtnAyudaRemota_Click(sender As Object, e As EventArgs) Handles BtnAyudaRemota.Click
        Try
            Funciones.LanzarAyudaRemota()
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir Ayuda Remota: " & ex.Message, "Ayuda remota",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ' Busca y aplica actualizaciones via UpdateService. En instalaciones portables solo
    ' informa; si la actualizacion requiere reinicio, reinicia la aplicacion.
    Private Async Sub BtnAyudaActualizar_Click(sender As Object, e As EventArgs) Handles BtnAyudaActualizar.Click
        Dim serv = UpdateService.Instance
        ' The button stays disabled until the check finishes, so a second click cannot start
        ' another check during the await.
        BtnAyudaActualizar.Enabled = False
        Dim textoOriginal As String = BtnAyudaActualizar.Text
        BtnAyudaActualizar.Text = "     Comprobando..."

        Try
            Dim checkResult = Await serv.CheckForUpdateAsync()
            ' The window may have closed during the await. No dialog is shown on a disposed form.
            If Me.IsDisposed Then Return

            Select Case serv.CurrentState
                Case UpdateState.UpdateAvailable
                    ' Portable: ClickOnce no lo soporta -> solo informar (descarga manual).
                    If PortableModeHelper.EsPortable() Then
                        MessageBox.Show(
                            checkResult.Message & Environment.NewLine & Environment.NewLine &
                            "Esta instalación es PORTABLE (sin actualización automática): " &
                            "descarga el paquete nuevo desde descargas.example con el " &
                            "navegador, cierra Callavia y reemplaza el contenido de la carpeta " &
                            "de la aplicación.",
                            "Actualización disponible",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
                        Return
                    End If

                    Dim respuesta As DialogResult = MessageBox.Show(
                        checkResult.Message & Environment.NewLine & Environment.NewLine &
                        "¿Deseas actualizar ahora?",
                        "Actualización disponible",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Information)

                    If respuesta = DialogResult.Yes Then
                        BtnAyudaActualizar.Text = "     Actualizando..."
                        Dim aplicada As Boolean = Await serv.ApplyUpdateAsync()
                        ' Restart happens only when the update was applied and the service asks
                        ' for a restart. Any other successful state leaves the app running.
                        If aplicada AndAlso serv.CurrentState = UpdateState.RestartRequired Then
                            ' Reiniciar para que la nueva version cargue desde cero.
                            AplicarActualizacionConReinicioV15()
                        ElseIf serv.CurrentState = UpdateState.Error Then
                            MessageBox.Show(
                                If(serv.LastResult IsNot Nothing, serv.LastResult.Message, "Error al aplicar la actualización."),
                                "Error",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
                        End If
                    End If

                Case UpdateState.NoUpdate
                    MessageBox.Show(checkResult.Message, "Actualización", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case UpdateState.Error
                    MessageBox.Show(checkResult.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Select
        Catch ex As Exception
            If Not Me.IsDisposed Then
                MessageBox.Show(String.Format("Error: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' Button text, enabled state and service state are restored only if the window still
            ' exists.
            If Not Me.IsDisposed Then
                BtnAyudaActualizar.Enabled = True
                BtnAyudaActualizar.Text = textoOriginal
                serv.ResetState()
            End If
        End Try
    End Sub

    ' Tras aplicar una actualizacion fuerza Application.Restart (si la app esta desplegada
    ' por ClickOnce) para que cargue desde cero y no haya modulos viejos en memoria.
    Private Sub AplicarActualizacionConReinicioV15()
        ' Application.Restart is used only for ClickOnce deployments. Return skips the
        ' manual-close fallback after a successful Restart.
        If ApplicationDeployment.IsNetworkDeployed Then
            Try
                MessageBox.Show("Actualización aplicada. La aplicación se reiniciará.",
                                "Listo",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Application.Restart()
                Return
            Catch ex As Exception
                ' Si Restart falla, caer al cierre manual de abajo
            End Try
        End If

        ' Fallback (no desplegado por ClickOnce o Restart fallo): cierre manual sin reabrir.
        MessageBox.Show("Actualización aplicada. La aplicación se cerrará y será necesario volverla a abrir.",
                        "Reinicio manual requerido",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
        ' Exit closes the app without reopening it. The user has to start it again.
        Application.Exit()
    End Sub

    Private Sub BtnHome_Click(sender As Object, e As EventArgs) Handles BtnHome.Click
        AbrirHome()
    End Sub

    ' Abre el formulario de inicio (POS en TD/AM, Plano de Salón en el resto)
    ' y lo marca como activo en el nav lateral. Usado tanto por BtnHome
    ' como por el cambio de usuario para que el inicio sea deterministico.
    Private Sub AbrirHome()
        Try
            ' Select Case follows Option Compare Text, so the AM/TD match ignores case. Every
            ' other mode opens the plano.
            Select Case Variables_Generales.Modo_Instalador
                Case "AM", "TD"
                    AbrirFormularioEmbebido(New FrmVentaV15(), BtnHome)
                Case Else
                    AbrirFormularioEmbebido(CrearPlanoSalon(), BtnHome)
            End Select
        Catch ex As Exception
            MessageBox.Show("Error abriendo Inicio: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Crea una instancia de Plano de Salón conectada a FrmVentaV15: cuando el plano
    ' solicita una venta se abre el POS para la mesa indicada (o sin mesa).
    Private Function CrearPlanoSalon() As FrmPlanoSalonV15
        Dim plano As New FrmPlanoSalonV15()
        AddHandler plano.VentaSolicitada, AddressOf AbrirVentaDesdePlano
        Return plano
    End Function

    ''' <summary>
    ''' Nothing for mesaNumero opens the POS without a table.
    ''' </summary>
    Private Sub AbrirVentaDesdePlano(mesaNumero As Integer?)
        Try
            Dim venta As New FrmVentaV15(mesaNumero)
            ' Al cerrarse la venta, si sigue siendo el formulario embebido, se restaura el plano.
            AddHandler venta.FormClosed, Sub()
                                             If _currentEmbeddedForm Is venta Then
                                                 AbrirFormularioEmbebido(CrearPlanoSalon(), BtnHome)
                                             End If
                                         End Sub
            ' The venta is highlighted under Pedidos. The plano it returns to is highlighted under
            ' Home.
            AbrirFormularioEmbebido(venta, BtnPedidosPanel)
        Catch ex As Exception
            MessageBox.Show("Error abriendo la venta: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnPedRemotos_Click(sender As Object, e As EventArgs) Handles BtnPedRemotos.Click
        Try
            Dim frm As New FrmPedidosRemotosV15()
            AbrirFormularioEmbebido(frm, BtnPedidosPanel)
            _pedidosExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Pedidos desde Panel: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub BtnRubros_Click(sender As Object, e As EventArgs) Handles BtnRubros.Click
        Try
            Dim frm As New FrmRubrosV15()
            AbrirFormularioEmbebido(frm, BtnFinanciero)
            _financieroExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Rubros V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnFinArqueo_Click(sender As Object, e As EventArgs) Handles BtnFinArqueo.Click
        Try
            Dim frm As New FrmArqueoV15()
            AbrirFormularioEmbebido(frm, BtnFinanciero)
            _financieroExpandido = False
            LayoutNavLateral()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Arqueo V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnConfigGeneral_Click(sender As Object, e As EventArgs) Handles BtnConfigGeneral.Click
        Try
            Dim frm As New FrmConfiguracionGeneral()
            AbrirFormularioEmbebido(frm, BtnConfigGeneral)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Config General: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnConfigDesarrollo_Click(sender As Object, e As EventArgs) Handles BtnConfigDesarrollo.Click
        Try
            Dim frm As New FrmConfigDesarrolloV15()
            AbrirFormularioEmbebido(frm, BtnConfigDesarrollo)
        Catch ex As Exception
            MessageBox.Show("Error abriendo Config Desarrollo V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnVolverV1_Click(sender As Object, e As EventArgs) Handles BtnVolverV1.Click
        CerrarFormularioEmbebido()
        Me.Close()
    End Sub

    ' Cerrar VentanaPrincipalV15 = app termina (es ventana principal)
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' The embedded form is closed first, then the remote listeners are stopped. Each step has
        ' its own Try so one failure does not skip the others.
        CerrarFormularioEmbebido()
        ' Apagar listener de pedidos antes de cerrar
        Try
            RemoveHandler RemoteOrderService.Instance.NewOrderReceived, AddressOf OnPedidoRemotoRecibido
            RemoteOrderService.Instance.Stop()
        Catch
        End Try
        Try
            ' The inbox handlers are removed before Stop, so a late item cannot call Invoke on a
            ' window that is closing.
            RemoveHandler RemoteInboxSyncService.Instance.EgresoRecibido, AddressOf OnEgresoSyncRecibido
            RemoveHandler RemoteInboxSyncService.Instance.MovInventarioRecibido, AddressOf OnMovInvSyncRecibido
            RemoteInboxSyncService.Instance.Stop()
            ' Closed, the window shows no notification still waiting in its debounce timers.
            _egresoDebounceTimer.Stop() : _movInvDebounceTimer.Stop()
        Catch
        End Try
        MyBase.OnFormClosing(e)
    End Sub

End Class
