<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmProductos
    Inherits Callavia.DpiFormBaseOptimized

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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Precio = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Lista_Productos = New System.Windows.Forms.DataGridView()
        Me.Agregar = New System.Windows.Forms.Button()
        Me.Txt_Producto = New System.Windows.Forms.TextBox()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Cmb_Inventario = New System.Windows.Forms.ComboBox()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_Codigo = New System.Windows.Forms.TextBox()
        Me.Masivo = New System.Windows.Forms.Button()
        Me.Dep = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Txt_Costo = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txt_Precio2 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Txt_Precio3 = New System.Windows.Forms.TextBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Gpb_Buqueda = New System.Windows.Forms.GroupBox()
        Me.Quitar = New System.Windows.Forms.Button()
        Me.Gpb_Filtro = New System.Windows.Forms.GroupBox()
        Me.Rdb_Codigo = New System.Windows.Forms.RadioButton()
        Me.Rdb_Producto = New System.Windows.Forms.RadioButton()
        Me.Filtrar = New System.Windows.Forms.Button()
        Me.Txt_Bus_Codigo = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Cmb_Bus_Producto = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Asignacion = New System.Windows.Forms.Button()
        Me.Chk_Venta_Unica = New System.Windows.Forms.CheckBox()
        Me.BtnBorrarInventarioCero = New System.Windows.Forms.Button()
        Me.BtnAjustePrecios = New System.Windows.Forms.Button()
        CType(Me.Lista_Productos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Buqueda.SuspendLayout()
        Me.Gpb_Filtro.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(21, 32)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 35)
        Me.Label1.TabIndex = 11
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Producto:"
        '
        'Txt_Precio
        '
        Me.Txt_Precio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Precio.Location = New System.Drawing.Point(156, 145)
        Me.Txt_Precio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio.Name = "Txt_Precio"
        Me.Txt_Precio.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Precio.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(21, 145)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 35)
        Me.Label2.TabIndex = 8
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Precio:    "
        '
        'Lista_Productos
        '
        Me.Lista_Productos.AllowUserToAddRows = False
        Me.Lista_Productos.AllowUserToDeleteRows = False
        Me.Lista_Productos.AllowUserToResizeColumns = False
        Me.Lista_Productos.AllowUserToResizeRows = False
        Me.Lista_Productos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Lista_Productos.BackgroundColor = System.Drawing.Color.White
        Me.Lista_Productos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Lista_Productos.DefaultCellStyle = DataGridViewCellStyle1
        Me.Lista_Productos.Location = New System.Drawing.Point(21, 249)
        Me.Lista_Productos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Lista_Productos.Name = "Lista_Productos"
        Me.Lista_Productos.RowHeadersVisible = False
        Me.Lista_Productos.RowHeadersWidth = 62
        Me.Lista_Productos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Lista_Productos.Size = New System.Drawing.Size(1044, 457)
        Me.Lista_Productos.TabIndex = 10
        '
        'Agregar
        '
        Me.Agregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Agregar.Location = New System.Drawing.Point(909, 140)
        Me.Agregar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar.Name = "Agregar"
        Me.Agregar.Size = New System.Drawing.Size(134, 49)
        Me.Agregar.TabIndex = 8
        Me.Agregar.Text = "Agregar"
        Me.Agregar.UseVisualStyleBackColor = True
        '
        'Txt_Producto
        '
        Me.Txt_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Producto.Location = New System.Drawing.Point(159, 32)
        Me.Txt_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Producto.Name = "Txt_Producto"
        Me.Txt_Producto.Size = New System.Drawing.Size(906, 35)
        Me.Txt_Producto.TabIndex = 0
        '
        'Eliminar
        '
        Me.Eliminar.BackColor = System.Drawing.Color.Silver
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar.ForeColor = System.Drawing.Color.Black
        Me.Eliminar.Location = New System.Drawing.Point(21, 715)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(146, 43)
        Me.Eliminar.TabIndex = 11
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = False
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cerrar.Location = New System.Drawing.Point(924, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 9
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(21, 86)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(262, 35)
        Me.Label3.TabIndex = 9
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Inventario Directo: "
        '
        'Cmb_Inventario
        '
        Me.Cmb_Inventario.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Inventario.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Inventario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Inventario.FormattingEnabled = True
        Me.Cmb_Inventario.IntegralHeight = False
        Me.Cmb_Inventario.Location = New System.Drawing.Point(264, 85)
        Me.Cmb_Inventario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Inventario.Name = "Cmb_Inventario"
        Me.Cmb_Inventario.Size = New System.Drawing.Size(92, 37)
        Me.Cmb_Inventario.TabIndex = 1
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(544, 86)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(74, 35)
        Me.Txt_Cantidad.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(410, 86)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(141, 35)
        Me.Label4.TabIndex = 10
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Cantidad:"
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(410, 145)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(149, 35)
        Me.Label5.TabIndex = 8
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Codigo:    "
        '
        'Txt_Codigo
        '
        Me.Txt_Codigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Codigo.Location = New System.Drawing.Point(544, 145)
        Me.Txt_Codigo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Codigo.Name = "Txt_Codigo"
        Me.Txt_Codigo.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Codigo.TabIndex = 5
        '
        'Masivo
        '
        Me.Masivo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Masivo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Masivo.Location = New System.Drawing.Point(176, 715)
        Me.Masivo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Masivo.Name = "Masivo"
        Me.Masivo.Size = New System.Drawing.Size(141, 43)
        Me.Masivo.TabIndex = 12
        Me.Masivo.Text = "Masivo"
        Me.Masivo.UseVisualStyleBackColor = True
        '
        'BtnAjustePrecios
        '
        Me.BtnAjustePrecios.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAjustePrecios.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAjustePrecios.Location = New System.Drawing.Point(325, 715)
        Me.BtnAjustePrecios.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BtnAjustePrecios.Name = "BtnAjustePrecios"
        Me.BtnAjustePrecios.Size = New System.Drawing.Size(180, 43)
        Me.BtnAjustePrecios.TabIndex = 103
        Me.BtnAjustePrecios.Text = "Ajustar Precios"
        Me.BtnAjustePrecios.UseVisualStyleBackColor = True
        Me.BtnAjustePrecios.Visible = False
        '
        'Dep
        '
        Me.Dep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Dep.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Dep.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Dep.Location = New System.Drawing.Point(902, 758)
        Me.Dep.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dep.Name = "Dep"
        Me.Dep.Size = New System.Drawing.Size(38, 48)
        Me.Dep.TabIndex = 97
        Me.Dep.Text = "Dep"
        Me.Dep.UseVisualStyleBackColor = True
        Me.Dep.Visible = False
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(705, 85)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(165, 35)
        Me.Label7.TabIndex = 8
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Costo:        "
        '
        'Txt_Costo
        '
        Me.Txt_Costo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Costo.Location = New System.Drawing.Point(840, 85)
        Me.Txt_Costo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Costo.Name = "Txt_Costo"
        Me.Txt_Costo.Size = New System.Drawing.Size(225, 35)
        Me.Txt_Costo.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(21, 198)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(164, 35)
        Me.Label8.TabIndex = 8
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Precio 2:    "
        Me.Label8.Visible = False
        '
        'Txt_Precio2
        '
        Me.Txt_Precio2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Precio2.Location = New System.Drawing.Point(156, 198)
        Me.Txt_Precio2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio2.Name = "Txt_Precio2"
        Me.Txt_Precio2.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Precio2.TabIndex = 6
        Me.Txt_Precio2.Visible = False
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(410, 198)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(164, 35)
        Me.Label9.TabIndex = 8
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Precio 3:    "
        Me.Label9.Visible = False
        '
        'Txt_Precio3
        '
        Me.Txt_Precio3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Precio3.Location = New System.Drawing.Point(544, 198)
        Me.Txt_Precio3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio3.Name = "Txt_Precio3"
        Me.Txt_Precio3.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Precio3.TabIndex = 7
        Me.Txt_Precio3.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Location = New System.Drawing.Point(622, 249)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 62
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridView1.Size = New System.Drawing.Size(421, 457)
        Me.DataGridView1.TabIndex = 98
        Me.DataGridView1.Visible = False
        '
        'Gpb_Buqueda
        '
        Me.Gpb_Buqueda.Controls.Add(Me.Quitar)
        Me.Gpb_Buqueda.Controls.Add(Me.Gpb_Filtro)
        Me.Gpb_Buqueda.Controls.Add(Me.Filtrar)
        Me.Gpb_Buqueda.Controls.Add(Me.Txt_Bus_Codigo)
        Me.Gpb_Buqueda.Controls.Add(Me.Label10)
        Me.Gpb_Buqueda.Controls.Add(Me.Cmb_Bus_Producto)
        Me.Gpb_Buqueda.Controls.Add(Me.Label6)
        Me.Gpb_Buqueda.Location = New System.Drawing.Point(21, 777)
        Me.Gpb_Buqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Buqueda.Name = "Gpb_Buqueda"
        Me.Gpb_Buqueda.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Buqueda.Size = New System.Drawing.Size(842, 154)
        Me.Gpb_Buqueda.TabIndex = 99
        Me.Gpb_Buqueda.TabStop = False
        Me.Gpb_Buqueda.Text = "Parametros de Busqueda"
        '
        'Quitar
        '
        Me.Quitar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Quitar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Quitar.Location = New System.Drawing.Point(687, 95)
        Me.Quitar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Quitar.Name = "Quitar"
        Me.Quitar.Size = New System.Drawing.Size(135, 43)
        Me.Quitar.TabIndex = 103
        Me.Quitar.Text = "Quitar"
        Me.Quitar.UseVisualStyleBackColor = True
        '
        'Gpb_Filtro
        '
        Me.Gpb_Filtro.Controls.Add(Me.Rdb_Codigo)
        Me.Gpb_Filtro.Controls.Add(Me.Rdb_Producto)
        Me.Gpb_Filtro.Location = New System.Drawing.Point(16, 31)
        Me.Gpb_Filtro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Filtro.Name = "Gpb_Filtro"
        Me.Gpb_Filtro.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Filtro.Size = New System.Drawing.Size(130, 117)
        Me.Gpb_Filtro.TabIndex = 102
        Me.Gpb_Filtro.TabStop = False
        Me.Gpb_Filtro.Text = "Filtro"
        '
        'Rdb_Codigo
        '
        Me.Rdb_Codigo.Location = New System.Drawing.Point(9, 71)
        Me.Rdb_Codigo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Codigo.Name = "Rdb_Codigo"
        Me.Rdb_Codigo.Size = New System.Drawing.Size(110, 30)
        Me.Rdb_Codigo.TabIndex = 6
        Me.Rdb_Codigo.Text = "Codigo"
        Me.Rdb_Codigo.UseVisualStyleBackColor = True
        '
        'Rdb_Producto
        '
        Me.Rdb_Producto.Checked = True
        Me.Rdb_Producto.Location = New System.Drawing.Point(9, 35)
        Me.Rdb_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Producto.Name = "Rdb_Producto"
        Me.Rdb_Producto.Size = New System.Drawing.Size(110, 30)
        Me.Rdb_Producto.TabIndex = 5
        Me.Rdb_Producto.TabStop = True
        Me.Rdb_Producto.Text = "Producto"
        Me.Rdb_Producto.UseVisualStyleBackColor = True
        '
        'Filtrar
        '
        Me.Filtrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Filtrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Filtrar.Location = New System.Drawing.Point(543, 95)
        Me.Filtrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Filtrar.Name = "Filtrar"
        Me.Filtrar.Size = New System.Drawing.Size(126, 43)
        Me.Filtrar.TabIndex = 100
        Me.Filtrar.Text = "Filtrar"
        Me.Filtrar.UseVisualStyleBackColor = True
        '
        'Txt_Bus_Codigo
        '
        Me.Txt_Bus_Codigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Bus_Codigo.Location = New System.Drawing.Point(300, 95)
        Me.Txt_Bus_Codigo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Bus_Codigo.Name = "Txt_Bus_Codigo"
        Me.Txt_Bus_Codigo.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Bus_Codigo.TabIndex = 100
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(165, 95)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(149, 35)
        Me.Label10.TabIndex = 101
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Codigo:    "
        '
        'Cmb_Bus_Producto
        '
        Me.Cmb_Bus_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Bus_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Bus_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Bus_Producto.FormattingEnabled = True
        Me.Cmb_Bus_Producto.IntegralHeight = False
        Me.Cmb_Bus_Producto.Location = New System.Drawing.Point(300, 44)
        Me.Cmb_Bus_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Bus_Producto.Name = "Cmb_Bus_Producto"
        Me.Cmb_Bus_Producto.Size = New System.Drawing.Size(520, 37)
        Me.Cmb_Bus_Producto.Sorted = True
        Me.Cmb_Bus_Producto.TabIndex = 30
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(166, 45)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(173, 35)
        Me.Label6.TabIndex = 31
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Producto:    "
        '
        'Asignacion
        '
        Me.Asignacion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Asignacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Asignacion.Location = New System.Drawing.Point(176, 714)
        Me.Asignacion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Asignacion.Name = "Asignacion"
        Me.Asignacion.Size = New System.Drawing.Size(170, 48)
        Me.Asignacion.TabIndex = 100
        Me.Asignacion.Text = "Asignacion"
        Me.Asignacion.UseVisualStyleBackColor = True
        Me.Asignacion.Visible = False
        '
        'Chk_Venta_Unica
        '
        Me.Chk_Venta_Unica.AutoSize = True
        Me.Chk_Venta_Unica.Location = New System.Drawing.Point(772, 155)
        Me.Chk_Venta_Unica.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Chk_Venta_Unica.Name = "Chk_Venta_Unica"
        Me.Chk_Venta_Unica.Size = New System.Drawing.Size(126, 24)
        Me.Chk_Venta_Unica.TabIndex = 101
        Me.Chk_Venta_Unica.Text = "Venta Unica"
        Me.Chk_Venta_Unica.UseVisualStyleBackColor = True
        Me.Chk_Venta_Unica.Visible = False
        '
        'BtnBorrarInventarioCero
        '
        Me.BtnBorrarInventarioCero.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBorrarInventarioCero.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBorrarInventarioCero.Location = New System.Drawing.Point(891, 714)
        Me.BtnBorrarInventarioCero.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BtnBorrarInventarioCero.Name = "BtnBorrarInventarioCero"
        Me.BtnBorrarInventarioCero.Size = New System.Drawing.Size(100, 43)
        Me.BtnBorrarInventarioCero.TabIndex = 102
        Me.BtnBorrarInventarioCero.Text = "Borrar Inv=0"
        Me.BtnBorrarInventarioCero.UseVisualStyleBackColor = True
        Me.BtnBorrarInventarioCero.Visible = False
        '
        'FrmProductos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnBorrarInventarioCero)
        Me.Controls.Add(Me.Chk_Venta_Unica)
        Me.Controls.Add(Me.Asignacion)
        Me.Controls.Add(Me.Gpb_Buqueda)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Dep)
        Me.Controls.Add(Me.Masivo)
        Me.Controls.Add(Me.BtnAjustePrecios)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Cmb_Inventario)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Txt_Producto)
        Me.Controls.Add(Me.Agregar)
        Me.Controls.Add(Me.Lista_Productos)
        Me.Controls.Add(Me.Txt_Codigo)
        Me.Controls.Add(Me.Txt_Costo)
        Me.Controls.Add(Me.Txt_Precio3)
        Me.Controls.Add(Me.Txt_Precio2)
        Me.Controls.Add(Me.Txt_Precio)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmProductos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Productos"
        CType(Me.Lista_Productos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Buqueda.ResumeLayout(False)
        Me.Gpb_Buqueda.PerformLayout()
        Me.Gpb_Filtro.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Precio As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Lista_Productos As DataGridView
    Friend WithEvents Agregar As Button
    Friend WithEvents Txt_Producto As TextBox
    Friend WithEvents Eliminar As Button
    Friend WithEvents Cerrar As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Cmb_Inventario As ComboBox
    Friend WithEvents Txt_Cantidad As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Txt_Codigo As TextBox
    Friend WithEvents Masivo As Button
    Friend WithEvents BtnAjustePrecios As Button
    Friend WithEvents Dep As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents Txt_Costo As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Txt_Precio2 As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Txt_Precio3 As TextBox
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents Gpb_Buqueda As GroupBox
    Friend WithEvents Filtrar As Button
    Friend WithEvents Txt_Bus_Codigo As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Cmb_Bus_Producto As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Gpb_Filtro As GroupBox
    Friend WithEvents Rdb_Codigo As RadioButton
    Friend WithEvents Rdb_Producto As RadioButton
    Friend WithEvents Quitar As Button
    Friend WithEvents Asignacion As Button
    Friend WithEvents Chk_Venta_Unica As CheckBox
    Friend WithEvents BtnBorrarInventarioCero As Button
End Class
