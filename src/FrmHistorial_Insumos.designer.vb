<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHistorial_Insumos
    Inherits DpiFormBaseOptimized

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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Insumo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Salidas = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Historial = New System.Windows.Forms.DataGridView()
        Me.Txt_Inventario_Actual = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Inventario_Inicial = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Entradas = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Txt_Consumo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Anterior = New System.Windows.Forms.Button()
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        CType(Me.Historial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmb_Insumo
        '
        Me.Cmb_Insumo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Insumo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Insumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Insumo.FormattingEnabled = True
        Me.Cmb_Insumo.IntegralHeight = False
        Me.Cmb_Insumo.Location = New System.Drawing.Point(793, 15)
        Me.Cmb_Insumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Insumo.Name = "Cmb_Insumo"
        Me.Cmb_Insumo.Size = New System.Drawing.Size(268, 37)
        Me.Cmb_Insumo.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(678, 16)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(233, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Insumo:              "
        '
        'Txt_Salidas
        '
        Me.Txt_Salidas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Salidas.Location = New System.Drawing.Point(165, 711)
        Me.Txt_Salidas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Salidas.Name = "Txt_Salidas"
        Me.Txt_Salidas.ReadOnly = True
        Me.Txt_Salidas.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Salidas.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(18, 711)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(185, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Salidas:        "
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(924, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 4
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(442, 69)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 2
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Historial
        '
        Me.Historial.AllowUserToAddRows = False
        Me.Historial.AllowUserToDeleteRows = False
        Me.Historial.AllowUserToResizeRows = False
        Me.Historial.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Historial.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Historial.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Historial.DefaultCellStyle = DataGridViewCellStyle2
        Me.Historial.Location = New System.Drawing.Point(15, 135)
        Me.Historial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Historial.Name = "Historial"
        Me.Historial.ReadOnly = True
        Me.Historial.RowHeadersVisible = False
        Me.Historial.RowHeadersWidth = 62
        Me.Historial.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Historial.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Historial.Size = New System.Drawing.Size(1050, 474)
        Me.Historial.TabIndex = 3
        '
        'Txt_Inventario_Actual
        '
        Me.Txt_Inventario_Actual.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Inventario_Actual.Location = New System.Drawing.Point(165, 797)
        Me.Txt_Inventario_Actual.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Inventario_Actual.Name = "Txt_Inventario_Actual"
        Me.Txt_Inventario_Actual.ReadOnly = True
        Me.Txt_Inventario_Actual.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Inventario_Actual.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(18, 797)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(170, 35)
        Me.Label3.TabIndex = 103
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Actual:        "
        '
        'Txt_Inventario_Inicial
        '
        Me.Txt_Inventario_Inicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Inventario_Inicial.Location = New System.Drawing.Point(165, 622)
        Me.Txt_Inventario_Inicial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Inventario_Inicial.Name = "Txt_Inventario_Inicial"
        Me.Txt_Inventario_Inicial.ReadOnly = True
        Me.Txt_Inventario_Inicial.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Inventario_Inicial.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(18, 622)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(165, 35)
        Me.Label4.TabIndex = 105
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Inicial:        "
        '
        'Txt_Entradas
        '
        Me.Txt_Entradas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Entradas.Location = New System.Drawing.Point(165, 666)
        Me.Txt_Entradas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Entradas.Name = "Txt_Entradas"
        Me.Txt_Entradas.ReadOnly = True
        Me.Txt_Entradas.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Entradas.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(18, 666)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(205, 35)
        Me.Label5.TabIndex = 107
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Entradas:        "
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Enabled = False
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(514, 15)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(412, 15)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(178, 35)
        Me.Label7.TabIndex = 109
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "&Fecha:         "
        '
        'Txt_Consumo
        '
        Me.Txt_Consumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Consumo.Location = New System.Drawing.Point(165, 752)
        Me.Txt_Consumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Consumo.Name = "Txt_Consumo"
        Me.Txt_Consumo.ReadOnly = True
        Me.Txt_Consumo.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Consumo.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(18, 752)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(214, 35)
        Me.Label6.TabIndex = 111
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Consumo:        "
        '
        'Anterior
        '
        Me.Anterior.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Anterior.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Anterior.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Anterior.Location = New System.Drawing.Point(442, 694)
        Me.Anterior.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Anterior.Name = "Anterior"
        Me.Anterior.Size = New System.Drawing.Size(171, 43)
        Me.Anterior.TabIndex = 112
        Me.Anterior.Text = "<Anterior"
        Me.Anterior.UseVisualStyleBackColor = True
        Me.Anterior.Visible = False
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Enabled = False
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(134, 12)
        Me.Cmb_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(268, 37)
        Me.Cmb_Tipo.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(18, 14)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(194, 35)
        Me.Label8.TabIndex = 114
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Tipo:              "
        '
        'FrmHistorial_Insumos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.ControlBox = False
        Me.Controls.Add(Me.Cmb_Tipo)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Anterior)
        Me.Controls.Add(Me.Txt_Consumo)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Dtp_Fecha)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Txt_Entradas)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Txt_Inventario_Inicial)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Txt_Inventario_Actual)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Historial)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cmb_Insumo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Salidas)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmHistorial_Insumos"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Historial Insumos-Empaques"
        CType(Me.Historial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmb_Insumo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Txt_Salidas As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Confirmar As System.Windows.Forms.Button
    Friend WithEvents Historial As System.Windows.Forms.DataGridView
    Friend WithEvents Txt_Inventario_Actual As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Txt_Inventario_Inicial As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Txt_Entradas As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Dtp_Fecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Txt_Consumo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Anterior As Button
    Friend WithEvents Cmb_Tipo As ComboBox
    Friend WithEvents Label8 As Label
End Class
