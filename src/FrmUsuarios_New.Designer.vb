<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmUsuarios_New
    Inherits Callavia.FrmBaseListado

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tblRoot = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlTitleBar = New System.Windows.Forms.Panel()
        Me.BtnAyuda = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.pnlLeftContainer = New System.Windows.Forms.Panel()
        Me.tblLeftLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelFiltros = New System.Windows.Forms.Panel()
        Me.tblBusqueda = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnBuscar = New System.Windows.Forms.Button()
        Me.TxtBuscar = New System.Windows.Forms.TextBox()
        Me.PanelListaItems = New System.Windows.Forms.Panel()
        Me.dgvUsuarios = New System.Windows.Forms.DataGridView()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEmail = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelPaginacion = New System.Windows.Forms.Panel()
        Me.tblPaginacion = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlPager = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnFirst = New System.Windows.Forms.Button()
        Me.btnPrev = New System.Windows.Forms.Button()
        Me.lblPage = New System.Windows.Forms.Label()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnLast = New System.Windows.Forms.Button()
        Me.pnlRightContent = New System.Windows.Forms.Panel()
        Me.pnlActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNuevo = New System.Windows.Forms.Button()
        Me.BtnGuardar = New System.Windows.Forms.Button()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        Me.BtnEliminar = New System.Windows.Forms.Button()
        Me.BtnActualizar = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtUsuario = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtNombre = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbEstado = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmbRol = New System.Windows.Forms.ComboBox()
        Me.pbUsuario = New System.Windows.Forms.PictureBox()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.tblRoot.SuspendLayout()
        Me.pnlTitleBar.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.pnlLeftContainer.SuspendLayout()
        Me.tblLeftLayout.SuspendLayout()
        Me.PanelFiltros.SuspendLayout()
        Me.tblBusqueda.SuspendLayout()
        Me.PanelListaItems.SuspendLayout()
        CType(Me.dgvUsuarios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPaginacion.SuspendLayout()
        Me.tblPaginacion.SuspendLayout()
        Me.pnlPager.SuspendLayout()
        Me.pnlRightContent.SuspendLayout()
        Me.pnlActions.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblRoot
        '
        Me.tblRoot.ColumnCount = 1
        Me.tblRoot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoot.Controls.Add(Me.pnlTitleBar, 0, 0)
        Me.tblRoot.Controls.Add(Me.SplitContainer1, 0, 1)
        Me.tblRoot.Controls.Add(Me.pnlFooter, 0, 2)
        Me.tblRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblRoot.Location = New System.Drawing.Point(0, 0)
        Me.tblRoot.Margin = New System.Windows.Forms.Padding(0)
        Me.tblRoot.Name = "tblRoot"
        Me.tblRoot.RowCount = 3
        Me.tblRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tblRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 86.0!))
        Me.tblRoot.Size = New System.Drawing.Size(1078, 963)
        Me.tblRoot.TabIndex = 0
        '
        'pnlTitleBar
        '
        Me.pnlTitleBar.Controls.Add(Me.BtnAyuda)
        Me.pnlTitleBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTitleBar.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitleBar.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlTitleBar.Name = "pnlTitleBar"
        Me.pnlTitleBar.Size = New System.Drawing.Size(1078, 40)
        Me.pnlTitleBar.TabIndex = 2
        '
        'BtnAyuda
        '
        Me.BtnAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAyuda.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAyuda.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnAyuda.Location = New System.Drawing.Point(1034, 2)
        Me.BtnAyuda.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnAyuda.MinimumSize = New System.Drawing.Size(44, 36)
        Me.BtnAyuda.Name = "BtnAyuda"
        Me.BtnAyuda.Size = New System.Drawing.Size(44, 36)
        Me.BtnAyuda.TabIndex = 0
        Me.BtnAyuda.Text = "❓"
        Me.BtnAyuda.UseVisualStyleBackColor = True
        Me.BtnAyuda.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 40)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.pnlLeftContainer)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlRightContent)
        Me.SplitContainer1.Size = New System.Drawing.Size(1078, 837)
        Me.SplitContainer1.SplitterDistance = 350
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 0
        '
        'pnlLeftContainer
        '
        Me.pnlLeftContainer.Controls.Add(Me.tblLeftLayout)
        Me.pnlLeftContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeftContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeftContainer.Name = "pnlLeftContainer"
        Me.pnlLeftContainer.Padding = New System.Windows.Forms.Padding(16)
        Me.pnlLeftContainer.Size = New System.Drawing.Size(350, 837)
        Me.pnlLeftContainer.TabIndex = 0
        '
        'tblLeftLayout
        '
        Me.tblLeftLayout.ColumnCount = 1
        Me.tblLeftLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLeftLayout.Controls.Add(Me.PanelFiltros, 0, 0)
        Me.tblLeftLayout.Controls.Add(Me.PanelListaItems, 0, 1)
        Me.tblLeftLayout.Controls.Add(Me.PanelPaginacion, 0, 2)
        Me.tblLeftLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLeftLayout.Location = New System.Drawing.Point(16, 16)
        Me.tblLeftLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.tblLeftLayout.Name = "tblLeftLayout"
        Me.tblLeftLayout.RowCount = 3
        Me.tblLeftLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 59.0!))
        Me.tblLeftLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLeftLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.tblLeftLayout.Size = New System.Drawing.Size(318, 805)
        Me.tblLeftLayout.TabIndex = 0
        '
        'PanelFiltros
        '
        Me.PanelFiltros.Controls.Add(Me.tblBusqueda)
        Me.PanelFiltros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFiltros.Location = New System.Drawing.Point(0, 0)
        Me.PanelFiltros.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PanelFiltros.Name = "PanelFiltros"
        Me.PanelFiltros.Size = New System.Drawing.Size(318, 51)
        Me.PanelFiltros.TabIndex = 0
        '
        'tblBusqueda
        '
        Me.tblBusqueda.ColumnCount = 2
        Me.tblBusqueda.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.tblBusqueda.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBusqueda.Controls.Add(Me.BtnBuscar, 0, 0)
        Me.tblBusqueda.Controls.Add(Me.TxtBuscar, 1, 0)
        Me.tblBusqueda.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblBusqueda.Location = New System.Drawing.Point(0, 0)
        Me.tblBusqueda.Margin = New System.Windows.Forms.Padding(0)
        Me.tblBusqueda.Name = "tblBusqueda"
        Me.tblBusqueda.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.tblBusqueda.RowCount = 1
        Me.tblBusqueda.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.tblBusqueda.Size = New System.Drawing.Size(318, 36)
        Me.tblBusqueda.TabIndex = 0
        '
        'BtnBuscar
        '
        Me.BtnBuscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBuscar.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBuscar.Location = New System.Drawing.Point(4, 0)
        Me.BtnBuscar.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnBuscar.MinimumSize = New System.Drawing.Size(44, 36)
        Me.BtnBuscar.Name = "BtnBuscar"
        Me.BtnBuscar.Size = New System.Drawing.Size(44, 36)
        Me.BtnBuscar.TabIndex = 1
        Me.BtnBuscar.Text = "🔍"
        Me.BtnBuscar.UseVisualStyleBackColor = True
        '
        'TxtBuscar
        '
        Me.TxtBuscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtBuscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TxtBuscar.Location = New System.Drawing.Point(52, 0)
        Me.TxtBuscar.Margin = New System.Windows.Forms.Padding(0)
        Me.TxtBuscar.MinimumSize = New System.Drawing.Size(0, 36)
        Me.TxtBuscar.Name = "TxtBuscar"
        Me.TxtBuscar.Size = New System.Drawing.Size(262, 36)
        Me.TxtBuscar.TabIndex = 0
        Me.TxtBuscar.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'PanelListaItems
        '
        Me.PanelListaItems.Controls.Add(Me.dgvUsuarios)
        Me.PanelListaItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelListaItems.Location = New System.Drawing.Point(0, 59)
        Me.PanelListaItems.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.PanelListaItems.Name = "PanelListaItems"
        Me.PanelListaItems.Size = New System.Drawing.Size(318, 668)
        Me.PanelListaItems.TabIndex = 2
        '
        'dgvUsuarios
        '
        Me.dgvUsuarios.AllowUserToAddRows = False
        Me.dgvUsuarios.AllowUserToDeleteRows = False
        Me.dgvUsuarios.AllowUserToResizeColumns = False
        Me.dgvUsuarios.AllowUserToResizeRows = False
        Me.dgvUsuarios.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvUsuarios.BackgroundColor = System.Drawing.Color.White
        Me.dgvUsuarios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsuarios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colId, Me.colUsuario, Me.colNombre, Me.colEmail, Me.colEstado, Me.colRol})
        Me.dgvUsuarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvUsuarios.EnableHeadersVisualStyles = False
        Me.dgvUsuarios.Location = New System.Drawing.Point(0, 0)
        Me.dgvUsuarios.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvUsuarios.MultiSelect = False
        Me.dgvUsuarios.Name = "dgvUsuarios"
        Me.dgvUsuarios.ReadOnly = True
        Me.dgvUsuarios.RowHeadersVisible = False
        Me.dgvUsuarios.RowHeadersWidth = 62
        Me.dgvUsuarios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUsuarios.Size = New System.Drawing.Size(318, 668)
        Me.dgvUsuarios.TabIndex = 1
        '
        'colId
        '
        Me.colId.HeaderText = "ID"
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        Me.colId.Visible = False
        '
        'colUsuario
        '
        Me.colUsuario.HeaderText = "Usuario"
        Me.colUsuario.Name = "colUsuario"
        Me.colUsuario.ReadOnly = True
        Me.colUsuario.Visible = False
        '
        'colNombre
        '
        Me.colNombre.HeaderText = "Nombre"
        Me.colNombre.Name = "colNombre"
        Me.colNombre.ReadOnly = True
        Me.colNombre.Visible = True
        '
        'colEmail
        '
        Me.colEmail.HeaderText = "Email"
        Me.colEmail.Name = "colEmail"
        Me.colEmail.ReadOnly = True
        Me.colEmail.Visible = False
        '
        'colEstado
        '
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Visible = False
        '
        'colRol
        '
        Me.colRol.HeaderText = "Rol"
        Me.colRol.Name = "colRol"
        Me.colRol.ReadOnly = True
        Me.colRol.Visible = False
        '
        'PanelPaginacion
        '
        Me.PanelPaginacion.BackColor = System.Drawing.Color.Transparent
        Me.PanelPaginacion.Controls.Add(Me.tblPaginacion)
        Me.PanelPaginacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaginacion.Location = New System.Drawing.Point(0, 735)
        Me.PanelPaginacion.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelPaginacion.Name = "PanelPaginacion"
        Me.PanelPaginacion.Padding = New System.Windows.Forms.Padding(8)
        Me.PanelPaginacion.Size = New System.Drawing.Size(318, 70)
        Me.PanelPaginacion.TabIndex = 2
        '
        'tblPaginacion
        '
        Me.tblPaginacion.ColumnCount = 3
        Me.tblPaginacion.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblPaginacion.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblPaginacion.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblPaginacion.Controls.Add(Me.pnlPager, 1, 0)
        Me.tblPaginacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblPaginacion.Location = New System.Drawing.Point(8, 8)
        Me.tblPaginacion.Margin = New System.Windows.Forms.Padding(0)
        Me.tblPaginacion.Name = "tblPaginacion"
        Me.tblPaginacion.RowCount = 1
        Me.tblPaginacion.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblPaginacion.Size = New System.Drawing.Size(302, 54)
        Me.tblPaginacion.TabIndex = 0
        '
        'pnlPager
        '
        Me.pnlPager.AutoSize = True
        Me.pnlPager.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlPager.Controls.Add(Me.btnFirst)
        Me.pnlPager.Controls.Add(Me.btnPrev)
        Me.pnlPager.Controls.Add(Me.lblPage)
        Me.pnlPager.Controls.Add(Me.btnNext)
        Me.pnlPager.Controls.Add(Me.btnLast)
        Me.pnlPager.Location = New System.Drawing.Point(21, 0)
        Me.pnlPager.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlPager.Name = "pnlPager"
        Me.pnlPager.Size = New System.Drawing.Size(260, 36)
        Me.pnlPager.TabIndex = 0
        Me.pnlPager.WrapContents = False
        '
        'btnFirst
        '
        Me.btnFirst.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFirst.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFirst.Location = New System.Drawing.Point(0, 0)
        Me.btnFirst.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.btnFirst.MinimumSize = New System.Drawing.Size(44, 36)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.Size = New System.Drawing.Size(44, 36)
        Me.btnFirst.TabIndex = 0
        Me.btnFirst.Text = "<<"
        Me.btnFirst.UseVisualStyleBackColor = True
        '
        'btnPrev
        '
        Me.btnPrev.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrev.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrev.Location = New System.Drawing.Point(50, 0)
        Me.btnPrev.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.btnPrev.MinimumSize = New System.Drawing.Size(44, 36)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.Size = New System.Drawing.Size(44, 36)
        Me.btnPrev.TabIndex = 1
        Me.btnPrev.Text = "<"
        Me.btnPrev.UseVisualStyleBackColor = True
        '
        'lblPage
        '
        Me.lblPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPage.Location = New System.Drawing.Point(100, 0)
        Me.lblPage.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.lblPage.MinimumSize = New System.Drawing.Size(60, 36)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(60, 36)
        Me.lblPage.TabIndex = 2
        Me.lblPage.Text = "1/1"
        Me.lblPage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnNext
        '
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNext.Location = New System.Drawing.Point(166, 0)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.btnNext.MinimumSize = New System.Drawing.Size(44, 36)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(44, 36)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = ">"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnLast
        '
        Me.btnLast.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLast.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLast.Location = New System.Drawing.Point(216, 0)
        Me.btnLast.Margin = New System.Windows.Forms.Padding(0)
        Me.btnLast.MinimumSize = New System.Drawing.Size(44, 36)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.Size = New System.Drawing.Size(44, 36)
        Me.btnLast.TabIndex = 4
        Me.btnLast.Text = ">>"
        Me.btnLast.UseVisualStyleBackColor = True
        '
        'pnlRightContent
        '
        Me.pnlRightContent.Controls.Add(Me.pnlActions)
        Me.pnlRightContent.Controls.Add(Me.TableLayoutPanel1)
        Me.pnlRightContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlRightContent.Name = "pnlRightContent"
        Me.pnlRightContent.Size = New System.Drawing.Size(723, 837)
        Me.pnlRightContent.TabIndex = 0
        '
        'pnlActions
        '
        Me.pnlActions.Controls.Add(Me.BtnNuevo)
        Me.pnlActions.Controls.Add(Me.BtnGuardar)
        Me.pnlActions.Controls.Add(Me.BtnCancelar)
        Me.pnlActions.Controls.Add(Me.BtnEliminar)
        Me.pnlActions.Controls.Add(Me.BtnActualizar)
        Me.pnlActions.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlActions.Location = New System.Drawing.Point(0, 400)
        Me.pnlActions.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlActions.Name = "pnlActions"
        Me.pnlActions.Padding = New System.Windows.Forms.Padding(12)
        Me.pnlActions.Size = New System.Drawing.Size(723, 86)
        Me.pnlActions.TabIndex = 1
        Me.pnlActions.WrapContents = False
        '
        'BtnNuevo
        '
        Me.BtnNuevo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnNuevo.Location = New System.Drawing.Point(20, 12)
        Me.BtnNuevo.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.BtnNuevo.Name = "BtnNuevo"
        Me.BtnNuevo.Size = New System.Drawing.Size(150, 62)
        Me.BtnNuevo.TabIndex = 0
        Me.BtnNuevo.Text = "Nuevo"
        '
        'BtnGuardar
        '
        Me.BtnGuardar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnGuardar.Location = New System.Drawing.Point(178, 12)
        Me.BtnGuardar.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.BtnGuardar.Name = "BtnGuardar"
        Me.BtnGuardar.Size = New System.Drawing.Size(150, 62)
        Me.BtnGuardar.TabIndex = 1
        Me.BtnGuardar.Text = "Editar"
        '
        'BtnCancelar
        '
        Me.BtnCancelar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnCancelar.Location = New System.Drawing.Point(336, 12)
        Me.BtnCancelar.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(120, 62)
        Me.BtnCancelar.TabIndex = 2
        Me.BtnCancelar.Text = "Cancelar"
        '
        'BtnEliminar
        '
        Me.BtnEliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnEliminar.Location = New System.Drawing.Point(464, 12)
        Me.BtnEliminar.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.BtnEliminar.Name = "BtnEliminar"
        Me.BtnEliminar.Size = New System.Drawing.Size(120, 62)
        Me.BtnEliminar.TabIndex = 3
        Me.BtnEliminar.Text = "Eliminar"
        '
        'BtnActualizar
        '
        Me.BtnActualizar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnActualizar.Location = New System.Drawing.Point(352, 12)
        Me.BtnActualizar.Margin = New System.Windows.Forms.Padding(8, 0, 0, 0)
        Me.BtnActualizar.Name = "BtnActualizar"
        Me.BtnActualizar.Size = New System.Drawing.Size(120, 62)
        Me.BtnActualizar.Visible = False
        Me.BtnActualizar.TabIndex = 4
        Me.BtnActualizar.Text = "Actualizar"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TxtUsuario, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TxtNombre, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TxtEmail, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TxtPassword, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CmbEstado, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.CmbRol, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.pbUsuario, 2, 0)
        Me.TableLayoutPanel1.SetRowSpan(Me.pbUsuario, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(20)
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(723, 380)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(24, 20)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(172, 60)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Usuario:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtUsuario
        '
        Me.TxtUsuario.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtUsuario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TxtUsuario.Location = New System.Drawing.Point(204, 32)
        Me.TxtUsuario.Margin = New System.Windows.Forms.Padding(4, 12, 4, 12)
        Me.TxtUsuario.Name = "TxtUsuario"
        Me.TxtUsuario.Size = New System.Drawing.Size(495, 35)
        Me.TxtUsuario.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(24, 80)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(172, 60)
        Me.Label2.TabIndex = 0
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Nombre:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtNombre
        '
        Me.TxtNombre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtNombre.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TxtNombre.Location = New System.Drawing.Point(204, 92)
        Me.TxtNombre.Margin = New System.Windows.Forms.Padding(4, 12, 4, 12)
        Me.TxtNombre.Name = "TxtNombre"
        Me.TxtNombre.Size = New System.Drawing.Size(495, 35)
        Me.TxtNombre.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(24, 140)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(172, 60)
        Me.Label3.TabIndex = 0
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Email:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtEmail
        '
        Me.TxtEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TxtEmail.Location = New System.Drawing.Point(204, 152)
        Me.TxtEmail.Margin = New System.Windows.Forms.Padding(4, 12, 4, 12)
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(495, 35)
        Me.TxtEmail.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(24, 200)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(172, 60)
        Me.Label4.TabIndex = 0
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Contraseña:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtPassword
        '
        Me.TxtPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.TxtPassword.Location = New System.Drawing.Point(204, 212)
        Me.TxtPassword.Margin = New System.Windows.Forms.Padding(4, 12, 4, 12)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPassword.Size = New System.Drawing.Size(495, 35)
        Me.TxtPassword.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(24, 260)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(172, 60)
        Me.Label5.TabIndex = 0
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Estado:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmbEstado
        '
        Me.CmbEstado.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CmbEstado.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CmbEstado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbEstado.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbEstado.FormattingEnabled = True
        Me.CmbEstado.IntegralHeight = False
        Me.CmbEstado.Location = New System.Drawing.Point(204, 272)
        Me.CmbEstado.Margin = New System.Windows.Forms.Padding(4, 12, 4, 12)
        Me.CmbEstado.Name = "CmbEstado"
        Me.CmbEstado.Size = New System.Drawing.Size(495, 37)
        Me.CmbEstado.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(24, 320)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(172, 60)
        Me.Label6.TabIndex = 0
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Rol:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmbRol
        '
        Me.CmbRol.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.CmbRol.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.CmbRol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbRol.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbRol.FormattingEnabled = True
        Me.CmbRol.IntegralHeight = False
        Me.CmbRol.Location = New System.Drawing.Point(204, 332)
        Me.CmbRol.Margin = New System.Windows.Forms.Padding(4, 12, 4, 12)
        Me.CmbRol.Name = "CmbRol"
        Me.CmbRol.Size = New System.Drawing.Size(495, 37)
        Me.CmbRol.TabIndex = 6
        '
        'pbUsuario
        '
        Me.pbUsuario.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.pbUsuario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbUsuario.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbUsuario.Location = New System.Drawing.Point(527, 20)
        Me.pbUsuario.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.pbUsuario.Name = "pbUsuario"
        Me.TableLayoutPanel1.SetRowSpan(Me.pbUsuario, 3)
        Me.pbUsuario.Size = New System.Drawing.Size(172, 180)
        Me.pbUsuario.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbUsuario.TabIndex = 10
        Me.pbUsuario.TabStop = False
        '
        'pnlFooter
        '
        Me.pnlFooter.Controls.Add(Me.lblTotal)
        Me.pnlFooter.Controls.Add(Me.Cerrar)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFooter.Location = New System.Drawing.Point(0, 877)
        Me.pnlFooter.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(12)
        Me.pnlFooter.Size = New System.Drawing.Size(1078, 86)
        Me.pnlFooter.TabIndex = 1
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.Location = New System.Drawing.Point(12, 38)
        Me.lblTotal.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTotal.MinimumSize = New System.Drawing.Size(150, 23)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(150, 23)
        Me.lblTotal.TabIndex = 1
        Me.lblTotal.Text = "Total: 0"
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(946, 38)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(75, 23)
        Me.Cerrar.TabIndex = 0
        Me.Cerrar.Text = "Cerrar"
        '
        'FrmUsuarios_New
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.ControlBox = False
        Me.Controls.Add(Me.tblRoot)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmUsuarios_New"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestión de Usuarios"
        Me.tblRoot.ResumeLayout(False)
        Me.pnlTitleBar.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.pnlLeftContainer.ResumeLayout(False)
        Me.tblLeftLayout.ResumeLayout(False)
        Me.PanelFiltros.ResumeLayout(False)
        Me.tblBusqueda.ResumeLayout(False)
        Me.tblBusqueda.PerformLayout()
        Me.PanelListaItems.ResumeLayout(False)
        CType(Me.dgvUsuarios, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbUsuario, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPaginacion.ResumeLayout(False)
        Me.tblPaginacion.ResumeLayout(False)
        Me.tblPaginacion.PerformLayout()
        Me.pnlPager.ResumeLayout(False)
        Me.pnlRightContent.ResumeLayout(False)
        Me.pnlActions.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend tblRoot As TableLayoutPanel
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend pnlLeftContainer As Panel
    Friend tblLeftLayout As TableLayoutPanel
    Friend tblBusqueda As TableLayoutPanel
    Friend WithEvents PanelFiltros As Panel
    Friend WithEvents PanelListaItems As Panel
    Friend WithEvents TxtBuscar As TextBox
    Friend WithEvents BtnBuscar As Button
    Friend WithEvents PanelPaginacion As Panel
    Friend tblPaginacion As TableLayoutPanel
    Friend pnlPager As FlowLayoutPanel
    Friend WithEvents btnFirst As Button
    Friend WithEvents btnPrev As Button
    Friend WithEvents lblPage As Label
    Friend WithEvents btnNext As Button
    Friend WithEvents btnLast As Button
    Friend WithEvents lblTotal As Label
    Friend WithEvents dgvUsuarios As DataGridView
    Friend colId As DataGridViewTextBoxColumn
    Friend colUsuario As DataGridViewTextBoxColumn
    Friend colNombre As DataGridViewTextBoxColumn
    Friend colEmail As DataGridViewTextBoxColumn
    Friend colEstado As DataGridViewTextBoxColumn
    Friend colRol As DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtUsuario As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtNombre As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtEmail As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtPassword As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CmbEstado As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents CmbRol As ComboBox
    ' <summary>
    ' Imagen representativa del usuario (grande)
    ' </summary>
    Friend WithEvents pbUsuario As PictureBox
    Friend WithEvents pnlRightContent As Panel
    Friend WithEvents pnlActions As FlowLayoutPanel
    Friend WithEvents pnlTitleBar As Panel
    Friend WithEvents BtnAyuda As Button
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents BtnNuevo As Button
    Friend WithEvents BtnGuardar As Button
    Friend WithEvents BtnCancelar As Button
    Friend WithEvents BtnEliminar As Button
    Friend WithEvents BtnActualizar As Button
    Friend WithEvents Cerrar As Button
End Class
