<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCambio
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Total = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cmb_Metodo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Efectivo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Transferencia = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_Cambio = New System.Windows.Forms.TextBox()
        Me.Chk_Factura = New System.Windows.Forms.CheckBox()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 26)
        Me.Label1.TabIndex = 90
        Me.Label1.Text = "Total:                  "
        '
        'Txt_Total
        '
        Me.Txt_Total.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total.Location = New System.Drawing.Point(150, 17)
        Me.Txt_Total.Name = "Txt_Total"
        Me.Txt_Total.ReadOnly = True
        Me.Txt_Total.Size = New System.Drawing.Size(161, 26)
        Me.Txt_Total.TabIndex = 10
        Me.Txt_Total.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(151, 26)
        Me.Label2.TabIndex = 91
        Me.Label2.Text = "Metodo:               "
        '
        'Cmb_Metodo
        '
        Me.Cmb_Metodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_Metodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Metodo.FormattingEnabled = True
        Me.Cmb_Metodo.Items.AddRange(New Object() {"Efectivo", "Transferencia", "Multiple", "Credito"})
        Me.Cmb_Metodo.Location = New System.Drawing.Point(150, 51)
        Me.Cmb_Metodo.Name = "Cmb_Metodo"
        Me.Cmb_Metodo.Size = New System.Drawing.Size(161, 28)
        Me.Cmb_Metodo.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(151, 26)
        Me.Label3.TabIndex = 92
        Me.Label3.Text = "Efectivo:              "
        '
        'Txt_Efectivo
        '
        Me.Txt_Efectivo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Efectivo.Location = New System.Drawing.Point(150, 87)
        Me.Txt_Efectivo.Name = "Txt_Efectivo"
        Me.Txt_Efectivo.Size = New System.Drawing.Size(161, 26)
        Me.Txt_Efectivo.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(151, 26)
        Me.Label4.TabIndex = 93
        Me.Label4.Text = "Transferencia:     "
        Me.Label4.Visible = False
        '
        'Txt_Transferencia
        '
        Me.Txt_Transferencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Transferencia.Location = New System.Drawing.Point(150, 122)
        Me.Txt_Transferencia.Name = "Txt_Transferencia"
        Me.Txt_Transferencia.ReadOnly = True
        Me.Txt_Transferencia.Size = New System.Drawing.Size(161, 26)
        Me.Txt_Transferencia.TabIndex = 11
        Me.Txt_Transferencia.TabStop = False
        Me.Txt_Transferencia.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 157)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(151, 26)
        Me.Label5.TabIndex = 94
        Me.Label5.Text = "Cambio:                "
        '
        'Txt_Cambio
        '
        Me.Txt_Cambio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cambio.Location = New System.Drawing.Point(150, 157)
        Me.Txt_Cambio.Name = "Txt_Cambio"
        Me.Txt_Cambio.ReadOnly = True
        Me.Txt_Cambio.Size = New System.Drawing.Size(161, 26)
        Me.Txt_Cambio.TabIndex = 12
        Me.Txt_Cambio.TabStop = False
        '
        'Chk_Factura
        '
        Me.Chk_Factura.AutoSize = True
        Me.Chk_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk_Factura.Location = New System.Drawing.Point(12, 194)
        Me.Chk_Factura.Name = "Chk_Factura"
        Me.Chk_Factura.Size = New System.Drawing.Size(143, 24)
        Me.Chk_Factura.TabIndex = 2
        Me.Chk_Factura.Text = "Imprimir Factura"
        Me.Chk_Factura.UseVisualStyleBackColor = True
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(197, 228)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(114, 28)
        Me.Cerrar.TabIndex = 4
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(12, 228)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(114, 28)
        Me.Confirmar.TabIndex = 3
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'FrmCambio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(323, 268)
        Me.Text = "Pago y Cambio"
        Me.ControlBox = False
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Chk_Factura)
        Me.Controls.Add(Me.Txt_Cambio)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Txt_Transferencia)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Txt_Efectivo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Cmb_Metodo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Txt_Total)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCambio"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Total As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cmb_Metodo As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Txt_Efectivo As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Transferencia As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Txt_Cambio As TextBox
    Friend WithEvents Chk_Factura As CheckBox
    Friend WithEvents Cerrar As Button
    Friend WithEvents Confirmar As Button
End Class
