Partial Class FrmVentas
    Inherits DpiFormBaseOptimized

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Producto = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Txt_Precio = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Ordenes = New System.Windows.Forms.DataGridView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Total = New System.Windows.Forms.TextBox()
        Me.Registrar = New System.Windows.Forms.Button()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Eliminar_Todo = New System.Windows.Forms.Button()
        Me.Imprimir_Factura = New System.Windows.Forms.CheckBox()
        Me.Imprimir_Orden = New System.Windows.Forms.CheckBox()
        Me.HojaImpresion = New System.Drawing.Printing.PrintDocument()
        Me.HojaImpresion2 = New System.Drawing.Printing.PrintDocument()
        Me.Anotaciones = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Direccion = New System.Windows.Forms.TextBox()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Solo_Orden = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txt_Inventario = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Txt_Modelo = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Cmb_Tecnico = New System.Windows.Forms.ComboBox()
        Me.Txt_Placa = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Gpb_Moto = New System.Windows.Forms.GroupBox()
        Me.Eliminar_Datos = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Txt_ID = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Txt_Codigo = New System.Windows.Forms.TextBox()
        Me.Cmb_Precio = New System.Windows.Forms.ComboBox()
        Me.Gpb_Cliente = New System.Windows.Forms.GroupBox()
        Me.Cliente_Nuevo = New System.Windows.Forms.Button()
        Me.Txt_Cliente = New System.Windows.Forms.TextBox()
        Me.Cmb_Dato = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Cmb_TCliente = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Pre_Venta = New System.Windows.Forms.Button()
        Me.Tlt_Cantidad = New System.Windows.Forms.ToolTip(Me.components)
        Me.Tlt_Preventa = New System.Windows.Forms.ToolTip(Me.components)
        Me.Nup_Ordenes = New System.Windows.Forms.NumericUpDown()
        Me.Orden_Unica = New System.Windows.Forms.Button()
        Me.HojaImpresion3 = New System.Drawing.Printing.PrintDocument()
        Me.Orden_Online = New System.Windows.Forms.Button()
        Me.Gpb_Imprimir = New System.Windows.Forms.GroupBox()
        Me.Rdb_LLevar = New System.Windows.Forms.RadioButton()
        Me.Rdb_Mesa = New System.Windows.Forms.RadioButton()
        Me.Rdb_Domicilio = New System.Windows.Forms.RadioButton()
        Me.Txt_Telefono = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Gpb_Venta = New System.Windows.Forms.GroupBox()
        Me.Rdb_Recoger = New System.Windows.Forms.RadioButton()
        Me.Adicion_Orden = New System.Windows.Forms.Button()
        Me.Separar = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.Ordenes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Moto.SuspendLayout()
        Me.Gpb_Cliente.SuspendLayout()
        CType(Me.Nup_Ordenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Imprimir.SuspendLayout()
        Me.Gpb_Venta.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Producto
        '
        Me.Cmb_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Producto.FormattingEnabled = True
        Me.Cmb_Producto.IntegralHeight = False
        Me.Cmb_Producto.Location = New System.Drawing.Point(169, 25)
        Me.Cmb_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Producto.Name = "Cmb_Producto"
        Me.Cmb_Producto.Size = New System.Drawing.Size(458, 37)
        Me.Cmb_Producto.Sorted = True
        Me.Cmb_Producto.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(29, 26)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 35)
        Me.Label1.TabIndex = 11
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Producto:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(29, 86)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 35)
        Me.Label2.TabIndex = 12
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Cantidad: "
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(169, 86)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(74, 35)
        Me.Txt_Cantidad.TabIndex = 1
        Me.Txt_Cantidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Txt_Precio
        '
        Me.Txt_Precio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Precio.Location = New System.Drawing.Point(409, 86)
        Me.Txt_Precio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio.Name = "Txt_Precio"
        Me.Txt_Precio.ReadOnly = True
        Me.Txt_Precio.Size = New System.Drawing.Size(216, 35)
        Me.Txt_Precio.TabIndex = 10
        Me.Txt_Precio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(297, 86)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(148, 35)
        Me.Label3.TabIndex = 13
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Precio:     "
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Ordenes
        '
        Me.Ordenes.AllowUserToAddRows = False
        Me.Ordenes.AllowUserToResizeColumns = False
        Me.Ordenes.AllowUserToResizeRows = False
        Me.Ordenes.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Ordenes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Ordenes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Ordenes.DefaultCellStyle = DataGridViewCellStyle2
        Me.Ordenes.Location = New System.Drawing.Point(29, 194)
        Me.Ordenes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Ordenes.MultiSelect = False
        Me.Ordenes.Name = "Ordenes"
        Me.Ordenes.RowHeadersWidth = 62
        Me.Ordenes.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Ordenes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Ordenes.Size = New System.Drawing.Size(814, 499)
        Me.Ordenes.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(505, 700)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 35)
        Me.Label4.TabIndex = 16
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Total"
        '
        'Txt_Total
        '
        Me.Txt_Total.BackColor = System.Drawing.Color.Silver
        Me.Txt_Total.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total.Location = New System.Drawing.Point(591, 700)
        Me.Txt_Total.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Total.Name = "Txt_Total"
        Me.Txt_Total.ReadOnly = True
        Me.Txt_Total.Size = New System.Drawing.Size(252, 35)
        Me.Txt_Total.TabIndex = 17
        Me.Txt_Total.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Registrar
        '
        Me.Registrar.BackColor = System.Drawing.SystemColors.Control
        Me.Registrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Registrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Registrar.Location = New System.Drawing.Point(568, 773)
        Me.Registrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Registrar.Name = "Registrar"
        Me.Registrar.Size = New System.Drawing.Size(195, 66)
        Me.Registrar.TabIndex = 4
        Me.Registrar.Text = "&Registrar"
        Me.Registrar.UseVisualStyleBackColor = True
        '
        'Cerrar
        '
        Me.Cerrar.BackColor = System.Drawing.SystemColors.Control
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.Location = New System.Drawing.Point(80, 773)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(200, 66)
        Me.Cerrar.TabIndex = 2
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Eliminar_Todo
        '
        Me.Eliminar_Todo.BackColor = System.Drawing.Color.Silver
        Me.Eliminar_Todo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar_Todo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar_Todo.ForeColor = System.Drawing.Color.Black
        Me.Eliminar_Todo.Location = New System.Drawing.Point(171, 700)
        Me.Eliminar_Todo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar_Todo.Name = "Eliminar_Todo"
        Me.Eliminar_Todo.Size = New System.Drawing.Size(192, 45)
        Me.Eliminar_Todo.TabIndex = 15
        Me.Eliminar_Todo.Text = "&Eliminar Todo"
        Me.Eliminar_Todo.UseVisualStyleBackColor = False
        '
        'Imprimir_Factura
        '
        Me.Imprimir_Factura.BackColor = System.Drawing.Color.Transparent
        Me.Imprimir_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Imprimir_Factura.Location = New System.Drawing.Point(37, 29)
        Me.Imprimir_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir_Factura.Name = "Imprimir_Factura"
        Me.Imprimir_Factura.Size = New System.Drawing.Size(135, 33)
        Me.Imprimir_Factura.TabIndex = 7
        Me.Imprimir_Factura.Tag = "Titulo Control"
        Me.Imprimir_Factura.Text = "Factura"
        Me.Imprimir_Factura.UseVisualStyleBackColor = False
        '
        'Imprimir_Orden
        '
        Me.Imprimir_Orden.BackColor = System.Drawing.Color.Transparent
        Me.Imprimir_Orden.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Imprimir_Orden.Location = New System.Drawing.Point(265, 29)
        Me.Imprimir_Orden.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir_Orden.Name = "Imprimir_Orden"
        Me.Imprimir_Orden.Size = New System.Drawing.Size(132, 33)
        Me.Imprimir_Orden.TabIndex = 8
        Me.Imprimir_Orden.Tag = "Titulo Control"
        Me.Imprimir_Orden.Text = "Orden"
        Me.Imprimir_Orden.UseVisualStyleBackColor = False
        '
        'Anotaciones
        '
        Me.Anotaciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Anotaciones.Location = New System.Drawing.Point(12, 246)
        Me.Anotaciones.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Anotaciones.MaxLength = 120
        Me.Anotaciones.Multiline = True
        Me.Anotaciones.Name = "Anotaciones"
        Me.Anotaciones.Size = New System.Drawing.Size(427, 115)
        Me.Anotaciones.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(154, 212)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(166, 31)
        Me.Label5.TabIndex = 19
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Nota Orden"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(112, 18)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(267, 31)
        Me.Label6.TabIndex = 18
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Dirección Domicilio"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Direccion
        '
        Me.Direccion.Enabled = False
        Me.Direccion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Direccion.Location = New System.Drawing.Point(12, 54)
        Me.Direccion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Direccion.MaxLength = 120
        Me.Direccion.Multiline = True
        Me.Direccion.Name = "Direccion"
        Me.Direccion.Size = New System.Drawing.Size(427, 115)
        Me.Direccion.TabIndex = 5
        '
        'Eliminar
        '
        Me.Eliminar.BackColor = System.Drawing.Color.Silver
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar.ForeColor = System.Drawing.Color.Black
        Me.Eliminar.Location = New System.Drawing.Point(29, 700)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(146, 45)
        Me.Eliminar.TabIndex = 14
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = False
        '
        'Solo_Orden
        '
        Me.Solo_Orden.BackColor = System.Drawing.SystemColors.Control
        Me.Solo_Orden.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Solo_Orden.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Solo_Orden.Location = New System.Drawing.Point(326, 773)
        Me.Solo_Orden.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Solo_Orden.Name = "Solo_Orden"
        Me.Solo_Orden.Size = New System.Drawing.Size(200, 66)
        Me.Solo_Orden.TabIndex = 3
        Me.Solo_Orden.Text = "&Orden"
        Me.Solo_Orden.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Location = New System.Drawing.Point(637, 9)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(207, 180)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(33, 26)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Label7.Size = New System.Drawing.Size(142, 41)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "                 "
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(258, 26)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Label8.Size = New System.Drawing.Size(170, 41)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "                     "
        '
        'Txt_Inventario
        '
        Me.Txt_Inventario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Inventario.Location = New System.Drawing.Point(170, 138)
        Me.Txt_Inventario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Inventario.Name = "Txt_Inventario"
        Me.Txt_Inventario.ReadOnly = True
        Me.Txt_Inventario.Size = New System.Drawing.Size(74, 35)
        Me.Txt_Inventario.TabIndex = 22
        Me.Txt_Inventario.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(29, 138)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(193, 35)
        Me.Label9.TabIndex = 23
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Inventario:     "
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Txt_Modelo
        '
        Me.Txt_Modelo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Modelo.Location = New System.Drawing.Point(124, 103)
        Me.Txt_Modelo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Modelo.Name = "Txt_Modelo"
        Me.Txt_Modelo.Size = New System.Drawing.Size(318, 35)
        Me.Txt_Modelo.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(4, 103)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(128, 35)
        Me.Label10.TabIndex = 27
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Modelo: "
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 43)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(128, 35)
        Me.Label11.TabIndex = 26
        Me.Label11.Tag = "Titulo Control"
        Me.Label11.Text = "Tecnico:"
        '
        'Cmb_Tecnico
        '
        Me.Cmb_Tecnico.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tecnico.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tecnico.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tecnico.FormattingEnabled = True
        Me.Cmb_Tecnico.IntegralHeight = False
        Me.Cmb_Tecnico.Location = New System.Drawing.Point(124, 42)
        Me.Cmb_Tecnico.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tecnico.Name = "Cmb_Tecnico"
        Me.Cmb_Tecnico.Size = New System.Drawing.Size(318, 37)
        Me.Cmb_Tecnico.Sorted = True
        Me.Cmb_Tecnico.TabIndex = 0
        '
        'Txt_Placa
        '
        Me.Txt_Placa.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.Txt_Placa.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Placa.Location = New System.Drawing.Point(124, 160)
        Me.Txt_Placa.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Placa.Name = "Txt_Placa"
        Me.Txt_Placa.Size = New System.Drawing.Size(318, 35)
        Me.Txt_Placa.TabIndex = 2
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(4, 160)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(130, 35)
        Me.Label12.TabIndex = 29
        Me.Label12.Tag = "Titulo Control"
        Me.Label12.Text = "Placa:    "
        '
        'Confirmar
        '
        Me.Confirmar.BackColor = System.Drawing.Color.Silver
        Me.Confirmar.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.Confirmar.FlatAppearance.BorderSize = 0
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Confirmar.Location = New System.Drawing.Point(38, 225)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(178, 52)
        Me.Confirmar.TabIndex = 3
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = False
        '
        'Gpb_Moto
        '
        Me.Gpb_Moto.Controls.Add(Me.Txt_Placa)
        Me.Gpb_Moto.Controls.Add(Me.Txt_Modelo)
        Me.Gpb_Moto.Controls.Add(Me.Cmb_Tecnico)
        Me.Gpb_Moto.Controls.Add(Me.Eliminar_Datos)
        Me.Gpb_Moto.Controls.Add(Me.Confirmar)
        Me.Gpb_Moto.Controls.Add(Me.Label11)
        Me.Gpb_Moto.Controls.Add(Me.Label10)
        Me.Gpb_Moto.Controls.Add(Me.Label12)
        Me.Gpb_Moto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Gpb_Moto.Location = New System.Drawing.Point(894, 198)
        Me.Gpb_Moto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Moto.Name = "Gpb_Moto"
        Me.Gpb_Moto.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Moto.Size = New System.Drawing.Size(453, 318)
        Me.Gpb_Moto.TabIndex = 31
        Me.Gpb_Moto.TabStop = False
        Me.Gpb_Moto.Text = "Datos Moto"
        Me.Gpb_Moto.Visible = False
        '
        'Eliminar_Datos
        '
        Me.Eliminar_Datos.BackColor = System.Drawing.Color.Silver
        Me.Eliminar_Datos.Enabled = False
        Me.Eliminar_Datos.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.Eliminar_Datos.FlatAppearance.BorderSize = 0
        Me.Eliminar_Datos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar_Datos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar_Datos.Location = New System.Drawing.Point(236, 225)
        Me.Eliminar_Datos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar_Datos.Name = "Eliminar_Datos"
        Me.Eliminar_Datos.Size = New System.Drawing.Size(178, 52)
        Me.Eliminar_Datos.TabIndex = 4
        Me.Eliminar_Datos.Text = "Eliminar"
        Me.Eliminar_Datos.UseVisualStyleBackColor = False
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(297, 138)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(133, 35)
        Me.Label13.TabIndex = 23
        Me.Label13.Tag = "Titulo Control"
        Me.Label13.Text = "Codigo:  "
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label13.Visible = False
        '
        'Txt_ID
        '
        Me.Txt_ID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_ID.Location = New System.Drawing.Point(124, 481)
        Me.Txt_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_ID.Name = "Txt_ID"
        Me.Txt_ID.ReadOnly = True
        Me.Txt_ID.Size = New System.Drawing.Size(156, 35)
        Me.Txt_ID.TabIndex = 22
        Me.Txt_ID.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.White
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(29, 481)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(158, 35)
        Me.Label20.TabIndex = 23
        Me.Label20.Text = "ID:             "
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label20.Visible = False
        '
        'Txt_Codigo
        '
        Me.Txt_Codigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Codigo.Location = New System.Drawing.Point(409, 138)
        Me.Txt_Codigo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Codigo.Name = "Txt_Codigo"
        Me.Txt_Codigo.Size = New System.Drawing.Size(217, 35)
        Me.Txt_Codigo.TabIndex = 22
        Me.Txt_Codigo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Txt_Codigo.Visible = False
        '
        'Cmb_Precio
        '
        Me.Cmb_Precio.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Precio.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Precio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Precio.FormattingEnabled = True
        Me.Cmb_Precio.IntegralHeight = False
        Me.Cmb_Precio.Location = New System.Drawing.Point(409, 84)
        Me.Cmb_Precio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Precio.Name = "Cmb_Precio"
        Me.Cmb_Precio.Size = New System.Drawing.Size(48, 37)
        Me.Cmb_Precio.TabIndex = 32
        Me.Cmb_Precio.Visible = False
        '
        'Gpb_Cliente
        '
        Me.Gpb_Cliente.Controls.Add(Me.Cliente_Nuevo)
        Me.Gpb_Cliente.Controls.Add(Me.Txt_Cliente)
        Me.Gpb_Cliente.Controls.Add(Me.Cmb_Dato)
        Me.Gpb_Cliente.Controls.Add(Me.Label14)
        Me.Gpb_Cliente.Controls.Add(Me.Cmb_TCliente)
        Me.Gpb_Cliente.Controls.Add(Me.Label15)
        Me.Gpb_Cliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Gpb_Cliente.Location = New System.Drawing.Point(895, 24)
        Me.Gpb_Cliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Cliente.Name = "Gpb_Cliente"
        Me.Gpb_Cliente.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Cliente.Size = New System.Drawing.Size(453, 132)
        Me.Gpb_Cliente.TabIndex = 32
        Me.Gpb_Cliente.TabStop = False
        Me.Gpb_Cliente.Text = "Datos Cliente"
        '
        'Cliente_Nuevo
        '
        Me.Cliente_Nuevo.BackColor = System.Drawing.Color.Silver
        Me.Cliente_Nuevo.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.Cliente_Nuevo.FlatAppearance.BorderSize = 0
        Me.Cliente_Nuevo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cliente_Nuevo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cliente_Nuevo.Location = New System.Drawing.Point(123, 82)
        Me.Cliente_Nuevo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cliente_Nuevo.Name = "Cliente_Nuevo"
        Me.Cliente_Nuevo.Size = New System.Drawing.Size(34, 35)
        Me.Cliente_Nuevo.TabIndex = 30
        Me.Cliente_Nuevo.Text = "+"
        Me.Cliente_Nuevo.UseVisualStyleBackColor = False
        '
        'Txt_Cliente
        '
        Me.Txt_Cliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cliente.Location = New System.Drawing.Point(156, 82)
        Me.Txt_Cliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cliente.Name = "Txt_Cliente"
        Me.Txt_Cliente.ReadOnly = True
        Me.Txt_Cliente.Size = New System.Drawing.Size(286, 35)
        Me.Txt_Cliente.TabIndex = 2
        '
        'Cmb_Dato
        '
        Me.Cmb_Dato.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Dato.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Dato.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Dato.FormattingEnabled = True
        Me.Cmb_Dato.IntegralHeight = False
        Me.Cmb_Dato.Location = New System.Drawing.Point(156, 25)
        Me.Cmb_Dato.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Dato.Name = "Cmb_Dato"
        Me.Cmb_Dato.Size = New System.Drawing.Size(286, 37)
        Me.Cmb_Dato.Sorted = True
        Me.Cmb_Dato.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(4, 82)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(188, 35)
        Me.Label14.TabIndex = 26
        Me.Label14.Tag = "Titulo Control"
        Me.Label14.Text = "Cliente:         "
        '
        'Cmb_TCliente
        '
        Me.Cmb_TCliente.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_TCliente.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_TCliente.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cmb_TCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_TCliente.FormattingEnabled = True
        Me.Cmb_TCliente.IntegralHeight = False
        Me.Cmb_TCliente.Location = New System.Drawing.Point(9, 25)
        Me.Cmb_TCliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_TCliente.Name = "Cmb_TCliente"
        Me.Cmb_TCliente.Size = New System.Drawing.Size(144, 37)
        Me.Cmb_TCliente.Sorted = True
        Me.Cmb_TCliente.TabIndex = 0
        Me.Cmb_TCliente.Tag = ""
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(6, 23)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Label15.Size = New System.Drawing.Size(151, 45)
        Me.Label15.TabIndex = 21
        Me.Label15.Tag = ""
        Me.Label15.Text = "              "
        '
        'Pre_Venta
        '
        Me.Pre_Venta.BackColor = System.Drawing.Color.Silver
        Me.Pre_Venta.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.Pre_Venta.FlatAppearance.BorderSize = 0
        Me.Pre_Venta.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Pre_Venta.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Pre_Venta.Location = New System.Drawing.Point(165, 26)
        Me.Pre_Venta.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Pre_Venta.Name = "Pre_Venta"
        Me.Pre_Venta.Size = New System.Drawing.Size(51, 41)
        Me.Pre_Venta.TabIndex = 31
        Me.Pre_Venta.Text = "$"
        Me.Pre_Venta.UseVisualStyleBackColor = False
        Me.Pre_Venta.Visible = False
        '
        'Tlt_Cantidad
        '
        Me.Tlt_Cantidad.IsBalloon = True
        Me.Tlt_Cantidad.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.Tlt_Cantidad.ToolTipTitle = "Presiona Enter"
        '
        'Tlt_Preventa
        '
        Me.Tlt_Preventa.IsBalloon = True
        Me.Tlt_Preventa.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.Tlt_Preventa.ToolTipTitle = "Imprimir Pre Venta"
        '
        'Nup_Ordenes
        '
        Me.Nup_Ordenes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Ordenes.Location = New System.Drawing.Point(374, 28)
        Me.Nup_Ordenes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Ordenes.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.Nup_Ordenes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Ordenes.Name = "Nup_Ordenes"
        Me.Nup_Ordenes.Size = New System.Drawing.Size(52, 35)
        Me.Nup_Ordenes.TabIndex = 33
        Me.Nup_Ordenes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Orden_Unica
        '
        Me.Orden_Unica.BackColor = System.Drawing.SystemColors.Control
        Me.Orden_Unica.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Orden_Unica.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Orden_Unica.Location = New System.Drawing.Point(358, 700)
        Me.Orden_Unica.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Orden_Unica.Name = "Orden_Unica"
        Me.Orden_Unica.Size = New System.Drawing.Size(138, 45)
        Me.Orden_Unica.TabIndex = 34
        Me.Orden_Unica.Text = "1 Orden"
        Me.Orden_Unica.UseVisualStyleBackColor = True
        Me.Orden_Unica.Visible = False
        '
        'Orden_Online
        '
        Me.Orden_Online.BackColor = System.Drawing.Color.Silver
        Me.Orden_Online.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.Orden_Online.FlatAppearance.BorderSize = 0
        Me.Orden_Online.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Orden_Online.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Orden_Online.Location = New System.Drawing.Point(371, 700)
        Me.Orden_Online.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Orden_Online.Name = "Orden_Online"
        Me.Orden_Online.Size = New System.Drawing.Size(52, 43)
        Me.Orden_Online.TabIndex = 35
        Me.Orden_Online.Text = "$"
        Me.Orden_Online.UseVisualStyleBackColor = False
        Me.Orden_Online.Visible = False
        '
        'Gpb_Imprimir
        '
        Me.Gpb_Imprimir.Controls.Add(Me.Nup_Ordenes)
        Me.Gpb_Imprimir.Controls.Add(Me.Imprimir_Orden)
        Me.Gpb_Imprimir.Controls.Add(Me.Label8)
        Me.Gpb_Imprimir.Controls.Add(Me.Pre_Venta)
        Me.Gpb_Imprimir.Controls.Add(Me.Imprimir_Factura)
        Me.Gpb_Imprimir.Controls.Add(Me.Label7)
        Me.Gpb_Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Gpb_Imprimir.Location = New System.Drawing.Point(895, 763)
        Me.Gpb_Imprimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Imprimir.Name = "Gpb_Imprimir"
        Me.Gpb_Imprimir.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Imprimir.Size = New System.Drawing.Size(453, 80)
        Me.Gpb_Imprimir.TabIndex = 36
        Me.Gpb_Imprimir.TabStop = False
        Me.Gpb_Imprimir.Text = "Imprimir"
        '
        'Rdb_LLevar
        '
        Me.Rdb_LLevar.Location = New System.Drawing.Point(15, 398)
        Me.Rdb_LLevar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_LLevar.Name = "Rdb_LLevar"
        Me.Rdb_LLevar.Size = New System.Drawing.Size(120, 30)
        Me.Rdb_LLevar.TabIndex = 37
        Me.Rdb_LLevar.TabStop = True
        Me.Rdb_LLevar.Text = "Llevar"
        Me.Rdb_LLevar.UseVisualStyleBackColor = True
        Me.Rdb_LLevar.Visible = False
        '
        'Rdb_Mesa
        '
        Me.Rdb_Mesa.Location = New System.Drawing.Point(114, 398)
        Me.Rdb_Mesa.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Mesa.Name = "Rdb_Mesa"
        Me.Rdb_Mesa.Size = New System.Drawing.Size(120, 30)
        Me.Rdb_Mesa.TabIndex = 38
        Me.Rdb_Mesa.TabStop = True
        Me.Rdb_Mesa.Text = "Mesa"
        Me.Rdb_Mesa.UseVisualStyleBackColor = True
        Me.Rdb_Mesa.Visible = False
        '
        'Rdb_Domicilio
        '
        Me.Rdb_Domicilio.Enabled = False
        Me.Rdb_Domicilio.Location = New System.Drawing.Point(207, 398)
        Me.Rdb_Domicilio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Domicilio.Name = "Rdb_Domicilio"
        Me.Rdb_Domicilio.Size = New System.Drawing.Size(120, 30)
        Me.Rdb_Domicilio.TabIndex = 39
        Me.Rdb_Domicilio.TabStop = True
        Me.Rdb_Domicilio.Text = "Domicilio"
        Me.Rdb_Domicilio.UseVisualStyleBackColor = True
        Me.Rdb_Domicilio.Visible = False
        '
        'Txt_Telefono
        '
        Me.Txt_Telefono.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Telefono.Location = New System.Drawing.Point(150, 168)
        Me.Txt_Telefono.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Telefono.Name = "Txt_Telefono"
        Me.Txt_Telefono.Size = New System.Drawing.Size(169, 35)
        Me.Txt_Telefono.TabIndex = 40
        Me.Txt_Telefono.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(12, 168)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(146, 35)
        Me.Label16.TabIndex = 41
        Me.Label16.Tag = "Titulo Control"
        Me.Label16.Text = "Telefono: "
        '
        'Gpb_Venta
        '
        Me.Gpb_Venta.Controls.Add(Me.Direccion)
        Me.Gpb_Venta.Controls.Add(Me.Anotaciones)
        Me.Gpb_Venta.Controls.Add(Me.Rdb_Domicilio)
        Me.Gpb_Venta.Controls.Add(Me.Rdb_Mesa)
        Me.Gpb_Venta.Controls.Add(Me.Rdb_Recoger)
        Me.Gpb_Venta.Controls.Add(Me.Txt_Telefono)
        Me.Gpb_Venta.Controls.Add(Me.Label5)
        Me.Gpb_Venta.Controls.Add(Me.Label16)
        Me.Gpb_Venta.Controls.Add(Me.Label6)
        Me.Gpb_Venta.Controls.Add(Me.Rdb_LLevar)
        Me.Gpb_Venta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Gpb_Venta.Location = New System.Drawing.Point(894, 198)
        Me.Gpb_Venta.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Venta.Name = "Gpb_Venta"
        Me.Gpb_Venta.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Venta.Size = New System.Drawing.Size(453, 438)
        Me.Gpb_Venta.TabIndex = 42
        Me.Gpb_Venta.TabStop = False
        Me.Gpb_Venta.Text = "Datos Venta"
        '
        'Rdb_Recoger
        '
        Me.Rdb_Recoger.Enabled = False
        Me.Rdb_Recoger.Location = New System.Drawing.Point(327, 398)
        Me.Rdb_Recoger.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Recoger.Name = "Rdb_Recoger"
        Me.Rdb_Recoger.Size = New System.Drawing.Size(120, 30)
        Me.Rdb_Recoger.TabIndex = 42
        Me.Rdb_Recoger.TabStop = True
        Me.Rdb_Recoger.Text = "Recoger"
        Me.Rdb_Recoger.UseVisualStyleBackColor = True
        Me.Rdb_Recoger.Visible = False
        '
        'Adicion_Orden
        '
        Me.Adicion_Orden.BackColor = System.Drawing.SystemColors.Control
        Me.Adicion_Orden.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Adicion_Orden.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Adicion_Orden.Location = New System.Drawing.Point(482, 773)
        Me.Adicion_Orden.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Adicion_Orden.Name = "Adicion_Orden"
        Me.Adicion_Orden.Size = New System.Drawing.Size(44, 66)
        Me.Adicion_Orden.TabIndex = 43
        Me.Adicion_Orden.Text = "&+"
        Me.Adicion_Orden.UseVisualStyleBackColor = True
        '
        'Separar
        '
        Me.Separar.BackColor = System.Drawing.Color.Silver
        Me.Separar.FlatAppearance.BorderColor = System.Drawing.Color.Green
        Me.Separar.FlatAppearance.BorderSize = 0
        Me.Separar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Separar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Separar.Location = New System.Drawing.Point(433, 700)
        Me.Separar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Separar.Name = "Separar"
        Me.Separar.Size = New System.Drawing.Size(52, 43)
        Me.Separar.TabIndex = 44
        Me.Separar.Text = "$"
        Me.Separar.UseVisualStyleBackColor = False
        Me.Separar.Visible = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(755, 773)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(44, 66)
        Me.Button1.TabIndex = 45
        Me.Button1.Text = "&+"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'FrmVentas
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(1378, 868)
        Me.ControlBox = False
        Me.Controls.Add(Me.Ordenes)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Gpb_Cliente)
        Me.Controls.Add(Me.Separar)
        Me.Controls.Add(Me.Cmb_Producto)
        Me.Controls.Add(Me.Gpb_Imprimir)
        Me.Controls.Add(Me.Adicion_Orden)
        Me.Controls.Add(Me.Gpb_Venta)
        Me.Controls.Add(Me.Txt_Codigo)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Txt_Inventario)
        Me.Controls.Add(Me.Txt_ID)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Eliminar_Todo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Cmb_Precio)
        Me.Controls.Add(Me.Txt_Precio)
        Me.Controls.Add(Me.Solo_Orden)
        Me.Controls.Add(Me.Txt_Total)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Orden_Online)
        Me.Controls.Add(Me.Orden_Unica)
        Me.Controls.Add(Me.Registrar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Gpb_Moto)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmVentas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "  "
        CType(Me.Ordenes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Moto.ResumeLayout(False)
        Me.Gpb_Moto.PerformLayout()
        Me.Gpb_Cliente.ResumeLayout(False)
        Me.Gpb_Cliente.PerformLayout()
        CType(Me.Nup_Ordenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Imprimir.ResumeLayout(False)
        Me.Gpb_Venta.ResumeLayout(False)
        Me.Gpb_Venta.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
