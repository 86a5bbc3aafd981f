<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAjustes_Inventario
    Inherits DpiFormBaseOptimized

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
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Precio = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Ajuste_Entradas = New System.Windows.Forms.DataGridView()
        Me.Ajuste_Daños = New System.Windows.Forms.DataGridView()
        Me.Cmb_Insumo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Cmb_Insumo2 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Precio2 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Nup_Mes = New System.Windows.Forms.NumericUpDown()
        Me.Nup_Año = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        CType(Me.Ajuste_Entradas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Ajuste_Daños, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(182, 38)
        Me.Cmb_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(180, 37)
        Me.Cmb_Tipo.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 40)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Tipo:              "
        '
        'Txt_Precio
        '
        Me.Txt_Precio.Enabled = False
        Me.Txt_Precio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Precio.Location = New System.Drawing.Point(801, 111)
        Me.Txt_Precio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio.Name = "Txt_Precio"
        Me.Txt_Precio.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Precio.TabIndex = 96
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(666, 111)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(172, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Precio:        "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(912, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 2
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(451, 834)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 1
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Ajuste_Entradas
        '
        Me.Ajuste_Entradas.AllowUserToAddRows = False
        Me.Ajuste_Entradas.AllowUserToDeleteRows = False
        Me.Ajuste_Entradas.AllowUserToResizeRows = False
        Me.Ajuste_Entradas.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Ajuste_Entradas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Ajuste_Entradas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Ajuste_Entradas.DefaultCellStyle = DataGridViewCellStyle2
        Me.Ajuste_Entradas.Location = New System.Drawing.Point(552, 331)
        Me.Ajuste_Entradas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Ajuste_Entradas.MultiSelect = False
        Me.Ajuste_Entradas.Name = "Ajuste_Entradas"
        Me.Ajuste_Entradas.ReadOnly = True
        Me.Ajuste_Entradas.RowHeadersVisible = False
        Me.Ajuste_Entradas.RowHeadersWidth = 62
        Me.Ajuste_Entradas.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Ajuste_Entradas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Ajuste_Entradas.Size = New System.Drawing.Size(492, 493)
        Me.Ajuste_Entradas.TabIndex = 101
        '
        'Ajuste_Daños
        '
        Me.Ajuste_Daños.AllowUserToAddRows = False
        Me.Ajuste_Daños.AllowUserToDeleteRows = False
        Me.Ajuste_Daños.AllowUserToResizeRows = False
        Me.Ajuste_Daños.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Ajuste_Daños.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Ajuste_Daños.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Ajuste_Daños.DefaultCellStyle = DataGridViewCellStyle4
        Me.Ajuste_Daños.Location = New System.Drawing.Point(38, 331)
        Me.Ajuste_Daños.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Ajuste_Daños.MultiSelect = False
        Me.Ajuste_Daños.Name = "Ajuste_Daños"
        Me.Ajuste_Daños.ReadOnly = True
        Me.Ajuste_Daños.RowHeadersVisible = False
        Me.Ajuste_Daños.RowHeadersWidth = 62
        Me.Ajuste_Daños.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Ajuste_Daños.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Ajuste_Daños.Size = New System.Drawing.Size(492, 493)
        Me.Ajuste_Daños.TabIndex = 102
        '
        'Cmb_Insumo
        '
        Me.Cmb_Insumo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Insumo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Insumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Insumo.FormattingEnabled = True
        Me.Cmb_Insumo.IntegralHeight = False
        Me.Cmb_Insumo.Location = New System.Drawing.Point(178, 111)
        Me.Cmb_Insumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Insumo.Name = "Cmb_Insumo"
        Me.Cmb_Insumo.Size = New System.Drawing.Size(462, 37)
        Me.Cmb_Insumo.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 112)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(233, 35)
        Me.Label3.TabIndex = 104
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Insumo:              "
        '
        'Cmb_Insumo2
        '
        Me.Cmb_Insumo2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Insumo2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Insumo2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Insumo2.FormattingEnabled = True
        Me.Cmb_Insumo2.IntegralHeight = False
        Me.Cmb_Insumo2.Location = New System.Drawing.Point(178, 163)
        Me.Cmb_Insumo2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Insumo2.Name = "Cmb_Insumo2"
        Me.Cmb_Insumo2.Size = New System.Drawing.Size(462, 37)
        Me.Cmb_Insumo2.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 165)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(233, 35)
        Me.Label4.TabIndex = 108
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Insumo:              "
        '
        'Txt_Precio2
        '
        Me.Txt_Precio2.Enabled = False
        Me.Txt_Precio2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Precio2.Location = New System.Drawing.Point(801, 164)
        Me.Txt_Precio2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio2.Name = "Txt_Precio2"
        Me.Txt_Precio2.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Precio2.TabIndex = 105
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(666, 164)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(172, 35)
        Me.Label5.TabIndex = 106
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Precio:        "
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Nup_Mes)
        Me.GroupBox1.Controls.Add(Me.Nup_Año)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Location = New System.Drawing.Point(388, 15)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(384, 80)
        Me.GroupBox1.TabIndex = 109
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Fecha"
        '
        'Nup_Mes
        '
        Me.Nup_Mes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Mes.Location = New System.Drawing.Point(82, 25)
        Me.Nup_Mes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Mes.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.Nup_Mes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Mes.Name = "Nup_Mes"
        Me.Nup_Mes.Size = New System.Drawing.Size(100, 35)
        Me.Nup_Mes.TabIndex = 0
        Me.Nup_Mes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Nup_Año
        '
        Me.Nup_Año.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Año.Location = New System.Drawing.Point(267, 25)
        Me.Nup_Año.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Año.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.Nup_Año.Minimum = New Decimal(New Integer() {2011, 0, 0, 0})
        Me.Nup_Año.Name = "Nup_Año"
        Me.Nup_Año.Size = New System.Drawing.Size(100, 35)
        Me.Nup_Año.TabIndex = 1
        Me.Nup_Año.Value = New Decimal(New Integer() {2011, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 25)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 35)
        Me.Label8.TabIndex = 106
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Mes: "
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(192, 25)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 35)
        Me.Label9.TabIndex = 107
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Año: "
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(691, 291)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(237, 35)
        Me.Label6.TabIndex = 110
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Ajustes Entradas"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(173, 291)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(205, 35)
        Me.Label7.TabIndex = 111
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Ajustes Daños"
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Buscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Buscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Buscar.Location = New System.Drawing.Point(459, 210)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(171, 43)
        Me.Buscar.TabIndex = 3
        Me.Buscar.Text = "Buscar"
        Me.Buscar.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Txt_Precio)
        Me.GroupBox2.Controls.Add(Me.Cmb_Tipo)
        Me.GroupBox2.Controls.Add(Me.Cmb_Insumo2)
        Me.GroupBox2.Controls.Add(Me.Cmb_Insumo)
        Me.GroupBox2.Controls.Add(Me.Txt_Precio2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Buscar)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.GroupBox1)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 0)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(1049, 272)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Parametros de Busqueda"
        '
        'FrmAjustes_Inventario
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Ajuste_Daños)
        Me.Controls.Add(Me.Ajuste_Entradas)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAjustes_Inventario"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ajustes de Inventario"
        CType(Me.Ajuste_Entradas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Ajuste_Daños, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cmb_Tipo As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Precio As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Confirmar As Button
    Friend WithEvents Ajuste_Entradas As DataGridView
    Friend WithEvents Ajuste_Daños As DataGridView
    Friend WithEvents Cmb_Insumo As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Cmb_Insumo2 As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Precio2 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Nup_Mes As NumericUpDown
    Friend WithEvents Nup_Año As NumericUpDown
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Buscar As Button
    Friend WithEvents GroupBox2 As GroupBox
End Class
