<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmNotificacionImpresora
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PicImpresora = New System.Windows.Forms.PictureBox()
        Me.LblTitulo = New System.Windows.Forms.Label()
        Me.FlowInstrucciones = New System.Windows.Forms.FlowLayoutPanel()
        Me.LblIntro = New System.Windows.Forms.Label()
        Me.FlowPaso1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.LblPaso1Icon = New System.Windows.Forms.Label()
        Me.LblPaso1Text = New System.Windows.Forms.Label()
        Me.FlowPaso2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.LblPaso2Icon = New System.Windows.Forms.Label()
        Me.LblPaso2Text = New System.Windows.Forms.Label()
        Me.FlowPaso3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.LblPaso3Icon = New System.Windows.Forms.Label()
        Me.LblPaso3Text = New System.Windows.Forms.Label()
        Me.BtnAceptar = New System.Windows.Forms.Button()
        Me.BtnPreguntarAgente = New System.Windows.Forms.Button()
        Me.PanelContenido = New System.Windows.Forms.Panel()
        CType(Me.PicImpresora, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowPaso1.SuspendLayout()
        Me.FlowPaso2.SuspendLayout()
        Me.FlowPaso3.SuspendLayout()
        Me.FlowInstrucciones.SuspendLayout()
        Me.PanelContenido.SuspendLayout()
        Me.SuspendLayout()
        '
        'PicImpresora
        '
        Me.PicImpresora.Image = My.Resources.Resources.ImpresoraDesconectada
        Me.PicImpresora.Location = New System.Drawing.Point(28, 30)
        Me.PicImpresora.Name = "PicImpresora"
        Me.PicImpresora.Size = New System.Drawing.Size(140, 140)
        Me.PicImpresora.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PicImpresora.TabIndex = 0
        Me.PicImpresora.TabStop = False
        '
        'LblTitulo
        '
        Me.LblTitulo.AutoSize = False
        Me.LblTitulo.Font = New System.Drawing.Font("Segoe UI", 13.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTitulo.Location = New System.Drawing.Point(184, 30)
        Me.LblTitulo.Name = "LblTitulo"
        Me.LblTitulo.Size = New System.Drawing.Size(320, 32)
        Me.LblTitulo.TabIndex = 4
        Me.LblTitulo.Text = "Impresora no disponible"
        Me.LblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FlowInstrucciones
        '
        Me.FlowInstrucciones.AutoSize = True
        Me.FlowInstrucciones.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowInstrucciones.Controls.Add(Me.LblIntro)
        Me.FlowInstrucciones.Controls.Add(Me.FlowPaso1)
        Me.FlowInstrucciones.Controls.Add(Me.FlowPaso2)
        Me.FlowInstrucciones.Controls.Add(Me.FlowPaso3)
        Me.FlowInstrucciones.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowInstrucciones.Location = New System.Drawing.Point(184, 68)
        Me.FlowInstrucciones.MaximumSize = New System.Drawing.Size(320, 500)
        Me.FlowInstrucciones.Name = "FlowInstrucciones"
        Me.FlowInstrucciones.Padding = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.FlowInstrucciones.Size = New System.Drawing.Size(320, 130)
        Me.FlowInstrucciones.TabIndex = 1
        Me.FlowInstrucciones.WrapContents = False
        '
        'LblIntro
        '
        Me.LblIntro.AutoSize = True
        Me.LblIntro.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIntro.Location = New System.Drawing.Point(0, 0)
        Me.LblIntro.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.LblIntro.MaximumSize = New System.Drawing.Size(310, 0)
        Me.LblIntro.Name = "LblIntro"
        Me.LblIntro.Size = New System.Drawing.Size(310, 20)
        Me.LblIntro.TabIndex = 0
        Me.LblIntro.Text = "La impresora no está disponible. Verifique lo siguiente:"
        '
        'FlowPaso1
        '
        Me.FlowPaso1.AutoSize = True
        Me.FlowPaso1.Controls.Add(Me.LblPaso1Icon)
        Me.FlowPaso1.Controls.Add(Me.LblPaso1Text)
        Me.FlowPaso1.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.FlowPaso1.Location = New System.Drawing.Point(0, 0)
        Me.FlowPaso1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.FlowPaso1.Name = "FlowPaso1"
        Me.FlowPaso1.Size = New System.Drawing.Size(220, 22)
        Me.FlowPaso1.TabIndex = 1
        Me.FlowPaso1.WrapContents = False
        '
        'LblPaso1Icon
        '
        Me.LblPaso1Icon.AutoSize = True
        Me.LblPaso1Icon.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPaso1Icon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LblPaso1Icon.Location = New System.Drawing.Point(0, 0)
        Me.LblPaso1Icon.Margin = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.LblPaso1Icon.Name = "LblPaso1Icon"
        Me.LblPaso1Icon.Size = New System.Drawing.Size(16, 20)
        Me.LblPaso1Icon.TabIndex = 0
        Me.LblPaso1Icon.Text = "✓"
        '
        'LblPaso1Text
        '
        Me.LblPaso1Text.AutoSize = True
        Me.LblPaso1Text.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPaso1Text.Location = New System.Drawing.Point(20, 0)
        Me.LblPaso1Text.Margin = New System.Windows.Forms.Padding(0)
        Me.LblPaso1Text.MaximumSize = New System.Drawing.Size(290, 0)
        Me.LblPaso1Text.Name = "LblPaso1Text"
        Me.LblPaso1Text.Size = New System.Drawing.Size(184, 20)
        Me.LblPaso1Text.TabIndex = 1
        Me.LblPaso1Text.Text = "Verificar si está encendida"
        '
        'FlowPaso2
        '
        Me.FlowPaso2.AutoSize = True
        Me.FlowPaso2.Controls.Add(Me.LblPaso2Icon)
        Me.FlowPaso2.Controls.Add(Me.LblPaso2Text)
        Me.FlowPaso2.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.FlowPaso2.Location = New System.Drawing.Point(0, 0)
        Me.FlowPaso2.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.FlowPaso2.Name = "FlowPaso2"
        Me.FlowPaso2.Size = New System.Drawing.Size(320, 22)
        Me.FlowPaso2.TabIndex = 2
        Me.FlowPaso2.WrapContents = False
        '
        'LblPaso2Icon
        '
        Me.LblPaso2Icon.AutoSize = True
        Me.LblPaso2Icon.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPaso2Icon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.LblPaso2Icon.Location = New System.Drawing.Point(0, 0)
        Me.LblPaso2Icon.Margin = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.LblPaso2Icon.Name = "LblPaso2Icon"
        Me.LblPaso2Icon.Size = New System.Drawing.Size(16, 20)
        Me.LblPaso2Icon.TabIndex = 0
        Me.LblPaso2Icon.Text = "◆"
        '
        'LblPaso2Text
        '
        Me.LblPaso2Text.AutoSize = True
        Me.LblPaso2Text.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPaso2Text.Location = New System.Drawing.Point(20, 0)
        Me.LblPaso2Text.Margin = New System.Windows.Forms.Padding(0)
        Me.LblPaso2Text.MaximumSize = New System.Drawing.Size(290, 0)
        Me.LblPaso2Text.Name = "LblPaso2Text"
        Me.LblPaso2Text.Size = New System.Drawing.Size(294, 20)
        Me.LblPaso2Text.TabIndex = 1
        Me.LblPaso2Text.Text = "Verificar que esté conectada correctamente al PC por USB"
        '
        'FlowPaso3
        '
        Me.FlowPaso3.AutoSize = True
        Me.FlowPaso3.Controls.Add(Me.LblPaso3Icon)
        Me.FlowPaso3.Controls.Add(Me.LblPaso3Text)
        Me.FlowPaso3.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.FlowPaso3.Location = New System.Drawing.Point(0, 0)
        Me.FlowPaso3.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowPaso3.Name = "FlowPaso3"
        Me.FlowPaso3.Size = New System.Drawing.Size(210, 22)
        Me.FlowPaso3.TabIndex = 3
        Me.FlowPaso3.WrapContents = False
        '
        'LblPaso3Icon
        '
        Me.LblPaso3Icon.AutoSize = True
        Me.LblPaso3Icon.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPaso3Icon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LblPaso3Icon.Location = New System.Drawing.Point(0, 0)
        Me.LblPaso3Icon.Margin = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.LblPaso3Icon.Name = "LblPaso3Icon"
        Me.LblPaso3Icon.Size = New System.Drawing.Size(16, 20)
        Me.LblPaso3Icon.TabIndex = 0
        Me.LblPaso3Icon.Text = "●"
        '
        'LblPaso3Text
        '
        Me.LblPaso3Text.AutoSize = True
        Me.LblPaso3Text.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPaso3Text.Location = New System.Drawing.Point(20, 0)
        Me.LblPaso3Text.Margin = New System.Windows.Forms.Padding(0)
        Me.LblPaso3Text.MaximumSize = New System.Drawing.Size(290, 0)
        Me.LblPaso3Text.Name = "LblPaso3Text"
        Me.LblPaso3Text.Size = New System.Drawing.Size(179, 20)
        Me.LblPaso3Text.TabIndex = 1
        Me.LblPaso3Text.Text = "Verificar que tenga papel"
        '
        'BtnAceptar
        '
        Me.BtnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAceptar.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAceptar.Location = New System.Drawing.Point(439, 248)
        Me.BtnAceptar.Name = "BtnAceptar"
        Me.BtnAceptar.Size = New System.Drawing.Size(100, 36)
        Me.BtnAceptar.TabIndex = 2
        Me.BtnAceptar.Text = "Aceptar"
        Me.BtnAceptar.UseVisualStyleBackColor = False
        '
        'BtnPreguntarAgente
        '
        Me.BtnPreguntarAgente.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnPreguntarAgente.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnPreguntarAgente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPreguntarAgente.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPreguntarAgente.Location = New System.Drawing.Point(14, 248)
        Me.BtnPreguntarAgente.Name = "BtnPreguntarAgente"
        Me.BtnPreguntarAgente.Size = New System.Drawing.Size(130, 32)
        Me.BtnPreguntarAgente.TabIndex = 4
        Me.BtnPreguntarAgente.Text = "Preguntar al agente"
        Me.BtnPreguntarAgente.UseVisualStyleBackColor = False
        Me.BtnPreguntarAgente.Visible = False
        '
        'PanelContenido
        '
        Me.PanelContenido.BackColor = System.Drawing.Color.White
        Me.PanelContenido.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelContenido.Controls.Add(Me.PicImpresora)
        Me.PanelContenido.Controls.Add(Me.LblTitulo)
        Me.PanelContenido.Controls.Add(Me.FlowInstrucciones)
        Me.PanelContenido.Location = New System.Drawing.Point(14, 14)
        Me.PanelContenido.Name = "PanelContenido"
        Me.PanelContenido.Size = New System.Drawing.Size(520, 220)
        Me.PanelContenido.TabIndex = 3
        '
        'FrmNotificacionImpresora
        '
        Me.AcceptButton = Me.BtnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(550, 295)
        Me.Controls.Add(Me.PanelContenido)
        Me.Controls.Add(Me.BtnPreguntarAgente)
        Me.Controls.Add(Me.BtnAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmNotificacionImpresora"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = ""
        CType(Me.PicImpresora, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowPaso1.ResumeLayout(False)
        Me.FlowPaso1.PerformLayout()
        Me.FlowPaso2.ResumeLayout(False)
        Me.FlowPaso2.PerformLayout()
        Me.FlowPaso3.ResumeLayout(False)
        Me.FlowPaso3.PerformLayout()
        Me.FlowInstrucciones.ResumeLayout(False)
        Me.FlowInstrucciones.PerformLayout()
        Me.PanelContenido.ResumeLayout(False)
        Me.PanelContenido.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PicImpresora As PictureBox
    Friend WithEvents LblTitulo As Label
    Friend WithEvents FlowInstrucciones As FlowLayoutPanel
    Friend WithEvents LblIntro As Label
    Friend WithEvents FlowPaso1 As FlowLayoutPanel
    Friend WithEvents LblPaso1Icon As Label
    Friend WithEvents LblPaso1Text As Label
    Friend WithEvents FlowPaso2 As FlowLayoutPanel
    Friend WithEvents LblPaso2Icon As Label
    Friend WithEvents LblPaso2Text As Label
    Friend WithEvents FlowPaso3 As FlowLayoutPanel
    Friend WithEvents LblPaso3Icon As Label
    Friend WithEvents LblPaso3Text As Label
    Friend WithEvents BtnAceptar As Button
    Friend WithEvents BtnPreguntarAgente As Button
    Friend WithEvents PanelContenido As Panel
End Class
