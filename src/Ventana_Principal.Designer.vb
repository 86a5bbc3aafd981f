Partial Class Ventana_Principal
    Inherits System.Windows.Forms.Form

    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PanelDesarrolloToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestLayoutInsumosToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArrangeIconsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewWindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Ventas As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintSetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents EditMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolBarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Ventana_Principal))
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintSetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolBarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReferenciasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductosToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tsp_Insumos = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tsp_Insumos_Asigandos = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.Tsp_Inventario = New System.Windows.Forms.ToolStripMenuItem()
        Me.MovimientosInventarioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VerificacionInventarioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.Configuracion_InventarioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IngresosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FacturasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreditosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.EgresosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RubrosEgresosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ArqueoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.PresupuestoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConsolidadoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ControlCajaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EstadoDeResultadosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GestionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClientesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FidelizacionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.UsuariosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UsuariosNewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotificacionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProgresoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConfiguracionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfiguracionDesarrolloToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewWindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArrangeIconsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ActualizarSoftwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AyudaRemotaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelDesarrolloToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestLayoutInsumosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Ventas = New System.Windows.Forms.ToolStripButton()
        Me.Cajon = New System.Windows.Forms.ToolStripButton()
        Me.Login = New System.Windows.Forms.ToolStripButton()
        Me.Lista_Domicilios = New System.Windows.Forms.DataGridView()
        Me.Domicilio_Pendiente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Valor_Domicilio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Confirmado = New System.Windows.Forms.Button()
        Me.Logo = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Usuario = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_Rol = New System.Windows.Forms.TextBox()
        Me.PanelEntorno = New System.Windows.Forms.Panel()
        Me.LblEntorno = New System.Windows.Forms.Label()
        Me.ChkModoDesarrollo = New System.Windows.Forms.CheckBox()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.Mesa00 = New System.Windows.Forms.Button()
        Me.Mesa01 = New System.Windows.Forms.Button()
        Me.Mesa02 = New System.Windows.Forms.Button()
        Me.Mesa03 = New System.Windows.Forms.Button()
        Me.Mesa04 = New System.Windows.Forms.Button()
        Me.Mesa05 = New System.Windows.Forms.Button()
        Me.Mesa06 = New System.Windows.Forms.Button()
        Me.Mesa07 = New System.Windows.Forms.Button()
        Me.Mesa08 = New System.Windows.Forms.Button()
        Me.Mesa09 = New System.Windows.Forms.Button()
        Me.Mesa10 = New System.Windows.Forms.Button()
        Me.Mesa11 = New System.Windows.Forms.Button()
        Me.Mesa12 = New System.Windows.Forms.Button()
        Me.Mesa13 = New System.Windows.Forms.Button()
        Me.Mesa14 = New System.Windows.Forms.Button()
        Me.Mesa15 = New System.Windows.Forms.Button()
        Me.Mesa16 = New System.Windows.Forms.Button()
        Me.Mesa17 = New System.Windows.Forms.Button()
        Me.Mesa18 = New System.Windows.Forms.Button()
        Me.Mesa19 = New System.Windows.Forms.Button()
        Me.Mesa20 = New System.Windows.Forms.Button()
        Me.Mesa21 = New System.Windows.Forms.Button()
        Me.Mesa22 = New System.Windows.Forms.Button()
        Me.Mesa23 = New System.Windows.Forms.Button()
        Me.Mesa24 = New System.Windows.Forms.Button()
        Me.Mesa25 = New System.Windows.Forms.Button()
        Me.Mesa26 = New System.Windows.Forms.Button()
        Me.Mesa27 = New System.Windows.Forms.Button()
        Me.Mesa28 = New System.Windows.Forms.Button()
        Me.Mesa29 = New System.Windows.Forms.Button()
        Me.Mesa30 = New System.Windows.Forms.Button()
        Me.Mesa31 = New System.Windows.Forms.Button()
        Me.Mesa32 = New System.Windows.Forms.Button()
        Me.Mesa33 = New System.Windows.Forms.Button()
        Me.Mesa34 = New System.Windows.Forms.Button()
        Me.Mesa35 = New System.Windows.Forms.Button()
        Me.Mesa36 = New System.Windows.Forms.Button()
        Me.Mesa37 = New System.Windows.Forms.Button()
        Me.Mesa38 = New System.Windows.Forms.Button()
        Me.Mesa39 = New System.Windows.Forms.Button()
        Me.Mesa40 = New System.Windows.Forms.Button()
        Me.Mesa41 = New System.Windows.Forms.Button()
        Me.Mesa42 = New System.Windows.Forms.Button()
        Me.Mesa43 = New System.Windows.Forms.Button()
        Me.Mesa44 = New System.Windows.Forms.Button()
        Me.Mesa45 = New System.Windows.Forms.Button()
        Me.Mesa46 = New System.Windows.Forms.Button()
        Me.Mesa47 = New System.Windows.Forms.Button()
        Me.Mesa48 = New System.Windows.Forms.Button()
        Me.Mesa49 = New System.Windows.Forms.Button()
        Me.Mesa50 = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        CType(Me.Lista_Domicilios, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEntorno.SuspendLayout()
        Me.SuspendLayout()
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.EditMenu, Me.ViewMenu, Me.ToolsMenu, Me.ReferenciasToolStripMenuItem, Me.IngresosToolStripMenuItem, Me.GestionToolStripMenuItem, Me.WindowsMenu, Me.HelpMenu})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.MdiWindowListItem = Me.WindowsMenu
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(1440, 24)
        Me.MenuStrip.TabIndex = 0
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.ToolStripSeparator3, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripSeparator4, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.PrintSetupToolStripMenuItem, Me.ToolStripSeparator5, Me.ExitToolStripMenuItem})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Text = "&Archivo"
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Text = "&Nuevo"
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Text = "&Abrir"
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Text = "&Guardar"
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Text = "Guardar &como"
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Text = "&Imprimir"
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Text = "&Vista previa de impresion"
        Me.PrintSetupToolStripMenuItem.Name = "PrintSetupToolStripMenuItem"
        Me.PrintSetupToolStripMenuItem.Text = "Configurar impresion"
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "&Salir"
        Me.EditMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.ToolStripSeparator6, Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ToolStripSeparator7, Me.SelectAllToolStripMenuItem})
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Text = "&Editar"
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.Text = "&Deshacer"
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.Text = "&Rehacer"
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.Text = "Cor&tar"
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Text = "&Copiar"
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Text = "&Pegar"
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Text = "&Seleccionar todo"
        Me.ViewMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolBarToolStripMenuItem, Me.StatusBarToolStripMenuItem})
        Me.ViewMenu.Name = "ViewMenu"
        Me.ViewMenu.Text = "&Ver"
        Me.ToolBarToolStripMenuItem.Checked = True
        Me.ToolBarToolStripMenuItem.CheckOnClick = True
        Me.ToolBarToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolBarToolStripMenuItem.Name = "ToolBarToolStripMenuItem"
        Me.ToolBarToolStripMenuItem.Text = "&Barra de herramientas"
        Me.StatusBarToolStripMenuItem.Checked = True
        Me.StatusBarToolStripMenuItem.CheckOnClick = True
        Me.StatusBarToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StatusBarToolStripMenuItem.Name = "StatusBarToolStripMenuItem"
        Me.StatusBarToolStripMenuItem.Text = "Barra de &estado"
        Me.ToolsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem})
        Me.ToolsMenu.Name = "ToolsMenu"
        Me.ToolsMenu.Text = "&Herramientas"
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Text = "&Opciones"
        Me.ReferenciasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProductosToolStripMenuItem1, Me.Tsp_Insumos, Me.Tsp_Insumos_Asigandos, Me.ToolStripSeparator12, Me.Tsp_Inventario, Me.MovimientosInventarioToolStripMenuItem, Me.VerificacionInventarioToolStripMenuItem, Me.ToolStripSeparator14, Me.Configuracion_InventarioToolStripMenuItem})
        Me.ReferenciasToolStripMenuItem.Name = "ReferenciasToolStripMenuItem"
        Me.ReferenciasToolStripMenuItem.Text = "&Referencias"
        Me.ProductosToolStripMenuItem1.Name = "ProductosToolStripMenuItem1"
        Me.ProductosToolStripMenuItem1.Text = "Productos"
        Me.Tsp_Insumos.Name = "Tsp_Insumos"
        Me.Tsp_Insumos.Text = "Insumos"
        Me.Tsp_Insumos_Asigandos.Name = "Tsp_Insumos_Asigandos"
        Me.Tsp_Insumos_Asigandos.Text = "Insumos Asignados"
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.Tsp_Inventario.Name = "Tsp_Inventario"
        Me.Tsp_Inventario.Text = "Inventario"
        Me.MovimientosInventarioToolStripMenuItem.Name = "MovimientosInventarioToolStripMenuItem"
        Me.MovimientosInventarioToolStripMenuItem.Text = "Movimientos Inventario"
        Me.VerificacionInventarioToolStripMenuItem.Name = "VerificacionInventarioToolStripMenuItem"
        Me.VerificacionInventarioToolStripMenuItem.Text = "Verificacion Inventario"
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.Configuracion_InventarioToolStripMenuItem.Name = "Configuracion_InventarioToolStripMenuItem"
        Me.Configuracion_InventarioToolStripMenuItem.Text = "Configuracion Inventario"
        Me.IngresosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FacturasToolStripMenuItem, Me.CreditosToolStripMenuItem, Me.ToolStripSeparator9, Me.EgresosToolStripMenuItem, Me.RubrosEgresosToolStripMenuItem, Me.ToolStripSeparator10, Me.ArqueoToolStripMenuItem, Me.ToolStripSeparator15, Me.PresupuestoToolStripMenuItem, Me.ConsolidadoToolStripMenuItem, Me.ControlCajaToolStripMenuItem, Me.EstadoDeResultadosToolStripMenuItem})
        Me.IngresosToolStripMenuItem.Name = "IngresosToolStripMenuItem"
        Me.IngresosToolStripMenuItem.Text = "&Finanzas"
        Me.FacturasToolStripMenuItem.Name = "FacturasToolStripMenuItem"
        Me.FacturasToolStripMenuItem.Text = "&Ingresos"
        Me.CreditosToolStripMenuItem.Name = "CreditosToolStripMenuItem"
        Me.CreditosToolStripMenuItem.Text = "&Creditos-Pagos Multiples"
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.EgresosToolStripMenuItem.Name = "EgresosToolStripMenuItem"
        Me.EgresosToolStripMenuItem.Text = "Egresos"
        Me.RubrosEgresosToolStripMenuItem.Name = "RubrosEgresosToolStripMenuItem"
        Me.RubrosEgresosToolStripMenuItem.Text = "Rubros Egresos"
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ArqueoToolStripMenuItem.Name = "ArqueoToolStripMenuItem"
        Me.ArqueoToolStripMenuItem.Text = "Arqueo"
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.PresupuestoToolStripMenuItem.Name = "PresupuestoToolStripMenuItem"
        Me.PresupuestoToolStripMenuItem.Text = "Presupuesto"
        Me.PresupuestoToolStripMenuItem.Visible = False
        Me.ConsolidadoToolStripMenuItem.Name = "ConsolidadoToolStripMenuItem"
        Me.ConsolidadoToolStripMenuItem.Text = "Consolidado"
        Me.ConsolidadoToolStripMenuItem.Visible = False
        Me.ControlCajaToolStripMenuItem.Name = "ControlCajaToolStripMenuItem"
        Me.ControlCajaToolStripMenuItem.Text = "Control Caja"
        Me.ControlCajaToolStripMenuItem.Visible = False
        Me.EstadoDeResultadosToolStripMenuItem.Name = "EstadoDeResultadosToolStripMenuItem"
        Me.EstadoDeResultadosToolStripMenuItem.Text = "Estado de Resultados"
        Me.EstadoDeResultadosToolStripMenuItem.Visible = False
        Me.GestionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClientesToolStripMenuItem, Me.FidelizacionToolStripMenuItem, Me.ToolStripSeparator13, Me.UsuariosToolStripMenuItem, Me.UsuariosNewToolStripMenuItem, Me.NotificacionesToolStripMenuItem, Me.ProgresoToolStripMenuItem, Me.ToolStripSeparator11, Me.ConfiguracionToolStripMenuItem, Me.ConfiguracionDesarrolloToolStripMenuItem})
        Me.GestionToolStripMenuItem.Name = "GestionToolStripMenuItem"
        Me.GestionToolStripMenuItem.Text = "&Gestion"
        Me.ClientesToolStripMenuItem.Name = "ClientesToolStripMenuItem"
        Me.ClientesToolStripMenuItem.Text = "Clientes"
        Me.FidelizacionToolStripMenuItem.Name = "FidelizacionToolStripMenuItem"
        Me.FidelizacionToolStripMenuItem.Text = "Fidelizacion"
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.UsuariosToolStripMenuItem.Name = "UsuariosToolStripMenuItem"
        Me.UsuariosToolStripMenuItem.Text = "Usuarios"
        Me.UsuariosNewToolStripMenuItem.Name = "UsuariosNewToolStripMenuItem"
        Me.UsuariosNewToolStripMenuItem.Text = "Usuarios (Nuevo)"
        Me.NotificacionesToolStripMenuItem.Name = "NotificacionesToolStripMenuItem"
        Me.NotificacionesToolStripMenuItem.Text = "Notificaciones"
        Me.ProgresoToolStripMenuItem.Name = "ProgresoToolStripMenuItem"
        Me.ProgresoToolStripMenuItem.Text = "Progreso"
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ConfiguracionToolStripMenuItem.Name = "ConfiguracionToolStripMenuItem"
        Me.ConfiguracionToolStripMenuItem.Text = "Configuracion"
        Me.ConfiguracionDesarrolloToolStripMenuItem.Name = "ConfiguracionDesarrolloToolStripMenuItem"
        Me.ConfiguracionDesarrolloToolStripMenuItem.Text = "Configuracion General"
        Me.WindowsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewWindowToolStripMenuItem, Me.CascadeToolStripMenuItem, Me.TileVerticalToolStripMenuItem, Me.TileHorizontalToolStripMenuItem, Me.CloseAllToolStripMenuItem, Me.ArrangeIconsToolStripMenuItem})
        Me.WindowsMenu.Name = "WindowsMenu"
        Me.WindowsMenu.Text = "V&entanas"
        Me.NewWindowToolStripMenuItem.Name = "NewWindowToolStripMenuItem"
        Me.NewWindowToolStripMenuItem.Text = "&Nueva ventana"
        Me.CascadeToolStripMenuItem.Name = "CascadeToolStripMenuItem"
        Me.CascadeToolStripMenuItem.Text = "&Cascada"
        Me.TileVerticalToolStripMenuItem.Name = "TileVerticalToolStripMenuItem"
        Me.TileVerticalToolStripMenuItem.Text = "Mosaico &vertical"
        Me.TileHorizontalToolStripMenuItem.Name = "TileHorizontalToolStripMenuItem"
        Me.TileHorizontalToolStripMenuItem.Text = "Mosaico &horizontal"
        Me.CloseAllToolStripMenuItem.Name = "CloseAllToolStripMenuItem"
        Me.CloseAllToolStripMenuItem.Text = "C&errar todo"
        Me.ArrangeIconsToolStripMenuItem.Name = "ArrangeIconsToolStripMenuItem"
        Me.ArrangeIconsToolStripMenuItem.Text = "&Organizar iconos"
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.IndexToolStripMenuItem, Me.SearchToolStripMenuItem, Me.ActualizarSoftwareToolStripMenuItem, Me.AyudaRemotaToolStripMenuItem, Me.PanelDesarrolloToolStripMenuItem, Me.TestLayoutInsumosToolStripMenuItem, Me.ToolStripSeparator8, Me.AboutToolStripMenuItem})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Text = "Ay&uda"
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Text = "&Contenido"
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Text = "&Indice"
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Text = "&Buscar"
        Me.ActualizarSoftwareToolStripMenuItem.Name = "ActualizarSoftwareToolStripMenuItem"
        Me.ActualizarSoftwareToolStripMenuItem.Text = "Actualizar Software"
        Me.AyudaRemotaToolStripMenuItem.Name = "AyudaRemotaToolStripMenuItem"
        Me.AyudaRemotaToolStripMenuItem.Text = "Ayuda Remota"
        Me.PanelDesarrolloToolStripMenuItem.Name = "PanelDesarrolloToolStripMenuItem"
        Me.PanelDesarrolloToolStripMenuItem.Text = "Panel de Desarrollo"
        Me.TestLayoutInsumosToolStripMenuItem.Name = "TestLayoutInsumosToolStripMenuItem"
        Me.TestLayoutInsumosToolStripMenuItem.Text = "Test Layout Insumos"
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Text = "&Acerca de..."
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripButton, Me.OpenToolStripButton, Me.SaveToolStripButton, Me.ToolStripSeparator1, Me.PrintToolStripButton, Me.ToolStripSeparator2, Me.HelpToolStripButton, Me.Ventas, Me.Cajon, Me.Login})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1440, 25)
        Me.ToolStrip.TabIndex = 1
        Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.NewToolStripButton.Name = "NewToolStripButton"
        Me.NewToolStripButton.Text = "&Nuevo"
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Text = "&Abrir"
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Text = "&Guardar"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        Me.PrintToolStripButton.Text = "&Imprimir"
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Text = "Ayuda"
        Me.Ventas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Ventas.Name = "Ventas"
        Me.Ventas.Text = "Ventas"
        Me.Cajon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Cajon.Name = "Cajon"
        Me.Cajon.Text = "Cajon"
        Me.Login.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Login.Name = "Login"
        Me.Login.Text = "Login"
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 778)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(1440, 22)
        Me.StatusStrip.TabIndex = 2
        Me.ToolStripStatusLabel.Name = "ToolStripStatusLabel"
        Me.ToolStripStatusLabel.Text = "Estado"
        Me.Logo.BackColor = System.Drawing.Color.Transparent
        Me.Logo.Image = CType(resources.GetObject("Logo.Image"), System.Drawing.Image)
        Me.Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Logo.Location = New System.Drawing.Point(8, 52)
        Me.Logo.Name = "Logo"
        Me.Logo.Size = New System.Drawing.Size(228, 72)
        Me.Logo.TabIndex = 3
        Me.Logo.TabStop = False
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(244, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Usuario"
        Me.Txt_Usuario.ReadOnly = True
        Me.Txt_Usuario.Location = New System.Drawing.Point(296, 57)
        Me.Txt_Usuario.Name = "Txt_Usuario"
        Me.Txt_Usuario.Size = New System.Drawing.Size(150, 20)
        Me.Txt_Usuario.TabIndex = 5
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(244, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Rol"
        Me.Txt_Rol.ReadOnly = True
        Me.Txt_Rol.Location = New System.Drawing.Point(296, 89)
        Me.Txt_Rol.Name = "Txt_Rol"
        Me.Txt_Rol.Size = New System.Drawing.Size(150, 20)
        Me.Txt_Rol.TabIndex = 7
        Me.PanelEntorno.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelEntorno.Controls.Add(Me.LblEntorno)
        Me.PanelEntorno.Controls.Add(Me.ChkModoDesarrollo)
        Me.PanelEntorno.Location = New System.Drawing.Point(1192, 52)
        Me.PanelEntorno.Name = "PanelEntorno"
        Me.PanelEntorno.Size = New System.Drawing.Size(240, 40)
        Me.PanelEntorno.TabIndex = 8
        Me.PanelEntorno.Visible = False
        Me.LblEntorno.AutoSize = True
        Me.LblEntorno.Location = New System.Drawing.Point(6, 13)
        Me.LblEntorno.Name = "LblEntorno"
        Me.LblEntorno.Size = New System.Drawing.Size(110, 13)
        Me.LblEntorno.TabIndex = 9
        Me.LblEntorno.Text = "Entorno: Production"
        Me.ChkModoDesarrollo.AutoSize = True
        Me.ChkModoDesarrollo.Location = New System.Drawing.Point(140, 11)
        Me.ChkModoDesarrollo.Name = "ChkModoDesarrollo"
        Me.ChkModoDesarrollo.Size = New System.Drawing.Size(95, 17)
        Me.ChkModoDesarrollo.TabIndex = 10
        Me.ChkModoDesarrollo.Text = "Desarrollo"
        Me.Mesa00.BackgroundImage = CType(resources.GetObject("Mesa00.BackgroundImage"), System.Drawing.Image)
        Me.Mesa00.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa00.Location = New System.Drawing.Point(8, 128)
        Me.Mesa00.Name = "Mesa00"
        Me.Mesa00.Size = New System.Drawing.Size(228, 223)
        Me.Mesa00.TabIndex = 11
        Me.Mesa00.Text = "Caja"
        Me.Mesa00.UseVisualStyleBackColor = True
        Me.Mesa01.BackgroundImage = CType(resources.GetObject("Mesa01.BackgroundImage"), System.Drawing.Image)
        Me.Mesa01.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa01.Location = New System.Drawing.Point(244, 128)
        Me.Mesa01.Name = "Mesa01"
        Me.Mesa01.Size = New System.Drawing.Size(110, 100)
        Me.Mesa01.TabIndex = 12
        Me.Mesa01.Text = "1"
        Me.Mesa01.UseVisualStyleBackColor = True
        Me.Mesa02.BackgroundImage = CType(resources.GetObject("Mesa02.BackgroundImage"), System.Drawing.Image)
        Me.Mesa02.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa02.Location = New System.Drawing.Point(363, 128)
        Me.Mesa02.Name = "Mesa02"
        Me.Mesa02.Size = New System.Drawing.Size(110, 100)
        Me.Mesa02.TabIndex = 13
        Me.Mesa02.Text = "2"
        Me.Mesa02.UseVisualStyleBackColor = True
        Me.Mesa03.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa03.Location = New System.Drawing.Point(482, 128)
        Me.Mesa03.Name = "Mesa03"
        Me.Mesa03.Size = New System.Drawing.Size(110, 100)
        Me.Mesa03.TabIndex = 14
        Me.Mesa03.Text = "3"
        Me.Mesa03.UseVisualStyleBackColor = True
        Me.Mesa04.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa04.Location = New System.Drawing.Point(601, 128)
        Me.Mesa04.Name = "Mesa04"
        Me.Mesa04.Size = New System.Drawing.Size(110, 100)
        Me.Mesa04.TabIndex = 15
        Me.Mesa04.Text = "4"
        Me.Mesa04.UseVisualStyleBackColor = True
        Me.Mesa05.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa05.Location = New System.Drawing.Point(720, 128)
        Me.Mesa05.Name = "Mesa05"
        Me.Mesa05.Size = New System.Drawing.Size(110, 100)
        Me.Mesa05.TabIndex = 16
        Me.Mesa05.Text = "5"
        Me.Mesa05.UseVisualStyleBackColor = True
        Me.Mesa06.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa06.Location = New System.Drawing.Point(839, 128)
        Me.Mesa06.Name = "Mesa06"
        Me.Mesa06.Size = New System.Drawing.Size(110, 100)
        Me.Mesa06.TabIndex = 17
        Me.Mesa06.Text = "6"
        Me.Mesa06.UseVisualStyleBackColor = True
        Me.Mesa07.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa07.Location = New System.Drawing.Point(958, 128)
        Me.Mesa07.Name = "Mesa07"
        Me.Mesa07.Size = New System.Drawing.Size(110, 100)
        Me.Mesa07.TabIndex = 18
        Me.Mesa07.Text = "7"
        Me.Mesa07.UseVisualStyleBackColor = True
        Me.Mesa08.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa08.Location = New System.Drawing.Point(1077, 128)
        Me.Mesa08.Name = "Mesa08"
        Me.Mesa08.Size = New System.Drawing.Size(110, 100)
        Me.Mesa08.TabIndex = 19
        Me.Mesa08.Text = "8"
        Me.Mesa08.UseVisualStyleBackColor = True
        Me.Mesa09.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa09.Location = New System.Drawing.Point(1196, 128)
        Me.Mesa09.Name = "Mesa09"
        Me.Mesa09.Size = New System.Drawing.Size(110, 100)
        Me.Mesa09.TabIndex = 20
        Me.Mesa09.Text = "9"
        Me.Mesa09.UseVisualStyleBackColor = True
        Me.Mesa10.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa10.Location = New System.Drawing.Point(1315, 128)
        Me.Mesa10.Name = "Mesa10"
        Me.Mesa10.Size = New System.Drawing.Size(110, 100)
        Me.Mesa10.TabIndex = 21
        Me.Mesa10.Text = "10"
        Me.Mesa10.UseVisualStyleBackColor = True
        Me.Mesa11.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa11.Location = New System.Drawing.Point(244, 256)
        Me.Mesa11.Name = "Mesa11"
        Me.Mesa11.Size = New System.Drawing.Size(110, 100)
        Me.Mesa11.TabIndex = 22
        Me.Mesa11.Text = "11"
        Me.Mesa11.UseVisualStyleBackColor = True
        Me.Mesa12.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa12.Location = New System.Drawing.Point(363, 256)
        Me.Mesa12.Name = "Mesa12"
        Me.Mesa12.Size = New System.Drawing.Size(110, 100)
        Me.Mesa12.TabIndex = 23
        Me.Mesa12.Text = "12"
        Me.Mesa12.UseVisualStyleBackColor = True
        Me.Mesa13.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa13.Location = New System.Drawing.Point(482, 256)
        Me.Mesa13.Name = "Mesa13"
        Me.Mesa13.Size = New System.Drawing.Size(110, 100)
        Me.Mesa13.TabIndex = 24
        Me.Mesa13.Text = "13"
        Me.Mesa13.UseVisualStyleBackColor = True
        Me.Mesa14.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa14.Location = New System.Drawing.Point(601, 256)
        Me.Mesa14.Name = "Mesa14"
        Me.Mesa14.Size = New System.Drawing.Size(110, 100)
        Me.Mesa14.TabIndex = 25
        Me.Mesa14.Text = "14"
        Me.Mesa14.UseVisualStyleBackColor = True
        Me.Mesa15.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa15.Location = New System.Drawing.Point(720, 256)
        Me.Mesa15.Name = "Mesa15"
        Me.Mesa15.Size = New System.Drawing.Size(110, 100)
        Me.Mesa15.TabIndex = 26
        Me.Mesa15.Text = "15"
        Me.Mesa15.UseVisualStyleBackColor = True
        Me.Mesa16.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa16.Location = New System.Drawing.Point(839, 256)
        Me.Mesa16.Name = "Mesa16"
        Me.Mesa16.Size = New System.Drawing.Size(110, 100)
        Me.Mesa16.TabIndex = 27
        Me.Mesa16.Text = "16"
        Me.Mesa16.UseVisualStyleBackColor = True
        Me.Mesa17.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa17.Location = New System.Drawing.Point(958, 256)
        Me.Mesa17.Name = "Mesa17"
        Me.Mesa17.Size = New System.Drawing.Size(110, 100)
        Me.Mesa17.TabIndex = 28
        Me.Mesa17.Text = "17"
        Me.Mesa17.UseVisualStyleBackColor = True
        Me.Mesa18.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa18.Location = New System.Drawing.Point(1077, 256)
        Me.Mesa18.Name = "Mesa18"
        Me.Mesa18.Size = New System.Drawing.Size(110, 100)
        Me.Mesa18.TabIndex = 29
        Me.Mesa18.Text = "18"
        Me.Mesa18.UseVisualStyleBackColor = True
        Me.Mesa19.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa19.Location = New System.Drawing.Point(1196, 256)
        Me.Mesa19.Name = "Mesa19"
        Me.Mesa19.Size = New System.Drawing.Size(110, 100)
        Me.Mesa19.TabIndex = 30
        Me.Mesa19.Text = "19"
        Me.Mesa19.UseVisualStyleBackColor = True
        Me.Mesa20.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa20.Location = New System.Drawing.Point(1315, 256)
        Me.Mesa20.Name = "Mesa20"
        Me.Mesa20.Size = New System.Drawing.Size(110, 100)
        Me.Mesa20.TabIndex = 31
        Me.Mesa20.Text = "20"
        Me.Mesa20.UseVisualStyleBackColor = True
        Me.Mesa21.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa21.Location = New System.Drawing.Point(244, 384)
        Me.Mesa21.Name = "Mesa21"
        Me.Mesa21.Size = New System.Drawing.Size(110, 100)
        Me.Mesa21.TabIndex = 32
        Me.Mesa21.Text = "21"
        Me.Mesa21.UseVisualStyleBackColor = True
        Me.Mesa21.Visible = False
        Me.Mesa22.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa22.Location = New System.Drawing.Point(363, 384)
        Me.Mesa22.Name = "Mesa22"
        Me.Mesa22.Size = New System.Drawing.Size(110, 100)
        Me.Mesa22.TabIndex = 33
        Me.Mesa22.Text = "22"
        Me.Mesa22.UseVisualStyleBackColor = True
        Me.Mesa22.Visible = False
        Me.Mesa23.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa23.Location = New System.Drawing.Point(482, 384)
        Me.Mesa23.Name = "Mesa23"
        Me.Mesa23.Size = New System.Drawing.Size(110, 100)
        Me.Mesa23.TabIndex = 34
        Me.Mesa23.Text = "23"
        Me.Mesa23.UseVisualStyleBackColor = True
        Me.Mesa23.Visible = False
        Me.Mesa24.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa24.Location = New System.Drawing.Point(601, 384)
        Me.Mesa24.Name = "Mesa24"
        Me.Mesa24.Size = New System.Drawing.Size(110, 100)
        Me.Mesa24.TabIndex = 35
        Me.Mesa24.Text = "24"
        Me.Mesa24.UseVisualStyleBackColor = True
        Me.Mesa24.Visible = False
        Me.Mesa25.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa25.Location = New System.Drawing.Point(720, 384)
        Me.Mesa25.Name = "Mesa25"
        Me.Mesa25.Size = New System.Drawing.Size(110, 100)
        Me.Mesa25.TabIndex = 36
        Me.Mesa25.Text = "25"
        Me.Mesa25.UseVisualStyleBackColor = True
        Me.Mesa25.Visible = False
        Me.Mesa26.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa26.Location = New System.Drawing.Point(839, 384)
        Me.Mesa26.Name = "Mesa26"
        Me.Mesa26.Size = New System.Drawing.Size(110, 100)
        Me.Mesa26.TabIndex = 37
        Me.Mesa26.Text = "26"
        Me.Mesa26.UseVisualStyleBackColor = True
        Me.Mesa26.Visible = False
        Me.Mesa27.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa27.Location = New System.Drawing.Point(958, 384)
        Me.Mesa27.Name = "Mesa27"
        Me.Mesa27.Size = New System.Drawing.Size(110, 100)
        Me.Mesa27.TabIndex = 38
        Me.Mesa27.Text = "27"
        Me.Mesa27.UseVisualStyleBackColor = True
        Me.Mesa27.Visible = False
        Me.Mesa28.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa28.Location = New System.Drawing.Point(1077, 384)
        Me.Mesa28.Name = "Mesa28"
        Me.Mesa28.Size = New System.Drawing.Size(110, 100)
        Me.Mesa28.TabIndex = 39
        Me.Mesa28.Text = "28"
        Me.Mesa28.UseVisualStyleBackColor = True
        Me.Mesa28.Visible = False
        Me.Mesa29.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa29.Location = New System.Drawing.Point(1196, 384)
        Me.Mesa29.Name = "Mesa29"
        Me.Mesa29.Size = New System.Drawing.Size(110, 100)
        Me.Mesa29.TabIndex = 40
        Me.Mesa29.Text = "29"
        Me.Mesa29.UseVisualStyleBackColor = True
        Me.Mesa29.Visible = False
        Me.Mesa30.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa30.Location = New System.Drawing.Point(1315, 384)
        Me.Mesa30.Name = "Mesa30"
        Me.Mesa30.Size = New System.Drawing.Size(110, 100)
        Me.Mesa30.TabIndex = 41
        Me.Mesa30.Text = "30"
        Me.Mesa30.UseVisualStyleBackColor = True
        Me.Mesa30.Visible = False
        Me.Mesa31.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa31.Location = New System.Drawing.Point(244, 512)
        Me.Mesa31.Name = "Mesa31"
        Me.Mesa31.Size = New System.Drawing.Size(110, 100)
        Me.Mesa31.TabIndex = 42
        Me.Mesa31.Text = "31"
        Me.Mesa31.UseVisualStyleBackColor = True
        Me.Mesa31.Visible = False
        Me.Mesa32.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa32.Location = New System.Drawing.Point(363, 512)
        Me.Mesa32.Name = "Mesa32"
        Me.Mesa32.Size = New System.Drawing.Size(110, 100)
        Me.Mesa32.TabIndex = 43
        Me.Mesa32.Text = "32"
        Me.Mesa32.UseVisualStyleBackColor = True
        Me.Mesa32.Visible = False
        Me.Mesa33.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa33.Location = New System.Drawing.Point(482, 512)
        Me.Mesa33.Name = "Mesa33"
        Me.Mesa33.Size = New System.Drawing.Size(110, 100)
        Me.Mesa33.TabIndex = 44
        Me.Mesa33.Text = "33"
        Me.Mesa33.UseVisualStyleBackColor = True
        Me.Mesa33.Visible = False
        Me.Mesa34.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa34.Location = New System.Drawing.Point(601, 512)
        Me.Mesa34.Name = "Mesa34"
        Me.Mesa34.Size = New System.Drawing.Size(110, 100)
        Me.Mesa34.TabIndex = 45
        Me.Mesa34.Text = "34"
        Me.Mesa34.UseVisualStyleBackColor = True
        Me.Mesa34.Visible = False
        Me.Mesa35.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa35.Location = New System.Drawing.Point(720, 512)
        Me.Mesa35.Name = "Mesa35"
        Me.Mesa35.Size = New System.Drawing.Size(110, 100)
        Me.Mesa35.TabIndex = 46
        Me.Mesa35.Text = "35"
        Me.Mesa35.UseVisualStyleBackColor = True
        Me.Mesa35.Visible = False
        Me.Mesa36.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa36.Location = New System.Drawing.Point(839, 512)
        Me.Mesa36.Name = "Mesa36"
        Me.Mesa36.Size = New System.Drawing.Size(110, 100)
        Me.Mesa36.TabIndex = 47
        Me.Mesa36.Text = "36"
        Me.Mesa36.UseVisualStyleBackColor = True
        Me.Mesa36.Visible = False
        Me.Mesa37.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa37.Location = New System.Drawing.Point(958, 512)
        Me.Mesa37.Name = "Mesa37"
        Me.Mesa37.Size = New System.Drawing.Size(110, 100)
        Me.Mesa37.TabIndex = 48
        Me.Mesa37.Text = "37"
        Me.Mesa37.UseVisualStyleBackColor = True
        Me.Mesa37.Visible = False
        Me.Mesa38.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa38.Location = New System.Drawing.Point(1077, 512)
        Me.Mesa38.Name = "Mesa38"
        Me.Mesa38.Size = New System.Drawing.Size(110, 100)
        Me.Mesa38.TabIndex = 49
        Me.Mesa38.Text = "38"
        Me.Mesa38.UseVisualStyleBackColor = True
        Me.Mesa38.Visible = False
        Me.Mesa39.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa39.Location = New System.Drawing.Point(1196, 512)
        Me.Mesa39.Name = "Mesa39"
        Me.Mesa39.Size = New System.Drawing.Size(110, 100)
        Me.Mesa39.TabIndex = 50
        Me.Mesa39.Text = "39"
        Me.Mesa39.UseVisualStyleBackColor = True
        Me.Mesa39.Visible = False
        Me.Mesa40.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa40.Location = New System.Drawing.Point(1315, 512)
        Me.Mesa40.Name = "Mesa40"
        Me.Mesa40.Size = New System.Drawing.Size(110, 100)
        Me.Mesa40.TabIndex = 51
        Me.Mesa40.Text = "40"
        Me.Mesa40.UseVisualStyleBackColor = True
        Me.Mesa40.Visible = False
        Me.Mesa41.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa41.Location = New System.Drawing.Point(244, 640)
        Me.Mesa41.Name = "Mesa41"
        Me.Mesa41.Size = New System.Drawing.Size(110, 100)
        Me.Mesa41.TabIndex = 52
        Me.Mesa41.Text = "41"
        Me.Mesa41.UseVisualStyleBackColor = True
        Me.Mesa41.Visible = False
        Me.Mesa42.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa42.Location = New System.Drawing.Point(363, 640)
        Me.Mesa42.Name = "Mesa42"
        Me.Mesa42.Size = New System.Drawing.Size(110, 100)
        Me.Mesa42.TabIndex = 53
        Me.Mesa42.Text = "42"
        Me.Mesa42.UseVisualStyleBackColor = True
        Me.Mesa42.Visible = False
        Me.Mesa43.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa43.Location = New System.Drawing.Point(482, 640)
        Me.Mesa43.Name = "Mesa43"
        Me.Mesa43.Size = New System.Drawing.Size(110, 100)
        Me.Mesa43.TabIndex = 54
        Me.Mesa43.Text = "43"
        Me.Mesa43.UseVisualStyleBackColor = True
        Me.Mesa43.Visible = False
        Me.Mesa44.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa44.Location = New System.Drawing.Point(601, 640)
        Me.Mesa44.Name = "Mesa44"
        Me.Mesa44.Size = New System.Drawing.Size(110, 100)
        Me.Mesa44.TabIndex = 55
        Me.Mesa44.Text = "44"
        Me.Mesa44.UseVisualStyleBackColor = True
        Me.Mesa44.Visible = False
        Me.Mesa45.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa45.Location = New System.Drawing.Point(720, 640)
        Me.Mesa45.Name = "Mesa45"
        Me.Mesa45.Size = New System.Drawing.Size(110, 100)
        Me.Mesa45.TabIndex = 56
        Me.Mesa45.Text = "45"
        Me.Mesa45.UseVisualStyleBackColor = True
        Me.Mesa45.Visible = False
        Me.Mesa46.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa46.Location = New System.Drawing.Point(839, 640)
        Me.Mesa46.Name = "Mesa46"
        Me.Mesa46.Size = New System.Drawing.Size(110, 100)
        Me.Mesa46.TabIndex = 57
        Me.Mesa46.Text = "46"
        Me.Mesa46.UseVisualStyleBackColor = True
        Me.Mesa46.Visible = False
        Me.Mesa47.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa47.Location = New System.Drawing.Point(958, 640)
        Me.Mesa47.Name = "Mesa47"
        Me.Mesa47.Size = New System.Drawing.Size(110, 100)
        Me.Mesa47.TabIndex = 58
        Me.Mesa47.Text = "47"
        Me.Mesa47.UseVisualStyleBackColor = True
        Me.Mesa47.Visible = False
        Me.Mesa48.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa48.Location = New System.Drawing.Point(1077, 640)
        Me.Mesa48.Name = "Mesa48"
        Me.Mesa48.Size = New System.Drawing.Size(110, 100)
        Me.Mesa48.TabIndex = 59
        Me.Mesa48.Text = "48"
        Me.Mesa48.UseVisualStyleBackColor = True
        Me.Mesa48.Visible = False
        Me.Mesa49.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa49.Location = New System.Drawing.Point(1196, 640)
        Me.Mesa49.Name = "Mesa49"
        Me.Mesa49.Size = New System.Drawing.Size(110, 100)
        Me.Mesa49.TabIndex = 60
        Me.Mesa49.Text = "49"
        Me.Mesa49.UseVisualStyleBackColor = True
        Me.Mesa49.Visible = False
        Me.Mesa50.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Mesa50.Location = New System.Drawing.Point(1315, 640)
        Me.Mesa50.Name = "Mesa50"
        Me.Mesa50.Size = New System.Drawing.Size(110, 100)
        Me.Mesa50.TabIndex = 61
        Me.Mesa50.Text = "50"
        Me.Mesa50.UseVisualStyleBackColor = True
        Me.Mesa50.Visible = False
        Me.Lista_Domicilios.AllowUserToAddRows = False
        Me.Lista_Domicilios.AllowUserToDeleteRows = False
        Me.Lista_Domicilios.BackgroundColor = System.Drawing.Color.White
        Me.Lista_Domicilios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Lista_Domicilios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Domicilio_Pendiente, Me.Valor_Domicilio})
        Me.Lista_Domicilios.Location = New System.Drawing.Point(8, 378)
        Me.Lista_Domicilios.MultiSelect = False
        Me.Lista_Domicilios.Name = "Lista_Domicilios"
        Me.Lista_Domicilios.ReadOnly = True
        Me.Lista_Domicilios.RowHeadersVisible = False
        Me.Lista_Domicilios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Lista_Domicilios.Size = New System.Drawing.Size(228, 226)
        Me.Lista_Domicilios.TabIndex = 62
        Me.Domicilio_Pendiente.HeaderText = "Domicilio"
        Me.Domicilio_Pendiente.Name = "Domicilio_Pendiente"
        Me.Domicilio_Pendiente.ReadOnly = True
        Me.Domicilio_Pendiente.Width = 130
        Me.Valor_Domicilio.HeaderText = "Valor"
        Me.Valor_Domicilio.Name = "Valor_Domicilio"
        Me.Valor_Domicilio.ReadOnly = True
        Me.Valor_Domicilio.Width = 95
        Me.Confirmado.Location = New System.Drawing.Point(8, 612)
        Me.Confirmado.Name = "Confirmado"
        Me.Confirmado.Size = New System.Drawing.Size(228, 40)
        Me.Confirmado.TabIndex = 63
        Me.Confirmado.Text = "Confirmado"
        Me.Confirmado.UseVisualStyleBackColor = True
        Me.PrintDialog1.UseEXDialog = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1440, 800)
        Me.Controls.Add(Me.Mesa00)
        Me.Controls.Add(Me.Mesa01)
        Me.Controls.Add(Me.Mesa02)
        Me.Controls.Add(Me.Mesa03)
        Me.Controls.Add(Me.Mesa04)
        Me.Controls.Add(Me.Mesa05)
        Me.Controls.Add(Me.Mesa06)
        Me.Controls.Add(Me.Mesa07)
        Me.Controls.Add(Me.Mesa08)
        Me.Controls.Add(Me.Mesa09)
        Me.Controls.Add(Me.Mesa10)
        Me.Controls.Add(Me.Mesa11)
        Me.Controls.Add(Me.Mesa12)
        Me.Controls.Add(Me.Mesa13)
        Me.Controls.Add(Me.Mesa14)
        Me.Controls.Add(Me.Mesa15)
        Me.Controls.Add(Me.Mesa16)
        Me.Controls.Add(Me.Mesa17)
        Me.Controls.Add(Me.Mesa18)
        Me.Controls.Add(Me.Mesa19)
        Me.Controls.Add(Me.Mesa20)
        Me.Controls.Add(Me.Mesa21)
        Me.Controls.Add(Me.Mesa22)
        Me.Controls.Add(Me.Mesa23)
        Me.Controls.Add(Me.Mesa24)
        Me.Controls.Add(Me.Mesa25)
        Me.Controls.Add(Me.Mesa26)
        Me.Controls.Add(Me.Mesa27)
        Me.Controls.Add(Me.Mesa28)
        Me.Controls.Add(Me.Mesa29)
        Me.Controls.Add(Me.Mesa30)
        Me.Controls.Add(Me.Mesa31)
        Me.Controls.Add(Me.Mesa32)
        Me.Controls.Add(Me.Mesa33)
        Me.Controls.Add(Me.Mesa34)
        Me.Controls.Add(Me.Mesa35)
        Me.Controls.Add(Me.Mesa36)
        Me.Controls.Add(Me.Mesa37)
        Me.Controls.Add(Me.Mesa38)
        Me.Controls.Add(Me.Mesa39)
        Me.Controls.Add(Me.Mesa40)
        Me.Controls.Add(Me.Mesa41)
        Me.Controls.Add(Me.Mesa42)
        Me.Controls.Add(Me.Mesa43)
        Me.Controls.Add(Me.Mesa44)
        Me.Controls.Add(Me.Mesa45)
        Me.Controls.Add(Me.Mesa46)
        Me.Controls.Add(Me.Mesa47)
        Me.Controls.Add(Me.Mesa48)
        Me.Controls.Add(Me.Mesa49)
        Me.Controls.Add(Me.Mesa50)
        Me.Controls.Add(Me.Lista_Domicilios)
        Me.Controls.Add(Me.Confirmado)
        Me.Controls.Add(Me.Logo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Usuario)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Txt_Rol)
        Me.Controls.Add(Me.PanelEntorno)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.StatusStrip)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "Ventana_Principal"
        Me.Text = "Callavia"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.Lista_Domicilios, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEntorno.ResumeLayout(False)
        Me.PanelEntorno.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
