<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMovimientos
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
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Agregar = New System.Windows.Forms.Button()
        Me.Lista_Insumos = New System.Windows.Forms.DataGridView()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Cmb_Insumo = New System.Windows.Forms.ComboBox()
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Txt_Costo = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Gpb_Buqueda = New System.Windows.Forms.GroupBox()
        Me.Cmb_Bus_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Gpb_Filtro = New System.Windows.Forms.GroupBox()
        Me.Nup_Mes = New System.Windows.Forms.NumericUpDown()
        Me.Nup_Año = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.Cmb_Bus_Item = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Descontar = New System.Windows.Forms.Button()
        Me.Txt_Precio = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Ajustar = New System.Windows.Forms.Button()
        CType(Me.Lista_Insumos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Buqueda.SuspendLayout()
        Me.Gpb_Filtro.SuspendLayout()
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(458, 138)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(172, 35)
        Me.Dtp_Fecha.TabIndex = 2
        Me.Dtp_Fecha.Visible = False
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(912, 902)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 7
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Eliminar
        '
        Me.Eliminar.BackColor = System.Drawing.Color.Silver
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Eliminar.ForeColor = System.Drawing.Color.Black
        Me.Eliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Eliminar.Location = New System.Drawing.Point(20, 739)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(146, 49)
        Me.Eliminar.TabIndex = 8
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = False
        '
        'Agregar
        '
        Me.Agregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Agregar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Agregar.Location = New System.Drawing.Point(919, 146)
        Me.Agregar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar.Name = "Agregar"
        Me.Agregar.Size = New System.Drawing.Size(134, 49)
        Me.Agregar.TabIndex = 5
        Me.Agregar.Text = "Agregar"
        Me.Agregar.UseVisualStyleBackColor = True
        '
        'Lista_Insumos
        '
        Me.Lista_Insumos.AllowUserToAddRows = False
        Me.Lista_Insumos.AllowUserToDeleteRows = False
        Me.Lista_Insumos.AllowUserToResizeColumns = False
        Me.Lista_Insumos.AllowUserToResizeRows = False
        Me.Lista_Insumos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Lista_Insumos.BackgroundColor = System.Drawing.Color.White
        Me.Lista_Insumos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Lista_Insumos.DefaultCellStyle = DataGridViewCellStyle1
        Me.Lista_Insumos.Location = New System.Drawing.Point(20, 205)
        Me.Lista_Insumos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Lista_Insumos.Name = "Lista_Insumos"
        Me.Lista_Insumos.ReadOnly = True
        Me.Lista_Insumos.RowHeadersVisible = False
        Me.Lista_Insumos.RowHeadersWidth = 62
        Me.Lista_Insumos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Lista_Insumos.Size = New System.Drawing.Size(1033, 534)
        Me.Lista_Insumos.TabIndex = 7
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Txt_Cantidad.Location = New System.Drawing.Point(150, 82)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(170, 35)
        Me.Txt_Cantidad.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(352, 138)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 35)
        Me.Label3.TabIndex = 11
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Fecha:"
        Me.Label3.Visible = False
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(20, 82)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(165, 35)
        Me.Label2.TabIndex = 9
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Cantidad:   "
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(20, 25)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(146, 35)
        Me.Label1.TabIndex = 8
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Item:        "
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(352, 82)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(146, 35)
        Me.Label4.TabIndex = 10
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Tipo:        "
        '
        'Cmb_Insumo
        '
        Me.Cmb_Insumo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Insumo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Insumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Cmb_Insumo.FormattingEnabled = True
        Me.Cmb_Insumo.IntegralHeight = False
        Me.Cmb_Insumo.Location = New System.Drawing.Point(150, 24)
        Me.Cmb_Insumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Insumo.Name = "Cmb_Insumo"
        Me.Cmb_Insumo.Size = New System.Drawing.Size(903, 37)
        Me.Cmb_Insumo.Sorted = True
        Me.Cmb_Insumo.TabIndex = 0
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(438, 81)
        Me.Cmb_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(264, 37)
        Me.Cmb_Tipo.Sorted = True
        Me.Cmb_Tipo.TabIndex = 2
        '
        'Txt_Costo
        '
        Me.Txt_Costo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Txt_Costo.Location = New System.Drawing.Point(852, 82)
        Me.Txt_Costo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Costo.Name = "Txt_Costo"
        Me.Txt_Costo.Size = New System.Drawing.Size(201, 35)
        Me.Txt_Costo.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(722, 82)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(165, 35)
        Me.Label5.TabIndex = 13
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Costo:        "
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Button1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button1.Location = New System.Drawing.Point(722, 741)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(58, 49)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "D"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Gpb_Buqueda
        '
        Me.Gpb_Buqueda.Controls.Add(Me.Cmb_Bus_Tipo)
        Me.Gpb_Buqueda.Controls.Add(Me.Label7)
        Me.Gpb_Buqueda.Controls.Add(Me.Gpb_Filtro)
        Me.Gpb_Buqueda.Controls.Add(Me.Buscar)
        Me.Gpb_Buqueda.Controls.Add(Me.Cmb_Bus_Item)
        Me.Gpb_Buqueda.Controls.Add(Me.Label6)
        Me.Gpb_Buqueda.Location = New System.Drawing.Point(18, 794)
        Me.Gpb_Buqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Buqueda.Name = "Gpb_Buqueda"
        Me.Gpb_Buqueda.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Buqueda.Size = New System.Drawing.Size(856, 154)
        Me.Gpb_Buqueda.TabIndex = 6
        Me.Gpb_Buqueda.TabStop = False
        Me.Gpb_Buqueda.Text = "Parametros de Busqueda"
        '
        'Cmb_Bus_Tipo
        '
        Me.Cmb_Bus_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Bus_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Bus_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Bus_Tipo.FormattingEnabled = True
        Me.Cmb_Bus_Tipo.IntegralHeight = False
        Me.Cmb_Bus_Tipo.Location = New System.Drawing.Point(284, 93)
        Me.Cmb_Bus_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Bus_Tipo.Name = "Cmb_Bus_Tipo"
        Me.Cmb_Bus_Tipo.Size = New System.Drawing.Size(398, 37)
        Me.Cmb_Bus_Tipo.Sorted = True
        Me.Cmb_Bus_Tipo.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(207, 94)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(114, 35)
        Me.Label7.TabIndex = 110
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Tipo:    "
        '
        'Gpb_Filtro
        '
        Me.Gpb_Filtro.Controls.Add(Me.Nup_Mes)
        Me.Gpb_Filtro.Controls.Add(Me.Nup_Año)
        Me.Gpb_Filtro.Controls.Add(Me.Label8)
        Me.Gpb_Filtro.Controls.Add(Me.Label9)
        Me.Gpb_Filtro.Location = New System.Drawing.Point(6, 22)
        Me.Gpb_Filtro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Filtro.Name = "Gpb_Filtro"
        Me.Gpb_Filtro.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Filtro.Size = New System.Drawing.Size(192, 126)
        Me.Gpb_Filtro.TabIndex = 108
        Me.Gpb_Filtro.TabStop = False
        Me.Gpb_Filtro.Text = "Fecha"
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
        Me.Nup_Mes.TabIndex = 104
        Me.Nup_Mes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Nup_Año
        '
        Me.Nup_Año.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Año.Location = New System.Drawing.Point(82, 77)
        Me.Nup_Año.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Año.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.Nup_Año.Minimum = New Decimal(New Integer() {2011, 0, 0, 0})
        Me.Nup_Año.Name = "Nup_Año"
        Me.Nup_Año.Size = New System.Drawing.Size(100, 35)
        Me.Nup_Año.TabIndex = 105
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
        Me.Label9.Location = New System.Drawing.Point(8, 77)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 35)
        Me.Label9.TabIndex = 107
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Año: "
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Buscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Buscar.Location = New System.Drawing.Point(702, 95)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(126, 43)
        Me.Buscar.TabIndex = 2
        Me.Buscar.Text = "Buscar"
        Me.Buscar.UseVisualStyleBackColor = True
        '
        'Cmb_Bus_Item
        '
        Me.Cmb_Bus_Item.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Bus_Item.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Bus_Item.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Bus_Item.FormattingEnabled = True
        Me.Cmb_Bus_Item.IntegralHeight = False
        Me.Cmb_Bus_Item.Location = New System.Drawing.Point(284, 41)
        Me.Cmb_Bus_Item.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Bus_Item.Name = "Cmb_Bus_Item"
        Me.Cmb_Bus_Item.Size = New System.Drawing.Size(542, 37)
        Me.Cmb_Bus_Item.Sorted = True
        Me.Cmb_Bus_Item.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(207, 42)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 35)
        Me.Label6.TabIndex = 31
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Item:    "
        '
        'Descontar
        '
        Me.Descontar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Descontar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Descontar.Location = New System.Drawing.Point(438, 741)
        Me.Descontar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Descontar.Name = "Descontar"
        Me.Descontar.Size = New System.Drawing.Size(165, 43)
        Me.Descontar.TabIndex = 111
        Me.Descontar.Text = "Descontar"
        Me.Descontar.UseVisualStyleBackColor = True
        Me.Descontar.Visible = False
        '
        'Txt_Precio
        '
        Me.Txt_Precio.Enabled = False
        Me.Txt_Precio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Txt_Precio.Location = New System.Drawing.Point(148, 138)
        Me.Txt_Precio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Precio.Name = "Txt_Precio"
        Me.Txt_Precio.Size = New System.Drawing.Size(172, 35)
        Me.Txt_Precio.TabIndex = 4
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(18, 138)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(172, 35)
        Me.Label10.TabIndex = 113
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Precio:        "
        '
        'Ajustar
        '
        Me.Ajustar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Ajustar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ajustar.Location = New System.Drawing.Point(170, 739)
        Me.Ajustar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Ajustar.Name = "Ajustar"
        Me.Ajustar.Size = New System.Drawing.Size(165, 49)
        Me.Ajustar.TabIndex = 114
        Me.Ajustar.Text = "Ajustar"
        Me.Ajustar.UseVisualStyleBackColor = True
        Me.Ajustar.Visible = False
        '
        'FrmMovimientos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.ControlBox = False
        Me.Controls.Add(Me.Ajustar)
        Me.Controls.Add(Me.Txt_Precio)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Descontar)
        Me.Controls.Add(Me.Gpb_Buqueda)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Txt_Costo)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Cmb_Tipo)
        Me.Controls.Add(Me.Cmb_Insumo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Dtp_Fecha)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Agregar)
        Me.Controls.Add(Me.Lista_Insumos)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmMovimientos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Movimientos Inventario"
        CType(Me.Lista_Insumos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Buqueda.ResumeLayout(False)
        Me.Gpb_Filtro.ResumeLayout(False)
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Dtp_Fecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Eliminar As System.Windows.Forms.Button
    Friend WithEvents Agregar As System.Windows.Forms.Button
    Friend WithEvents Lista_Insumos As System.Windows.Forms.DataGridView
    Friend WithEvents Txt_Cantidad As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Insumo As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_Tipo As System.Windows.Forms.ComboBox
    Friend WithEvents Txt_Costo As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Gpb_Buqueda As System.Windows.Forms.GroupBox
    Friend WithEvents Buscar As System.Windows.Forms.Button
    Friend WithEvents Cmb_Bus_Item As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Bus_Tipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Gpb_Filtro As System.Windows.Forms.GroupBox
    Friend WithEvents Nup_Mes As System.Windows.Forms.NumericUpDown
    Friend WithEvents Nup_Año As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Descontar As System.Windows.Forms.Button
    Friend WithEvents Txt_Precio As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Ajustar As System.Windows.Forms.Button
End Class
