Partial Public Class UserCard
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents pnlUserCard As System.Windows.Forms.Panel
    Friend WithEvents lblAvatar As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblUserRole As System.Windows.Forms.Label
    Private picStatus As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Me.pnlUserCard = New System.Windows.Forms.Panel()
        Me.lblAvatar = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblUserRole = New System.Windows.Forms.Label()
        Me.picStatus = New System.Windows.Forms.PictureBox()
        Me.pnlUserCard.SuspendLayout()
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlUserCard
        '
        Me.pnlUserCard.BackColor = System.Drawing.Color.White
        Me.pnlUserCard.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlUserCard.Controls.Add(Me.lblUserName)
        Me.pnlUserCard.Controls.Add(Me.lblAvatar)
        Me.pnlUserCard.Controls.Add(Me.lblUserRole)
        Me.pnlUserCard.Controls.Add(Me.picStatus)
        Me.pnlUserCard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pnlUserCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlUserCard.Location = New System.Drawing.Point(0, 0)
        Me.pnlUserCard.Name = "pnlUserCard"
        Me.pnlUserCard.Size = New System.Drawing.Size(300, 80)
        Me.pnlUserCard.TabIndex = 0
        '
        'lblAvatar
        '
        Me.lblAvatar.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblAvatar.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblAvatar.ForeColor = System.Drawing.Color.White
        Me.lblAvatar.Location = New System.Drawing.Point(10, 15)
        Me.lblAvatar.Name = "lblAvatar"
        Me.lblAvatar.Size = New System.Drawing.Size(50, 50)
        Me.lblAvatar.TabIndex = 0
        Me.lblAvatar.Text = "??"
        Me.lblAvatar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUserName
        '
        Me.lblUserName.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblUserName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(50, Byte), Integer), CType(CType(50, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.lblUserName.Location = New System.Drawing.Point(70, 9)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(180, 37)
        Me.lblUserName.TabIndex = 1
        Me.lblUserName.Text = "Nombre de Usuario"
        '
        'lblUserRole
        '
        Me.lblUserRole.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblUserRole.ForeColor = System.Drawing.Color.FromArgb(CType(CType(120, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblUserRole.Location = New System.Drawing.Point(70, 40)
        Me.lblUserRole.Name = "lblUserRole"
        Me.lblUserRole.Size = New System.Drawing.Size(180, 25)
        Me.lblUserRole.TabIndex = 2
        Me.lblUserRole.Text = "Rol"
        '
        'picStatus
        '
        Me.picStatus.BackColor = System.Drawing.Color.Transparent
        Me.picStatus.Location = New System.Drawing.Point(256, 34)
        Me.picStatus.Name = "picStatus"
        Me.picStatus.Size = New System.Drawing.Size(12, 12)
        Me.picStatus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picStatus.TabIndex = 3
        Me.picStatus.TabStop = False
        '
        'UserCard
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlUserCard)
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "UserCard"
        Me.Size = New System.Drawing.Size(300, 80)
        Me.pnlUserCard.ResumeLayout(False)
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
