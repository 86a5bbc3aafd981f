<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmIngresos
    Inherits Callavia.DpiFormBaseOptimized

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
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_TotalMes = New System.Windows.Forms.TextBox()
        Me.Facturas = New System.Windows.Forms.DataGridView()
        Me.Detalle_Factura = New System.Windows.Forms.DataGridView()
        Me.Dtp_Fecha_Inicial = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Dtp_Fecha_Final = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Gpb_Periodo = New System.Windows.Forms.GroupBox()
        Me.Rdb_Rango = New System.Windows.Forms.RadioButton()
        Me.Rdb_Dia = New System.Windows.Forms.RadioButton()
        Me.Rdb_Mes = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Ranking = New System.Windows.Forms.RadioButton()
        Me.Rdb_Factura = New System.Windows.Forms.RadioButton()
        Me.Cmb_Usuario = New System.Windows.Forms.ComboBox()
        Me.Cmb_Producto = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Cmb_Est_Bus = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Activar_Anular = New System.Windows.Forms.Button()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.HojaImpresion = New System.Drawing.Printing.PrintDocument()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Rdb_Est_Producto = New System.Windows.Forms.RadioButton()
        Me.Rdb_Est_Factura = New System.Windows.Forms.RadioButton()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Gpb_Estado = New System.Windows.Forms.GroupBox()
        Me.Rdb_Anulada = New System.Windows.Forms.RadioButton()
        Me.Rdb_Credito_Multiple = New System.Windows.Forms.RadioButton()
        Me.Rdb_Transferencia = New System.Windows.Forms.RadioButton()
        Me.Rdb_Activa = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_ID = New System.Windows.Forms.TextBox()
        Me.Txt_Cliente = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txt_Telefono = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        CType(Me.Facturas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Detalle_Factura, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Gpb_Periodo.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.Gpb_Estado.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cerrar.Location = New System.Drawing.Point(1616, 803)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 1
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(469, 803)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 35)
        Me.Label1.TabIndex = 33
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Total"
        '
        'Txt_TotalMes
        '
        Me.Txt_TotalMes.BackColor = System.Drawing.Color.Silver
        Me.Txt_TotalMes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_TotalMes.Location = New System.Drawing.Point(554, 803)
        Me.Txt_TotalMes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_TotalMes.Name = "Txt_TotalMes"
        Me.Txt_TotalMes.Size = New System.Drawing.Size(258, 35)
        Me.Txt_TotalMes.TabIndex = 5
        Me.Txt_TotalMes.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Facturas
        '
        Me.Facturas.AllowUserToAddRows = False
        Me.Facturas.AllowUserToDeleteRows = False
        Me.Facturas.AllowUserToResizeRows = False
        Me.Facturas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Facturas.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Facturas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.Facturas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Facturas.DefaultCellStyle = DataGridViewCellStyle9
        Me.Facturas.Location = New System.Drawing.Point(18, 18)
        Me.Facturas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Facturas.Name = "Facturas"
        Me.Facturas.ReadOnly = True
        Me.Facturas.RowHeadersVisible = False
        Me.Facturas.RowHeadersWidth = 62
        Me.Facturas.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Facturas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Facturas.Size = New System.Drawing.Size(793, 786)
        Me.Facturas.TabIndex = 4
        '
        'Detalle_Factura
        '
        Me.Detalle_Factura.AllowUserToAddRows = False
        Me.Detalle_Factura.AllowUserToDeleteRows = False
        Me.Detalle_Factura.AllowUserToResizeColumns = False
        Me.Detalle_Factura.AllowUserToResizeRows = False
        Me.Detalle_Factura.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Detalle_Factura.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Detalle_Factura.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Detalle_Factura.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Detalle_Factura.DefaultCellStyle = DataGridViewCellStyle2
        Me.Detalle_Factura.Location = New System.Drawing.Point(817, 347)
        Me.Detalle_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Detalle_Factura.MultiSelect = False
        Me.Detalle_Factura.Name = "Detalle_Factura"
        Me.Detalle_Factura.ReadOnly = True
        Me.Detalle_Factura.RowHeadersVisible = False
        Me.Detalle_Factura.RowHeadersWidth = 62
        Me.Detalle_Factura.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Detalle_Factura.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Detalle_Factura.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Detalle_Factura.Size = New System.Drawing.Size(940, 172)
        Me.Detalle_Factura.TabIndex = 3
        '
        'Dtp_Fecha_Inicial
        '
        Me.Dtp_Fecha_Inicial.Checked = False
        Me.Dtp_Fecha_Inicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha_Inicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha_Inicial.Location = New System.Drawing.Point(106, 22)
        Me.Dtp_Fecha_Inicial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha_Inicial.Name = "Dtp_Fecha_Inicial"
        Me.Dtp_Fecha_Inicial.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha_Inicial.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 22)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(141, 35)
        Me.Label3.TabIndex = 37
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Inicial:     "
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.Gpb_Periodo)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.Cmb_Usuario)
        Me.GroupBox1.Controls.Add(Me.Cmb_Producto)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Cmb_Est_Bus)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Buscar)
        Me.GroupBox1.Location = New System.Drawing.Point(817, 19)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(940, 283)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parametros Busqueda"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Dtp_Fecha_Final)
        Me.GroupBox3.Controls.Add(Me.Dtp_Fecha_Inicial)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Location = New System.Drawing.Point(4, 29)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Size = New System.Drawing.Size(270, 115)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Fecha"
        '
        'Dtp_Fecha_Final
        '
        Me.Dtp_Fecha_Final.Checked = False
        Me.Dtp_Fecha_Final.Enabled = False
        Me.Dtp_Fecha_Final.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha_Final.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha_Final.Location = New System.Drawing.Point(106, 66)
        Me.Dtp_Fecha_Final.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha_Final.Name = "Dtp_Fecha_Final"
        Me.Dtp_Fecha_Final.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha_Final.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 66)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(129, 35)
        Me.Label7.TabIndex = 43
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Final:     "
        '
        'Gpb_Periodo
        '
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Rango)
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Dia)
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Mes)
        Me.Gpb_Periodo.Location = New System.Drawing.Point(4, 143)
        Me.Gpb_Periodo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Periodo.Name = "Gpb_Periodo"
        Me.Gpb_Periodo.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Periodo.Size = New System.Drawing.Size(129, 117)
        Me.Gpb_Periodo.TabIndex = 41
        Me.Gpb_Periodo.TabStop = False
        Me.Gpb_Periodo.Text = "Periodo"
        '
        'Rdb_Rango
        '
        Me.Rdb_Rango.Location = New System.Drawing.Point(20, 83)
        Me.Rdb_Rango.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Rango.Name = "Rdb_Rango"
        Me.Rdb_Rango.Size = New System.Drawing.Size(100, 30)
        Me.Rdb_Rango.TabIndex = 5
        Me.Rdb_Rango.Text = "Rango"
        Me.Rdb_Rango.UseVisualStyleBackColor = True
        '
        'Rdb_Dia
        '
        Me.Rdb_Dia.Checked = True
        Me.Rdb_Dia.Location = New System.Drawing.Point(20, 22)
        Me.Rdb_Dia.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Dia.Name = "Rdb_Dia"
        Me.Rdb_Dia.Size = New System.Drawing.Size(70, 30)
        Me.Rdb_Dia.TabIndex = 3
        Me.Rdb_Dia.TabStop = True
        Me.Rdb_Dia.Text = "Dia"
        Me.Rdb_Dia.UseVisualStyleBackColor = True
        '
        'Rdb_Mes
        '
        Me.Rdb_Mes.Location = New System.Drawing.Point(20, 52)
        Me.Rdb_Mes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Mes.Name = "Rdb_Mes"
        Me.Rdb_Mes.Size = New System.Drawing.Size(80, 30)
        Me.Rdb_Mes.TabIndex = 4
        Me.Rdb_Mes.Text = "Mes"
        Me.Rdb_Mes.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Rdb_Ranking)
        Me.GroupBox2.Controls.Add(Me.Rdb_Factura)
        Me.GroupBox2.Location = New System.Drawing.Point(141, 143)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(134, 117)
        Me.GroupBox2.TabIndex = 40
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Filtro"
        '
        'Rdb_Ranking
        '
        Me.Rdb_Ranking.Location = New System.Drawing.Point(9, 71)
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
        Me.Rdb_Factura.Location = New System.Drawing.Point(9, 35)
        Me.Rdb_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Factura.Name = "Rdb_Factura"
        Me.Rdb_Factura.Size = New System.Drawing.Size(100, 30)
        Me.Rdb_Factura.TabIndex = 5
        Me.Rdb_Factura.TabStop = True
        Me.Rdb_Factura.Text = "Factura"
        Me.Rdb_Factura.UseVisualStyleBackColor = True
        '
        'Cmb_Usuario
        '
        Me.Cmb_Usuario.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Usuario.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Usuario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Usuario.FormattingEnabled = True
        Me.Cmb_Usuario.IntegralHeight = False
        Me.Cmb_Usuario.Location = New System.Drawing.Point(692, 39)
        Me.Cmb_Usuario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Usuario.Name = "Cmb_Usuario"
        Me.Cmb_Usuario.Size = New System.Drawing.Size(238, 37)
        Me.Cmb_Usuario.TabIndex = 2
        '
        'Cmb_Producto
        '
        Me.Cmb_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Producto.FormattingEnabled = True
        Me.Cmb_Producto.IntegralHeight = False
        Me.Cmb_Producto.Location = New System.Drawing.Point(412, 96)
        Me.Cmb_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Producto.Name = "Cmb_Producto"
        Me.Cmb_Producto.Size = New System.Drawing.Size(517, 37)
        Me.Cmb_Producto.Sorted = True
        Me.Cmb_Producto.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(279, 97)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(173, 35)
        Me.Label5.TabIndex = 29
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Producto:    "
        '
        'Cmb_Est_Bus
        '
        Me.Cmb_Est_Bus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Est_Bus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Est_Bus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Est_Bus.FormattingEnabled = True
        Me.Cmb_Est_Bus.IntegralHeight = False
        Me.Cmb_Est_Bus.Location = New System.Drawing.Point(386, 39)
        Me.Cmb_Est_Bus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Est_Bus.Name = "Cmb_Est_Bus"
        Me.Cmb_Est_Bus.Size = New System.Drawing.Size(181, 37)
        Me.Cmb_Est_Bus.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(578, 40)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 35)
        Me.Label6.TabIndex = 30
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Usuario:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(279, 40)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(155, 35)
        Me.Label4.TabIndex = 30
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Estado:     "
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Buscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Buscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Buscar.Location = New System.Drawing.Point(774, 209)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(141, 43)
        Me.Buscar.TabIndex = 4
        Me.Buscar.Text = "&Buscar"
        Me.Buscar.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Location = New System.Drawing.Point(1665, 578)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(66, 66)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 39
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'Activar_Anular
        '
        Me.Activar_Anular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Activar_Anular.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Activar_Anular.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Activar_Anular.Location = New System.Drawing.Point(120, 20)
        Me.Activar_Anular.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Activar_Anular.Name = "Activar_Anular"
        Me.Activar_Anular.Size = New System.Drawing.Size(216, 49)
        Me.Activar_Anular.TabIndex = 2
        Me.Activar_Anular.Text = "Activar/Anular"
        Me.Activar_Anular.UseVisualStyleBackColor = True
        '
        'Imprimir
        '
        Me.Imprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Imprimir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Imprimir.Location = New System.Drawing.Point(381, 49)
        Me.Imprimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(216, 49)
        Me.Imprimir.TabIndex = 2
        Me.Imprimir.Text = "Imprimir Copia"
        Me.Imprimir.UseVisualStyleBackColor = True
        '
        'HojaImpresion
        '
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Rdb_Est_Producto)
        Me.GroupBox4.Controls.Add(Me.Rdb_Est_Factura)
        Me.GroupBox4.Controls.Add(Me.Activar_Anular)
        Me.GroupBox4.Location = New System.Drawing.Point(20, 29)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox4.Size = New System.Drawing.Size(352, 80)
        Me.GroupBox4.TabIndex = 41
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Estado"
        '
        'Rdb_Est_Producto
        '
        Me.Rdb_Est_Producto.Location = New System.Drawing.Point(9, 47)
        Me.Rdb_Est_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Est_Producto.Name = "Rdb_Est_Producto"
        Me.Rdb_Est_Producto.Size = New System.Drawing.Size(110, 30)
        Me.Rdb_Est_Producto.TabIndex = 6
        Me.Rdb_Est_Producto.Text = "Producto"
        Me.Rdb_Est_Producto.UseVisualStyleBackColor = True
        '
        'Rdb_Est_Factura
        '
        Me.Rdb_Est_Factura.Checked = True
        Me.Rdb_Est_Factura.Location = New System.Drawing.Point(9, 22)
        Me.Rdb_Est_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Est_Factura.Name = "Rdb_Est_Factura"
        Me.Rdb_Est_Factura.Size = New System.Drawing.Size(110, 30)
        Me.Rdb_Est_Factura.TabIndex = 5
        Me.Rdb_Est_Factura.TabStop = True
        Me.Rdb_Est_Factura.Text = "Factura"
        Me.Rdb_Est_Factura.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.GroupBox4)
        Me.GroupBox5.Controls.Add(Me.Imprimir)
        Me.GroupBox5.Location = New System.Drawing.Point(822, 529)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox5.Size = New System.Drawing.Size(626, 149)
        Me.GroupBox5.TabIndex = 42
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Parametros Factura"
        '
        'Gpb_Estado
        '
        Me.Gpb_Estado.Controls.Add(Me.Rdb_Anulada)
        Me.Gpb_Estado.Controls.Add(Me.Rdb_Credito_Multiple)
        Me.Gpb_Estado.Controls.Add(Me.Rdb_Transferencia)
        Me.Gpb_Estado.Controls.Add(Me.Rdb_Activa)
        Me.Gpb_Estado.Location = New System.Drawing.Point(978, 688)
        Me.Gpb_Estado.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Estado.Name = "Gpb_Estado"
        Me.Gpb_Estado.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Estado.Size = New System.Drawing.Size(291, 102)
        Me.Gpb_Estado.TabIndex = 42
        Me.Gpb_Estado.TabStop = False
        Me.Gpb_Estado.Text = "Estado"
        Me.Gpb_Estado.Visible = False
        '
        'Rdb_Anulada
        '
        Me.Rdb_Anulada.Location = New System.Drawing.Point(9, 54)
        Me.Rdb_Anulada.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Anulada.Name = "Rdb_Anulada"
        Me.Rdb_Anulada.Size = New System.Drawing.Size(110, 30)
        Me.Rdb_Anulada.TabIndex = 2
        Me.Rdb_Anulada.TabStop = True
        Me.Rdb_Anulada.Text = "Anualada"
        Me.Rdb_Anulada.UseVisualStyleBackColor = True
        '
        'Rdb_Credito_Multiple
        '
        Me.Rdb_Credito_Multiple.Enabled = False
        Me.Rdb_Credito_Multiple.Location = New System.Drawing.Point(132, 54)
        Me.Rdb_Credito_Multiple.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Credito_Multiple.Name = "Rdb_Credito_Multiple"
        Me.Rdb_Credito_Multiple.Size = New System.Drawing.Size(140, 30)
        Me.Rdb_Credito_Multiple.TabIndex = 3
        Me.Rdb_Credito_Multiple.TabStop = True
        Me.Rdb_Credito_Multiple.Text = "Credito-Multiple"
        Me.Rdb_Credito_Multiple.UseVisualStyleBackColor = True
        '
        'Rdb_Transferencia
        '
        Me.Rdb_Transferencia.Location = New System.Drawing.Point(132, 29)
        Me.Rdb_Transferencia.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Transferencia.Name = "Rdb_Transferencia"
        Me.Rdb_Transferencia.Size = New System.Drawing.Size(140, 30)
        Me.Rdb_Transferencia.TabIndex = 1
        Me.Rdb_Transferencia.TabStop = True
        Me.Rdb_Transferencia.Text = "Transferencia"
        Me.Rdb_Transferencia.UseVisualStyleBackColor = True
        '
        'Rdb_Activa
        '
        Me.Rdb_Activa.Location = New System.Drawing.Point(10, 23)
        Me.Rdb_Activa.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Activa.Name = "Rdb_Activa"
        Me.Rdb_Activa.Size = New System.Drawing.Size(110, 30)
        Me.Rdb_Activa.TabIndex = 0
        Me.Rdb_Activa.TabStop = True
        Me.Rdb_Activa.Text = "Activa"
        Me.Rdb_Activa.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(817, 309)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(158, 35)
        Me.Label2.TabIndex = 38
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "ID:             "
        '
        'Txt_ID
        '
        Me.Txt_ID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_ID.Location = New System.Drawing.Point(872, 309)
        Me.Txt_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_ID.Name = "Txt_ID"
        Me.Txt_ID.ReadOnly = True
        Me.Txt_ID.Size = New System.Drawing.Size(120, 35)
        Me.Txt_ID.TabIndex = 36
        '
        'Txt_Cliente
        '
        Me.Txt_Cliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cliente.Location = New System.Drawing.Point(1126, 309)
        Me.Txt_Cliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cliente.Name = "Txt_Cliente"
        Me.Txt_Cliente.ReadOnly = True
        Me.Txt_Cliente.Size = New System.Drawing.Size(274, 35)
        Me.Txt_Cliente.TabIndex = 43
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(1005, 309)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(132, 35)
        Me.Label8.TabIndex = 44
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Cliente:  "
        '
        'Txt_Telefono
        '
        Me.Txt_Telefono.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Telefono.Location = New System.Drawing.Point(1556, 309)
        Me.Txt_Telefono.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Telefono.Name = "Txt_Telefono"
        Me.Txt_Telefono.ReadOnly = True
        Me.Txt_Telefono.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Telefono.TabIndex = 45
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(1414, 309)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(154, 35)
        Me.Label9.TabIndex = 46
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Telefono:  "
        '
        'FrmIngresos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1766, 856)
        Me.ControlBox = False
        Me.Controls.Add(Me.Txt_Telefono)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Txt_Cliente)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Gpb_Estado)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Detalle_Factura)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_TotalMes)
        Me.Controls.Add(Me.Facturas)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Txt_ID)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmIngresos"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ingresos"
        CType(Me.Facturas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Detalle_Factura, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.Gpb_Periodo.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.Gpb_Estado.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cerrar As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_TotalMes As TextBox
    Friend WithEvents Facturas As DataGridView
    Friend WithEvents Detalle_Factura As DataGridView
    Friend WithEvents Dtp_Fecha_Inicial As DateTimePicker
    Friend WithEvents Label3 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Cmb_Est_Bus As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Buscar As Button
    Friend WithEvents Rdb_Mes As RadioButton
    Friend WithEvents Rdb_Dia As RadioButton
    Friend WithEvents Cmb_Producto As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Activar_Anular As Button
    Friend WithEvents Imprimir As Button
    Friend WithEvents HojaImpresion As Printing.PrintDocument
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Rdb_Ranking As RadioButton
    Friend WithEvents Rdb_Factura As RadioButton
    Friend WithEvents Gpb_Periodo As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Rdb_Est_Producto As RadioButton
    Friend WithEvents Rdb_Est_Factura As RadioButton
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Cmb_Usuario As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Gpb_Estado As GroupBox
    Friend WithEvents Rdb_Anulada As RadioButton
    Friend WithEvents Rdb_Transferencia As RadioButton
    Friend WithEvents Rdb_Activa As RadioButton
    Friend WithEvents Rdb_Credito_Multiple As RadioButton
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Dtp_Fecha_Final As DateTimePicker
    Friend WithEvents Label7 As Label
    Friend WithEvents Rdb_Rango As RadioButton
    Friend WithEvents Label2 As Label
    Friend WithEvents Txt_ID As TextBox
    Friend WithEvents Txt_Cliente As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Txt_Telefono As TextBox
    Friend WithEvents Label9 As Label
End Class
