<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmArqueo
    Inherits DpiFormBaseOptimized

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
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArqueo))
        Me.Txt_Saldo_Inicial = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Ingresos = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_Egresos = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Creditos = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_Saldo_Final = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Txt_Saldo_Actual = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Txt_Diferencia = New System.Windows.Forms.TextBox()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Cmb_Caja = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Txt_B100 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Txt_B50 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Txt_B20 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Txt_B10 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Txt_B5 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Txt_B2 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Txt_B1 = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Txt_M1000 = New System.Windows.Forms.TextBox()
        Me.Txt_M500 = New System.Windows.Forms.TextBox()
        Me.Txt_M200 = New System.Windows.Forms.TextBox()
        Me.Txt_M100 = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Txt_M50 = New System.Windows.Forms.TextBox()
        Me.Gpb_Billetes = New System.Windows.Forms.GroupBox()
        Me.Gpb_Monedas = New System.Windows.Forms.GroupBox()
        Me.Abrir = New System.Windows.Forms.Button()
        Me.Ingresos = New System.Windows.Forms.DataGridView()
        Me.Egresos = New System.Windows.Forms.DataGridView()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Txt_ID = New System.Windows.Forms.TextBox()
        Me.Dep = New System.Windows.Forms.Button()
        Me.Calculadora = New System.Windows.Forms.Button()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.HojaImpresion = New System.Drawing.Printing.PrintDocument()
        Me.Txt_Transferencias = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Gpb_Movimientos_Caja = New System.Windows.Forms.GroupBox()
        Me.Gpb_Movimientos_Externos = New System.Windows.Forms.GroupBox()
        Me.Txt_Egresos_Externos = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Gpb_Diferencia_Arqueo = New System.Windows.Forms.GroupBox()
        Me.Txt_Ingresos_Anulados = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Txt_Egresos_Anulados = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Ingresos_Externos = New System.Windows.Forms.DataGridView()
        Me.Egresos_Externos = New System.Windows.Forms.DataGridView()
        Me.Busqueda = New System.Windows.Forms.Button()
        Me.Trazabailidad = New System.Windows.Forms.Button()
        Me.Gpb_Billetes.SuspendLayout()
        Me.Gpb_Monedas.SuspendLayout()
        CType(Me.Ingresos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Egresos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Movimientos_Caja.SuspendLayout()
        Me.Gpb_Movimientos_Externos.SuspendLayout()
        Me.Gpb_Diferencia_Arqueo.SuspendLayout()
        CType(Me.Ingresos_Externos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Egresos_Externos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Txt_Saldo_Inicial
        '
        Me.Txt_Saldo_Inicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Saldo_Inicial.Location = New System.Drawing.Point(228, 21)
        Me.Txt_Saldo_Inicial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Saldo_Inicial.Name = "Txt_Saldo_Inicial"
        Me.Txt_Saldo_Inicial.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Saldo_Inicial.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(26, 21)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(223, 35)
        Me.Label3.TabIndex = 28
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Saldo Inicial:     "
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(26, 62)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 35)
        Me.Label1.TabIndex = 28
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Ingresos:           "
        '
        'Txt_Ingresos
        '
        Me.Txt_Ingresos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Ingresos.Location = New System.Drawing.Point(228, 62)
        Me.Txt_Ingresos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Ingresos.Name = "Txt_Ingresos"
        Me.Txt_Ingresos.ReadOnly = True
        Me.Txt_Ingresos.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Ingresos.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(26, 103)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(212, 35)
        Me.Label2.TabIndex = 28
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Egresos:          "
        '
        'Txt_Egresos
        '
        Me.Txt_Egresos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Egresos.Location = New System.Drawing.Point(228, 103)
        Me.Txt_Egresos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Egresos.Name = "Txt_Egresos"
        Me.Txt_Egresos.ReadOnly = True
        Me.Txt_Egresos.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Egresos.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(26, 66)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(246, 35)
        Me.Label4.TabIndex = 28
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Creditos:              "
        '
        'Txt_Creditos
        '
        Me.Txt_Creditos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Creditos.Location = New System.Drawing.Point(228, 66)
        Me.Txt_Creditos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Creditos.Name = "Txt_Creditos"
        Me.Txt_Creditos.ReadOnly = True
        Me.Txt_Creditos.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Creditos.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(26, 144)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(219, 35)
        Me.Label5.TabIndex = 28
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Saldo Final:      "
        '
        'Txt_Saldo_Final
        '
        Me.Txt_Saldo_Final.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Saldo_Final.Location = New System.Drawing.Point(228, 144)
        Me.Txt_Saldo_Final.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Saldo_Final.Name = "Txt_Saldo_Final"
        Me.Txt_Saldo_Final.ReadOnly = True
        Me.Txt_Saldo_Final.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Saldo_Final.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(28, 25)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(223, 35)
        Me.Label6.TabIndex = 28
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Saldo Caja:       "
        '
        'Txt_Saldo_Actual
        '
        Me.Txt_Saldo_Actual.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Saldo_Actual.Location = New System.Drawing.Point(231, 25)
        Me.Txt_Saldo_Actual.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Saldo_Actual.Name = "Txt_Saldo_Actual"
        Me.Txt_Saldo_Actual.ReadOnly = True
        Me.Txt_Saldo_Actual.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Saldo_Actual.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(28, 66)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(229, 35)
        Me.Label7.TabIndex = 28
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Diferencia:         "
        '
        'Txt_Diferencia
        '
        Me.Txt_Diferencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Diferencia.Location = New System.Drawing.Point(231, 66)
        Me.Txt_Diferencia.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Diferencia.Name = "Txt_Diferencia"
        Me.Txt_Diferencia.ReadOnly = True
        Me.Txt_Diferencia.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Diferencia.TabIndex = 1
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(1614, 796)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 48)
        Me.Cerrar.TabIndex = 12
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(190, 802)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 48)
        Me.Confirmar.TabIndex = 9
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(154, 6)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(18, 6)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(178, 35)
        Me.Label10.TabIndex = 0
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "&Fecha:         "
        '
        'Cmb_Caja
        '
        Me.Cmb_Caja.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Caja.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Caja.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Caja.FormattingEnabled = True
        Me.Cmb_Caja.IntegralHeight = False
        Me.Cmb_Caja.Location = New System.Drawing.Point(658, 9)
        Me.Cmb_Caja.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Caja.Name = "Cmb_Caja"
        Me.Cmb_Caja.Size = New System.Drawing.Size(156, 37)
        Me.Cmb_Caja.TabIndex = 2
        Me.Cmb_Caja.Visible = False
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(522, 9)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(173, 35)
        Me.Label11.TabIndex = 93
        Me.Label11.Tag = "Titulo Control"
        Me.Label11.Text = "Caja:           "
        Me.Label11.Visible = False
        '
        'Txt_B100
        '
        Me.Txt_B100.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B100.Location = New System.Drawing.Point(135, 26)
        Me.Txt_B100.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B100.Name = "Txt_B100"
        Me.Txt_B100.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B100.TabIndex = 0
        Me.Txt_B100.Text = "0"
        Me.Txt_B100.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 26)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(153, 35)
        Me.Label12.TabIndex = 95
        Me.Label12.Tag = "Titulo Control"
        Me.Label12.Text = "$100.000: "
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(6, 65)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(169, 35)
        Me.Label13.TabIndex = 95
        Me.Label13.Tag = "Titulo Control"
        Me.Label13.Text = "$50.000:     "
        '
        'Txt_B50
        '
        Me.Txt_B50.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B50.Location = New System.Drawing.Point(135, 65)
        Me.Txt_B50.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B50.Name = "Txt_B50"
        Me.Txt_B50.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B50.TabIndex = 1
        Me.Txt_B50.Text = "0"
        Me.Txt_B50.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(6, 103)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(169, 35)
        Me.Label14.TabIndex = 95
        Me.Label14.Tag = "Titulo Control"
        Me.Label14.Text = "$20.000:     "
        '
        'Txt_B20
        '
        Me.Txt_B20.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B20.Location = New System.Drawing.Point(135, 103)
        Me.Txt_B20.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B20.Name = "Txt_B20"
        Me.Txt_B20.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B20.TabIndex = 2
        Me.Txt_B20.Text = "0"
        Me.Txt_B20.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.White
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(6, 142)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(169, 35)
        Me.Label15.TabIndex = 95
        Me.Label15.Tag = "Titulo Control"
        Me.Label15.Text = "$10.000:     "
        '
        'Txt_B10
        '
        Me.Txt_B10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B10.Location = New System.Drawing.Point(135, 142)
        Me.Txt_B10.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B10.Name = "Txt_B10"
        Me.Txt_B10.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B10.TabIndex = 3
        Me.Txt_B10.Text = "0"
        Me.Txt_B10.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(6, 180)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(145, 35)
        Me.Label16.TabIndex = 95
        Me.Label16.Tag = "Titulo Control"
        Me.Label16.Text = "$5.000:    "
        '
        'Txt_B5
        '
        Me.Txt_B5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B5.Location = New System.Drawing.Point(135, 180)
        Me.Txt_B5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B5.Name = "Txt_B5"
        Me.Txt_B5.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B5.TabIndex = 4
        Me.Txt_B5.Text = "0"
        Me.Txt_B5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.White
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(6, 218)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(145, 35)
        Me.Label17.TabIndex = 95
        Me.Label17.Tag = "Titulo Control"
        Me.Label17.Text = "$2.000:    "
        '
        'Txt_B2
        '
        Me.Txt_B2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B2.Location = New System.Drawing.Point(135, 218)
        Me.Txt_B2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B2.Name = "Txt_B2"
        Me.Txt_B2.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B2.TabIndex = 5
        Me.Txt_B2.Text = "0"
        Me.Txt_B2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.White
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(6, 257)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(145, 35)
        Me.Label18.TabIndex = 95
        Me.Label18.Tag = "Titulo Control"
        Me.Label18.Text = "$1.000:    "
        '
        'Txt_B1
        '
        Me.Txt_B1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_B1.Location = New System.Drawing.Point(135, 257)
        Me.Txt_B1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_B1.Name = "Txt_B1"
        Me.Txt_B1.Size = New System.Drawing.Size(102, 35)
        Me.Txt_B1.TabIndex = 6
        Me.Txt_B1.Text = "0"
        Me.Txt_B1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.White
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(6, 29)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(153, 35)
        Me.Label19.TabIndex = 0
        Me.Label19.Tag = "Titulo Control"
        Me.Label19.Text = "$1.000:     "
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.White
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(6, 68)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(137, 35)
        Me.Label20.TabIndex = 1
        Me.Label20.Tag = "Titulo Control"
        Me.Label20.Text = "$500:      "
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.Color.White
        Me.Label21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(6, 106)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(137, 35)
        Me.Label21.TabIndex = 2
        Me.Label21.Tag = "Titulo Control"
        Me.Label21.Text = "$200:      "
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.Color.White
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(6, 145)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(137, 35)
        Me.Label22.TabIndex = 3
        Me.Label22.Tag = "Titulo Control"
        Me.Label22.Text = "$100:      "
        '
        'Txt_M1000
        '
        Me.Txt_M1000.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_M1000.Location = New System.Drawing.Point(135, 29)
        Me.Txt_M1000.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_M1000.Name = "Txt_M1000"
        Me.Txt_M1000.Size = New System.Drawing.Size(102, 35)
        Me.Txt_M1000.TabIndex = 0
        Me.Txt_M1000.Text = "0"
        Me.Txt_M1000.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Txt_M500
        '
        Me.Txt_M500.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_M500.Location = New System.Drawing.Point(135, 68)
        Me.Txt_M500.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_M500.Name = "Txt_M500"
        Me.Txt_M500.Size = New System.Drawing.Size(102, 35)
        Me.Txt_M500.TabIndex = 1
        Me.Txt_M500.Text = "0"
        Me.Txt_M500.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Txt_M200
        '
        Me.Txt_M200.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_M200.Location = New System.Drawing.Point(135, 106)
        Me.Txt_M200.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_M200.Name = "Txt_M200"
        Me.Txt_M200.Size = New System.Drawing.Size(102, 35)
        Me.Txt_M200.TabIndex = 2
        Me.Txt_M200.Text = "0"
        Me.Txt_M200.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Txt_M100
        '
        Me.Txt_M100.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_M100.Location = New System.Drawing.Point(135, 145)
        Me.Txt_M100.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_M100.Name = "Txt_M100"
        Me.Txt_M100.Size = New System.Drawing.Size(102, 35)
        Me.Txt_M100.TabIndex = 3
        Me.Txt_M100.Text = "0"
        Me.Txt_M100.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.Color.White
        Me.Label23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(6, 183)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(137, 35)
        Me.Label23.TabIndex = 4
        Me.Label23.Tag = "Titulo Control"
        Me.Label23.Text = "$50:        "
        '
        'Txt_M50
        '
        Me.Txt_M50.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_M50.Location = New System.Drawing.Point(135, 183)
        Me.Txt_M50.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_M50.Name = "Txt_M50"
        Me.Txt_M50.Size = New System.Drawing.Size(102, 35)
        Me.Txt_M50.TabIndex = 4
        Me.Txt_M50.Text = "0"
        Me.Txt_M50.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Gpb_Billetes
        '
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B1)
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B2)
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B5)
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B10)
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B20)
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B50)
        Me.Gpb_Billetes.Controls.Add(Me.Txt_B100)
        Me.Gpb_Billetes.Controls.Add(Me.Label17)
        Me.Gpb_Billetes.Controls.Add(Me.Label12)
        Me.Gpb_Billetes.Controls.Add(Me.Label13)
        Me.Gpb_Billetes.Controls.Add(Me.Label14)
        Me.Gpb_Billetes.Controls.Add(Me.Label15)
        Me.Gpb_Billetes.Controls.Add(Me.Label16)
        Me.Gpb_Billetes.Controls.Add(Me.Label18)
        Me.Gpb_Billetes.Location = New System.Drawing.Point(10, 389)
        Me.Gpb_Billetes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Billetes.Name = "Gpb_Billetes"
        Me.Gpb_Billetes.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Billetes.Size = New System.Drawing.Size(248, 308)
        Me.Gpb_Billetes.TabIndex = 5
        Me.Gpb_Billetes.TabStop = False
        Me.Gpb_Billetes.Text = "Billetes"
        '
        'Gpb_Monedas
        '
        Me.Gpb_Monedas.Controls.Add(Me.Txt_M50)
        Me.Gpb_Monedas.Controls.Add(Me.Txt_M1000)
        Me.Gpb_Monedas.Controls.Add(Me.Txt_M100)
        Me.Gpb_Monedas.Controls.Add(Me.Txt_M500)
        Me.Gpb_Monedas.Controls.Add(Me.Txt_M200)
        Me.Gpb_Monedas.Controls.Add(Me.Label19)
        Me.Gpb_Monedas.Controls.Add(Me.Label20)
        Me.Gpb_Monedas.Controls.Add(Me.Label21)
        Me.Gpb_Monedas.Controls.Add(Me.Label22)
        Me.Gpb_Monedas.Controls.Add(Me.Label23)
        Me.Gpb_Monedas.Controls.Add(Me.Abrir)
        Me.Gpb_Monedas.Location = New System.Drawing.Point(267, 389)
        Me.Gpb_Monedas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Monedas.Name = "Gpb_Monedas"
        Me.Gpb_Monedas.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Monedas.Size = New System.Drawing.Size(248, 308)
        Me.Gpb_Monedas.TabIndex = 6
        Me.Gpb_Monedas.TabStop = False
        Me.Gpb_Monedas.Text = "Monedas"
        '
        'Abrir
        '
        Me.Abrir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Abrir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Abrir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Abrir.Location = New System.Drawing.Point(32, 232)
        Me.Abrir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Abrir.Name = "Abrir"
        Me.Abrir.Size = New System.Drawing.Size(171, 48)
        Me.Abrir.TabIndex = 4
        Me.Abrir.Text = "Abrir"
        Me.Abrir.UseVisualStyleBackColor = True
        '
        'Ingresos
        '
        Me.Ingresos.AllowUserToAddRows = False
        Me.Ingresos.AllowUserToDeleteRows = False
        Me.Ingresos.AllowUserToResizeRows = False
        Me.Ingresos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Ingresos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Ingresos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.Ingresos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Ingresos.DefaultCellStyle = DataGridViewCellStyle10
        Me.Ingresos.Location = New System.Drawing.Point(522, 9)
        Me.Ingresos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Ingresos.MultiSelect = False
        Me.Ingresos.Name = "Ingresos"
        Me.Ingresos.ReadOnly = True
        Me.Ingresos.RowHeadersVisible = False
        Me.Ingresos.RowHeadersWidth = 62
        Me.Ingresos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Ingresos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Ingresos.Size = New System.Drawing.Size(611, 558)
        Me.Ingresos.TabIndex = 13
        '
        'Egresos
        '
        Me.Egresos.AllowUserToAddRows = False
        Me.Egresos.AllowUserToDeleteRows = False
        Me.Egresos.AllowUserToResizeRows = False
        Me.Egresos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Egresos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Egresos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.Egresos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Egresos.DefaultCellStyle = DataGridViewCellStyle12
        Me.Egresos.Location = New System.Drawing.Point(1141, 10)
        Me.Egresos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Egresos.MultiSelect = False
        Me.Egresos.Name = "Egresos"
        Me.Egresos.ReadOnly = True
        Me.Egresos.RowHeadersVisible = False
        Me.Egresos.RowHeadersWidth = 62
        Me.Egresos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Egresos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Egresos.Size = New System.Drawing.Size(614, 558)
        Me.Egresos.TabIndex = 15
        '
        'Eliminar
        '
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Eliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Eliminar.Location = New System.Drawing.Point(10, 802)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(171, 48)
        Me.Eliminar.TabIndex = 8
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = True
        '
        'Txt_ID
        '
        Me.Txt_ID.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Txt_ID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_ID.Location = New System.Drawing.Point(1366, 1033)
        Me.Txt_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_ID.Name = "Txt_ID"
        Me.Txt_ID.Size = New System.Drawing.Size(102, 35)
        Me.Txt_ID.TabIndex = 94
        Me.Txt_ID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Txt_ID.Visible = False
        '
        'Dep
        '
        Me.Dep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Dep.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Dep.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Dep.Location = New System.Drawing.Point(828, 10)
        Me.Dep.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dep.Name = "Dep"
        Me.Dep.Size = New System.Drawing.Size(38, 40)
        Me.Dep.TabIndex = 95
        Me.Dep.Text = "Dep"
        Me.Dep.UseVisualStyleBackColor = True
        Me.Dep.Visible = False
        '
        'Calculadora
        '
        Me.Calculadora.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Calculadora.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Calculadora.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Calculadora.Location = New System.Drawing.Point(333, 4)
        Me.Calculadora.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Calculadora.Name = "Calculadora"
        Me.Calculadora.Size = New System.Drawing.Size(171, 48)
        Me.Calculadora.TabIndex = 11
        Me.Calculadora.Text = "Calculadora"
        Me.Calculadora.UseVisualStyleBackColor = True
        '
        'Imprimir
        '
        Me.Imprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Imprimir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Imprimir.Location = New System.Drawing.Point(370, 802)
        Me.Imprimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(142, 48)
        Me.Imprimir.TabIndex = 10
        Me.Imprimir.Text = "Imprimir"
        Me.Imprimir.UseVisualStyleBackColor = True
        '
        'HojaImpresion
        '
        '
        'Txt_Transferencias
        '
        Me.Txt_Transferencias.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Transferencias.Location = New System.Drawing.Point(228, 25)
        Me.Txt_Transferencias.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Transferencias.Name = "Txt_Transferencias"
        Me.Txt_Transferencias.ReadOnly = True
        Me.Txt_Transferencias.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Transferencias.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(26, 25)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(283, 35)
        Me.Label8.TabIndex = 97
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Transferencias:        "
        '
        'Gpb_Movimientos_Caja
        '
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Txt_Saldo_Inicial)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Txt_Ingresos)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Txt_Egresos)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Txt_Saldo_Final)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Label3)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Label1)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Label2)
        Me.Gpb_Movimientos_Caja.Controls.Add(Me.Label5)
        Me.Gpb_Movimientos_Caja.Location = New System.Drawing.Point(10, 45)
        Me.Gpb_Movimientos_Caja.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Movimientos_Caja.Name = "Gpb_Movimientos_Caja"
        Me.Gpb_Movimientos_Caja.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Movimientos_Caja.Size = New System.Drawing.Size(502, 189)
        Me.Gpb_Movimientos_Caja.TabIndex = 3
        Me.Gpb_Movimientos_Caja.TabStop = False
        Me.Gpb_Movimientos_Caja.Text = "Movimientos de Caja"
        '
        'Gpb_Movimientos_Externos
        '
        Me.Gpb_Movimientos_Externos.Controls.Add(Me.Txt_Creditos)
        Me.Gpb_Movimientos_Externos.Controls.Add(Me.Txt_Egresos_Externos)
        Me.Gpb_Movimientos_Externos.Controls.Add(Me.Txt_Transferencias)
        Me.Gpb_Movimientos_Externos.Controls.Add(Me.Label9)
        Me.Gpb_Movimientos_Externos.Controls.Add(Me.Label8)
        Me.Gpb_Movimientos_Externos.Controls.Add(Me.Label4)
        Me.Gpb_Movimientos_Externos.Location = New System.Drawing.Point(13, 234)
        Me.Gpb_Movimientos_Externos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Movimientos_Externos.Name = "Gpb_Movimientos_Externos"
        Me.Gpb_Movimientos_Externos.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Movimientos_Externos.Size = New System.Drawing.Size(504, 157)
        Me.Gpb_Movimientos_Externos.TabIndex = 4
        Me.Gpb_Movimientos_Externos.TabStop = False
        Me.Gpb_Movimientos_Externos.Text = "Movimientos Externos de Caja"
        '
        'Txt_Egresos_Externos
        '
        Me.Txt_Egresos_Externos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Egresos_Externos.Location = New System.Drawing.Point(228, 106)
        Me.Txt_Egresos_Externos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Egresos_Externos.Name = "Txt_Egresos_Externos"
        Me.Txt_Egresos_Externos.ReadOnly = True
        Me.Txt_Egresos_Externos.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Egresos_Externos.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(26, 106)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(294, 35)
        Me.Label9.TabIndex = 99
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "Egresos Ext.:             "
        '
        'Gpb_Diferencia_Arqueo
        '
        Me.Gpb_Diferencia_Arqueo.Controls.Add(Me.Txt_Saldo_Actual)
        Me.Gpb_Diferencia_Arqueo.Controls.Add(Me.Txt_Diferencia)
        Me.Gpb_Diferencia_Arqueo.Controls.Add(Me.Label6)
        Me.Gpb_Diferencia_Arqueo.Controls.Add(Me.Label7)
        Me.Gpb_Diferencia_Arqueo.Location = New System.Drawing.Point(10, 691)
        Me.Gpb_Diferencia_Arqueo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Diferencia_Arqueo.Name = "Gpb_Diferencia_Arqueo"
        Me.Gpb_Diferencia_Arqueo.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Diferencia_Arqueo.Size = New System.Drawing.Size(507, 109)
        Me.Gpb_Diferencia_Arqueo.TabIndex = 7
        Me.Gpb_Diferencia_Arqueo.TabStop = False
        Me.Gpb_Diferencia_Arqueo.Text = "Datos Arqueo"
        '
        'Txt_Ingresos_Anulados
        '
        Me.Txt_Ingresos_Anulados.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Ingresos_Anulados.Location = New System.Drawing.Point(788, 786)
        Me.Txt_Ingresos_Anulados.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Ingresos_Anulados.Name = "Txt_Ingresos_Anulados"
        Me.Txt_Ingresos_Anulados.ReadOnly = True
        Me.Txt_Ingresos_Anulados.Size = New System.Drawing.Size(73, 35)
        Me.Txt_Ingresos_Anulados.TabIndex = 29
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.White
        Me.Label24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(522, 786)
        Me.Label24.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(338, 35)
        Me.Label24.TabIndex = 30
        Me.Label24.Tag = "Titulo Control"
        Me.Label24.Text = "Ingresos Anulados:         "
        '
        'Txt_Egresos_Anulados
        '
        Me.Txt_Egresos_Anulados.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Egresos_Anulados.Location = New System.Drawing.Point(1401, 787)
        Me.Txt_Egresos_Anulados.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Egresos_Anulados.Name = "Txt_Egresos_Anulados"
        Me.Txt_Egresos_Anulados.ReadOnly = True
        Me.Txt_Egresos_Anulados.Size = New System.Drawing.Size(73, 35)
        Me.Txt_Egresos_Anulados.TabIndex = 96
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.Color.White
        Me.Label25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(1141, 787)
        Me.Label25.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(333, 35)
        Me.Label25.TabIndex = 97
        Me.Label25.Tag = "Titulo Control"
        Me.Label25.Text = "Egresos Anulados:         "
        '
        'Ingresos_Externos
        '
        Me.Ingresos_Externos.AllowUserToAddRows = False
        Me.Ingresos_Externos.AllowUserToDeleteRows = False
        Me.Ingresos_Externos.AllowUserToResizeRows = False
        Me.Ingresos_Externos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Ingresos_Externos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Ingresos_Externos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Ingresos_Externos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Ingresos_Externos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Ingresos_Externos.Location = New System.Drawing.Point(522, 558)
        Me.Ingresos_Externos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Ingresos_Externos.Name = "Ingresos_Externos"
        Me.Ingresos_Externos.ReadOnly = True
        Me.Ingresos_Externos.RowHeadersVisible = False
        Me.Ingresos_Externos.RowHeadersWidth = 62
        Me.Ingresos_Externos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Ingresos_Externos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Ingresos_Externos.Size = New System.Drawing.Size(611, 227)
        Me.Ingresos_Externos.TabIndex = 14
        '
        'Egresos_Externos
        '
        Me.Egresos_Externos.AllowUserToAddRows = False
        Me.Egresos_Externos.AllowUserToDeleteRows = False
        Me.Egresos_Externos.AllowUserToResizeRows = False
        Me.Egresos_Externos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Egresos_Externos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Egresos_Externos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Egresos_Externos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Egresos_Externos.DefaultCellStyle = DataGridViewCellStyle4
        Me.Egresos_Externos.Location = New System.Drawing.Point(1141, 559)
        Me.Egresos_Externos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Egresos_Externos.MultiSelect = False
        Me.Egresos_Externos.Name = "Egresos_Externos"
        Me.Egresos_Externos.ReadOnly = True
        Me.Egresos_Externos.RowHeadersVisible = False
        Me.Egresos_Externos.RowHeadersWidth = 62
        Me.Egresos_Externos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Egresos_Externos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Egresos_Externos.Size = New System.Drawing.Size(614, 227)
        Me.Egresos_Externos.TabIndex = 16
        '
        'Busqueda
        '
        Me.Busqueda.BackgroundImage = CType(resources.GetObject("Busqueda.BackgroundImage"), System.Drawing.Image)
        Me.Busqueda.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Busqueda.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Busqueda.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Busqueda.Location = New System.Drawing.Point(1081, 786)
        Me.Busqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Busqueda.Name = "Busqueda"
        Me.Busqueda.Size = New System.Drawing.Size(52, 52)
        Me.Busqueda.TabIndex = 98
        Me.Busqueda.UseVisualStyleBackColor = True
        '
        'Trazabailidad
        '
        Me.Trazabailidad.BackColor = System.Drawing.Color.Gainsboro
        Me.Trazabailidad.BackgroundImage = CType(resources.GetObject("Trazabailidad.BackgroundImage"), System.Drawing.Image)
        Me.Trazabailidad.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Trazabailidad.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Trazabailidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Trazabailidad.Location = New System.Drawing.Point(1020, 786)
        Me.Trazabailidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Trazabailidad.Name = "Trazabailidad"
        Me.Trazabailidad.Size = New System.Drawing.Size(52, 52)
        Me.Trazabailidad.TabIndex = 99
        Me.Trazabailidad.Text = "&Trazabilidad"
        Me.Trazabailidad.UseVisualStyleBackColor = False
        Me.Trazabailidad.Visible = False
        '
        'FrmArqueo
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1762, 852)
        Me.ControlBox = False
        Me.Controls.Add(Me.Dep)
        Me.Controls.Add(Me.Cmb_Caja)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Trazabailidad)
        Me.Controls.Add(Me.Busqueda)
        Me.Controls.Add(Me.Ingresos_Externos)
        Me.Controls.Add(Me.Egresos_Externos)
        Me.Controls.Add(Me.Txt_Egresos_Anulados)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Txt_Ingresos_Anulados)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Gpb_Diferencia_Arqueo)
        Me.Controls.Add(Me.Gpb_Movimientos_Externos)
        Me.Controls.Add(Me.Gpb_Movimientos_Caja)
        Me.Controls.Add(Me.Txt_ID)
        Me.Controls.Add(Me.Egresos)
        Me.Controls.Add(Me.Ingresos)
        Me.Controls.Add(Me.Gpb_Monedas)
        Me.Controls.Add(Me.Dtp_Fecha)
        Me.Controls.Add(Me.Gpb_Billetes)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Imprimir)
        Me.Controls.Add(Me.Calculadora)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmArqueo"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Arqueo"
        Me.Gpb_Billetes.ResumeLayout(False)
        Me.Gpb_Billetes.PerformLayout()
        Me.Gpb_Monedas.ResumeLayout(False)
        Me.Gpb_Monedas.PerformLayout()
        CType(Me.Ingresos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Egresos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Movimientos_Caja.ResumeLayout(False)
        Me.Gpb_Movimientos_Caja.PerformLayout()
        Me.Gpb_Movimientos_Externos.ResumeLayout(False)
        Me.Gpb_Movimientos_Externos.PerformLayout()
        Me.Gpb_Diferencia_Arqueo.ResumeLayout(False)
        Me.Gpb_Diferencia_Arqueo.PerformLayout()
        CType(Me.Ingresos_Externos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Egresos_Externos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Txt_Saldo_Inicial As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Ingresos As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Txt_Egresos As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Creditos As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Txt_Saldo_Final As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Txt_Saldo_Actual As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Txt_Diferencia As TextBox
    Friend WithEvents Cerrar As Button
    Friend WithEvents Confirmar As Button
    Friend WithEvents Dtp_Fecha As DateTimePicker
    Friend WithEvents Label10 As Label
    Friend WithEvents Cmb_Caja As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Txt_B100 As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Txt_B50 As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents Txt_B20 As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents Txt_B10 As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Txt_B5 As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents Txt_B2 As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Txt_B1 As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Txt_M1000 As TextBox
    Friend WithEvents Txt_M500 As TextBox
    Friend WithEvents Txt_M200 As TextBox
    Friend WithEvents Txt_M100 As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents Txt_M50 As TextBox
    Friend WithEvents Gpb_Billetes As GroupBox
    Friend WithEvents Gpb_Monedas As GroupBox
    Friend WithEvents Ingresos As DataGridView
    Friend WithEvents Egresos As DataGridView
    Friend WithEvents Eliminar As Button
    Friend WithEvents Txt_ID As TextBox
    Friend WithEvents Dep As Button
    Friend WithEvents Abrir As Button
    Friend WithEvents Calculadora As Button
    Friend WithEvents Imprimir As Button
    Friend WithEvents HojaImpresion As System.Drawing.Printing.PrintDocument
    Friend WithEvents Txt_Transferencias As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Gpb_Movimientos_Caja As GroupBox
    Friend WithEvents Gpb_Movimientos_Externos As GroupBox
    Friend WithEvents Txt_Egresos_Externos As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Gpb_Diferencia_Arqueo As GroupBox
    Friend WithEvents Txt_Ingresos_Anulados As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents Txt_Egresos_Anulados As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Ingresos_Externos As DataGridView
    Friend WithEvents Egresos_Externos As DataGridView
    Friend WithEvents Busqueda As Button
    Friend WithEvents Trazabailidad As Button
End Class
