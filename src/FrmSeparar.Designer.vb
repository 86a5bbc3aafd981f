<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSeparar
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Total_Separar = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Pasar = New System.Windows.Forms.Button()
        Me.Mesa_Principal = New System.Windows.Forms.DataGridView()
        Me.Mesa_Traspaso = New System.Windows.Forms.DataGridView()
        Me.Txt_Total_Principal = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Regresar = New System.Windows.Forms.Button()
        Me.Txt_Mesero = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Nup_Cantidad = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Cmb_Mesa = New System.Windows.Forms.ComboBox()
        Me.Pasar_Todo = New System.Windows.Forms.Button()
        CType(Me.Mesa_Principal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Mesa_Traspaso, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Nup_Cantidad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 26)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Mesero:              "
        '
        'Txt_Total_Separar
        '
        Me.Txt_Total_Separar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Separar.Location = New System.Drawing.Point(1059, 354)
        Me.Txt_Total_Separar.Name = "Txt_Total_Separar"
        Me.Txt_Total_Separar.ReadOnly = True
        Me.Txt_Total_Separar.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Total_Separar.TabIndex = 96
        Me.Txt_Total_Separar.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(994, 354)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 26)
        Me.Label2.TabIndex = 97
        Me.Label2.Text = "Total:        "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(1126, 404)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(94, 28)
        Me.Cerrar.TabIndex = 95
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Pasar
        '
        Me.Pasar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Pasar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Pasar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Pasar.Location = New System.Drawing.Point(547, 153)
        Me.Pasar.Name = "Pasar"
        Me.Pasar.Size = New System.Drawing.Size(138, 40)
        Me.Pasar.TabIndex = 99
        Me.Pasar.Text = "Pasar >"
        Me.Pasar.UseVisualStyleBackColor = True
        '
        'Mesa_Principal
        '
        Me.Mesa_Principal.AllowUserToAddRows = False
        Me.Mesa_Principal.AllowUserToDeleteRows = False
        Me.Mesa_Principal.AllowUserToResizeRows = False
        Me.Mesa_Principal.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Mesa_Principal.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Mesa_Principal.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Mesa_Principal.DefaultCellStyle = DataGridViewCellStyle2
        Me.Mesa_Principal.Location = New System.Drawing.Point(12, 41)
        Me.Mesa_Principal.MultiSelect = False
        Me.Mesa_Principal.Name = "Mesa_Principal"
        Me.Mesa_Principal.ReadOnly = True
        Me.Mesa_Principal.RowHeadersVisible = False
        Me.Mesa_Principal.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Mesa_Principal.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Mesa_Principal.Size = New System.Drawing.Size(521, 313)
        Me.Mesa_Principal.TabIndex = 101
        '
        'Mesa_Traspaso
        '
        Me.Mesa_Traspaso.AllowUserToAddRows = False
        Me.Mesa_Traspaso.AllowUserToDeleteRows = False
        Me.Mesa_Traspaso.AllowUserToResizeRows = False
        Me.Mesa_Traspaso.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Mesa_Traspaso.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Mesa_Traspaso.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Mesa_Traspaso.DefaultCellStyle = DataGridViewCellStyle4
        Me.Mesa_Traspaso.Location = New System.Drawing.Point(697, 38)
        Me.Mesa_Traspaso.MultiSelect = False
        Me.Mesa_Traspaso.Name = "Mesa_Traspaso"
        Me.Mesa_Traspaso.ReadOnly = True
        Me.Mesa_Traspaso.RowHeadersVisible = False
        Me.Mesa_Traspaso.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Mesa_Traspaso.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Mesa_Traspaso.Size = New System.Drawing.Size(521, 313)
        Me.Mesa_Traspaso.TabIndex = 102
        '
        'Txt_Total_Principal
        '
        Me.Txt_Total_Principal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Principal.Location = New System.Drawing.Point(374, 357)
        Me.Txt_Total_Principal.Name = "Txt_Total_Principal"
        Me.Txt_Total_Principal.ReadOnly = True
        Me.Txt_Total_Principal.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Total_Principal.TabIndex = 103
        Me.Txt_Total_Principal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(309, 357)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(98, 26)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "Total:        "
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(559, 398)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(114, 34)
        Me.Confirmar.TabIndex = 105
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Regresar
        '
        Me.Regresar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Regresar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Regresar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Regresar.Location = New System.Drawing.Point(559, 263)
        Me.Regresar.Name = "Regresar"
        Me.Regresar.Size = New System.Drawing.Size(114, 40)
        Me.Regresar.TabIndex = 106
        Me.Regresar.Text = "< Regresar"
        Me.Regresar.UseVisualStyleBackColor = True
        '
        'Txt_Mesero
        '
        Me.Txt_Mesero.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Mesero.Location = New System.Drawing.Point(90, 9)
        Me.Txt_Mesero.Name = "Txt_Mesero"
        Me.Txt_Mesero.ReadOnly = True
        Me.Txt_Mesero.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Mesero.TabIndex = 107
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(570, 87)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 26)
        Me.Label4.TabIndex = 109
        Me.Label4.Text = "Cantidad"
        '
        'Nup_Cantidad
        '
        Me.Nup_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Cantidad.Location = New System.Drawing.Point(570, 112)
        Me.Nup_Cantidad.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.Nup_Cantidad.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Cantidad.Name = "Nup_Cantidad"
        Me.Nup_Cantidad.Size = New System.Drawing.Size(86, 26)
        Me.Nup_Cantidad.TabIndex = 110
        Me.Nup_Cantidad.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(697, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 26)
        Me.Label5.TabIndex = 112
        Me.Label5.Text = "Mesa:   "
        '
        'Cmb_Mesa
        '
        Me.Cmb_Mesa.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Mesa.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Mesa.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Mesa.FormattingEnabled = True
        Me.Cmb_Mesa.IntegralHeight = False
        Me.Cmb_Mesa.Location = New System.Drawing.Point(756, 8)
        Me.Cmb_Mesa.Name = "Cmb_Mesa"
        Me.Cmb_Mesa.Size = New System.Drawing.Size(141, 28)
        Me.Cmb_Mesa.TabIndex = 111
        '
        'Pasar_Todo
        '
        Me.Pasar_Todo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Pasar_Todo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Pasar_Todo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Pasar_Todo.Location = New System.Drawing.Point(547, 199)
        Me.Pasar_Todo.Name = "Pasar_Todo"
        Me.Pasar_Todo.Size = New System.Drawing.Size(138, 40)
        Me.Pasar_Todo.TabIndex = 113
        Me.Pasar_Todo.Text = "Pasar Todo >>"
        Me.Pasar_Todo.UseVisualStyleBackColor = True
        '
        'FrmSeparar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1232, 438)
        Me.Text = "Separar Cuenta"
        Me.ControlBox = False
        Me.Controls.Add(Me.Pasar_Todo)
        Me.Controls.Add(Me.Cmb_Mesa)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Nup_Cantidad)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Txt_Mesero)
        Me.Controls.Add(Me.Regresar)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Txt_Total_Principal)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Mesa_Traspaso)
        Me.Controls.Add(Me.Mesa_Principal)
        Me.Controls.Add(Me.Pasar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Total_Separar)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSeparar"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.Mesa_Principal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Mesa_Traspaso, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Nup_Cantidad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Total_Separar As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Pasar As Button
    Friend WithEvents Mesa_Principal As DataGridView
    Friend WithEvents Mesa_Traspaso As DataGridView
    Friend WithEvents Txt_Total_Principal As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Confirmar As Button
    Friend WithEvents Regresar As Button
    Friend WithEvents Txt_Mesero As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Nup_Cantidad As NumericUpDown
    Friend WithEvents Label5 As Label
    Friend WithEvents Cmb_Mesa As ComboBox
    Friend WithEvents Pasar_Todo As Button
End Class
