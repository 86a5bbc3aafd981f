Partial Class AgentHelpPanel
    Inherits System.Windows.Forms.UserControl

    Private pnlAgentHelp As Panel
    Friend WithEvents btnAgentToggle As Button
    Private rtbAgentChat As RichTextBox
    Friend WithEvents txtAgentInput As TextBox
    Friend WithEvents btnAgentSend As Button
    Private lblAgentTitle As Label
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents pnlInput As Panel

    Private Sub InitializeComponent()
        Me.pnlAgentHelp = New System.Windows.Forms.Panel()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblAgentTitle = New System.Windows.Forms.Label()
        Me.btnAgentToggle = New System.Windows.Forms.Button()
        Me.rtbAgentChat = New System.Windows.Forms.RichTextBox()
        Me.pnlInput = New System.Windows.Forms.Panel()
        Me.txtAgentInput = New System.Windows.Forms.TextBox()
        Me.btnAgentSend = New System.Windows.Forms.Button()
        Me.pnlAgentHelp.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.pnlInput.SuspendLayout()
        Me.SuspendLayout()
        ' 
        ' pnlAgentHelp
        ' 
        Me.pnlAgentHelp.BackColor = Color.FromArgb(CByte(250), CByte(250), CByte(250))
        Me.pnlAgentHelp.BorderStyle = BorderStyle.FixedSingle
        Me.pnlAgentHelp.Controls.Add(Me.rtbAgentChat)
        Me.pnlAgentHelp.Controls.Add(Me.pnlHeader)
        Me.pnlAgentHelp.Controls.Add(Me.pnlInput)
        Me.pnlAgentHelp.Dock = DockStyle.Fill
        Me.pnlAgentHelp.Location = New Point(0, 0)
        Me.pnlAgentHelp.Name = "pnlAgentHelp"
        Me.pnlAgentHelp.Size = New Size(2462, 300)
        Me.pnlAgentHelp.TabIndex = 0
        ' 
        ' pnlHeader
        ' 
        Me.pnlHeader.BackColor = Color.FromArgb(CByte(0), CByte(120), CByte(215))
        Me.pnlHeader.Controls.Add(Me.lblAgentTitle)
        Me.pnlHeader.Controls.Add(Me.btnAgentToggle)
        Me.pnlHeader.Dock = DockStyle.Top
        Me.pnlHeader.Location = New Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New Padding(10, 0, 10, 0)
        Me.pnlHeader.Size = New Size(2460, 40)
        Me.pnlHeader.TabIndex = 0
        ' 
        ' lblAgentTitle
        ' 
        Me.lblAgentTitle.AutoSize = True
        Me.lblAgentTitle.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        Me.lblAgentTitle.ForeColor = Color.White
        Me.lblAgentTitle.Location = New Point(10, 10)
        Me.lblAgentTitle.Name = "lblAgentTitle"
        Me.lblAgentTitle.Size = New Size(170, 28)
        Me.lblAgentTitle.TabIndex = 0
        Me.lblAgentTitle.Text = "🤖 Agente Callavia"
        ' 
        ' btnAgentToggle
        ' 
        Me.btnAgentToggle.BackColor = Color.Transparent
        Me.btnAgentToggle.FlatAppearance.BorderSize = 0
        Me.btnAgentToggle.FlatStyle = FlatStyle.Flat
        Me.btnAgentToggle.Font = New Font("Segoe UI", 14F, FontStyle.Bold)
        Me.btnAgentToggle.ForeColor = Color.White
        Me.btnAgentToggle.Location = New Point(350, 5)
        Me.btnAgentToggle.Name = "btnAgentToggle"
        Me.btnAgentToggle.Size = New Size(30, 30)
        Me.btnAgentToggle.TabIndex = 1
        Me.btnAgentToggle.Text = "−"
        Me.btnAgentToggle.UseVisualStyleBackColor = False
        ' 
        ' rtbAgentChat
        ' 
        Me.rtbAgentChat.BackColor = Color.White
        Me.rtbAgentChat.BorderStyle = BorderStyle.None
        Me.rtbAgentChat.Dock = DockStyle.Fill
        Me.rtbAgentChat.Font = New Font("Segoe UI", 9F)
        Me.rtbAgentChat.Location = New Point(0, 0)
        Me.rtbAgentChat.Name = "rtbAgentChat"
        Me.rtbAgentChat.ReadOnly = True
        Me.rtbAgentChat.Size = New Size(2460, 248)
        Me.rtbAgentChat.TabIndex = 1
        Me.rtbAgentChat.Text = ""
        ' 
        ' pnlInput
        ' 
        Me.pnlInput.BackColor = Color.White
        Me.pnlInput.Controls.Add(Me.txtAgentInput)
        Me.pnlInput.Controls.Add(Me.btnAgentSend)
        Me.pnlInput.Dock = DockStyle.Bottom
        Me.pnlInput.Location = New Point(0, 248)
        Me.pnlInput.Name = "pnlInput"
        Me.pnlInput.Padding = New Padding(10, 5, 10, 5)
        Me.pnlInput.Size = New Size(2460, 50)
        Me.pnlInput.TabIndex = 2
        ' 
        ' txtAgentInput
        ' 
        Me.txtAgentInput.Dock = DockStyle.Fill
        Me.txtAgentInput.Font = New Font("Segoe UI", 9F)
        Me.txtAgentInput.Location = New Point(10, 5)
        Me.txtAgentInput.Name = "txtAgentInput"
        Me.txtAgentInput.Size = New Size(2360, 31)
        Me.txtAgentInput.TabIndex = 0
        ' 
        ' btnAgentSend
        ' 
        Me.btnAgentSend.BackColor = Color.FromArgb(CByte(0), CByte(120), CByte(215))
        Me.btnAgentSend.Dock = DockStyle.Right
        Me.btnAgentSend.FlatStyle = FlatStyle.Flat
        Me.btnAgentSend.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        Me.btnAgentSend.ForeColor = Color.White
        Me.btnAgentSend.Location = New Point(2370, 5)
        Me.btnAgentSend.Margin = New Padding(5, 0, 0, 0)
        Me.btnAgentSend.Name = "btnAgentSend"
        Me.btnAgentSend.Size = New Size(80, 40)
        Me.btnAgentSend.TabIndex = 1
        Me.btnAgentSend.Text = "Enviar"
        Me.btnAgentSend.UseVisualStyleBackColor = False
        ' 
        ' AgentHelpPanel
        ' 
        Me.BackColor = Color.White
        Me.Controls.Add(Me.pnlAgentHelp)
        Me.Name = "AgentHelpPanel"
        Me.Size = New Size(2462, 300)
        Me.pnlAgentHelp.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.pnlInput.ResumeLayout(False)
        Me.pnlInput.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
