<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEgresos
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
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Cmb_Concepto = New System.Windows.Forms.ComboBox()
        Me.Cmb_Producto = New System.Windows.Forms.ComboBox()
        Me.Detalle_Egresos = New System.Windows.Forms.DataGridView()
        Me.Cmb_Metodo = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Agregar = New System.Windows.Forms.Button()
        Me.Cmb_Pago = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Dtp_FechaPago = New System.Windows.Forms.DateTimePicker()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Txt_Total = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_ID = New System.Windows.Forms.TextBox()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Txt_TotalMes = New System.Windows.Forms.TextBox()
        Me.Gpb_Busqueda = New System.Windows.Forms.GroupBox()
        Me.Gpb_Periodo = New System.Windows.Forms.GroupBox()
        Me.Rdb_Mes = New System.Windows.Forms.RadioButton()
        Me.Rdb_Total = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Ranking = New System.Windows.Forms.RadioButton()
        Me.Rdb_Factura = New System.Windows.Forms.RadioButton()
        Me.Nup_Mes = New System.Windows.Forms.NumericUpDown()
        Me.Nup_Año = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Cmb_Met_Bus = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.Cmb_Pag_Bus = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Cmb_Con_Bus = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Dtp_FecFin_Bus = New System.Windows.Forms.DateTimePicker()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Dtp_FecIni_Bus = New System.Windows.Forms.DateTimePicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Egresos = New System.Windows.Forms.DataGridView()
        Me.Txt_Codigo = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Eliminar_Egreso = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Arqueado = New System.Windows.Forms.CheckBox()
        Me.Confirmar = New System.Windows.Forms.Button()
        CType(Me.Detalle_Egresos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Busqueda.SuspendLayout()
        Me.Gpb_Periodo.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Egresos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(1618, 794)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 10
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(1324, 710)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(435, 35)
        Me.Label8.TabIndex = 49
        Me.Label8.Text = "Descripcion impreso y pagado a"
        Me.Label8.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(1066, 126)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(181, 35)
        Me.Label1.TabIndex = 58
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Concepto:    "
        '
        'Cmb_Concepto
        '
        Me.Cmb_Concepto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Concepto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Concepto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Concepto.FormattingEnabled = True
        Me.Cmb_Concepto.IntegralHeight = False
        Me.Cmb_Concepto.Location = New System.Drawing.Point(1206, 125)
        Me.Cmb_Concepto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Concepto.Name = "Cmb_Concepto"
        Me.Cmb_Concepto.Size = New System.Drawing.Size(550, 37)
        Me.Cmb_Concepto.Sorted = True
        Me.Cmb_Concepto.TabIndex = 2
        '
        'Cmb_Producto
        '
        Me.Cmb_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Producto.FormattingEnabled = True
        Me.Cmb_Producto.IntegralHeight = False
        Me.Cmb_Producto.Location = New System.Drawing.Point(1208, 234)
        Me.Cmb_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Producto.Name = "Cmb_Producto"
        Me.Cmb_Producto.Size = New System.Drawing.Size(547, 37)
        Me.Cmb_Producto.TabIndex = 5
        Me.Cmb_Producto.Visible = False
        '
        'Detalle_Egresos
        '
        Me.Detalle_Egresos.AllowUserToAddRows = False
        Me.Detalle_Egresos.AllowUserToDeleteRows = False
        Me.Detalle_Egresos.AllowUserToResizeRows = False
        Me.Detalle_Egresos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Detalle_Egresos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Detalle_Egresos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Detalle_Egresos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Detalle_Egresos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Detalle_Egresos.Location = New System.Drawing.Point(1066, 343)
        Me.Detalle_Egresos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Detalle_Egresos.MultiSelect = False
        Me.Detalle_Egresos.Name = "Detalle_Egresos"
        Me.Detalle_Egresos.ReadOnly = True
        Me.Detalle_Egresos.RowHeadersVisible = False
        Me.Detalle_Egresos.RowHeadersWidth = 62
        Me.Detalle_Egresos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Detalle_Egresos.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Detalle_Egresos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Detalle_Egresos.Size = New System.Drawing.Size(693, 162)
        Me.Detalle_Egresos.TabIndex = 13
        Me.Detalle_Egresos.Visible = False
        '
        'Cmb_Metodo
        '
        Me.Cmb_Metodo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Metodo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Metodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Metodo.FormattingEnabled = True
        Me.Cmb_Metodo.IntegralHeight = False
        Me.Cmb_Metodo.Location = New System.Drawing.Point(1203, 65)
        Me.Cmb_Metodo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Metodo.Name = "Cmb_Metodo"
        Me.Cmb_Metodo.Size = New System.Drawing.Size(247, 37)
        Me.Cmb_Metodo.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(1065, 66)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(153, 35)
        Me.Label7.TabIndex = 74
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Metodo:    "
        '
        'Agregar
        '
        Me.Agregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Agregar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Agregar.Location = New System.Drawing.Point(1623, 288)
        Me.Agregar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar.Name = "Agregar"
        Me.Agregar.Size = New System.Drawing.Size(134, 49)
        Me.Agregar.TabIndex = 7
        Me.Agregar.Text = "Agregar"
        Me.Agregar.UseVisualStyleBackColor = True
        Me.Agregar.Visible = False
        '
        'Cmb_Pago
        '
        Me.Cmb_Pago.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cmb_Pago.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Pago.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Pago.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Pago.FormattingEnabled = True
        Me.Cmb_Pago.IntegralHeight = False
        Me.Cmb_Pago.Location = New System.Drawing.Point(128, 38)
        Me.Cmb_Pago.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Pago.Name = "Cmb_Pago"
        Me.Cmb_Pago.Size = New System.Drawing.Size(154, 37)
        Me.Cmb_Pago.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(21, 40)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(124, 35)
        Me.Label6.TabIndex = 76
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Pago:    "
        '
        'Dtp_FechaPago
        '
        Me.Dtp_FechaPago.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Dtp_FechaPago.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_FechaPago.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_FechaPago.Location = New System.Drawing.Point(498, 38)
        Me.Dtp_FechaPago.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_FechaPago.Name = "Dtp_FechaPago"
        Me.Dtp_FechaPago.Size = New System.Drawing.Size(172, 35)
        Me.Dtp_FechaPago.TabIndex = 2
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(1598, 63)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha.TabIndex = 1
        '
        'Eliminar
        '
        Me.Eliminar.BackColor = System.Drawing.Color.Silver
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar.ForeColor = System.Drawing.Color.Black
        Me.Eliminar.Location = New System.Drawing.Point(1066, 508)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(146, 45)
        Me.Eliminar.TabIndex = 8
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = False
        Me.Eliminar.Visible = False
        '
        'Txt_Total
        '
        Me.Txt_Total.BackColor = System.Drawing.Color.White
        Me.Txt_Total.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total.Location = New System.Drawing.Point(1204, 183)
        Me.Txt_Total.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Total.Name = "Txt_Total"
        Me.Txt_Total.Size = New System.Drawing.Size(294, 35)
        Me.Txt_Total.TabIndex = 3
        Me.Txt_Total.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(1066, 183)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(194, 35)
        Me.Label4.TabIndex = 78
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Total:             "
        '
        'Txt_ID
        '
        Me.Txt_ID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_ID.Location = New System.Drawing.Point(1204, 16)
        Me.Txt_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_ID.Name = "Txt_ID"
        Me.Txt_ID.ReadOnly = True
        Me.Txt_ID.Size = New System.Drawing.Size(154, 35)
        Me.Txt_ID.TabIndex = 14
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(1203, 288)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(74, 35)
        Me.Txt_Cantidad.TabIndex = 6
        Me.Txt_Cantidad.Visible = False
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(327, 38)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(205, 35)
        Me.Label10.TabIndex = 77
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Fecha Pago:   "
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(1461, 63)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 35)
        Me.Label5.TabIndex = 81
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Fecha:     "
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(1066, 16)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(158, 35)
        Me.Label9.TabIndex = 82
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "ID:             "
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(1065, 288)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(149, 35)
        Me.Label3.TabIndex = 85
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Cantidad: "
        Me.Label3.Visible = False
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(1065, 235)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(149, 35)
        Me.Label11.TabIndex = 84
        Me.Label11.Tag = "Titulo Control"
        Me.Label11.Text = "Producto: "
        Me.Label11.Visible = False
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.White
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(696, 643)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(87, 35)
        Me.Label20.TabIndex = 89
        Me.Label20.Tag = "Titulo Control"
        Me.Label20.Text = "Total"
        '
        'Txt_TotalMes
        '
        Me.Txt_TotalMes.BackColor = System.Drawing.Color.Silver
        Me.Txt_TotalMes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_TotalMes.Location = New System.Drawing.Point(782, 643)
        Me.Txt_TotalMes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_TotalMes.Name = "Txt_TotalMes"
        Me.Txt_TotalMes.Size = New System.Drawing.Size(258, 35)
        Me.Txt_TotalMes.TabIndex = 88
        Me.Txt_TotalMes.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Gpb_Busqueda
        '
        Me.Gpb_Busqueda.Controls.Add(Me.Gpb_Periodo)
        Me.Gpb_Busqueda.Controls.Add(Me.GroupBox1)
        Me.Gpb_Busqueda.Controls.Add(Me.Nup_Mes)
        Me.Gpb_Busqueda.Controls.Add(Me.Nup_Año)
        Me.Gpb_Busqueda.Controls.Add(Me.Label13)
        Me.Gpb_Busqueda.Controls.Add(Me.Label14)
        Me.Gpb_Busqueda.Controls.Add(Me.Cmb_Met_Bus)
        Me.Gpb_Busqueda.Controls.Add(Me.Label19)
        Me.Gpb_Busqueda.Controls.Add(Me.Buscar)
        Me.Gpb_Busqueda.Controls.Add(Me.Cmb_Pag_Bus)
        Me.Gpb_Busqueda.Controls.Add(Me.Label16)
        Me.Gpb_Busqueda.Controls.Add(Me.Cmb_Con_Bus)
        Me.Gpb_Busqueda.Controls.Add(Me.Label15)
        Me.Gpb_Busqueda.Location = New System.Drawing.Point(18, 693)
        Me.Gpb_Busqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Busqueda.Name = "Gpb_Busqueda"
        Me.Gpb_Busqueda.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Busqueda.Size = New System.Drawing.Size(1022, 165)
        Me.Gpb_Busqueda.TabIndex = 11
        Me.Gpb_Busqueda.TabStop = False
        Me.Gpb_Busqueda.Text = "Parametros Busqueda"
        '
        'Gpb_Periodo
        '
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Mes)
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Total)
        Me.Gpb_Periodo.Location = New System.Drawing.Point(916, 16)
        Me.Gpb_Periodo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Periodo.Name = "Gpb_Periodo"
        Me.Gpb_Periodo.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Periodo.Size = New System.Drawing.Size(93, 86)
        Me.Gpb_Periodo.TabIndex = 96
        Me.Gpb_Periodo.TabStop = False
        Me.Gpb_Periodo.Text = "Periodo"
        '
        'Rdb_Mes
        '
        Me.Rdb_Mes.Checked = True
        Me.Rdb_Mes.Location = New System.Drawing.Point(9, 20)
        Me.Rdb_Mes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Mes.Name = "Rdb_Mes"
        Me.Rdb_Mes.Size = New System.Drawing.Size(70, 30)
        Me.Rdb_Mes.TabIndex = 5
        Me.Rdb_Mes.TabStop = True
        Me.Rdb_Mes.Text = "Mes"
        Me.Rdb_Mes.UseVisualStyleBackColor = True
        '
        'Rdb_Total
        '
        Me.Rdb_Total.Location = New System.Drawing.Point(9, 51)
        Me.Rdb_Total.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Total.Name = "Rdb_Total"
        Me.Rdb_Total.Size = New System.Drawing.Size(75, 30)
        Me.Rdb_Total.TabIndex = 6
        Me.Rdb_Total.Text = "Total"
        Me.Rdb_Total.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Rdb_Ranking)
        Me.GroupBox1.Controls.Add(Me.Rdb_Factura)
        Me.GroupBox1.Location = New System.Drawing.Point(801, 16)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(111, 86)
        Me.GroupBox1.TabIndex = 41
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Filtro"
        '
        'Rdb_Ranking
        '
        Me.Rdb_Ranking.Location = New System.Drawing.Point(4, 47)
        Me.Rdb_Ranking.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Ranking.Name = "Rdb_Ranking"
        Me.Rdb_Ranking.Size = New System.Drawing.Size(100, 30)
        Me.Rdb_Ranking.TabIndex = 6
        Me.Rdb_Ranking.Text = "Ranking"
        Me.Rdb_Ranking.UseVisualStyleBackColor = True
        '
        'Rdb_Factura
        '
        Me.Rdb_Factura.Checked = True
        Me.Rdb_Factura.Location = New System.Drawing.Point(5, 21)
        Me.Rdb_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Factura.Name = "Rdb_Factura"
        Me.Rdb_Factura.Size = New System.Drawing.Size(95, 30)
        Me.Rdb_Factura.TabIndex = 5
        Me.Rdb_Factura.TabStop = True
        Me.Rdb_Factura.Text = "Factura"
        Me.Rdb_Factura.UseVisualStyleBackColor = True
        '
        'Nup_Mes
        '
        Me.Nup_Mes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Mes.Location = New System.Drawing.Point(700, 32)
        Me.Nup_Mes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Mes.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.Nup_Mes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Mes.Name = "Nup_Mes"
        Me.Nup_Mes.Size = New System.Drawing.Size(93, 35)
        Me.Nup_Mes.TabIndex = 3
        Me.Nup_Mes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Nup_Año
        '
        Me.Nup_Año.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Año.Location = New System.Drawing.Point(700, 89)
        Me.Nup_Año.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Año.Maximum = New Decimal(New Integer() {3000, 0, 0, 0})
        Me.Nup_Año.Minimum = New Decimal(New Integer() {2011, 0, 0, 0})
        Me.Nup_Año.Name = "Nup_Año"
        Me.Nup_Año.Size = New System.Drawing.Size(93, 35)
        Me.Nup_Año.TabIndex = 4
        Me.Nup_Año.Value = New Decimal(New Integer() {2011, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(630, 89)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(84, 35)
        Me.Label13.TabIndex = 39
        Me.Label13.Tag = "Titulo Control"
        Me.Label13.Text = "Año: "
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(630, 32)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(88, 35)
        Me.Label14.TabIndex = 38
        Me.Label14.Tag = "Titulo Control"
        Me.Label14.Text = "Mes: "
        '
        'Cmb_Met_Bus
        '
        Me.Cmb_Met_Bus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Met_Bus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Met_Bus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Met_Bus.FormattingEnabled = True
        Me.Cmb_Met_Bus.IntegralHeight = False
        Me.Cmb_Met_Bus.Location = New System.Drawing.Point(148, 89)
        Me.Cmb_Met_Bus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Met_Bus.Name = "Cmb_Met_Bus"
        Me.Cmb_Met_Bus.Size = New System.Drawing.Size(168, 37)
        Me.Cmb_Met_Bus.TabIndex = 2
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.White
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(9, 91)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(153, 35)
        Me.Label19.TabIndex = 30
        Me.Label19.Tag = "Titulo Control"
        Me.Label19.Text = "Metodo:    "
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Buscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Buscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Buscar.Location = New System.Drawing.Point(852, 111)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(141, 43)
        Me.Buscar.TabIndex = 7
        Me.Buscar.Text = "Buscar"
        Me.Buscar.UseVisualStyleBackColor = True
        '
        'Cmb_Pag_Bus
        '
        Me.Cmb_Pag_Bus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Pag_Bus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Pag_Bus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Pag_Bus.FormattingEnabled = True
        Me.Cmb_Pag_Bus.IntegralHeight = False
        Me.Cmb_Pag_Bus.Location = New System.Drawing.Point(503, 89)
        Me.Cmb_Pag_Bus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Pag_Bus.Name = "Cmb_Pag_Bus"
        Me.Cmb_Pag_Bus.Size = New System.Drawing.Size(118, 37)
        Me.Cmb_Pag_Bus.TabIndex = 1
        Me.Cmb_Pag_Bus.Visible = False
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(413, 91)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(180, 35)
        Me.Label16.TabIndex = 30
        Me.Label16.Tag = "Titulo Control"
        Me.Label16.Text = "Pago:           "
        Me.Label16.Visible = False
        '
        'Cmb_Con_Bus
        '
        Me.Cmb_Con_Bus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Con_Bus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Con_Bus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Con_Bus.FormattingEnabled = True
        Me.Cmb_Con_Bus.IntegralHeight = False
        Me.Cmb_Con_Bus.Location = New System.Drawing.Point(147, 31)
        Me.Cmb_Con_Bus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Con_Bus.Name = "Cmb_Con_Bus"
        Me.Cmb_Con_Bus.Size = New System.Drawing.Size(475, 37)
        Me.Cmb_Con_Bus.Sorted = True
        Me.Cmb_Con_Bus.TabIndex = 0
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.White
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(9, 32)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(181, 35)
        Me.Label15.TabIndex = 29
        Me.Label15.Tag = "Titulo Control"
        Me.Label15.Text = "Concepto:    "
        '
        'Dtp_FecFin_Bus
        '
        Me.Dtp_FecFin_Bus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_FecFin_Bus.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_FecFin_Bus.Location = New System.Drawing.Point(1342, 789)
        Me.Dtp_FecFin_Bus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_FecFin_Bus.Name = "Dtp_FecFin_Bus"
        Me.Dtp_FecFin_Bus.Size = New System.Drawing.Size(172, 35)
        Me.Dtp_FecFin_Bus.TabIndex = 31
        Me.Dtp_FecFin_Bus.Visible = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.White
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(1156, 789)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(202, 35)
        Me.Label18.TabIndex = 32
        Me.Label18.Tag = "Titulo Control"
        Me.Label18.Text = "Fecha Final:   "
        Me.Label18.Visible = False
        '
        'Dtp_FecIni_Bus
        '
        Me.Dtp_FecIni_Bus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_FecIni_Bus.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_FecIni_Bus.Location = New System.Drawing.Point(1342, 749)
        Me.Dtp_FecIni_Bus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_FecIni_Bus.Name = "Dtp_FecIni_Bus"
        Me.Dtp_FecIni_Bus.Size = New System.Drawing.Size(172, 35)
        Me.Dtp_FecIni_Bus.TabIndex = 29
        Me.Dtp_FecIni_Bus.Visible = False
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.White
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(1156, 749)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(214, 35)
        Me.Label17.TabIndex = 30
        Me.Label17.Tag = "Titulo Control"
        Me.Label17.Text = "Fecha Inicial:   "
        Me.Label17.Visible = False
        '
        'ComboBox1
        '
        Me.ComboBox1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.IntegralHeight = False
        Me.ComboBox1.Location = New System.Drawing.Point(1461, 286)
        Me.ComboBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(114, 37)
        Me.ComboBox1.TabIndex = 3
        Me.ComboBox1.Visible = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(1320, 288)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(156, 35)
        Me.Label2.TabIndex = 91
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Datallada: "
        Me.Label2.Visible = False
        '
        'Egresos
        '
        Me.Egresos.AllowUserToAddRows = False
        Me.Egresos.AllowUserToDeleteRows = False
        Me.Egresos.AllowUserToResizeColumns = False
        Me.Egresos.AllowUserToResizeRows = False
        Me.Egresos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Egresos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Egresos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Egresos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Egresos.DefaultCellStyle = DataGridViewCellStyle4
        Me.Egresos.Location = New System.Drawing.Point(18, 14)
        Me.Egresos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Egresos.Name = "Egresos"
        Me.Egresos.ReadOnly = True
        Me.Egresos.RowHeadersVisible = False
        Me.Egresos.RowHeadersWidth = 62
        Me.Egresos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Egresos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Egresos.Size = New System.Drawing.Size(1023, 626)
        Me.Egresos.TabIndex = 12
        '
        'Txt_Codigo
        '
        Me.Txt_Codigo.Enabled = False
        Me.Txt_Codigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Codigo.Location = New System.Drawing.Point(1204, 698)
        Me.Txt_Codigo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Codigo.Name = "Txt_Codigo"
        Me.Txt_Codigo.Size = New System.Drawing.Size(74, 35)
        Me.Txt_Codigo.TabIndex = 93
        Me.Txt_Codigo.Visible = False
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Enabled = False
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(1088, 698)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(125, 35)
        Me.Label12.TabIndex = 94
        Me.Label12.Tag = "Titulo Control"
        Me.Label12.Text = "Codigo: "
        Me.Label12.Visible = False
        '
        'Eliminar_Egreso
        '
        Me.Eliminar_Egreso.BackColor = System.Drawing.Color.Silver
        Me.Eliminar_Egreso.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar_Egreso.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar_Egreso.ForeColor = System.Drawing.Color.Black
        Me.Eliminar_Egreso.Location = New System.Drawing.Point(18, 643)
        Me.Eliminar_Egreso.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar_Egreso.Name = "Eliminar_Egreso"
        Me.Eliminar_Egreso.Size = New System.Drawing.Size(146, 45)
        Me.Eliminar_Egreso.TabIndex = 95
        Me.Eliminar_Egreso.Text = "Eliminar"
        Me.Eliminar_Egreso.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Arqueado)
        Me.GroupBox2.Controls.Add(Me.Cmb_Pago)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Dtp_FechaPago)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Location = New System.Drawing.Point(1065, 572)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(694, 120)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Datos Pago"
        Me.GroupBox2.Visible = False
        '
        'Arqueado
        '
        Me.Arqueado.AutoSize = True
        Me.Arqueado.Location = New System.Drawing.Point(567, 88)
        Me.Arqueado.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Arqueado.Name = "Arqueado"
        Me.Arqueado.Size = New System.Drawing.Size(103, 24)
        Me.Arqueado.TabIndex = 78
        Me.Arqueado.Text = "Auto_Arq"
        Me.Arqueado.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(1593, 180)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(165, 43)
        Me.Confirmar.TabIndex = 4
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'FrmEgresos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Cmb_Metodo)
        Me.Controls.Add(Me.Eliminar_Egreso)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Txt_Codigo)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Egresos)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Txt_TotalMes)
        Me.Controls.Add(Me.Gpb_Busqueda)
        Me.Controls.Add(Me.Dtp_FecFin_Bus)
        Me.Controls.Add(Me.Cmb_Producto)
        Me.Controls.Add(Me.Detalle_Egresos)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Dtp_FecIni_Bus)
        Me.Controls.Add(Me.Agregar)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Dtp_Fecha)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Txt_Total)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Txt_ID)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Cmb_Concepto)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmEgresos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Egresos"
        CType(Me.Detalle_Egresos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Busqueda.ResumeLayout(False)
        Me.Gpb_Periodo.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Egresos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Concepto As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_Producto As System.Windows.Forms.ComboBox
    Friend WithEvents Detalle_Egresos As System.Windows.Forms.DataGridView
    Friend WithEvents Cmb_Metodo As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Agregar As System.Windows.Forms.Button
    Friend WithEvents Cmb_Pago As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Dtp_FechaPago As System.Windows.Forms.DateTimePicker
    Friend WithEvents Dtp_Fecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Eliminar As System.Windows.Forms.Button
    Friend WithEvents Txt_Total As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Txt_ID As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Cantidad As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Txt_TotalMes As System.Windows.Forms.TextBox
    Friend WithEvents Gpb_Busqueda As System.Windows.Forms.GroupBox
    Friend WithEvents Cmb_Met_Bus As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Buscar As System.Windows.Forms.Button
    Friend WithEvents Rdb_Total As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Mes As System.Windows.Forms.RadioButton
    Friend WithEvents Dtp_FecFin_Bus As System.Windows.Forms.DateTimePicker
    Friend WithEvents Cmb_Pag_Bus As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Con_Bus As System.Windows.Forms.ComboBox
    Friend WithEvents Dtp_FecIni_Bus As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Egresos As System.Windows.Forms.DataGridView
    Friend WithEvents Txt_Codigo As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Eliminar_Egreso As System.Windows.Forms.Button
    Friend WithEvents Nup_Mes As System.Windows.Forms.NumericUpDown
    Friend WithEvents Nup_Año As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Confirmar As System.Windows.Forms.Button
    Friend WithEvents Arqueado As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Ranking As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Factura As System.Windows.Forms.RadioButton
    Friend WithEvents Gpb_Periodo As System.Windows.Forms.GroupBox
End Class
