<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInformes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Gpb_Crear_Planilla = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Examinar = New System.Windows.Forms.Button()
        Me.Txt_Ruta_Carpeta = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Crear = New System.Windows.Forms.Button()
        Me.Gpb_Crear_Planilla.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(52, 23)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(178, 28)
        Me.Cmb_Tipo.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(125, 26)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Tipo:              "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(278, 214)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(94, 28)
        Me.Cerrar.TabIndex = 95
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Gpb_Crear_Planilla
        '
        Me.Gpb_Crear_Planilla.Controls.Add(Me.ProgressBar1)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Label10)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Cmb_Tipo)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Label1)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Examinar)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Txt_Ruta_Carpeta)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Label2)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Crear)
        Me.Gpb_Crear_Planilla.Location = New System.Drawing.Point(12, 12)
        Me.Gpb_Crear_Planilla.Name = "Gpb_Crear_Planilla"
        Me.Gpb_Crear_Planilla.Size = New System.Drawing.Size(360, 196)
        Me.Gpb_Crear_Planilla.TabIndex = 106
        Me.Gpb_Crear_Planilla.TabStop = False
        Me.Gpb_Crear_Planilla.Text = "Crear Informe"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(142, 162)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(150, 16)
        Me.ProgressBar1.TabIndex = 112
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(48, 157)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(249, 26)
        Me.Label10.TabIndex = 113
        Me.Label10.Text = "Progreso:                               "
        '
        'Examinar
        '
        Me.Examinar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Examinar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Examinar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Examinar.Location = New System.Drawing.Point(236, 23)
        Me.Examinar.Name = "Examinar"
        Me.Examinar.Size = New System.Drawing.Size(98, 28)
        Me.Examinar.TabIndex = 0
        Me.Examinar.Text = "Examinar"
        Me.Examinar.UseVisualStyleBackColor = True
        '
        'Txt_Ruta_Carpeta
        '
        Me.Txt_Ruta_Carpeta.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Ruta_Carpeta.Location = New System.Drawing.Point(52, 53)
        Me.Txt_Ruta_Carpeta.Name = "Txt_Ruta_Carpeta"
        Me.Txt_Ruta_Carpeta.ReadOnly = True
        Me.Txt_Ruta_Carpeta.Size = New System.Drawing.Size(282, 26)
        Me.Txt_Ruta_Carpeta.TabIndex = 106
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 26)
        Me.Label2.TabIndex = 107
        Me.Label2.Text = "Ruta:     "
        '
        'Crear
        '
        Me.Crear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Crear.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Crear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Crear.Location = New System.Drawing.Point(142, 85)
        Me.Crear.Name = "Crear"
        Me.Crear.Size = New System.Drawing.Size(88, 55)
        Me.Crear.TabIndex = 3
        Me.Crear.Text = "Crear"
        Me.Crear.UseVisualStyleBackColor = True
        '
        'FrmInformes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 248)
        Me.Text = "Informes"
        Me.ControlBox = False
        Me.Controls.Add(Me.Gpb_Crear_Planilla)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmInformes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Gpb_Crear_Planilla.ResumeLayout(False)
        Me.Gpb_Crear_Planilla.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cmb_Tipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Gpb_Crear_Planilla As System.Windows.Forms.GroupBox
    Friend WithEvents Examinar As System.Windows.Forms.Button
    Friend WithEvents Txt_Ruta_Carpeta As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Crear As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As Windows.Forms.ProgressBar
    Friend WithEvents Label10 As Windows.Forms.Label
End Class
