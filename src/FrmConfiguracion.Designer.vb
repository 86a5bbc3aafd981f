<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfiguracion
    Inherits Callavia.DpiFormBaseOptimized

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfiguracion))
        Me.Cmb_Cantidad_Mesas = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Avanzada = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Nup_Ordenes = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Impresora_Factura = New System.Windows.Forms.TextBox()
        Me.Txt_Impresora_Orden = New System.Windows.Forms.TextBox()
        Me.Busqueda = New System.Windows.Forms.Button()
        Me.Busqueda2 = New System.Windows.Forms.Button()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.Gpb_Basicos = New System.Windows.Forms.GroupBox()
        Me.Txt_Impresora_Orden_2 = New System.Windows.Forms.TextBox()
        Me.Busqueda3 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Cmb_Extension_Factura = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Cmb_Venta = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Gpb_Avanzados = New System.Windows.Forms.GroupBox()
        Me.Cmb = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Arqueo_Pri_Des = New System.Windows.Forms.RadioButton()
        Me.Rdb_Arqueo_Pri_Act = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Agrupacion_Des = New System.Windows.Forms.RadioButton()
        Me.Rdb_Agrupacion_Act = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Verificacion_Des = New System.Windows.Forms.RadioButton()
        Me.Rdb_Verificacion_Act = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Existente_Des = New System.Windows.Forms.RadioButton()
        Me.Rdb_Existente_Act = New System.Windows.Forms.RadioButton()
        Me.Gpb_Colores = New System.Windows.Forms.GroupBox()
        Me.Cmb_Tema_Callavia = New System.Windows.Forms.ComboBox()
        Me.Label_Tema = New System.Windows.Forms.Label()
        Me.Lbl_Modos = New System.Windows.Forms.Label()
        Me.Panel_Preview_Claro = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Oscuro = New System.Windows.Forms.Panel()
        Me.Lbl_Colores = New System.Windows.Forms.Label()
        Me.Panel_Preview_Azul = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Verde = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Rojo = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Amarillo = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Naranja = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Morado = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Turquesa = New System.Windows.Forms.Panel()
        Me.Panel_Preview_Rosa = New System.Windows.Forms.Panel()
        CType(Me.Nup_Ordenes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Basicos.SuspendLayout()
        Me.Gpb_Avanzados.SuspendLayout()
        Me.Cmb.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Gpb_Colores.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Cantidad_Mesas
        '
        Me.Cmb_Cantidad_Mesas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Cantidad_Mesas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Cantidad_Mesas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Cantidad_Mesas.FormattingEnabled = True
        Me.Cmb_Cantidad_Mesas.IntegralHeight = False
        Me.Cmb_Cantidad_Mesas.Location = New System.Drawing.Point(290, 214)
        Me.Cmb_Cantidad_Mesas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Cantidad_Mesas.Name = "Cmb_Cantidad_Mesas"
        Me.Cmb_Cantidad_Mesas.Size = New System.Drawing.Size(62, 37)
        Me.Cmb_Cantidad_Mesas.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 262)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(301, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Cantidad de Ordenes:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.White
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(1335, 279)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(305, 35)
        Me.Label22.TabIndex = 97
        Me.Label22.Text = "Cantidad de Arqueos: "
        Me.Label22.Visible = False
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(1624, 811)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 95
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Avanzada
        '
        Me.Avanzada.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Avanzada.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Avanzada.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Avanzada.Location = New System.Drawing.Point(141, 169)
        Me.Avanzada.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Avanzada.Name = "Avanzada"
        Me.Avanzada.Size = New System.Drawing.Size(140, 34)
        Me.Avanzada.TabIndex = 99
        Me.Avanzada.Text = "&Avanzada"
        Me.Avanzada.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 215)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(339, 35)
        Me.Label2.TabIndex = 103
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Cantidad de Mesas:        "
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 14)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(305, 35)
        Me.Label5.TabIndex = 105
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Inventario Existente:   "
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.Color.White
        Me.Label23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(1335, 270)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(339, 35)
        Me.Label23.TabIndex = 107
        Me.Label23.Tag = "Titulo Control"
        Me.Label23.Text = "Aperturas de Cajon:        "
        Me.Label23.Visible = False
        '
        'TextBox6
        '
        Me.TextBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox6.Location = New System.Drawing.Point(1541, 288)
        Me.TextBox6.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(236, 35)
        Me.TextBox6.TabIndex = 110
        Me.TextBox6.Visible = False
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.Color.White
        Me.Label25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(1253, 288)
        Me.Label25.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(371, 35)
        Me.Label25.TabIndex = 109
        Me.Label25.Tag = "Titulo Control"
        Me.Label25.Text = "Restriccion Inventario:        "
        Me.Label25.Visible = False
        '
        'Nup_Ordenes
        '
        Me.Nup_Ordenes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Ordenes.Location = New System.Drawing.Point(292, 262)
        Me.Nup_Ordenes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Ordenes.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.Nup_Ordenes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Ordenes.Name = "Nup_Ordenes"
        Me.Nup_Ordenes.Size = New System.Drawing.Size(60, 35)
        Me.Nup_Ordenes.TabIndex = 111
        Me.Nup_Ordenes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown1.Location = New System.Drawing.Point(1629, 279)
        Me.NumericUpDown1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(60, 35)
        Me.NumericUpDown1.TabIndex = 112
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Visible = False
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown2.Location = New System.Drawing.Point(1629, 270)
        Me.NumericUpDown2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(60, 35)
        Me.NumericUpDown2.TabIndex = 113
        Me.NumericUpDown2.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown2.Visible = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 29)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 35)
        Me.Label3.TabIndex = 98
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Impresora Factura:      "
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 74)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(310, 35)
        Me.Label4.TabIndex = 98
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Impresora Orden:        "
        '
        'Txt_Impresora_Factura
        '
        Me.Txt_Impresora_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Impresora_Factura.Location = New System.Drawing.Point(291, 29)
        Me.Txt_Impresora_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Impresora_Factura.Name = "Txt_Impresora_Factura"
        Me.Txt_Impresora_Factura.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Impresora_Factura.TabIndex = 114
        '
        'Txt_Impresora_Orden
        '
        Me.Txt_Impresora_Orden.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Impresora_Orden.Location = New System.Drawing.Point(291, 74)
        Me.Txt_Impresora_Orden.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Impresora_Orden.Name = "Txt_Impresora_Orden"
        Me.Txt_Impresora_Orden.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Impresora_Orden.TabIndex = 115
        '
        'Busqueda
        '
        Me.Busqueda.BackgroundImage = CType(resources.GetObject("Busqueda.BackgroundImage"), System.Drawing.Image)
        Me.Busqueda.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Busqueda.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Busqueda.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Busqueda.Location = New System.Drawing.Point(525, 29)
        Me.Busqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Busqueda.Name = "Busqueda"
        Me.Busqueda.Size = New System.Drawing.Size(42, 40)
        Me.Busqueda.TabIndex = 116
        Me.Busqueda.UseVisualStyleBackColor = True
        '
        'Busqueda2
        '
        Me.Busqueda2.BackgroundImage = CType(resources.GetObject("Busqueda2.BackgroundImage"), System.Drawing.Image)
        Me.Busqueda2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Busqueda2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Busqueda2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Busqueda2.Location = New System.Drawing.Point(525, 74)
        Me.Busqueda2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Busqueda2.Name = "Busqueda2"
        Me.Busqueda2.Size = New System.Drawing.Size(42, 40)
        Me.Busqueda2.TabIndex = 117
        Me.Busqueda2.UseVisualStyleBackColor = True
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'Gpb_Basicos
        '
        Me.Gpb_Basicos.Controls.Add(Me.Txt_Impresora_Orden_2)
        Me.Gpb_Basicos.Controls.Add(Me.Busqueda3)
        Me.Gpb_Basicos.Controls.Add(Me.Label11)
        Me.Gpb_Basicos.Controls.Add(Me.Cmb_Extension_Factura)
        Me.Gpb_Basicos.Controls.Add(Me.Label8)
        Me.Gpb_Basicos.Controls.Add(Me.Nup_Ordenes)
        Me.Gpb_Basicos.Controls.Add(Me.Avanzada)
        Me.Gpb_Basicos.Controls.Add(Me.Cmb_Venta)
        Me.Gpb_Basicos.Controls.Add(Me.Label1)
        Me.Gpb_Basicos.Controls.Add(Me.Label9)
        Me.Gpb_Basicos.Controls.Add(Me.Cmb_Cantidad_Mesas)
        Me.Gpb_Basicos.Controls.Add(Me.Txt_Impresora_Factura)
        Me.Gpb_Basicos.Controls.Add(Me.Txt_Impresora_Orden)
        Me.Gpb_Basicos.Controls.Add(Me.Label3)
        Me.Gpb_Basicos.Controls.Add(Me.Busqueda2)
        Me.Gpb_Basicos.Controls.Add(Me.Label2)
        Me.Gpb_Basicos.Controls.Add(Me.Label4)
        Me.Gpb_Basicos.Controls.Add(Me.Busqueda)
        Me.Gpb_Basicos.Location = New System.Drawing.Point(15, 18)
        Me.Gpb_Basicos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Basicos.Name = "Gpb_Basicos"
        Me.Gpb_Basicos.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Basicos.Size = New System.Drawing.Size(584, 836)
        Me.Gpb_Basicos.TabIndex = 119
        Me.Gpb_Basicos.TabStop = False
        Me.Gpb_Basicos.Text = "Parametros"
        '
        'Txt_Impresora_Orden_2
        '
        Me.Txt_Impresora_Orden_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Impresora_Orden_2.Location = New System.Drawing.Point(291, 118)
        Me.Txt_Impresora_Orden_2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Impresora_Orden_2.Name = "Txt_Impresora_Orden_2"
        Me.Txt_Impresora_Orden_2.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Impresora_Orden_2.TabIndex = 126
        '
        'Busqueda3
        '
        Me.Busqueda3.BackgroundImage = CType(resources.GetObject("Busqueda3.BackgroundImage"), System.Drawing.Image)
        Me.Busqueda3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Busqueda3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Busqueda3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Busqueda3.Location = New System.Drawing.Point(525, 118)
        Me.Busqueda3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Busqueda3.Name = "Busqueda3"
        Me.Busqueda3.Size = New System.Drawing.Size(42, 40)
        Me.Busqueda3.TabIndex = 127
        Me.Busqueda3.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 118)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(334, 35)
        Me.Label11.TabIndex = 125
        Me.Label11.Tag = "Titulo Control"
        Me.Label11.Text = "Impresora Orden 2:        "
        '
        'Cmb_Extension_Factura
        '
        Me.Cmb_Extension_Factura.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Extension_Factura.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Extension_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Extension_Factura.FormattingEnabled = True
        Me.Cmb_Extension_Factura.IntegralHeight = False
        Me.Cmb_Extension_Factura.Location = New System.Drawing.Point(290, 165)
        Me.Cmb_Extension_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Extension_Factura.Name = "Cmb_Extension_Factura"
        Me.Cmb_Extension_Factura.Size = New System.Drawing.Size(62, 37)
        Me.Cmb_Extension_Factura.TabIndex = 121
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(3, 166)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(324, 35)
        Me.Label8.TabIndex = 122
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Extension Factura:        "
        '
        'Cmb_Venta
        '
        Me.Cmb_Venta.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Venta.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Venta.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Venta.FormattingEnabled = True
        Me.Cmb_Venta.IntegralHeight = False
        Me.Cmb_Venta.Location = New System.Drawing.Point(306, 305)
        Me.Cmb_Venta.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Venta.Name = "Cmb_Venta"
        Me.Cmb_Venta.Size = New System.Drawing.Size(126, 37)
        Me.Cmb_Venta.TabIndex = 123
        Me.Cmb_Venta.Visible = False
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 306)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(379, 35)
        Me.Label9.TabIndex = 124
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Venta Predeterminada:        "
        Me.Label9.Visible = False
        '
        'Gpb_Avanzados
        '
        Me.Gpb_Avanzados.Controls.Add(Me.Cmb)
        Me.Gpb_Avanzados.Enabled = False
        Me.Gpb_Avanzados.Location = New System.Drawing.Point(608, 18)
        Me.Gpb_Avanzados.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Avanzados.Name = "Gpb_Avanzados"
        Me.Gpb_Avanzados.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Avanzados.Size = New System.Drawing.Size(596, 836)
        Me.Gpb_Avanzados.TabIndex = 120
        Me.Gpb_Avanzados.TabStop = False
        Me.Gpb_Avanzados.Text = "Parametros Avanzados"
        '
        'Cmb
        '
        Me.Cmb.Controls.Add(Me.GroupBox4)
        Me.Cmb.Controls.Add(Me.GroupBox3)
        Me.Cmb.Controls.Add(Me.GroupBox2)
        Me.Cmb.Controls.Add(Me.GroupBox1)
        Me.Cmb.Location = New System.Drawing.Point(8, 29)
        Me.Cmb.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb.Name = "Cmb"
        Me.Cmb.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb.Size = New System.Drawing.Size(580, 325)
        Me.Cmb.TabIndex = 123
        Me.Cmb.TabStop = False
        Me.Cmb.Text = "Restricciones"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Rdb_Arqueo_Pri_Des)
        Me.GroupBox4.Controls.Add(Me.Rdb_Arqueo_Pri_Act)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Location = New System.Drawing.Point(4, 214)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox4.Size = New System.Drawing.Size(568, 62)
        Me.GroupBox4.TabIndex = 126
        Me.GroupBox4.TabStop = False
        '
        'Rdb_Arqueo_Pri_Des
        '
        Me.Rdb_Arqueo_Pri_Des.Location = New System.Drawing.Point(429, 22)
        Me.Rdb_Arqueo_Pri_Des.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Arqueo_Pri_Des.Name = "Rdb_Arqueo_Pri_Des"
        Me.Rdb_Arqueo_Pri_Des.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Arqueo_Pri_Des.TabIndex = 122
        Me.Rdb_Arqueo_Pri_Des.TabStop = True
        Me.Rdb_Arqueo_Pri_Des.Text = "Desactivada"
        Me.Rdb_Arqueo_Pri_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Arqueo_Pri_Act
        '
        Me.Rdb_Arqueo_Pri_Act.Location = New System.Drawing.Point(329, 22)
        Me.Rdb_Arqueo_Pri_Act.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Arqueo_Pri_Act.Name = "Rdb_Arqueo_Pri_Act"
        Me.Rdb_Arqueo_Pri_Act.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Arqueo_Pri_Act.TabIndex = 121
        Me.Rdb_Arqueo_Pri_Act.TabStop = True
        Me.Rdb_Arqueo_Pri_Act.Text = "Activada"
        Me.Rdb_Arqueo_Pri_Act.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(10, 14)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(308, 35)
        Me.Label10.TabIndex = 105
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Arqueo Prioritario:       "
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Rdb_Agrupacion_Des)
        Me.GroupBox3.Controls.Add(Me.Rdb_Agrupacion_Act)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Location = New System.Drawing.Point(4, 146)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Size = New System.Drawing.Size(568, 62)
        Me.GroupBox3.TabIndex = 125
        Me.GroupBox3.TabStop = False
        '
        'Rdb_Agrupacion_Des
        '
        Me.Rdb_Agrupacion_Des.Location = New System.Drawing.Point(429, 22)
        Me.Rdb_Agrupacion_Des.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Agrupacion_Des.Name = "Rdb_Agrupacion_Des"
        Me.Rdb_Agrupacion_Des.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Agrupacion_Des.TabIndex = 122
        Me.Rdb_Agrupacion_Des.TabStop = True
        Me.Rdb_Agrupacion_Des.Text = "Desactivada"
        Me.Rdb_Agrupacion_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Agrupacion_Act
        '
        Me.Rdb_Agrupacion_Act.Location = New System.Drawing.Point(329, 22)
        Me.Rdb_Agrupacion_Act.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Agrupacion_Act.Name = "Rdb_Agrupacion_Act"
        Me.Rdb_Agrupacion_Act.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Agrupacion_Act.TabIndex = 121
        Me.Rdb_Agrupacion_Act.TabStop = True
        Me.Rdb_Agrupacion_Act.Text = "Activada"
        Me.Rdb_Agrupacion_Act.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(10, 14)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(302, 35)
        Me.Label7.TabIndex = 105
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Agrupacion Ventas:    "
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Rdb_Verificacion_Des)
        Me.GroupBox2.Controls.Add(Me.Rdb_Verificacion_Act)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Location = New System.Drawing.Point(4, 85)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(568, 62)
        Me.GroupBox2.TabIndex = 124
        Me.GroupBox2.TabStop = False
        '
        'Rdb_Verificacion_Des
        '
        Me.Rdb_Verificacion_Des.Location = New System.Drawing.Point(429, 22)
        Me.Rdb_Verificacion_Des.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Verificacion_Des.Name = "Rdb_Verificacion_Des"
        Me.Rdb_Verificacion_Des.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Verificacion_Des.TabIndex = 122
        Me.Rdb_Verificacion_Des.TabStop = True
        Me.Rdb_Verificacion_Des.Text = "Desactivada"
        Me.Rdb_Verificacion_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Verificacion_Act
        '
        Me.Rdb_Verificacion_Act.Location = New System.Drawing.Point(329, 22)
        Me.Rdb_Verificacion_Act.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Verificacion_Act.Name = "Rdb_Verificacion_Act"
        Me.Rdb_Verificacion_Act.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Verificacion_Act.TabIndex = 121
        Me.Rdb_Verificacion_Act.TabStop = True
        Me.Rdb_Verificacion_Act.Text = "Activada"
        Me.Rdb_Verificacion_Act.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(10, 14)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(311, 35)
        Me.Label6.TabIndex = 105
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Verificacion Prioritaria:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Rdb_Existente_Des)
        Me.GroupBox1.Controls.Add(Me.Rdb_Existente_Act)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 25)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(568, 62)
        Me.GroupBox1.TabIndex = 123
        Me.GroupBox1.TabStop = False
        '
        'Rdb_Existente_Des
        '
        Me.Rdb_Existente_Des.Location = New System.Drawing.Point(429, 22)
        Me.Rdb_Existente_Des.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Existente_Des.Name = "Rdb_Existente_Des"
        Me.Rdb_Existente_Des.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Existente_Des.TabIndex = 122
        Me.Rdb_Existente_Des.TabStop = True
        Me.Rdb_Existente_Des.Text = "Desactivada"
        Me.Rdb_Existente_Des.UseVisualStyleBackColor = True
        '
        'Rdb_Existente_Act
        '
        Me.Rdb_Existente_Act.Location = New System.Drawing.Point(329, 22)
        Me.Rdb_Existente_Act.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Existente_Act.Name = "Rdb_Existente_Act"
        Me.Rdb_Existente_Act.Size = New System.Drawing.Size(130, 30)
        Me.Rdb_Existente_Act.TabIndex = 121
        Me.Rdb_Existente_Act.TabStop = True
        Me.Rdb_Existente_Act.Text = "Activada"
        Me.Rdb_Existente_Act.UseVisualStyleBackColor = True
        '
        'Gpb_Colores
        '
        Me.Gpb_Colores.Controls.Add(Me.Cmb_Tema_Callavia)
        Me.Gpb_Colores.Controls.Add(Me.Label_Tema)
        Me.Gpb_Colores.Controls.Add(Me.Lbl_Modos)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Claro)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Oscuro)
        Me.Gpb_Colores.Controls.Add(Me.Lbl_Colores)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Azul)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Verde)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Rojo)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Amarillo)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Naranja)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Morado)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Turquesa)
        Me.Gpb_Colores.Controls.Add(Me.Panel_Preview_Rosa)
        Me.Gpb_Colores.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Gpb_Colores.Location = New System.Drawing.Point(1253, 21)
        Me.Gpb_Colores.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Colores.Name = "Gpb_Colores"
        Me.Gpb_Colores.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Colores.Size = New System.Drawing.Size(512, 278)
        Me.Gpb_Colores.TabIndex = 130
        Me.Gpb_Colores.TabStop = False
        Me.Gpb_Colores.Text = "Configuración de Colores Callavia"
        Me.Gpb_Colores.Visible = False
        '
        'Cmb_Tema_Callavia
        '
        Me.Cmb_Tema_Callavia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cmb_Tema_Callavia.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tema_Callavia.FormattingEnabled = True
        Me.Cmb_Tema_Callavia.Items.AddRange(New Object() {"Tema Azul", "Tema Rojo"})
        Me.Cmb_Tema_Callavia.Location = New System.Drawing.Point(20, 50)
        Me.Cmb_Tema_Callavia.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tema_Callavia.Name = "Cmb_Tema_Callavia"
        Me.Cmb_Tema_Callavia.Size = New System.Drawing.Size(200, 33)
        Me.Cmb_Tema_Callavia.TabIndex = 131
        '
        'Label_Tema
        '
        Me.Label_Tema.AutoSize = True
        Me.Label_Tema.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Tema.Location = New System.Drawing.Point(20, 25)
        Me.Label_Tema.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Tema.Name = "Label_Tema"
        Me.Label_Tema.Size = New System.Drawing.Size(120, 25)
        Me.Label_Tema.TabIndex = 132
        Me.Label_Tema.Text = "Tema Callavia:"
        '
        'Lbl_Modos
        '
        Me.Lbl_Modos.AutoSize = True
        Me.Lbl_Modos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Modos.Location = New System.Drawing.Point(20, 90)
        Me.Lbl_Modos.Name = "Lbl_Modos"
        Me.Lbl_Modos.Size = New System.Drawing.Size(233, 22)
        Me.Lbl_Modos.TabIndex = 140
        Me.Lbl_Modos.Text = "Modos (fondo claro/oscuro):"
        '
        'Panel_Preview_Claro
        '
        Me.Panel_Preview_Claro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Claro.Location = New System.Drawing.Point(20, 115)
        Me.Panel_Preview_Claro.Name = "Panel_Preview_Claro"
        Me.Panel_Preview_Claro.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Claro.TabIndex = 141
        '
        'Panel_Preview_Oscuro
        '
        Me.Panel_Preview_Oscuro.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Oscuro.Location = New System.Drawing.Point(120, 115)
        Me.Panel_Preview_Oscuro.Name = "Panel_Preview_Oscuro"
        Me.Panel_Preview_Oscuro.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Oscuro.TabIndex = 142
        '
        'Lbl_Colores
        '
        Me.Lbl_Colores.AutoSize = True
        Me.Lbl_Colores.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Colores.Location = New System.Drawing.Point(20, 148)
        Me.Lbl_Colores.Name = "Lbl_Colores"
        Me.Lbl_Colores.Size = New System.Drawing.Size(148, 22)
        Me.Lbl_Colores.TabIndex = 143
        Me.Lbl_Colores.Text = "Colores (acento):"
        '
        'Panel_Preview_Azul
        '
        Me.Panel_Preview_Azul.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Azul.Location = New System.Drawing.Point(20, 173)
        Me.Panel_Preview_Azul.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel_Preview_Azul.Name = "Panel_Preview_Azul"
        Me.Panel_Preview_Azul.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Azul.TabIndex = 133
        '
        'Panel_Preview_Verde
        '
        Me.Panel_Preview_Verde.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Verde.Location = New System.Drawing.Point(115, 173)
        Me.Panel_Preview_Verde.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel_Preview_Verde.Name = "Panel_Preview_Verde"
        Me.Panel_Preview_Verde.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Verde.TabIndex = 135
        '
        'Panel_Preview_Rojo
        '
        Me.Panel_Preview_Rojo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Rojo.Location = New System.Drawing.Point(210, 173)
        Me.Panel_Preview_Rojo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel_Preview_Rojo.Name = "Panel_Preview_Rojo"
        Me.Panel_Preview_Rojo.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Rojo.TabIndex = 134
        '
        'Panel_Preview_Amarillo
        '
        Me.Panel_Preview_Amarillo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Amarillo.Location = New System.Drawing.Point(305, 173)
        Me.Panel_Preview_Amarillo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel_Preview_Amarillo.Name = "Panel_Preview_Amarillo"
        Me.Panel_Preview_Amarillo.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Amarillo.TabIndex = 136
        '
        'Panel_Preview_Naranja
        '
        Me.Panel_Preview_Naranja.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Naranja.Location = New System.Drawing.Point(20, 203)
        Me.Panel_Preview_Naranja.Name = "Panel_Preview_Naranja"
        Me.Panel_Preview_Naranja.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Naranja.TabIndex = 144
        '
        'Panel_Preview_Morado
        '
        Me.Panel_Preview_Morado.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Morado.Location = New System.Drawing.Point(115, 203)
        Me.Panel_Preview_Morado.Name = "Panel_Preview_Morado"
        Me.Panel_Preview_Morado.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Morado.TabIndex = 145
        '
        'Panel_Preview_Turquesa
        '
        Me.Panel_Preview_Turquesa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Turquesa.Location = New System.Drawing.Point(210, 203)
        Me.Panel_Preview_Turquesa.Name = "Panel_Preview_Turquesa"
        Me.Panel_Preview_Turquesa.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Turquesa.TabIndex = 146
        '
        'Panel_Preview_Rosa
        '
        Me.Panel_Preview_Rosa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Preview_Rosa.Location = New System.Drawing.Point(305, 203)
        Me.Panel_Preview_Rosa.Name = "Panel_Preview_Rosa"
        Me.Panel_Preview_Rosa.Size = New System.Drawing.Size(90, 24)
        Me.Panel_Preview_Rosa.TabIndex = 147
        '
        'FrmConfiguracion
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.ControlBox = False
        Me.Controls.Add(Me.Gpb_Avanzados)
        Me.Controls.Add(Me.Gpb_Basicos)
        Me.Controls.Add(Me.Gpb_Colores)
        Me.Controls.Add(Me.NumericUpDown2)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Cerrar)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfiguracion"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuracion"
        CType(Me.Nup_Ordenes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Basicos.ResumeLayout(False)
        Me.Gpb_Basicos.PerformLayout()
        Me.Gpb_Avanzados.ResumeLayout(False)
        Me.Cmb.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Gpb_Colores.ResumeLayout(False)
        Me.Gpb_Colores.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmb_Cantidad_Mesas As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Avanzada As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Nup_Ordenes As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Txt_Impresora_Factura As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Impresora_Orden As System.Windows.Forms.TextBox
    Friend WithEvents Busqueda As System.Windows.Forms.Button
    Friend WithEvents Busqueda2 As System.Windows.Forms.Button
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents Gpb_Basicos As System.Windows.Forms.GroupBox
    Friend WithEvents Gpb_Avanzados As System.Windows.Forms.GroupBox
    Friend WithEvents Cmb As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Verificacion_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Rdb_Verificacion_Act As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Existente_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Existente_Act As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Agrupacion_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Rdb_Agrupacion_Act As System.Windows.Forms.RadioButton
    Friend WithEvents Cmb_Extension_Factura As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Venta As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Arqueo_Pri_Des As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Rdb_Arqueo_Pri_Act As System.Windows.Forms.RadioButton
    Friend WithEvents Txt_Impresora_Orden_2 As System.Windows.Forms.TextBox
    Friend WithEvents Busqueda3 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Gpb_Colores As System.Windows.Forms.GroupBox
    Friend WithEvents Cmb_Tema_Callavia As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Tema As System.Windows.Forms.Label
    Friend WithEvents Lbl_Modos As System.Windows.Forms.Label
    Friend WithEvents Panel_Preview_Claro As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Oscuro As System.Windows.Forms.Panel
    Friend WithEvents Lbl_Colores As System.Windows.Forms.Label
    Friend WithEvents Panel_Preview_Azul As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Verde As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Rojo As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Amarillo As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Naranja As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Morado As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Turquesa As System.Windows.Forms.Panel
    Friend WithEvents Panel_Preview_Rosa As System.Windows.Forms.Panel

End Class
