<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmUsuarios
    Inherits DpiFormBaseOptimized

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
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnNewUser = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.splMain = New System.Windows.Forms.SplitContainer()
        Me.splContent = New System.Windows.Forms.SplitContainer()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.lblUsersTitle = New System.Windows.Forms.Label()
        Me.flpUsersList = New System.Windows.Forms.FlowLayoutPanel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.pnlEmptyState = New System.Windows.Forms.Panel()
        Me.lblEmptyMessage = New System.Windows.Forms.Label()
        Me.tcUserDetails = New System.Windows.Forms.TabControl()
        Me.agentHelpPanel = New AgentHelpPanel()
        Me.tpInformation = New System.Windows.Forms.TabPage()
        Me.lblUltimoAccesoValue = New System.Windows.Forms.Label()
        Me.lblUltimoAcceso = New System.Windows.Forms.Label()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.cmbRole = New System.Windows.Forms.ComboBox()
        Me.lblRole = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.pnlInfoButtons = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.tpPermissions = New System.Windows.Forms.TabPage()
        Me.flpPermissionCategories = New System.Windows.Forms.FlowLayoutPanel()
        Me.dgvPermissions = New System.Windows.Forms.DataGridView()
        Me.colCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPermission = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAccess = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tpPassword = New System.Windows.Forms.TabPage()
        Me.btnChangePassword = New System.Windows.Forms.Button()
        Me.txtPasswordConfirm = New System.Windows.Forms.TextBox()
        Me.lblPasswordConfirm = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.tpBusinesses = New System.Windows.Forms.TabPage()
        Me.dgvBusinesses = New System.Windows.Forms.DataGridView()
        Me.pnlHeader.SuspendLayout()
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splMain.Panel1.SuspendLayout()
        Me.splMain.Panel2.SuspendLayout()
        Me.splMain.SuspendLayout()
        CType(Me.splContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splContent.Panel1.SuspendLayout()
        Me.splContent.Panel2.SuspendLayout()
        Me.splContent.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.pnlEmptyState.SuspendLayout()
        Me.tpInformation.SuspendLayout()
        Me.pnlInfoButtons.SuspendLayout()
        Me.tpPermissions.SuspendLayout()
        CType(Me.dgvPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPassword.SuspendLayout()
        Me.tpBusinesses.SuspendLayout()
        CType(Me.dgvBusinesses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.lblStatus)
        Me.pnlHeader.Controls.Add(Me.btnDelete)
        Me.pnlHeader.Controls.Add(Me.btnRefresh)
        Me.pnlHeader.Controls.Add(Me.btnNewUser)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(26, 20, 26, 20)
        Me.pnlHeader.Size = New System.Drawing.Size(1800, 93)
        Me.pnlHeader.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblStatus.ForeColor = System.Drawing.Color.Gray
        Me.lblStatus.Location = New System.Drawing.Point(539, 46)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(49, 25)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "Listo"
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(1410, 27)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(4, 4, 6, 4)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(110, 47)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Eliminar"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(1530, 27)
        Me.btnRefresh.Margin = New System.Windows.Forms.Padding(4, 4, 6, 4)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(110, 47)
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.Text = "Actualizar"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'btnNewUser
        '
        Me.btnNewUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNewUser.Location = New System.Drawing.Point(1650, 27)
        Me.btnNewUser.Margin = New System.Windows.Forms.Padding(4, 4, 6, 4)
        Me.btnNewUser.Name = "btnNewUser"
        Me.btnNewUser.Size = New System.Drawing.Size(110, 47)
        Me.btnNewUser.TabIndex = 1
        Me.btnNewUser.Text = "Nuevo"
        Me.btnNewUser.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Location = New System.Drawing.Point(26, 27)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(355, 48)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Gestión de Usuarios"
        '
        'splMain
        '
        Me.splMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splMain.Location = New System.Drawing.Point(0, 93)
        Me.splMain.Margin = New System.Windows.Forms.Padding(4)
        Me.splMain.Name = "splMain"
        Me.splMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splMain.Panel1
        '
        Me.splMain.Panel1.Controls.Add(Me.splContent)
        Me.splMain.Panel1MinSize = 100
        '
        'splMain.Panel2
        '
        Me.splMain.Panel2.Controls.Add(Me.agentHelpPanel)
        Me.splMain.Panel2MinSize = 50
        Me.splMain.Size = New System.Drawing.Size(1800, 831)
        Me.splMain.SplitterDistance = 729
        Me.splMain.SplitterWidth = 7
        Me.splMain.TabIndex = 1
        '
        'splContent
        '
        Me.splContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splContent.IsSplitterFixed = True
        Me.splContent.Location = New System.Drawing.Point(0, 0)
        Me.splContent.Margin = New System.Windows.Forms.Padding(4)
        Me.splContent.Name = "splContent"
        '
        'splContent.Panel1
        '
        Me.splContent.Panel1.Controls.Add(Me.pnlLeft)
        Me.splContent.Panel1MinSize = 340
        '
        'splContent.Panel2
        '
        Me.splContent.Panel2.Controls.Add(Me.pnlRight)
        Me.splContent.Panel2MinSize = 400
        Me.splContent.Size = New System.Drawing.Size(1800, 729)
        Me.splContent.SplitterDistance = 344
        Me.splContent.SplitterWidth = 5
        Me.splContent.TabIndex = 0
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.txtSearch)
        Me.pnlLeft.Controls.Add(Me.lblUsersTitle)
        Me.pnlLeft.Controls.Add(Me.flpUsersList)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Padding = New System.Windows.Forms.Padding(20, 15, 20, 15)
        Me.pnlLeft.Size = New System.Drawing.Size(344, 729)
        Me.pnlLeft.TabIndex = 0
        '
        'txtSearch
        '
        Me.txtSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtSearch.Location = New System.Drawing.Point(20, 50)
        Me.txtSearch.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(300, 31)
        Me.txtSearch.TabIndex = 2
        Me.txtSearch.Text = "Buscar usuarios..."
        '
        'lblUsersTitle
        '
        Me.lblUsersTitle.AutoSize = True
        Me.lblUsersTitle.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblUsersTitle.Location = New System.Drawing.Point(20, 15)
        Me.lblUsersTitle.Name = "lblUsersTitle"
        Me.lblUsersTitle.Size = New System.Drawing.Size(113, 32)
        Me.lblUsersTitle.TabIndex = 1
        Me.lblUsersTitle.Text = "Usuarios"
        '
        'flpUsersList
        '
        Me.flpUsersList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpUsersList.AutoScroll = True
        Me.flpUsersList.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpUsersList.Location = New System.Drawing.Point(20, 86)
        Me.flpUsersList.Name = "flpUsersList"
        Me.flpUsersList.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.flpUsersList.Size = New System.Drawing.Size(304, 629)
        Me.flpUsersList.TabIndex = 0
        Me.flpUsersList.WrapContents = False
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.pnlEmptyState)
        Me.pnlRight.Controls.Add(Me.tcUserDetails)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Location = New System.Drawing.Point(0, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Padding = New System.Windows.Forms.Padding(20, 15, 20, 15)
        Me.pnlRight.Size = New System.Drawing.Size(1451, 729)
        Me.pnlRight.TabIndex = 1
        '
        'pnlEmptyState
        '
        Me.pnlEmptyState.Controls.Add(Me.lblEmptyMessage)
        Me.pnlEmptyState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEmptyState.Location = New System.Drawing.Point(20, 15)
        Me.pnlEmptyState.Name = "pnlEmptyState"
        Me.pnlEmptyState.Size = New System.Drawing.Size(1411, 699)
        Me.pnlEmptyState.TabIndex = 0
        '
        'lblEmptyMessage
        '
        Me.lblEmptyMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEmptyMessage.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblEmptyMessage.ForeColor = System.Drawing.Color.Gray
        Me.lblEmptyMessage.Location = New System.Drawing.Point(0, 0)
        Me.lblEmptyMessage.Name = "lblEmptyMessage"
        Me.lblEmptyMessage.Size = New System.Drawing.Size(1411, 699)
        Me.lblEmptyMessage.TabIndex = 0
        Me.lblEmptyMessage.Text = "Seleccione un usuario de la lista para ver sus detalles"
        Me.lblEmptyMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tcUserDetails
        '
        Me.tcUserDetails.Controls.Add(Me.tpInformation)
        Me.tcUserDetails.Controls.Add(Me.tpPermissions)
        Me.tcUserDetails.Controls.Add(Me.tpPassword)
        Me.tcUserDetails.Controls.Add(Me.tpBusinesses)
        Me.tcUserDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcUserDetails.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tcUserDetails.Location = New System.Drawing.Point(20, 15)
        Me.tcUserDetails.Name = "tcUserDetails"
        Me.tcUserDetails.SelectedIndex = 0
        Me.tcUserDetails.Size = New System.Drawing.Size(1411, 699)
        Me.tcUserDetails.TabIndex = 1
        Me.tcUserDetails.Visible = False
        '
        'agentHelpPanel
        '
        Me.agentHelpPanel.BackColor = System.Drawing.Color.White
        Me.agentHelpPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.agentHelpPanel.Location = New System.Drawing.Point(0, 0)
        Me.agentHelpPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.agentHelpPanel.Name = "agentHelpPanel"
        Me.agentHelpPanel.Size = New System.Drawing.Size(1800, 95)
        Me.agentHelpPanel.TabIndex = 0
        Me.agentHelpPanel.Visible = False
        '
        'tpInformation
        '
        Me.tpInformation.Controls.Add(Me.lblUltimoAccesoValue)
        Me.tpInformation.Controls.Add(Me.lblUltimoAcceso)
        Me.tpInformation.Controls.Add(Me.lblEstado)
        Me.tpInformation.Controls.Add(Me.chkActive)
        Me.tpInformation.Controls.Add(Me.cmbRole)
        Me.tpInformation.Controls.Add(Me.lblRole)
        Me.tpInformation.Controls.Add(Me.txtUsername)
        Me.tpInformation.Controls.Add(Me.lblUsername)
        Me.tpInformation.Controls.Add(Me.pnlInfoButtons)
        Me.tpInformation.Location = New System.Drawing.Point(4, 24)
        Me.tpInformation.Name = "tpInformation"
        Me.tpInformation.Padding = New System.Windows.Forms.Padding(20)
        Me.tpInformation.Size = New System.Drawing.Size(1352, 692)
        Me.tpInformation.TabIndex = 0
        Me.tpInformation.Text = "Información"
        Me.tpInformation.UseVisualStyleBackColor = True
        '
        'lblUltimoAccesoValue
        '
        Me.lblUltimoAccesoValue.AutoSize = True
        Me.lblUltimoAccesoValue.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblUltimoAccesoValue.ForeColor = System.Drawing.Color.Gray
        Me.lblUltimoAccesoValue.Location = New System.Drawing.Point(20, 215)
        Me.lblUltimoAccesoValue.Name = "lblUltimoAccesoValue"
        Me.lblUltimoAccesoValue.Size = New System.Drawing.Size(0, 25)
        Me.lblUltimoAccesoValue.TabIndex = 7
        '
        'lblUltimoAcceso
        '
        Me.lblUltimoAcceso.AutoSize = True
        Me.lblUltimoAcceso.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblUltimoAcceso.Location = New System.Drawing.Point(20, 190)
        Me.lblUltimoAcceso.Name = "lblUltimoAcceso"
        Me.lblUltimoAcceso.Size = New System.Drawing.Size(130, 25)
        Me.lblUltimoAcceso.TabIndex = 6
        Me.lblUltimoAcceso.Text = "Último Acceso:"
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblEstado.Location = New System.Drawing.Point(20, 130)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(70, 25)
        Me.lblEstado.TabIndex = 4
        Me.lblEstado.Text = "Estado:"
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.chkActive.Location = New System.Drawing.Point(20, 155)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(88, 29)
        Me.chkActive.TabIndex = 5
        Me.chkActive.Text = "Activo"
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'cmbRole
        '
        Me.cmbRole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRole.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbRole.FormattingEnabled = True
        Me.cmbRole.Location = New System.Drawing.Point(20, 110)
        Me.cmbRole.Name = "cmbRole"
        Me.cmbRole.Size = New System.Drawing.Size(300, 33)
        Me.cmbRole.TabIndex = 3
        '
        'lblRole
        '
        Me.lblRole.AutoSize = True
        Me.lblRole.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblRole.Location = New System.Drawing.Point(20, 90)
        Me.lblRole.Name = "lblRole"
        Me.lblRole.Size = New System.Drawing.Size(41, 25)
        Me.lblRole.TabIndex = 2
        Me.lblRole.Text = "Rol:"
        '
        'txtUsername
        '
        Me.txtUsername.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtUsername.Location = New System.Drawing.Point(20, 50)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(300, 31)
        Me.txtUsername.TabIndex = 1
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblUsername.Location = New System.Drawing.Point(20, 30)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(170, 25)
        Me.lblUsername.TabIndex = 0
        Me.lblUsername.Text = "Nombre de usuario:"
        '
        'pnlInfoButtons
        '
        Me.pnlInfoButtons.Controls.Add(Me.btnCancel)
        Me.pnlInfoButtons.Controls.Add(Me.btnSave)
        Me.pnlInfoButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlInfoButtons.Location = New System.Drawing.Point(20, 620)
        Me.pnlInfoButtons.Name = "pnlInfoButtons"
        Me.pnlInfoButtons.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.pnlInfoButtons.Size = New System.Drawing.Size(1312, 52)
        Me.pnlInfoButtons.TabIndex = 6
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(1200, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 35)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancelar"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(1040, 10)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 35)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Guardar"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'tpPermissions
        '
        Me.tpPermissions.Controls.Add(Me.flpPermissionCategories)
        Me.tpPermissions.Controls.Add(Me.dgvPermissions)
        Me.tpPermissions.Location = New System.Drawing.Point(4, 24)
        Me.tpPermissions.Name = "tpPermissions"
        Me.tpPermissions.Padding = New System.Windows.Forms.Padding(20)
        Me.tpPermissions.Size = New System.Drawing.Size(1352, 692)
        Me.tpPermissions.TabIndex = 1
        Me.tpPermissions.Text = "Permisos"
        Me.tpPermissions.UseVisualStyleBackColor = True
        '
        'flpPermissionCategories
        '
        Me.flpPermissionCategories.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpPermissionCategories.AutoScroll = True
        Me.flpPermissionCategories.Location = New System.Drawing.Point(20, 20)
        Me.flpPermissionCategories.Name = "flpPermissionCategories"
        Me.flpPermissionCategories.Padding = New System.Windows.Forms.Padding(5)
        Me.flpPermissionCategories.Size = New System.Drawing.Size(1312, 120)
        Me.flpPermissionCategories.TabIndex = 1
        '
        'dgvPermissions
        '
        Me.dgvPermissions.AllowUserToAddRows = False
        Me.dgvPermissions.AllowUserToDeleteRows = False
        Me.dgvPermissions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPermissions.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPermissions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPermissions.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCategory, Me.colPermission, Me.colDescription, Me.colAccess})
        Me.dgvPermissions.Location = New System.Drawing.Point(20, 150)
        Me.dgvPermissions.MultiSelect = False
        Me.dgvPermissions.Name = "dgvPermissions"
        Me.dgvPermissions.ReadOnly = True
        Me.dgvPermissions.RowHeadersVisible = False
        Me.dgvPermissions.RowHeadersWidth = 62
        Me.dgvPermissions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPermissions.Size = New System.Drawing.Size(1312, 522)
        Me.dgvPermissions.TabIndex = 0
        '
        'colCategory
        '
        Me.colCategory.HeaderText = "Categoría"
        Me.colCategory.MinimumWidth = 8
        Me.colCategory.Name = "colCategory"
        Me.colCategory.ReadOnly = True
        '
        'colPermission
        '
        Me.colPermission.HeaderText = "Permiso"
        Me.colPermission.MinimumWidth = 8
        Me.colPermission.Name = "colPermission"
        Me.colPermission.ReadOnly = True
        '
        'colDescription
        '
        Me.colDescription.HeaderText = "Descripción"
        Me.colDescription.MinimumWidth = 8
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ReadOnly = True
        '
        'colAccess
        '
        Me.colAccess.HeaderText = "Acceso"
        Me.colAccess.MinimumWidth = 8
        Me.colAccess.Name = "colAccess"
        Me.colAccess.ReadOnly = True
        '
        'tpPassword
        '
        Me.tpPassword.Controls.Add(Me.btnChangePassword)
        Me.tpPassword.Controls.Add(Me.txtPasswordConfirm)
        Me.tpPassword.Controls.Add(Me.lblPasswordConfirm)
        Me.tpPassword.Controls.Add(Me.txtPassword)
        Me.tpPassword.Controls.Add(Me.lblPassword)
        Me.tpPassword.Location = New System.Drawing.Point(4, 24)
        Me.tpPassword.Name = "tpPassword"
        Me.tpPassword.Padding = New System.Windows.Forms.Padding(20)
        Me.tpPassword.Size = New System.Drawing.Size(1352, 692)
        Me.tpPassword.TabIndex = 2
        Me.tpPassword.Text = "Cambiar Clave"
        Me.tpPassword.UseVisualStyleBackColor = True
        '
        'btnChangePassword
        '
        Me.btnChangePassword.Location = New System.Drawing.Point(20, 120)
        Me.btnChangePassword.Name = "btnChangePassword"
        Me.btnChangePassword.Size = New System.Drawing.Size(150, 35)
        Me.btnChangePassword.TabIndex = 4
        Me.btnChangePassword.Text = "Cambiar Contraseña"
        Me.btnChangePassword.UseVisualStyleBackColor = True
        '
        'txtPasswordConfirm
        '
        Me.txtPasswordConfirm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPasswordConfirm.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtPasswordConfirm.Location = New System.Drawing.Point(20, 90)
        Me.txtPasswordConfirm.Name = "txtPasswordConfirm"
        Me.txtPasswordConfirm.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordConfirm.Size = New System.Drawing.Size(300, 31)
        Me.txtPasswordConfirm.TabIndex = 3
        '
        'lblPasswordConfirm
        '
        Me.lblPasswordConfirm.AutoSize = True
        Me.lblPasswordConfirm.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblPasswordConfirm.Location = New System.Drawing.Point(20, 70)
        Me.lblPasswordConfirm.Name = "lblPasswordConfirm"
        Me.lblPasswordConfirm.Size = New System.Drawing.Size(186, 25)
        Me.lblPasswordConfirm.TabIndex = 2
        Me.lblPasswordConfirm.Text = "Confirmar contraseña:"
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtPassword.Location = New System.Drawing.Point(20, 50)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(300, 31)
        Me.txtPassword.TabIndex = 1
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblPassword.Location = New System.Drawing.Point(20, 30)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(105, 25)
        Me.lblPassword.TabIndex = 0
        Me.lblPassword.Text = "Contraseña:"
        '
        'tpBusinesses
        '
        Me.tpBusinesses.Controls.Add(Me.dgvBusinesses)
        Me.tpBusinesses.Location = New System.Drawing.Point(4, 24)
        Me.tpBusinesses.Name = "tpBusinesses"
        Me.tpBusinesses.Padding = New System.Windows.Forms.Padding(20)
        Me.tpBusinesses.Size = New System.Drawing.Size(1352, 692)
        Me.tpBusinesses.TabIndex = 3
        Me.tpBusinesses.Text = "Negocios"
        Me.tpBusinesses.UseVisualStyleBackColor = True
        '
        'dgvBusinesses
        '
        Me.dgvBusinesses.AllowUserToAddRows = False
        Me.dgvBusinesses.AllowUserToDeleteRows = False
        Me.dgvBusinesses.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvBusinesses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvBusinesses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvBusinesses.Location = New System.Drawing.Point(20, 20)
        Me.dgvBusinesses.Name = "dgvBusinesses"
        Me.dgvBusinesses.ReadOnly = True
        Me.dgvBusinesses.RowHeadersVisible = False
        Me.dgvBusinesses.RowHeadersWidth = 62
        Me.dgvBusinesses.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvBusinesses.Size = New System.Drawing.Size(1312, 652)
        Me.dgvBusinesses.TabIndex = 0
        '
        'FrmUsuarios
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1800, 924)
        Me.Controls.Add(Me.splMain)
        Me.Controls.Add(Me.pnlHeader)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FrmUsuarios"
        Me.Text = "Gestión de Usuarios"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.splMain.Panel1.ResumeLayout(False)
        Me.splMain.Panel2.ResumeLayout(False)
        CType(Me.splMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splMain.ResumeLayout(False)
        Me.splContent.Panel1.ResumeLayout(False)
        Me.splContent.Panel2.ResumeLayout(False)
        CType(Me.splContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splContent.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.pnlLeft.PerformLayout()
        Me.pnlRight.ResumeLayout(False)
        Me.pnlEmptyState.ResumeLayout(False)
        Me.tpInformation.ResumeLayout(False)
        Me.tpInformation.PerformLayout()
        Me.pnlInfoButtons.ResumeLayout(False)
        Me.tpPermissions.ResumeLayout(False)
        CType(Me.dgvPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPassword.ResumeLayout(False)
        Me.tpPassword.PerformLayout()
        Me.tpBusinesses.ResumeLayout(False)
        CType(Me.dgvBusinesses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnNewUser As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents splMain As System.Windows.Forms.SplitContainer
    Friend WithEvents splContent As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents lblUsersTitle As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents flpUsersList As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents pnlEmptyState As System.Windows.Forms.Panel
    Friend WithEvents lblEmptyMessage As System.Windows.Forms.Label
    Friend WithEvents tcUserDetails As System.Windows.Forms.TabControl
    Friend WithEvents tpInformation As System.Windows.Forms.TabPage
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblRole As System.Windows.Forms.Label
    Friend WithEvents cmbRole As System.Windows.Forms.ComboBox
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents lblUltimoAcceso As System.Windows.Forms.Label
    Friend WithEvents lblUltimoAccesoValue As System.Windows.Forms.Label
    Friend WithEvents pnlInfoButtons As System.Windows.Forms.Panel
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tpPermissions As System.Windows.Forms.TabPage
    Friend WithEvents dgvPermissions As System.Windows.Forms.DataGridView
    Friend WithEvents colCategory As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPermission As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAccess As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents flpPermissionCategories As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tpPassword As System.Windows.Forms.TabPage
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPasswordConfirm As System.Windows.Forms.Label
    Friend WithEvents txtPasswordConfirm As System.Windows.Forms.TextBox
    Friend WithEvents btnChangePassword As System.Windows.Forms.Button
    Friend WithEvents tpBusinesses As System.Windows.Forms.TabPage
    Friend WithEvents dgvBusinesses As System.Windows.Forms.DataGridView
    Friend WithEvents agentHelpPanel As AgentHelpPanel
End Class
