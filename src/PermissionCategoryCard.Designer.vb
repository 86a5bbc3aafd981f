Partial Public Class PermissionCategoryCard
    Inherits System.Windows.Forms.UserControl

    ' Controles UI
    Private WithEvents pnlCategoryCard As System.Windows.Forms.Panel
    Private lblIcon As System.Windows.Forms.Label
    Private lblCategoryName As System.Windows.Forms.Label
    Private lblPermissionCount As System.Windows.Forms.Label
    Friend WithEvents chkCategoryEnabled As System.Windows.Forms.CheckBox

    Private Sub InitializeComponent()
        Me.pnlCategoryCard = New System.Windows.Forms.Panel()
        Me.lblPermissionCount = New System.Windows.Forms.Label()
        Me.lblIcon = New System.Windows.Forms.Label()
        Me.lblCategoryName = New System.Windows.Forms.Label()
        Me.chkCategoryEnabled = New System.Windows.Forms.CheckBox()
        Me.pnlCategoryCard.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCategoryCard
        '
        Me.pnlCategoryCard.BackColor = System.Drawing.Color.White
        Me.pnlCategoryCard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCategoryCard.Controls.Add(Me.lblPermissionCount)
        Me.pnlCategoryCard.Controls.Add(Me.lblIcon)
        Me.pnlCategoryCard.Controls.Add(Me.lblCategoryName)
        Me.pnlCategoryCard.Controls.Add(Me.chkCategoryEnabled)
        Me.pnlCategoryCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCategoryCard.Location = New System.Drawing.Point(0, 0)
        Me.pnlCategoryCard.Name = "pnlCategoryCard"
        Me.pnlCategoryCard.Size = New System.Drawing.Size(300, 80)
        Me.pnlCategoryCard.TabIndex = 0
        '
        'lblPermissionCount
        '
        Me.lblPermissionCount.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblPermissionCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(120, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblPermissionCount.Location = New System.Drawing.Point(60, 38)
        Me.lblPermissionCount.Name = "lblPermissionCount"
        Me.lblPermissionCount.Size = New System.Drawing.Size(150, 32)
        Me.lblPermissionCount.TabIndex = 2
        Me.lblPermissionCount.Text = "0 permisos"
        '
        'lblIcon
        '
        Me.lblIcon.Font = New System.Drawing.Font("Segoe UI", 20.0!)
        Me.lblIcon.Location = New System.Drawing.Point(10, 10)
        Me.lblIcon.Name = "lblIcon"
        Me.lblIcon.Size = New System.Drawing.Size(40, 64)
        Me.lblIcon.TabIndex = 0
        Me.lblIcon.Text = "📄"
        Me.lblIcon.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCategoryName
        '
        Me.lblCategoryName.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCategoryName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(50, Byte), Integer), CType(CType(50, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.lblCategoryName.Location = New System.Drawing.Point(60, 10)
        Me.lblCategoryName.Name = "lblCategoryName"
        Me.lblCategoryName.Size = New System.Drawing.Size(150, 44)
        Me.lblCategoryName.TabIndex = 1
        Me.lblCategoryName.Text = "Categoría"
        '
        'chkCategoryEnabled
        '
        Me.chkCategoryEnabled.Location = New System.Drawing.Point(233, 24)
        Me.chkCategoryEnabled.Name = "chkCategoryEnabled"
        Me.chkCategoryEnabled.Size = New System.Drawing.Size(20, 20)
        Me.chkCategoryEnabled.TabIndex = 3
        '
        'PermissionCategoryCard
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlCategoryCard)
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "PermissionCategoryCard"
        Me.Size = New System.Drawing.Size(300, 80)
        Me.pnlCategoryCard.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
