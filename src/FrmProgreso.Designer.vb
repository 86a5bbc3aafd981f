<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProgreso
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProgreso))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Txt_Arqueo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Txt_Diferencia_Total = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Inventario = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Daños_Totales = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_Ventas = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Txt_Puntaje = New System.Windows.Forms.TextBox()
        Me.Txt_Daños = New System.Windows.Forms.TextBox()
        Me.Txt_Diferencia = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Gpb_Totales = New System.Windows.Forms.GroupBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Rch_Mensaje = New System.Windows.Forms.RichTextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Tbp_Progreso_Contenedor = New System.Windows.Forms.TabControl()
        Me.Tbp_Progreso = New System.Windows.Forms.TabPage()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.Asesor = New System.Windows.Forms.Button()
        Me.Txt_Clave_Asesor = New System.Windows.Forms.TextBox()
        Me.Mostrar = New System.Windows.Forms.Button()
        Me.Tbp_Asesorias = New System.Windows.Forms.TabPage()
        Me.Eliminar_Item = New System.Windows.Forms.Button()
        Me.Nup_Mes = New System.Windows.Forms.NumericUpDown()
        Me.Cmb_Item = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Txt_Consecutivo = New System.Windows.Forms.TextBox()
        Me.Txt_Hora_Final = New System.Windows.Forms.TextBox()
        Me.Txt_Hora_Inicio = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Confirmar_Hora = New System.Windows.Forms.Button()
        Me.Agregar_Item = New System.Windows.Forms.Button()
        Me.Txt_Version = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Txt_Puntaje_Visor = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Txt_Asesor = New System.Windows.Forms.TextBox()
        Me.Txt_Negocio = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Tbp_Equipos = New System.Windows.Forms.TabPage()
        Me.Eliminar_Equipo = New System.Windows.Forms.Button()
        Me.Agregar_Equipo = New System.Windows.Forms.Button()
        Me.Cmb_Propietario = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Cmb_Marca = New System.Windows.Forms.ComboBox()
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Txt_Serial = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Equipos = New System.Windows.Forms.DataGridView()
        Me.Tbp_Datos = New System.Windows.Forms.TabPage()
        Me.Txt_Anexo = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.Gpb_Totales.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tbp_Progreso_Contenedor.SuspendLayout()
        Me.Tbp_Progreso.SuspendLayout()
        Me.Tbp_Asesorias.SuspendLayout()
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.Tbp_Equipos.SuspendLayout()
        CType(Me.Equipos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tbp_Datos.SuspendLayout()
        Me.SuspendLayout()
        '
        'Txt_Arqueo
        '
        Me.Txt_Arqueo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Arqueo.Location = New System.Drawing.Point(165, 25)
        Me.Txt_Arqueo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Arqueo.Name = "Txt_Arqueo"
        Me.Txt_Arqueo.ReadOnly = True
        Me.Txt_Arqueo.Size = New System.Drawing.Size(127, 35)
        Me.Txt_Arqueo.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 25)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(182, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Arqueo:        "
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(922, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 0
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(351, 831)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 99
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        Me.Confirmar.Visible = False
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Enabled = False
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(146, 5)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(156, 35)
        Me.Dtp_Fecha.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.White
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(9, 5)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(178, 35)
        Me.Label9.TabIndex = 102
        Me.Label9.Tag = "Titulo Control"
        Me.Label9.Text = "&Fecha:         "
        '
        'Txt_Diferencia_Total
        '
        Me.Txt_Diferencia_Total.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Diferencia_Total.Location = New System.Drawing.Point(165, 25)
        Me.Txt_Diferencia_Total.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Diferencia_Total.Name = "Txt_Diferencia_Total"
        Me.Txt_Diferencia_Total.ReadOnly = True
        Me.Txt_Diferencia_Total.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Diferencia_Total.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 25)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(221, 35)
        Me.Label3.TabIndex = 105
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Diferencia:        "
        '
        'Txt_Inventario
        '
        Me.Txt_Inventario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Inventario.Location = New System.Drawing.Point(165, 114)
        Me.Txt_Inventario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Inventario.Name = "Txt_Inventario"
        Me.Txt_Inventario.ReadOnly = True
        Me.Txt_Inventario.Size = New System.Drawing.Size(127, 35)
        Me.Txt_Inventario.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 114)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(217, 35)
        Me.Label4.TabIndex = 107
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Inventario:        "
        '
        'Txt_Daños_Totales
        '
        Me.Txt_Daños_Totales.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Daños_Totales.Location = New System.Drawing.Point(165, 69)
        Me.Txt_Daños_Totales.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Daños_Totales.Name = "Txt_Daños_Totales"
        Me.Txt_Daños_Totales.ReadOnly = True
        Me.Txt_Daños_Totales.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Daños_Totales.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 69)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(173, 35)
        Me.Label5.TabIndex = 110
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Daños:        "
        '
        'Txt_Ventas
        '
        Me.Txt_Ventas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Ventas.Location = New System.Drawing.Point(517, 781)
        Me.Txt_Ventas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Ventas.Name = "Txt_Ventas"
        Me.Txt_Ventas.ReadOnly = True
        Me.Txt_Ventas.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Ventas.TabIndex = 111
        Me.Txt_Ventas.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(342, 780)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(182, 35)
        Me.Label6.TabIndex = 112
        Me.Label6.Text = "Arqueo:        "
        Me.Label6.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Txt_Puntaje)
        Me.GroupBox1.Controls.Add(Me.Txt_Daños)
        Me.GroupBox1.Controls.Add(Me.Txt_Diferencia)
        Me.GroupBox1.Controls.Add(Me.Txt_Inventario)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Txt_Arqueo)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 63)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(309, 311)
        Me.GroupBox1.TabIndex = 113
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Indicadores"
        '
        'Txt_Puntaje
        '
        Me.Txt_Puntaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Puntaje.Location = New System.Drawing.Point(165, 243)
        Me.Txt_Puntaje.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Puntaje.Name = "Txt_Puntaje"
        Me.Txt_Puntaje.ReadOnly = True
        Me.Txt_Puntaje.Size = New System.Drawing.Size(127, 35)
        Me.Txt_Puntaje.TabIndex = 4
        '
        'Txt_Daños
        '
        Me.Txt_Daños.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Daños.Location = New System.Drawing.Point(165, 158)
        Me.Txt_Daños.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Daños.Name = "Txt_Daños"
        Me.Txt_Daños.ReadOnly = True
        Me.Txt_Daños.Size = New System.Drawing.Size(127, 35)
        Me.Txt_Daños.TabIndex = 3
        '
        'Txt_Diferencia
        '
        Me.Txt_Diferencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Diferencia.Location = New System.Drawing.Point(165, 69)
        Me.Txt_Diferencia.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Diferencia.Name = "Txt_Diferencia"
        Me.Txt_Diferencia.ReadOnly = True
        Me.Txt_Diferencia.Size = New System.Drawing.Size(127, 35)
        Me.Txt_Diferencia.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 243)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(187, 35)
        Me.Label1.TabIndex = 115
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Puntaje:        "
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.White
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(9, 158)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(173, 35)
        Me.Label8.TabIndex = 115
        Me.Label8.Tag = "Titulo Control"
        Me.Label8.Text = "Daños:        "
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(9, 69)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(221, 35)
        Me.Label7.TabIndex = 115
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Diferencia:        "
        '
        'Gpb_Totales
        '
        Me.Gpb_Totales.Controls.Add(Me.Txt_Diferencia_Total)
        Me.Gpb_Totales.Controls.Add(Me.Txt_Daños_Totales)
        Me.Gpb_Totales.Controls.Add(Me.Label3)
        Me.Gpb_Totales.Controls.Add(Me.Label5)
        Me.Gpb_Totales.Location = New System.Drawing.Point(9, 383)
        Me.Gpb_Totales.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Totales.Name = "Gpb_Totales"
        Me.Gpb_Totales.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Totales.Size = New System.Drawing.Size(423, 117)
        Me.Gpb_Totales.TabIndex = 114
        Me.Gpb_Totales.TabStop = False
        Me.Gpb_Totales.Text = "Totales Acumulados"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(743, 0)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(280, 297)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 116
        Me.PictureBox2.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(752, 88)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(226, 123)
        Me.ProgressBar1.TabIndex = 117
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Rch_Mensaje
        '
        Me.Rch_Mensaje.Location = New System.Drawing.Point(749, 260)
        Me.Rch_Mensaje.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Rch_Mensaje.Name = "Rch_Mensaje"
        Me.Rch_Mensaje.ReadOnly = True
        Me.Rch_Mensaje.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.Rch_Mensaje.ShowSelectionMargin = True
        Me.Rch_Mensaje.Size = New System.Drawing.Size(265, 112)
        Me.Rch_Mensaje.TabIndex = 120
        Me.Rch_Mensaje.Text = ""
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(744, 218)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(38, 25)
        Me.Label19.TabIndex = 116
        Me.Label19.Text = "1   "
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(970, 218)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(34, 25)
        Me.Label11.TabIndex = 118
        Me.Label11.Text = "10"
        '
        'Tbp_Progreso_Contenedor
        '
        Me.Tbp_Progreso_Contenedor.Controls.Add(Me.Tbp_Progreso)
        Me.Tbp_Progreso_Contenedor.Controls.Add(Me.Tbp_Asesorias)
        Me.Tbp_Progreso_Contenedor.Controls.Add(Me.Tbp_Equipos)
        Me.Tbp_Progreso_Contenedor.Controls.Add(Me.Tbp_Datos)
        Me.Tbp_Progreso_Contenedor.Location = New System.Drawing.Point(7, 14)
        Me.Tbp_Progreso_Contenedor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Progreso_Contenedor.Name = "Tbp_Progreso_Contenedor"
        Me.Tbp_Progreso_Contenedor.SelectedIndex = 0
        Me.Tbp_Progreso_Contenedor.Size = New System.Drawing.Size(1060, 870)
        Me.Tbp_Progreso_Contenedor.TabIndex = 121
        '
        'Tbp_Progreso
        '
        Me.Tbp_Progreso.Controls.Add(Me.Buscar)
        Me.Tbp_Progreso.Controls.Add(Me.ProgressBar1)
        Me.Tbp_Progreso.Controls.Add(Me.Asesor)
        Me.Tbp_Progreso.Controls.Add(Me.Txt_Clave_Asesor)
        Me.Tbp_Progreso.Controls.Add(Me.Dtp_Fecha)
        Me.Tbp_Progreso.Controls.Add(Me.Label9)
        Me.Tbp_Progreso.Controls.Add(Me.Rch_Mensaje)
        Me.Tbp_Progreso.Controls.Add(Me.Label11)
        Me.Tbp_Progreso.Controls.Add(Me.Label19)
        Me.Tbp_Progreso.Controls.Add(Me.GroupBox1)
        Me.Tbp_Progreso.Controls.Add(Me.Gpb_Totales)
        Me.Tbp_Progreso.Controls.Add(Me.PictureBox2)
        Me.Tbp_Progreso.Controls.Add(Me.Mostrar)
        Me.Tbp_Progreso.Location = New System.Drawing.Point(4, 29)
        Me.Tbp_Progreso.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Progreso.Name = "Tbp_Progreso"
        Me.Tbp_Progreso.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Progreso.Size = New System.Drawing.Size(1052, 837)
        Me.Tbp_Progreso.TabIndex = 0
        Me.Tbp_Progreso.Text = "Progreso"
        Me.Tbp_Progreso.UseVisualStyleBackColor = True
        '
        'Buscar
        '
        Me.Buscar.Location = New System.Drawing.Point(902, 498)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(112, 35)
        Me.Buscar.TabIndex = 124
        Me.Buscar.Text = "Button1"
        Me.Buscar.UseVisualStyleBackColor = True
        Me.Buscar.Visible = False
        '
        'Asesor
        '
        Me.Asesor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Asesor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Asesor.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Asesor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Asesor.Location = New System.Drawing.Point(862, 765)
        Me.Asesor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Asesor.Name = "Asesor"
        Me.Asesor.Size = New System.Drawing.Size(162, 43)
        Me.Asesor.TabIndex = 2
        Me.Asesor.Text = "Asesor"
        Me.Asesor.UseVisualStyleBackColor = True
        Me.Asesor.Visible = False
        '
        'Txt_Clave_Asesor
        '
        Me.Txt_Clave_Asesor.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Clave_Asesor.Location = New System.Drawing.Point(864, 720)
        Me.Txt_Clave_Asesor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Clave_Asesor.Name = "Txt_Clave_Asesor"
        Me.Txt_Clave_Asesor.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Txt_Clave_Asesor.Size = New System.Drawing.Size(160, 35)
        Me.Txt_Clave_Asesor.TabIndex = 1
        Me.Txt_Clave_Asesor.Visible = False
        '
        'Mostrar
        '
        Me.Mostrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Mostrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Mostrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Mostrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Mostrar.Location = New System.Drawing.Point(796, 383)
        Me.Mostrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Mostrar.Name = "Mostrar"
        Me.Mostrar.Size = New System.Drawing.Size(162, 43)
        Me.Mostrar.TabIndex = 123
        Me.Mostrar.Text = "&Mostrar"
        Me.Mostrar.UseVisualStyleBackColor = True
        '
        'Tbp_Asesorias
        '
        Me.Tbp_Asesorias.Controls.Add(Me.Eliminar_Item)
        Me.Tbp_Asesorias.Controls.Add(Me.Nup_Mes)
        Me.Tbp_Asesorias.Controls.Add(Me.Cmb_Item)
        Me.Tbp_Asesorias.Controls.Add(Me.Label23)
        Me.Tbp_Asesorias.Controls.Add(Me.Label22)
        Me.Tbp_Asesorias.Controls.Add(Me.DataGridView1)
        Me.Tbp_Asesorias.Controls.Add(Me.GroupBox2)
        Me.Tbp_Asesorias.Controls.Add(Me.Agregar_Item)
        Me.Tbp_Asesorias.Controls.Add(Me.Txt_Version)
        Me.Tbp_Asesorias.Controls.Add(Me.Label21)
        Me.Tbp_Asesorias.Controls.Add(Me.Txt_Puntaje_Visor)
        Me.Tbp_Asesorias.Controls.Add(Me.Label20)
        Me.Tbp_Asesorias.Controls.Add(Me.Txt_Asesor)
        Me.Tbp_Asesorias.Controls.Add(Me.Txt_Negocio)
        Me.Tbp_Asesorias.Controls.Add(Me.Label16)
        Me.Tbp_Asesorias.Controls.Add(Me.Label15)
        Me.Tbp_Asesorias.Location = New System.Drawing.Point(4, 29)
        Me.Tbp_Asesorias.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Asesorias.Name = "Tbp_Asesorias"
        Me.Tbp_Asesorias.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Asesorias.Size = New System.Drawing.Size(1052, 837)
        Me.Tbp_Asesorias.TabIndex = 1
        Me.Tbp_Asesorias.Text = "Asesorias"
        Me.Tbp_Asesorias.UseVisualStyleBackColor = True
        '
        'Eliminar_Item
        '
        Me.Eliminar_Item.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar_Item.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Eliminar_Item.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Eliminar_Item.Location = New System.Drawing.Point(15, 468)
        Me.Eliminar_Item.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar_Item.Name = "Eliminar_Item"
        Me.Eliminar_Item.Size = New System.Drawing.Size(141, 45)
        Me.Eliminar_Item.TabIndex = 161
        Me.Eliminar_Item.Text = "Eliminar"
        Me.Eliminar_Item.UseVisualStyleBackColor = True
        Me.Eliminar_Item.Visible = False
        '
        'Nup_Mes
        '
        Me.Nup_Mes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Nup_Mes.Location = New System.Drawing.Point(428, 245)
        Me.Nup_Mes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Nup_Mes.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.Nup_Mes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Mes.Name = "Nup_Mes"
        Me.Nup_Mes.Size = New System.Drawing.Size(63, 35)
        Me.Nup_Mes.TabIndex = 160
        Me.Nup_Mes.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Nup_Mes.Visible = False
        '
        'Cmb_Item
        '
        Me.Cmb_Item.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Item.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Item.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Item.FormattingEnabled = True
        Me.Cmb_Item.IntegralHeight = False
        Me.Cmb_Item.Location = New System.Drawing.Point(94, 243)
        Me.Cmb_Item.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Item.Name = "Cmb_Item"
        Me.Cmb_Item.Size = New System.Drawing.Size(206, 37)
        Me.Cmb_Item.TabIndex = 157
        Me.Cmb_Item.Visible = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.White
        Me.Label23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(15, 245)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(194, 35)
        Me.Label23.TabIndex = 158
        Me.Label23.Text = "Item:              "
        Me.Label23.Visible = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.White
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(315, 245)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(131, 35)
        Me.Label22.TabIndex = 156
        Me.Label22.Text = "Puntaje: "
        Me.Label22.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Location = New System.Drawing.Point(15, 294)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 62
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(618, 165)
        Me.DataGridView1.TabIndex = 155
        Me.DataGridView1.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Txt_Consecutivo)
        Me.GroupBox2.Controls.Add(Me.Txt_Hora_Final)
        Me.GroupBox2.Controls.Add(Me.Txt_Hora_Inicio)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Confirmar_Hora)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 97)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(624, 131)
        Me.GroupBox2.TabIndex = 153
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Hora"
        '
        'Txt_Consecutivo
        '
        Me.Txt_Consecutivo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Consecutivo.Location = New System.Drawing.Point(9, 74)
        Me.Txt_Consecutivo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Consecutivo.Name = "Txt_Consecutivo"
        Me.Txt_Consecutivo.ReadOnly = True
        Me.Txt_Consecutivo.Size = New System.Drawing.Size(196, 35)
        Me.Txt_Consecutivo.TabIndex = 147
        Me.Txt_Consecutivo.Visible = False
        '
        'Txt_Hora_Final
        '
        Me.Txt_Hora_Final.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Hora_Final.Location = New System.Drawing.Point(408, 25)
        Me.Txt_Hora_Final.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Hora_Final.Name = "Txt_Hora_Final"
        Me.Txt_Hora_Final.ReadOnly = True
        Me.Txt_Hora_Final.Size = New System.Drawing.Size(196, 35)
        Me.Txt_Hora_Final.TabIndex = 145
        '
        'Txt_Hora_Inicio
        '
        Me.Txt_Hora_Inicio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Hora_Inicio.Location = New System.Drawing.Point(96, 25)
        Me.Txt_Hora_Inicio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Hora_Inicio.Name = "Txt_Hora_Inicio"
        Me.Txt_Hora_Inicio.ReadOnly = True
        Me.Txt_Hora_Inicio.Size = New System.Drawing.Size(196, 35)
        Me.Txt_Hora_Inicio.TabIndex = 143
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.White
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(9, 25)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(206, 35)
        Me.Label17.TabIndex = 142
        Me.Label17.Text = "Inicio:              "
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.White
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(328, 25)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(201, 35)
        Me.Label18.TabIndex = 144
        Me.Label18.Text = "Final:              "
        '
        'Confirmar_Hora
        '
        Me.Confirmar_Hora.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar_Hora.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar_Hora.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar_Hora.Location = New System.Drawing.Point(237, 74)
        Me.Confirmar_Hora.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar_Hora.Name = "Confirmar_Hora"
        Me.Confirmar_Hora.Size = New System.Drawing.Size(152, 40)
        Me.Confirmar_Hora.TabIndex = 146
        Me.Confirmar_Hora.Text = "Confirmar"
        Me.Confirmar_Hora.UseVisualStyleBackColor = True
        '
        'Agregar_Item
        '
        Me.Agregar_Item.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar_Item.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Agregar_Item.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Agregar_Item.Location = New System.Drawing.Point(500, 240)
        Me.Agregar_Item.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar_Item.Name = "Agregar_Item"
        Me.Agregar_Item.Size = New System.Drawing.Size(134, 51)
        Me.Agregar_Item.TabIndex = 152
        Me.Agregar_Item.Text = "Agregar"
        Me.Agregar_Item.UseVisualStyleBackColor = True
        Me.Agregar_Item.Visible = False
        '
        'Txt_Version
        '
        Me.Txt_Version.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Version.Location = New System.Drawing.Point(549, 57)
        Me.Txt_Version.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Version.Name = "Txt_Version"
        Me.Txt_Version.ReadOnly = True
        Me.Txt_Version.Size = New System.Drawing.Size(82, 35)
        Me.Txt_Version.TabIndex = 151
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.White
        Me.Label21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(432, 57)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(148, 35)
        Me.Label21.TabIndex = 150
        Me.Label21.Text = "Version:   "
        '
        'Txt_Puntaje_Visor
        '
        Me.Txt_Puntaje_Visor.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Puntaje_Visor.Location = New System.Drawing.Point(549, 11)
        Me.Txt_Puntaje_Visor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Puntaje_Visor.Name = "Txt_Puntaje_Visor"
        Me.Txt_Puntaje_Visor.ReadOnly = True
        Me.Txt_Puntaje_Visor.Size = New System.Drawing.Size(82, 35)
        Me.Txt_Puntaje_Visor.TabIndex = 149
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.White
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(432, 11)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(139, 35)
        Me.Label20.TabIndex = 148
        Me.Label20.Text = "Puntaje:  "
        '
        'Txt_Asesor
        '
        Me.Txt_Asesor.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Asesor.Location = New System.Drawing.Point(168, 57)
        Me.Txt_Asesor.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Asesor.Name = "Txt_Asesor"
        Me.Txt_Asesor.ReadOnly = True
        Me.Txt_Asesor.Size = New System.Drawing.Size(248, 35)
        Me.Txt_Asesor.TabIndex = 141
        '
        'Txt_Negocio
        '
        Me.Txt_Negocio.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Negocio.Location = New System.Drawing.Point(168, 11)
        Me.Txt_Negocio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Negocio.Name = "Txt_Negocio"
        Me.Txt_Negocio.ReadOnly = True
        Me.Txt_Negocio.Size = New System.Drawing.Size(248, 35)
        Me.Txt_Negocio.TabIndex = 140
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.White
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(15, 57)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(228, 35)
        Me.Label16.TabIndex = 139
        Me.Label16.Text = "Asesor:              "
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.White
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(15, 11)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(244, 35)
        Me.Label15.TabIndex = 137
        Me.Label15.Text = "Negocio:              "
        '
        'Tbp_Equipos
        '
        Me.Tbp_Equipos.Controls.Add(Me.Eliminar_Equipo)
        Me.Tbp_Equipos.Controls.Add(Me.Agregar_Equipo)
        Me.Tbp_Equipos.Controls.Add(Me.Cmb_Propietario)
        Me.Tbp_Equipos.Controls.Add(Me.Label10)
        Me.Tbp_Equipos.Controls.Add(Me.Cmb_Marca)
        Me.Tbp_Equipos.Controls.Add(Me.Cmb_Tipo)
        Me.Tbp_Equipos.Controls.Add(Me.Label12)
        Me.Tbp_Equipos.Controls.Add(Me.Txt_Serial)
        Me.Tbp_Equipos.Controls.Add(Me.Label13)
        Me.Tbp_Equipos.Controls.Add(Me.Label14)
        Me.Tbp_Equipos.Controls.Add(Me.Equipos)
        Me.Tbp_Equipos.Location = New System.Drawing.Point(4, 29)
        Me.Tbp_Equipos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Equipos.Name = "Tbp_Equipos"
        Me.Tbp_Equipos.Size = New System.Drawing.Size(1052, 837)
        Me.Tbp_Equipos.TabIndex = 2
        Me.Tbp_Equipos.Text = "Equipos"
        Me.Tbp_Equipos.UseVisualStyleBackColor = True
        '
        'Eliminar_Equipo
        '
        Me.Eliminar_Equipo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar_Equipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Eliminar_Equipo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Eliminar_Equipo.Location = New System.Drawing.Point(9, 458)
        Me.Eliminar_Equipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar_Equipo.Name = "Eliminar_Equipo"
        Me.Eliminar_Equipo.Size = New System.Drawing.Size(141, 45)
        Me.Eliminar_Equipo.TabIndex = 6
        Me.Eliminar_Equipo.Text = "Eliminar"
        Me.Eliminar_Equipo.UseVisualStyleBackColor = True
        '
        'Agregar_Equipo
        '
        Me.Agregar_Equipo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar_Equipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Agregar_Equipo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Agregar_Equipo.Location = New System.Drawing.Point(252, 120)
        Me.Agregar_Equipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar_Equipo.Name = "Agregar_Equipo"
        Me.Agregar_Equipo.Size = New System.Drawing.Size(141, 58)
        Me.Agregar_Equipo.TabIndex = 4
        Me.Agregar_Equipo.Text = "Agregar"
        Me.Agregar_Equipo.UseVisualStyleBackColor = True
        '
        'Cmb_Propietario
        '
        Me.Cmb_Propietario.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Propietario.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Propietario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Propietario.FormattingEnabled = True
        Me.Cmb_Propietario.IntegralHeight = False
        Me.Cmb_Propietario.Location = New System.Drawing.Point(454, 18)
        Me.Cmb_Propietario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Propietario.Name = "Cmb_Propietario"
        Me.Cmb_Propietario.Size = New System.Drawing.Size(182, 37)
        Me.Cmb_Propietario.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(300, 20)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(278, 35)
        Me.Label10.TabIndex = 135
        Me.Label10.Text = "Propietario:              "
        '
        'Cmb_Marca
        '
        Me.Cmb_Marca.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Marca.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Marca.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Marca.FormattingEnabled = True
        Me.Cmb_Marca.IntegralHeight = False
        Me.Cmb_Marca.Location = New System.Drawing.Point(108, 68)
        Me.Cmb_Marca.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Marca.Name = "Cmb_Marca"
        Me.Cmb_Marca.Size = New System.Drawing.Size(181, 37)
        Me.Cmb_Marca.TabIndex = 2
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(82, 17)
        Me.Cmb_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(206, 37)
        Me.Cmb_Tipo.TabIndex = 0
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(9, 69)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(218, 35)
        Me.Label12.TabIndex = 133
        Me.Label12.Text = "Marca:              "
        '
        'Txt_Serial
        '
        Me.Txt_Serial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Serial.Location = New System.Drawing.Point(388, 71)
        Me.Txt_Serial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Serial.Name = "Txt_Serial"
        Me.Txt_Serial.Size = New System.Drawing.Size(248, 35)
        Me.Txt_Serial.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(300, 71)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(220, 35)
        Me.Label13.TabIndex = 130
        Me.Label13.Text = "Serial:               "
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(9, 18)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(194, 35)
        Me.Label14.TabIndex = 127
        Me.Label14.Text = "Tipo:              "
        '
        'Equipos
        '
        Me.Equipos.AllowUserToAddRows = False
        Me.Equipos.AllowUserToDeleteRows = False
        Me.Equipos.AllowUserToResizeRows = False
        Me.Equipos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Equipos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Equipos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Equipos.DefaultCellStyle = DataGridViewCellStyle4
        Me.Equipos.Location = New System.Drawing.Point(9, 188)
        Me.Equipos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Equipos.MultiSelect = False
        Me.Equipos.Name = "Equipos"
        Me.Equipos.ReadOnly = True
        Me.Equipos.RowHeadersVisible = False
        Me.Equipos.RowHeadersWidth = 62
        Me.Equipos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Equipos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Equipos.Size = New System.Drawing.Size(630, 262)
        Me.Equipos.TabIndex = 5
        '
        'Tbp_Datos
        '
        Me.Tbp_Datos.Controls.Add(Me.Txt_Anexo)
        Me.Tbp_Datos.Controls.Add(Me.Label24)
        Me.Tbp_Datos.Controls.Add(Me.TextBox4)
        Me.Tbp_Datos.Controls.Add(Me.Label25)
        Me.Tbp_Datos.Controls.Add(Me.TextBox3)
        Me.Tbp_Datos.Controls.Add(Me.Label26)
        Me.Tbp_Datos.Controls.Add(Me.TextBox2)
        Me.Tbp_Datos.Controls.Add(Me.Label27)
        Me.Tbp_Datos.Controls.Add(Me.TextBox5)
        Me.Tbp_Datos.Controls.Add(Me.Label28)
        Me.Tbp_Datos.Location = New System.Drawing.Point(4, 29)
        Me.Tbp_Datos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Datos.Name = "Tbp_Datos"
        Me.Tbp_Datos.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Tbp_Datos.Size = New System.Drawing.Size(1052, 837)
        Me.Tbp_Datos.TabIndex = 3
        Me.Tbp_Datos.Text = "Datos"
        Me.Tbp_Datos.UseVisualStyleBackColor = True
        '
        'Txt_Anexo
        '
        Me.Txt_Anexo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Anexo.Location = New System.Drawing.Point(9, 226)
        Me.Txt_Anexo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Anexo.Multiline = True
        Me.Txt_Anexo.Name = "Txt_Anexo"
        Me.Txt_Anexo.Size = New System.Drawing.Size(466, 102)
        Me.Txt_Anexo.TabIndex = 118
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.BackColor = System.Drawing.Color.White
        Me.Label24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(93, 188)
        Me.Label24.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(302, 35)
        Me.Label24.TabIndex = 119
        Me.Label24.Text = "Descripcion Direccion"
        '
        'TextBox4
        '
        Me.TextBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox4.Location = New System.Drawing.Point(144, 137)
        Me.TextBox4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(331, 35)
        Me.TextBox4.TabIndex = 116
        Me.TextBox4.Visible = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.White
        Me.Label25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(9, 137)
        Me.Label25.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(212, 35)
        Me.Label25.TabIndex = 117
        Me.Label25.Text = "Direccion:        "
        Me.Label25.Visible = False
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(144, 94)
        Me.TextBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(331, 35)
        Me.TextBox3.TabIndex = 114
        Me.TextBox3.Visible = False
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.White
        Me.Label26.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(9, 94)
        Me.Label26.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(186, 35)
        Me.Label26.TabIndex = 115
        Me.Label26.Text = "NIT/CC:        "
        Me.Label26.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(144, 49)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(331, 35)
        Me.TextBox2.TabIndex = 112
        Me.TextBox2.Visible = False
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.BackColor = System.Drawing.Color.White
        Me.Label27.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(9, 49)
        Me.Label27.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(202, 35)
        Me.Label27.TabIndex = 113
        Me.Label27.Text = "Telefono:        "
        Me.Label27.Visible = False
        '
        'TextBox5
        '
        Me.TextBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox5.Location = New System.Drawing.Point(144, 5)
        Me.TextBox5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(331, 35)
        Me.TextBox5.TabIndex = 110
        Me.TextBox5.Visible = False
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.BackColor = System.Drawing.Color.White
        Me.Label28.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(9, 5)
        Me.Label28.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(193, 35)
        Me.Label28.TabIndex = 111
        Me.Label28.Text = "Nombre:        "
        Me.Label28.Visible = False
        '
        'FrmProgreso
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1074, 959)
        Me.ControlBox = False
        Me.Controls.Add(Me.Tbp_Progreso_Contenedor)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Txt_Ventas)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Confirmar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmProgreso"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Validacion de Progreso"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Gpb_Totales.ResumeLayout(False)
        Me.Gpb_Totales.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tbp_Progreso_Contenedor.ResumeLayout(False)
        Me.Tbp_Progreso.ResumeLayout(False)
        Me.Tbp_Progreso.PerformLayout()
        Me.Tbp_Asesorias.ResumeLayout(False)
        Me.Tbp_Asesorias.PerformLayout()
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Tbp_Equipos.ResumeLayout(False)
        Me.Tbp_Equipos.PerformLayout()
        CType(Me.Equipos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tbp_Datos.ResumeLayout(False)
        Me.Tbp_Datos.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Txt_Arqueo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Confirmar As System.Windows.Forms.Button
    Friend WithEvents Dtp_Fecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Txt_Diferencia_Total As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Txt_Inventario As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Txt_Daños_Totales As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Txt_Ventas As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Txt_Diferencia As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Txt_Daños As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Txt_Puntaje As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Gpb_Totales As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Rch_Mensaje As System.Windows.Forms.RichTextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Tbp_Progreso_Contenedor As System.Windows.Forms.TabControl
    Friend WithEvents Tbp_Progreso As System.Windows.Forms.TabPage
    Friend WithEvents Tbp_Asesorias As System.Windows.Forms.TabPage
    Friend WithEvents Tbp_Equipos As System.Windows.Forms.TabPage
    Friend WithEvents Eliminar_Equipo As System.Windows.Forms.Button
    Friend WithEvents Agregar_Equipo As System.Windows.Forms.Button
    Friend WithEvents Cmb_Propietario As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Marca As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_Tipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Txt_Serial As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Equipos As System.Windows.Forms.DataGridView
    Friend WithEvents Txt_Version As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Txt_Puntaje_Visor As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Confirmar_Hora As System.Windows.Forms.Button
    Friend WithEvents Txt_Hora_Final As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Txt_Hora_Inicio As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Txt_Asesor As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Negocio As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Agregar_Item As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Cmb_Item As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Tbp_Datos As System.Windows.Forms.TabPage
    Friend WithEvents Txt_Anexo As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Eliminar_Item As System.Windows.Forms.Button
    Friend WithEvents Nup_Mes As System.Windows.Forms.NumericUpDown
    Friend WithEvents Txt_Consecutivo As System.Windows.Forms.TextBox
    Friend WithEvents Asesor As System.Windows.Forms.Button
    Friend WithEvents Txt_Clave_Asesor As System.Windows.Forms.TextBox
    Friend WithEvents Mostrar As System.Windows.Forms.Button
    Friend WithEvents Buscar As System.Windows.Forms.Button
End Class
