<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCreditos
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Cliente = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Entregado = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Txt_Total_Saldo_Creditos = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Abonos = New System.Windows.Forms.DataGridView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Abonos_Factura = New System.Windows.Forms.TextBox()
        Me.Creditos = New System.Windows.Forms.DataGridView()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_ID = New System.Windows.Forms.TextBox()
        Me.Cmb_Estado = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Activar_Anular = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Dtp_Fecha_Final = New System.Windows.Forms.DateTimePicker()
        Me.Dtp_Fecha_Inicial = New System.Windows.Forms.DateTimePicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Gpb_Periodo = New System.Windows.Forms.GroupBox()
        Me.Rdb_Rango = New System.Windows.Forms.RadioButton()
        Me.Rdb_Total = New System.Windows.Forms.RadioButton()
        Me.Rdb_Mes = New System.Windows.Forms.RadioButton()
        Me.Txt_ID_Factura = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.Gpb_Ingreso_Abonos = New System.Windows.Forms.GroupBox()
        Me.Cmb_Tipo_Abono = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Activar_Factura = New System.Windows.Forms.Button()
        Me.Txt_Saldo_Abonos_Factura = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Detalle_Factura = New System.Windows.Forms.DataGridView()
        Me.Txt_Total_Abonos_Creditos = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.HojaImpresion = New System.Drawing.Printing.PrintDocument()
        Me.Arreglador_Pagadas = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Anular_Factura = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Txt_Telefono_Cliente = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Txt_Cliente_Factura = New System.Windows.Forms.TextBox()
        Me.Txt_Total_Factura = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Pendiente = New System.Windows.Forms.Button()
        CType(Me.Abonos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Creditos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Gpb_Periodo.SuspendLayout()
        Me.Gpb_Ingreso_Abonos.SuspendLayout()
        CType(Me.Detalle_Factura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Cliente
        '
        Me.Cmb_Cliente.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Cliente.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Cliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Cliente.FormattingEnabled = True
        Me.Cmb_Cliente.IntegralHeight = False
        Me.Cmb_Cliente.Location = New System.Drawing.Point(542, 90)
        Me.Cmb_Cliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Cliente.Name = "Cmb_Cliente"
        Me.Cmb_Cliente.Size = New System.Drawing.Size(458, 37)
        Me.Cmb_Cliente.Sorted = True
        Me.Cmb_Cliente.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(426, 92)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(228, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Cliente:              "
        '
        'Txt_Entregado
        '
        Me.Txt_Entregado.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Entregado.Location = New System.Drawing.Point(124, 72)
        Me.Txt_Entregado.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Entregado.Name = "Txt_Entregado"
        Me.Txt_Entregado.Size = New System.Drawing.Size(296, 35)
        Me.Txt_Entregado.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 72)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(172, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Abono:        "
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(1622, 805)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 2
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(516, 66)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 3
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Txt_Total_Saldo_Creditos
        '
        Me.Txt_Total_Saldo_Creditos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Saldo_Creditos.Location = New System.Drawing.Point(780, 805)
        Me.Txt_Total_Saldo_Creditos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Total_Saldo_Creditos.Name = "Txt_Total_Saldo_Creditos"
        Me.Txt_Total_Saldo_Creditos.ReadOnly = True
        Me.Txt_Total_Saldo_Creditos.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Total_Saldo_Creditos.TabIndex = 102
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(666, 805)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(163, 35)
        Me.Label3.TabIndex = 103
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Saldo:        "
        '
        'Abonos
        '
        Me.Abonos.AllowUserToAddRows = False
        Me.Abonos.AllowUserToDeleteRows = False
        Me.Abonos.AllowUserToResizeRows = False
        Me.Abonos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Abonos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Abonos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Abonos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Abonos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Abonos.Location = New System.Drawing.Point(1066, 158)
        Me.Abonos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Abonos.MultiSelect = False
        Me.Abonos.Name = "Abonos"
        Me.Abonos.ReadOnly = True
        Me.Abonos.RowHeadersVisible = False
        Me.Abonos.RowHeadersWidth = 62
        Me.Abonos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Abonos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Abonos.Size = New System.Drawing.Size(696, 197)
        Me.Abonos.TabIndex = 101
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(1420, 354)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(154, 35)
        Me.Label4.TabIndex = 103
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Total:        "
        '
        'Txt_Abonos_Factura
        '
        Me.Txt_Abonos_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Abonos_Factura.Location = New System.Drawing.Point(1524, 354)
        Me.Txt_Abonos_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Abonos_Factura.Name = "Txt_Abonos_Factura"
        Me.Txt_Abonos_Factura.ReadOnly = True
        Me.Txt_Abonos_Factura.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Abonos_Factura.TabIndex = 102
        '
        'Creditos
        '
        Me.Creditos.AllowUserToAddRows = False
        Me.Creditos.AllowUserToDeleteRows = False
        Me.Creditos.AllowUserToResizeRows = False
        Me.Creditos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Creditos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Creditos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Creditos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Creditos.DefaultCellStyle = DataGridViewCellStyle4
        Me.Creditos.Location = New System.Drawing.Point(18, 262)
        Me.Creditos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Creditos.MultiSelect = False
        Me.Creditos.Name = "Creditos"
        Me.Creditos.ReadOnly = True
        Me.Creditos.RowHeadersVisible = False
        Me.Creditos.RowHeadersWidth = 62
        Me.Creditos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Creditos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Creditos.Size = New System.Drawing.Size(1002, 500)
        Me.Creditos.TabIndex = 101
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 22)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(188, 35)
        Me.Label5.TabIndex = 97
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Factura:        "
        '
        'Txt_ID
        '
        Me.Txt_ID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_ID.Location = New System.Drawing.Point(124, 22)
        Me.Txt_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_ID.Name = "Txt_ID"
        Me.Txt_ID.ReadOnly = True
        Me.Txt_ID.Size = New System.Drawing.Size(114, 35)
        Me.Txt_ID.TabIndex = 0
        '
        'Cmb_Estado
        '
        Me.Cmb_Estado.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Estado.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Estado.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Estado.FormattingEnabled = True
        Me.Cmb_Estado.IntegralHeight = False
        Me.Cmb_Estado.Location = New System.Drawing.Point(543, 24)
        Me.Cmb_Estado.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Estado.Name = "Cmb_Estado"
        Me.Cmb_Estado.Size = New System.Drawing.Size(218, 37)
        Me.Cmb_Estado.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(428, 26)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(227, 35)
        Me.Label6.TabIndex = 105
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Estado:              "
        '
        'Activar_Anular
        '
        Me.Activar_Anular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Activar_Anular.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Activar_Anular.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Activar_Anular.Location = New System.Drawing.Point(1066, 352)
        Me.Activar_Anular.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Activar_Anular.Name = "Activar_Anular"
        Me.Activar_Anular.Size = New System.Drawing.Size(201, 43)
        Me.Activar_Anular.TabIndex = 99
        Me.Activar_Anular.Text = "Anular/Activar"
        Me.Activar_Anular.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.Cmb_Cliente)
        Me.GroupBox1.Controls.Add(Me.Gpb_Periodo)
        Me.GroupBox1.Controls.Add(Me.Txt_ID_Factura)
        Me.GroupBox1.Controls.Add(Me.Cmb_Estado)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Buscar)
        Me.GroupBox1.Location = New System.Drawing.Point(18, 6)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(1018, 206)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parametros de Busqueda"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Dtp_Fecha_Final)
        Me.GroupBox3.Controls.Add(Me.Dtp_Fecha_Inicial)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Location = New System.Drawing.Point(147, 26)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Size = New System.Drawing.Size(270, 115)
        Me.GroupBox3.TabIndex = 115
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
        'Dtp_Fecha_Inicial
        '
        Me.Dtp_Fecha_Inicial.Checked = False
        Me.Dtp_Fecha_Inicial.CustomFormat = ""
        Me.Dtp_Fecha_Inicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha_Inicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha_Inicial.Location = New System.Drawing.Point(106, 22)
        Me.Dtp_Fecha_Inicial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha_Inicial.Name = "Dtp_Fecha_Inicial"
        Me.Dtp_Fecha_Inicial.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha_Inicial.TabIndex = 0
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.White
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(4, 22)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(141, 35)
        Me.Label17.TabIndex = 37
        Me.Label17.Tag = "Titulo Control"
        Me.Label17.Text = "Inicial:     "
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.White
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(4, 66)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(129, 35)
        Me.Label18.TabIndex = 43
        Me.Label18.Tag = "Titulo Control"
        Me.Label18.Text = "Final:     "
        '
        'Gpb_Periodo
        '
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Rango)
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Total)
        Me.Gpb_Periodo.Controls.Add(Me.Rdb_Mes)
        Me.Gpb_Periodo.Location = New System.Drawing.Point(9, 25)
        Me.Gpb_Periodo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Periodo.Name = "Gpb_Periodo"
        Me.Gpb_Periodo.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Periodo.Size = New System.Drawing.Size(129, 117)
        Me.Gpb_Periodo.TabIndex = 114
        Me.Gpb_Periodo.TabStop = False
        Me.Gpb_Periodo.Text = "Periodo"
        '
        'Rdb_Rango
        '
        Me.Rdb_Rango.Location = New System.Drawing.Point(20, 52)
        Me.Rdb_Rango.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Rango.Name = "Rdb_Rango"
        Me.Rdb_Rango.Size = New System.Drawing.Size(100, 30)
        Me.Rdb_Rango.TabIndex = 5
        Me.Rdb_Rango.Text = "Rango"
        Me.Rdb_Rango.UseVisualStyleBackColor = True
        '
        'Rdb_Total
        '
        Me.Rdb_Total.Location = New System.Drawing.Point(20, 82)
        Me.Rdb_Total.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Total.Name = "Rdb_Total"
        Me.Rdb_Total.Size = New System.Drawing.Size(100, 30)
        Me.Rdb_Total.TabIndex = 3
        Me.Rdb_Total.Text = "Total"
        Me.Rdb_Total.UseVisualStyleBackColor = True
        '
        'Rdb_Mes
        '
        Me.Rdb_Mes.Checked = True
        Me.Rdb_Mes.Location = New System.Drawing.Point(20, 23)
        Me.Rdb_Mes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rdb_Mes.Name = "Rdb_Mes"
        Me.Rdb_Mes.Size = New System.Drawing.Size(100, 30)
        Me.Rdb_Mes.TabIndex = 4
        Me.Rdb_Mes.TabStop = True
        Me.Rdb_Mes.Text = "Mes"
        Me.Rdb_Mes.UseVisualStyleBackColor = True
        '
        'Txt_ID_Factura
        '
        Me.Txt_ID_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_ID_Factura.Location = New System.Drawing.Point(888, 26)
        Me.Txt_ID_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_ID_Factura.Name = "Txt_ID_Factura"
        Me.Txt_ID_Factura.Size = New System.Drawing.Size(114, 35)
        Me.Txt_ID_Factura.TabIndex = 0
        Me.Txt_ID_Factura.Visible = False
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(772, 26)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(188, 35)
        Me.Label9.TabIndex = 97
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Factura:        "
        Me.Label9.Visible = False
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Buscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Buscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Buscar.Location = New System.Drawing.Point(428, 152)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(128, 43)
        Me.Buscar.TabIndex = 2
        Me.Buscar.Text = "Buscar"
        Me.Buscar.UseVisualStyleBackColor = True
        '
        'Gpb_Ingreso_Abonos
        '
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Txt_ID)
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Label5)
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Cmb_Tipo_Abono)
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Label13)
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Txt_Entregado)
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Label2)
        Me.Gpb_Ingreso_Abonos.Controls.Add(Me.Confirmar)
        Me.Gpb_Ingreso_Abonos.Location = New System.Drawing.Point(1066, 6)
        Me.Gpb_Ingreso_Abonos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Ingreso_Abonos.Name = "Gpb_Ingreso_Abonos"
        Me.Gpb_Ingreso_Abonos.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Ingreso_Abonos.Size = New System.Drawing.Size(696, 117)
        Me.Gpb_Ingreso_Abonos.TabIndex = 1
        Me.Gpb_Ingreso_Abonos.TabStop = False
        Me.Gpb_Ingreso_Abonos.Text = "Ingreso de Abonos"
        '
        'Cmb_Tipo_Abono
        '
        Me.Cmb_Tipo_Abono.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo_Abono.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo_Abono.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo_Abono.FormattingEnabled = True
        Me.Cmb_Tipo_Abono.IntegralHeight = False
        Me.Cmb_Tipo_Abono.Location = New System.Drawing.Point(468, 20)
        Me.Cmb_Tipo_Abono.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo_Abono.Name = "Cmb_Tipo_Abono"
        Me.Cmb_Tipo_Abono.Size = New System.Drawing.Size(218, 37)
        Me.Cmb_Tipo_Abono.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(363, 22)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(194, 35)
        Me.Label13.TabIndex = 107
        Me.Label13.Tag = "Titulo Control"
        Me.Label13.Text = "Tipo:              "
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(444, 223)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(126, 35)
        Me.Label7.TabIndex = 103
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Creditos"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(1356, 120)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(115, 35)
        Me.Label8.TabIndex = 103
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Abonos"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Activar_Factura
        '
        Me.Activar_Factura.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Activar_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Activar_Factura.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Activar_Factura.Location = New System.Drawing.Point(18, 760)
        Me.Activar_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Activar_Factura.Name = "Activar_Factura"
        Me.Activar_Factura.Size = New System.Drawing.Size(132, 43)
        Me.Activar_Factura.TabIndex = 99
        Me.Activar_Factura.Text = "Activar"
        Me.Activar_Factura.UseVisualStyleBackColor = True
        '
        'Txt_Saldo_Abonos_Factura
        '
        Me.Txt_Saldo_Abonos_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Saldo_Abonos_Factura.Location = New System.Drawing.Point(1524, 397)
        Me.Txt_Saldo_Abonos_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Saldo_Abonos_Factura.Name = "Txt_Saldo_Abonos_Factura"
        Me.Txt_Saldo_Abonos_Factura.ReadOnly = True
        Me.Txt_Saldo_Abonos_Factura.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Saldo_Abonos_Factura.TabIndex = 104
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(1420, 397)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(163, 35)
        Me.Label10.TabIndex = 105
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Saldo:        "
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(248, 111)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(215, 35)
        Me.Label11.TabIndex = 107
        Me.Label11.Tag = "Titulo Control"
        Me.Label11.Text = "Detalle Factura"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Detalle_Factura
        '
        Me.Detalle_Factura.AllowUserToAddRows = False
        Me.Detalle_Factura.AllowUserToDeleteRows = False
        Me.Detalle_Factura.AllowUserToResizeRows = False
        Me.Detalle_Factura.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Detalle_Factura.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.Detalle_Factura.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Detalle_Factura.DefaultCellStyle = DataGridViewCellStyle6
        Me.Detalle_Factura.Location = New System.Drawing.Point(10, 149)
        Me.Detalle_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Detalle_Factura.MultiSelect = False
        Me.Detalle_Factura.Name = "Detalle_Factura"
        Me.Detalle_Factura.ReadOnly = True
        Me.Detalle_Factura.RowHeadersVisible = False
        Me.Detalle_Factura.RowHeadersWidth = 62
        Me.Detalle_Factura.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Detalle_Factura.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Detalle_Factura.Size = New System.Drawing.Size(678, 177)
        Me.Detalle_Factura.TabIndex = 106
        '
        'Txt_Total_Abonos_Creditos
        '
        Me.Txt_Total_Abonos_Creditos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Abonos_Creditos.Location = New System.Drawing.Point(782, 760)
        Me.Txt_Total_Abonos_Creditos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Total_Abonos_Creditos.Name = "Txt_Total_Abonos_Creditos"
        Me.Txt_Total_Abonos_Creditos.ReadOnly = True
        Me.Txt_Total_Abonos_Creditos.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Total_Abonos_Creditos.TabIndex = 108
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(666, 760)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(187, 35)
        Me.Label12.TabIndex = 109
        Me.Label12.Tag = "Titulo Control"
        Me.Label12.Text = "Abonos:        "
        '
        'Imprimir
        '
        Me.Imprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Imprimir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Imprimir.Location = New System.Drawing.Point(1066, 397)
        Me.Imprimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(201, 43)
        Me.Imprimir.TabIndex = 110
        Me.Imprimir.Text = "Imprimir"
        Me.Imprimir.UseVisualStyleBackColor = True
        '
        'Arreglador_Pagadas
        '
        Me.Arreglador_Pagadas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Arreglador_Pagadas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Arreglador_Pagadas.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Arreglador_Pagadas.Location = New System.Drawing.Point(338, 771)
        Me.Arreglador_Pagadas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Arreglador_Pagadas.Name = "Arreglador_Pagadas"
        Me.Arreglador_Pagadas.Size = New System.Drawing.Size(162, 57)
        Me.Arreglador_Pagadas.TabIndex = 106
        Me.Arreglador_Pagadas.Text = "Arreglador de Pagadas"
        Me.Arreglador_Pagadas.UseVisualStyleBackColor = True
        Me.Arreglador_Pagadas.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridView1.Location = New System.Drawing.Point(8, 149)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 62
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(198, 177)
        Me.DataGridView1.TabIndex = 111
        Me.DataGridView1.Visible = False
        '
        'Anular_Factura
        '
        Me.Anular_Factura.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Anular_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Anular_Factura.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Anular_Factura.Location = New System.Drawing.Point(148, 760)
        Me.Anular_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Anular_Factura.Name = "Anular_Factura"
        Me.Anular_Factura.Size = New System.Drawing.Size(132, 43)
        Me.Anular_Factura.TabIndex = 112
        Me.Anular_Factura.Text = "Anular"
        Me.Anular_Factura.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Txt_Telefono_Cliente)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Txt_Cliente_Factura)
        Me.GroupBox2.Controls.Add(Me.Txt_Total_Factura)
        Me.GroupBox2.Controls.Add(Me.DataGridView1)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Detalle_Factura)
        Me.GroupBox2.Location = New System.Drawing.Point(1066, 458)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(696, 334)
        Me.GroupBox2.TabIndex = 108
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Datos Factura"
        '
        'Txt_Telefono_Cliente
        '
        Me.Txt_Telefono_Cliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Telefono_Cliente.Location = New System.Drawing.Point(438, 63)
        Me.Txt_Telefono_Cliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Telefono_Cliente.Name = "Txt_Telefono_Cliente"
        Me.Txt_Telefono_Cliente.ReadOnly = True
        Me.Txt_Telefono_Cliente.Size = New System.Drawing.Size(247, 35)
        Me.Txt_Telefono_Cliente.TabIndex = 98
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(303, 63)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(202, 35)
        Me.Label16.TabIndex = 99
        Me.Label16.Tag = "Titulo Control"
        Me.Label16.Text = "Telefono:        "
        '
        'Txt_Cliente_Factura
        '
        Me.Txt_Cliente_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cliente_Factura.Location = New System.Drawing.Point(117, 25)
        Me.Txt_Cliente_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cliente_Factura.Name = "Txt_Cliente_Factura"
        Me.Txt_Cliente_Factura.ReadOnly = True
        Me.Txt_Cliente_Factura.Size = New System.Drawing.Size(568, 35)
        Me.Txt_Cliente_Factura.TabIndex = 0
        '
        'Txt_Total_Factura
        '
        Me.Txt_Total_Factura.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Factura.Location = New System.Drawing.Point(117, 63)
        Me.Txt_Total_Factura.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Total_Factura.Name = "Txt_Total_Factura"
        Me.Txt_Total_Factura.ReadOnly = True
        Me.Txt_Total_Factura.Size = New System.Drawing.Size(192, 35)
        Me.Txt_Total_Factura.TabIndex = 2
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(9, 25)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(180, 35)
        Me.Label14.TabIndex = 97
        Me.Label14.Tag = "Titulo Control"
        Me.Label14.Text = "Cliente:        "
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.White
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(9, 63)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(154, 35)
        Me.Label15.TabIndex = 97
        Me.Label15.Tag = "Titulo Control"
        Me.Label15.Text = "Total:        "
        '
        'Pendiente
        '
        Me.Pendiente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Pendiente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Pendiente.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Pendiente.Location = New System.Drawing.Point(18, 805)
        Me.Pendiente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Pendiente.Name = "Pendiente"
        Me.Pendiente.Size = New System.Drawing.Size(168, 43)
        Me.Pendiente.TabIndex = 113
        Me.Pendiente.Text = "Pendiente"
        Me.Pendiente.UseVisualStyleBackColor = True
        Me.Pendiente.Visible = False
        '
        'FrmCreditos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.ControlBox = False
        Me.Controls.Add(Me.Pendiente)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Creditos)
        Me.Controls.Add(Me.Anular_Factura)
        Me.Controls.Add(Me.Arreglador_Pagadas)
        Me.Controls.Add(Me.Imprimir)
        Me.Controls.Add(Me.Txt_Total_Abonos_Creditos)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Txt_Saldo_Abonos_Factura)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Txt_Abonos_Factura)
        Me.Controls.Add(Me.Txt_Total_Saldo_Creditos)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Abonos)
        Me.Controls.Add(Me.Activar_Factura)
        Me.Controls.Add(Me.Activar_Anular)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Gpb_Ingreso_Abonos)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCreditos"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Creditos - Pagos Multiples"
        CType(Me.Abonos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Creditos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.Gpb_Periodo.ResumeLayout(False)
        Me.Gpb_Ingreso_Abonos.ResumeLayout(False)
        Me.Gpb_Ingreso_Abonos.PerformLayout()
        CType(Me.Detalle_Factura, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cmb_Cliente As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Txt_Entregado As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Confirmar As System.Windows.Forms.Button
    Friend WithEvents Txt_Total_Saldo_Creditos As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Abonos As System.Windows.Forms.DataGridView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Txt_Abonos_Factura As System.Windows.Forms.TextBox
    Friend WithEvents Creditos As System.Windows.Forms.DataGridView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Txt_ID As System.Windows.Forms.TextBox
    Friend WithEvents Cmb_Estado As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Activar_Anular As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Gpb_Ingreso_Abonos As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Txt_ID_Factura As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Buscar As System.Windows.Forms.Button
    Friend WithEvents Activar_Factura As System.Windows.Forms.Button
    Friend WithEvents Txt_Saldo_Abonos_Factura As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Detalle_Factura As System.Windows.Forms.DataGridView
    Friend WithEvents Txt_Total_Abonos_Creditos As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Imprimir As System.Windows.Forms.Button
    Friend WithEvents HojaImpresion As System.Drawing.Printing.PrintDocument
    Friend WithEvents Arreglador_Pagadas As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Anular_Factura As System.Windows.Forms.Button
    Friend WithEvents Cmb_Tipo_Abono As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_Cliente_Factura As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Txt_Total_Factura As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Txt_Telefono_Cliente As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Pendiente As System.Windows.Forms.Button
    Friend WithEvents Gpb_Periodo As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Rango As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Total As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Mes As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Dtp_Fecha_Final As System.Windows.Forms.DateTimePicker
    Friend WithEvents Dtp_Fecha_Inicial As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
End Class
