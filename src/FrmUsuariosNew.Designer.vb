<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUsuariosNew
    Inherits DpiFormBaseOptimized

    'Form esta reemplazando a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim dataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.grpUserForm = New System.Windows.Forms.GroupBox()
        Me.grpActions = New System.Windows.Forms.GroupBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.txtPermissions = New System.Windows.Forms.TextBox()
        Me.lblPermissions = New System.Windows.Forms.Label()
        Me.cmbRole = New System.Windows.Forms.ComboBox()
        Me.lblRole = New System.Windows.Forms.Label()
        Me.txtPasswordConfirm = New System.Windows.Forms.TextBox()
        Me.lblPasswordConfirm = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.dgvPermissions = New System.Windows.Forms.DataGridView()
        Me.colCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPermission = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAccess = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grpUserList = New System.Windows.Forms.GroupBox()
        Me.dgvUsers = New System.Windows.Forms.DataGridView()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsername = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRole = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colActive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colCreatedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLastAccess = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grpUserForm.SuspendLayout()
        Me.grpActions.SuspendLayout()
        CType(Me.dgvPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpUserList.SuspendLayout()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpUserForm
        '
        Me.grpUserForm.Controls.Add(Me.grpActions)
        Me.grpUserForm.Controls.Add(Me.lblStatus)
        Me.grpUserForm.Controls.Add(Me.btnCancel)
        Me.grpUserForm.Controls.Add(Me.btnSave)
        Me.grpUserForm.Controls.Add(Me.chkActive)
        Me.grpUserForm.Controls.Add(Me.txtPermissions)
        Me.grpUserForm.Controls.Add(Me.lblPermissions)
        Me.grpUserForm.Controls.Add(Me.cmbRole)
        Me.grpUserForm.Controls.Add(Me.lblRole)
        Me.grpUserForm.Controls.Add(Me.txtPasswordConfirm)
        Me.grpUserForm.Controls.Add(Me.lblPasswordConfirm)
        Me.grpUserForm.Controls.Add(Me.txtPassword)
        Me.grpUserForm.Controls.Add(Me.lblPassword)
        Me.grpUserForm.Controls.Add(Me.txtUsername)
        Me.grpUserForm.Controls.Add(Me.lblUsername)
        Me.grpUserForm.Location = New System.Drawing.Point(24, 18)
        Me.grpUserForm.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpUserForm.Name = "grpUserForm"
        Me.grpUserForm.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpUserForm.Size = New System.Drawing.Size(644, 836)
        Me.grpUserForm.TabIndex = 0
        Me.grpUserForm.TabStop = False
        Me.grpUserForm.Text = "Gestión de Usuario"
        '
        'grpActions
        '
        Me.grpActions.Controls.Add(Me.btnRefresh)
        Me.grpActions.Controls.Add(Me.btnDelete)
        Me.grpActions.Controls.Add(Me.btnEdit)
        Me.grpActions.Controls.Add(Me.btnAdd)
        Me.grpActions.Location = New System.Drawing.Point(34, 597)
        Me.grpActions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpActions.Name = "grpActions"
        Me.grpActions.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpActions.Size = New System.Drawing.Size(567, 211)
        Me.grpActions.TabIndex = 2
        Me.grpActions.TabStop = False
        Me.grpActions.Text = "Acciones"
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(310, 124)
        Me.btnRefresh.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(180, 62)
        Me.btnRefresh.TabIndex = 3
        Me.btnRefresh.Text = "Actualizar"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(310, 52)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(180, 62)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Eliminar"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Location = New System.Drawing.Point(115, 124)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(180, 62)
        Me.btnEdit.TabIndex = 1
        Me.btnEdit.Text = "Editar"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(115, 52)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(180, 62)
        Me.btnAdd.TabIndex = 0
        Me.btnAdd.Text = "Nuevo"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.ForeColor = System.Drawing.Color.Blue
        Me.lblStatus.Location = New System.Drawing.Point(51, 562)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(57, 30)
        Me.lblStatus.TabIndex = 11
        Me.lblStatus.Text = "Listo"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(377, 478)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(180, 62)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancelar"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(182, 478)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(180, 62)
        Me.btnSave.TabIndex = 9
        Me.btnSave.Text = "Guardar"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Checked = True
        Me.chkActive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkActive.Location = New System.Drawing.Point(302, 427)
        Me.chkActive.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(99, 34)
        Me.chkActive.TabIndex = 8
        Me.chkActive.Text = "Activo"
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'txtPermissions
        '
        Me.txtPermissions.Location = New System.Drawing.Point(302, 278)
        Me.txtPermissions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPermissions.Multiline = True
        Me.txtPermissions.Name = "txtPermissions"
        Me.txtPermissions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPermissions.Size = New System.Drawing.Size(251, 121)
        Me.txtPermissions.TabIndex = 7
        Me.txtPermissions.Visible = False
        '
        'lblPermissions
        '
        Me.lblPermissions.AutoSize = True
        Me.lblPermissions.Location = New System.Drawing.Point(4, 320)
        Me.lblPermissions.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPermissions.Name = "lblPermissions"
        Me.lblPermissions.Size = New System.Drawing.Size(104, 30)
        Me.lblPermissions.TabIndex = 6
        Me.lblPermissions.Text = "Permisos:"
        '
        'cmbRole
        '
        Me.cmbRole.BackColor = System.Drawing.SystemColors.Window
        Me.cmbRole.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbRole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRole.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRole.ForeColor = System.Drawing.Color.Black
        Me.cmbRole.FormattingEnabled = True
        Me.cmbRole.Items.AddRange(New Object() {"Administrador", "Empleado", "Propietario"})
        Me.cmbRole.Location = New System.Drawing.Point(302, 230)
        Me.cmbRole.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbRole.Name = "cmbRole"
        Me.cmbRole.Size = New System.Drawing.Size(251, 38)
        Me.cmbRole.Sorted = True
        Me.cmbRole.TabIndex = 6
        '
        'lblRole
        '
        Me.lblRole.AutoSize = True
        Me.lblRole.Location = New System.Drawing.Point(30, 232)
        Me.lblRole.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRole.Name = "lblRole"
        Me.lblRole.Size = New System.Drawing.Size(48, 30)
        Me.lblRole.TabIndex = 5
        Me.lblRole.Tag = "Titulo Control"
        Me.lblRole.Text = "Rol:"
        '
        'txtPasswordConfirm
        '
        Me.txtPasswordConfirm.Location = New System.Drawing.Point(302, 176)
        Me.txtPasswordConfirm.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPasswordConfirm.Name = "txtPasswordConfirm"
        Me.txtPasswordConfirm.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordConfirm.Size = New System.Drawing.Size(251, 37)
        Me.txtPasswordConfirm.TabIndex = 4
        '
        'lblPasswordConfirm
        '
        Me.lblPasswordConfirm.AutoSize = True
        Me.lblPasswordConfirm.Location = New System.Drawing.Point(30, 180)
        Me.lblPasswordConfirm.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPasswordConfirm.Name = "lblPasswordConfirm"
        Me.lblPasswordConfirm.Size = New System.Drawing.Size(230, 30)
        Me.lblPasswordConfirm.TabIndex = 3
        Me.lblPasswordConfirm.Tag = "Titulo Control"
        Me.lblPasswordConfirm.Text = "Confirmar Contraseña:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(302, 122)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(251, 37)
        Me.txtPassword.TabIndex = 3
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(30, 128)
        Me.lblPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(127, 30)
        Me.lblPassword.TabIndex = 2
        Me.lblPassword.Tag = "Titulo Control"
        Me.lblPassword.Text = "Contraseña:"
        '
        'txtUsername
        '
        Me.txtUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUsername.Location = New System.Drawing.Point(302, 68)
        Me.txtUsername.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(251, 37)
        Me.txtUsername.TabIndex = 1
        Me.txtUsername.Tag = ""
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Location = New System.Drawing.Point(30, 76)
        Me.lblUsername.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(91, 30)
        Me.lblUsername.TabIndex = 0
        Me.lblUsername.Tag = "Titulo Control"
        Me.lblUsername.Text = "Usuario:"
        '
        'dgvPermissions
        '
        Me.dgvPermissions.AllowUserToAddRows = False
        Me.dgvPermissions.AllowUserToDeleteRows = False
        Me.dgvPermissions.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPermissions.BackgroundColor = System.Drawing.Color.White
        Me.dgvPermissions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPermissions.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCategory, Me.colPermission, Me.colAccess, Me.colDescription})
        Me.dgvPermissions.Location = New System.Drawing.Point(8, 348)
        Me.dgvPermissions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dgvPermissions.MultiSelect = False
        Me.dgvPermissions.Name = "dgvPermissions"
        Me.dgvPermissions.RowHeadersVisible = False
        Me.dgvPermissions.RowHeadersWidth = 62
        Me.dgvPermissions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPermissions.Size = New System.Drawing.Size(1042, 478)
        Me.dgvPermissions.TabIndex = 7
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
        'colAccess
        '
        Me.colAccess.HeaderText = "Acceso"
        Me.colAccess.MinimumWidth = 8
        Me.colAccess.Name = "colAccess"
        '
        'colDescription
        '
        Me.colDescription.HeaderText = "Descripción"
        Me.colDescription.MinimumWidth = 8
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ReadOnly = True
        '
        'grpUserList
        '
        Me.grpUserList.Controls.Add(Me.dgvUsers)
        Me.grpUserList.Controls.Add(Me.dgvPermissions)
        Me.grpUserList.Location = New System.Drawing.Point(693, 18)
        Me.grpUserList.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpUserList.Name = "grpUserList"
        Me.grpUserList.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.grpUserList.Size = New System.Drawing.Size(1050, 836)
        Me.grpUserList.TabIndex = 1
        Me.grpUserList.TabStop = False
        Me.grpUserList.Text = "Lista de Usuarios"
        '
        'dgvUsers
        '
        Me.dgvUsers.AllowUserToAddRows = False
        Me.dgvUsers.AllowUserToDeleteRows = False
        Me.dgvUsers.AllowUserToResizeRows = False
        Me.dgvUsers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvUsers.BackgroundColor = System.Drawing.Color.White
        Me.dgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colId, Me.colUsername, Me.colRole, Me.colActive, Me.colCreatedAt, Me.colLastAccess})
        Me.dgvUsers.Location = New System.Drawing.Point(4, 35)
        Me.dgvUsers.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.dgvUsers.MultiSelect = False
        Me.dgvUsers.Name = "dgvUsers"
        Me.dgvUsers.ReadOnly = True
        Me.dgvUsers.RowHeadersVisible = False
        Me.dgvUsers.RowHeadersWidth = 51
        Me.dgvUsers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUsers.Size = New System.Drawing.Size(1042, 300)
        Me.dgvUsers.TabIndex = 0
        '
        'colId
        '
        Me.colId.DataPropertyName = "Id"
        Me.colId.HeaderText = "ID"
        Me.colId.MinimumWidth = 6
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        Me.colId.Visible = False
        '
        'colUsername
        '
        Me.colUsername.DataPropertyName = "Username"
        Me.colUsername.HeaderText = "Usuario"
        Me.colUsername.MinimumWidth = 6
        Me.colUsername.Name = "colUsername"
        Me.colUsername.ReadOnly = True
        '
        'colRole
        '
        Me.colRole.DataPropertyName = "Role"
        Me.colRole.HeaderText = "Rol"
        Me.colRole.MinimumWidth = 6
        Me.colRole.Name = "colRole"
        Me.colRole.ReadOnly = True
        '
        'colActive
        '
        Me.colActive.DataPropertyName = "IsActive"
        Me.colActive.HeaderText = "Activo"
        Me.colActive.MinimumWidth = 6
        Me.colActive.Name = "colActive"
        Me.colActive.ReadOnly = True
        '
        'colCreatedAt
        '
        Me.colCreatedAt.DataPropertyName = "CreatedAt"
        Me.colCreatedAt.HeaderText = "Creado"
        Me.colCreatedAt.MinimumWidth = 6
        Me.colCreatedAt.Name = "colCreatedAt"
        Me.colCreatedAt.ReadOnly = True
        '
        'colLastAccess
        '
        Me.colLastAccess.DataPropertyName = "LastLogin"
        Me.colLastAccess.HeaderText = "Último Acceso"
        Me.colLastAccess.MinimumWidth = 6
        Me.colLastAccess.Name = "colLastAccess"
        Me.colLastAccess.ReadOnly = True
        '
        'FrmUsuariosNew
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.Controls.Add(Me.grpUserList)
        Me.Controls.Add(Me.grpUserForm)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.Name = "FrmUsuariosNew"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestión de Usuarios - Nuevo Sistema"
        Me.grpUserForm.ResumeLayout(False)
        Me.grpUserForm.PerformLayout()
        Me.grpActions.ResumeLayout(False)
        CType(Me.dgvPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpUserList.ResumeLayout(False)
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpUserForm As Windows.Forms.GroupBox
    Friend WithEvents lblUsername As Windows.Forms.Label
    Friend WithEvents txtUsername As Windows.Forms.TextBox
    Friend WithEvents lblPassword As Windows.Forms.Label
    Friend WithEvents txtPassword As Windows.Forms.TextBox
    Friend WithEvents lblPasswordConfirm As Windows.Forms.Label
    Friend WithEvents txtPasswordConfirm As Windows.Forms.TextBox
    Friend WithEvents lblRole As Windows.Forms.Label
    Friend WithEvents cmbRole As Windows.Forms.ComboBox
    Friend WithEvents lblPermissions As Windows.Forms.Label
    Friend WithEvents txtPermissions As Windows.Forms.TextBox
    Friend WithEvents dgvPermissions As Windows.Forms.DataGridView
    Friend WithEvents colCategory As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPermission As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAccess As Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colDescription As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chkActive As Windows.Forms.CheckBox
    Friend WithEvents btnSave As Windows.Forms.Button
    Friend WithEvents btnCancel As Windows.Forms.Button
    Friend WithEvents lblStatus As Windows.Forms.Label
    Friend WithEvents grpUserList As Windows.Forms.GroupBox
    Friend WithEvents dgvUsers As Windows.Forms.DataGridView
    Friend WithEvents colId As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsername As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRole As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colActive As Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colCreatedAt As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLastAccess As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents grpActions As System.Windows.Forms.GroupBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
End Class
