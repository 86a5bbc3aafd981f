<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfiguracion_Avanzada
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.Cmb_Precios = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Cerrar = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Rdb_Asignacion_Col_Des = New System.Windows.Forms.RadioButton
        Me.Rdb_Asignacion_Col_Act = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Rdb_Entrada_Col_Des = New System.Windows.Forms.RadioButton
        Me.Rdb_Entrada_Col_Act = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Rdb_Venta_Uni_Des = New System.Windows.Forms.RadioButton
        Me.Rdb_Venta_Uni_Act = New System.Windows.Forms.RadioButton
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Precios
        '
        Me.Cmb_Precios.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Precios.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Precios.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Precios.FormattingEnabled = True
        Me.Cmb_Precios.IntegralHeight = False
        Me.Cmb_Precios.Location = New System.Drawing.Point(200, 19)
        Me.Cmb_Precios.Name = "Cmb_Precios"
        Me.Cmb_Precios.Size = New System.Drawing.Size(41, 28)
        Me.Cmb_Precios.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(229, 26)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Cantidad Precios:              "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(147, 203)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(94, 28)
        Me.Cerrar.TabIndex = 95
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(197, 26)
        Me.Label3.TabIndex = 103
        Me.Label3.Text = "Asignacion Colectiva: "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(198, 26)
        Me.Label4.TabIndex = 105
        Me.Label4.Text = "Entrada Colectiva:       "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(199, 26)
        Me.Label2.TabIndex = 107
        Me.Label2.Text = "Venta Unica:                "
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Rdb_Asignacion_Col_Des)
        Me.GroupBox4.Controls.Add(Me.Rdb_Asignacion_Col_Act)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 53)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(363, 40)
        Me.GroupBox4.TabIndex = 127
        Me.GroupBox4.TabStop = False
        '
        'Rdb_Asignacion_Col_Des
        '
        Me.Rdb_Asignacion_Col_Des.AutoSize = True
        Me.Rdb_Asignacion_Col_Des.Location = New System.Drawing.Point(276, 14)
        Me.Rdb_Asignacion_Col_Des.Name = "Rdb_Asignacion_Col_Des"
        Me.Rdb_Asignacion_Col_Des.Size = New System.Drawing.Size(85, 17)
        Me.Rdb_Asignacion_Col_Des.TabIndex = 122
        Me.Rdb_Asignacion_Col_Des.TabStop = True
        Me.Rdb_Asignacion_Col_Des.Text = "Desactivada"
        Me.Rdb_Asignacion_Col_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Asignacion_Col_Act
        '
        Me.Rdb_Asignacion_Col_Act.AutoSize = True
        Me.Rdb_Asignacion_Col_Act.Location = New System.Drawing.Point(209, 14)
        Me.Rdb_Asignacion_Col_Act.Name = "Rdb_Asignacion_Col_Act"
        Me.Rdb_Asignacion_Col_Act.Size = New System.Drawing.Size(67, 17)
        Me.Rdb_Asignacion_Col_Act.TabIndex = 121
        Me.Rdb_Asignacion_Col_Act.TabStop = True
        Me.Rdb_Asignacion_Col_Act.Text = "Activada"
        Me.Rdb_Asignacion_Col_Act.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Rdb_Entrada_Col_Des)
        Me.GroupBox1.Controls.Add(Me.Rdb_Entrada_Col_Act)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 99)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(363, 40)
        Me.GroupBox1.TabIndex = 128
        Me.GroupBox1.TabStop = False
        '
        'Rdb_Entrada_Col_Des
        '
        Me.Rdb_Entrada_Col_Des.AutoSize = True
        Me.Rdb_Entrada_Col_Des.Location = New System.Drawing.Point(276, 14)
        Me.Rdb_Entrada_Col_Des.Name = "Rdb_Entrada_Col_Des"
        Me.Rdb_Entrada_Col_Des.Size = New System.Drawing.Size(85, 17)
        Me.Rdb_Entrada_Col_Des.TabIndex = 122
        Me.Rdb_Entrada_Col_Des.TabStop = True
        Me.Rdb_Entrada_Col_Des.Text = "Desactivada"
        Me.Rdb_Entrada_Col_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Entrada_Col_Act
        '
        Me.Rdb_Entrada_Col_Act.AutoSize = True
        Me.Rdb_Entrada_Col_Act.Location = New System.Drawing.Point(209, 14)
        Me.Rdb_Entrada_Col_Act.Name = "Rdb_Entrada_Col_Act"
        Me.Rdb_Entrada_Col_Act.Size = New System.Drawing.Size(67, 17)
        Me.Rdb_Entrada_Col_Act.TabIndex = 121
        Me.Rdb_Entrada_Col_Act.TabStop = True
        Me.Rdb_Entrada_Col_Act.Text = "Activada"
        Me.Rdb_Entrada_Col_Act.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Rdb_Venta_Uni_Des)
        Me.GroupBox2.Controls.Add(Me.Rdb_Venta_Uni_Act)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 145)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(363, 40)
        Me.GroupBox2.TabIndex = 128
        Me.GroupBox2.TabStop = False
        '
        'Rdb_Venta_Uni_Des
        '
        Me.Rdb_Venta_Uni_Des.AutoSize = True
        Me.Rdb_Venta_Uni_Des.Location = New System.Drawing.Point(276, 14)
        Me.Rdb_Venta_Uni_Des.Name = "Rdb_Venta_Uni_Des"
        Me.Rdb_Venta_Uni_Des.Size = New System.Drawing.Size(85, 17)
        Me.Rdb_Venta_Uni_Des.TabIndex = 122
        Me.Rdb_Venta_Uni_Des.TabStop = True
        Me.Rdb_Venta_Uni_Des.Text = "Desactivada"
        Me.Rdb_Venta_Uni_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Venta_Uni_Act
        '
        Me.Rdb_Venta_Uni_Act.AutoSize = True
        Me.Rdb_Venta_Uni_Act.Location = New System.Drawing.Point(209, 14)
        Me.Rdb_Venta_Uni_Act.Name = "Rdb_Venta_Uni_Act"
        Me.Rdb_Venta_Uni_Act.Size = New System.Drawing.Size(67, 17)
        Me.Rdb_Venta_Uni_Act.TabIndex = 121
        Me.Rdb_Venta_Uni_Act.TabStop = True
        Me.Rdb_Venta_Uni_Act.Text = "Activada"
        Me.Rdb_Venta_Uni_Act.UseVisualStyleBackColor = True
        '
        'FrmConfiguracion_Avanzada
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(383, 239)
        Me.Text = "Configuracion Avanzada"
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Cmb_Precios)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfiguracion_Avanzada"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmb_Precios As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Asignacion_Col_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Asignacion_Col_Act As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Entrada_Col_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Entrada_Col_Act As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Venta_Uni_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Venta_Uni_Act As System.Windows.Forms.RadioButton
End Class
