<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmClientes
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Caja = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Id = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Clientes = New System.Windows.Forms.DataGridView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Telefono = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Direccion = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_Anexo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Txt_Correo = New System.Windows.Forms.TextBox()
        Me.Txt_Nombre = New System.Windows.Forms.TextBox()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Agregar = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Chk_ID = New System.Windows.Forms.CheckBox()
        Me.Chk_Direccion = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.Cmb_TCliente = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Cmb_Dato = New System.Windows.Forms.ComboBox()
        CType(Me.Clientes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Caja
        '
        Me.Cmb_Caja.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Caja.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Caja.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Caja.FormattingEnabled = True
        Me.Cmb_Caja.IntegralHeight = False
        Me.Cmb_Caja.Location = New System.Drawing.Point(1143, 801)
        Me.Cmb_Caja.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Caja.Name = "Cmb_Caja"
        Me.Cmb_Caja.Size = New System.Drawing.Size(240, 37)
        Me.Cmb_Caja.TabIndex = 94
        Me.Cmb_Caja.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(22, 29)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(241, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Nombre:              "
        '
        'Txt_Id
        '
        Me.Txt_Id.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Id.Location = New System.Drawing.Point(201, 114)
        Me.Txt_Id.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Id.Name = "Txt_Id"
        Me.Txt_Id.Size = New System.Drawing.Size(294, 35)
        Me.Txt_Id.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(22, 114)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(260, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Identificacion:        "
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
        Me.Cerrar.TabIndex = 7
        Me.Cerrar.Text = "&Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(166, 605)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 6
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Clientes
        '
        Me.Clientes.AllowUserToAddRows = False
        Me.Clientes.AllowUserToDeleteRows = False
        Me.Clientes.AllowUserToResizeRows = False
        Me.Clientes.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Clientes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Clientes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Clientes.DefaultCellStyle = DataGridViewCellStyle4
        Me.Clientes.Location = New System.Drawing.Point(506, 108)
        Me.Clientes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Clientes.MultiSelect = False
        Me.Clientes.Name = "Clientes"
        Me.Clientes.RowHeadersVisible = False
        Me.Clientes.RowHeadersWidth = 62
        Me.Clientes.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Clientes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Clientes.Size = New System.Drawing.Size(1259, 683)
        Me.Clientes.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(22, 180)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(202, 35)
        Me.Label3.TabIndex = 97
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Telefono:        "
        '
        'Txt_Telefono
        '
        Me.Txt_Telefono.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Telefono.Location = New System.Drawing.Point(201, 180)
        Me.Txt_Telefono.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Telefono.Name = "Txt_Telefono"
        Me.Txt_Telefono.Size = New System.Drawing.Size(294, 35)
        Me.Txt_Telefono.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(22, 266)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(212, 35)
        Me.Label4.TabIndex = 97
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Direccion:        "
        '
        'Txt_Direccion
        '
        Me.Txt_Direccion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Direccion.Location = New System.Drawing.Point(201, 266)
        Me.Txt_Direccion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Direccion.Name = "Txt_Direccion"
        Me.Txt_Direccion.Size = New System.Drawing.Size(294, 35)
        Me.Txt_Direccion.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(106, 337)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(302, 35)
        Me.Label5.TabIndex = 97
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Descripcion Direccion"
        '
        'Txt_Anexo
        '
        Me.Txt_Anexo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Anexo.Location = New System.Drawing.Point(22, 375)
        Me.Txt_Anexo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Anexo.Multiline = True
        Me.Txt_Anexo.Name = "Txt_Anexo"
        Me.Txt_Anexo.Size = New System.Drawing.Size(472, 102)
        Me.Txt_Anexo.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(26, 489)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(202, 35)
        Me.Label6.TabIndex = 97
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Correo:           "
        '
        'Txt_Correo
        '
        Me.Txt_Correo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Correo.Location = New System.Drawing.Point(201, 489)
        Me.Txt_Correo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Correo.Name = "Txt_Correo"
        Me.Txt_Correo.Size = New System.Drawing.Size(294, 35)
        Me.Txt_Correo.TabIndex = 5
        '
        'Txt_Nombre
        '
        Me.Txt_Nombre.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Nombre.Location = New System.Drawing.Point(201, 29)
        Me.Txt_Nombre.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Nombre.Name = "Txt_Nombre"
        Me.Txt_Nombre.Size = New System.Drawing.Size(294, 35)
        Me.Txt_Nombre.TabIndex = 0
        '
        'Eliminar
        '
        Me.Eliminar.BackColor = System.Drawing.Color.Silver
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar.ForeColor = System.Drawing.Color.Black
        Me.Eliminar.Location = New System.Drawing.Point(506, 795)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(146, 43)
        Me.Eliminar.TabIndex = 99
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = False
        '
        'Agregar
        '
        Me.Agregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Agregar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Agregar.Location = New System.Drawing.Point(660, 794)
        Me.Agregar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar.Name = "Agregar"
        Me.Agregar.Size = New System.Drawing.Size(267, 46)
        Me.Agregar.TabIndex = 6
        Me.Agregar.Text = "Agregar a Venta"
        Me.Agregar.UseVisualStyleBackColor = True
        Me.Agregar.Visible = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(22, 548)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(277, 35)
        Me.Label7.TabIndex = 97
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Cumpleaños:           "
        Me.Label7.Visible = False
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(201, 548)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(154, 35)
        Me.Dtp_Fecha.TabIndex = 100
        Me.Dtp_Fecha.Visible = False
        '
        'Chk_ID
        '
        Me.Chk_ID.AutoSize = True
        Me.Chk_ID.Checked = True
        Me.Chk_ID.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Chk_ID.Location = New System.Drawing.Point(201, 83)
        Me.Chk_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Chk_ID.Name = "Chk_ID"
        Me.Chk_ID.Size = New System.Drawing.Size(276, 24)
        Me.Chk_ID.TabIndex = 101
        Me.Chk_ID.Text = "Usar Telefono como Identificacion"
        Me.Chk_ID.UseVisualStyleBackColor = True
        '
        'Chk_Direccion
        '
        Me.Chk_Direccion.AutoSize = True
        Me.Chk_Direccion.Checked = True
        Me.Chk_Direccion.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Chk_Direccion.Location = New System.Drawing.Point(201, 231)
        Me.Chk_Direccion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Chk_Direccion.Name = "Chk_Direccion"
        Me.Chk_Direccion.Size = New System.Drawing.Size(261, 24)
        Me.Chk_Direccion.TabIndex = 102
        Me.Chk_Direccion.Text = "Usar direccion sin nomenclatura"
        Me.Chk_Direccion.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Buscar)
        Me.GroupBox1.Controls.Add(Me.Cmb_TCliente)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Cmb_Dato)
        Me.GroupBox1.Location = New System.Drawing.Point(506, 18)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(1116, 83)
        Me.GroupBox1.TabIndex = 103
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parametros de Busqueda"
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Buscar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Buscar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Buscar.Location = New System.Drawing.Point(936, 23)
        Me.Buscar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Size = New System.Drawing.Size(171, 43)
        Me.Buscar.TabIndex = 2
        Me.Buscar.Text = "Buscar"
        Me.Buscar.UseVisualStyleBackColor = True
        '
        'Cmb_TCliente
        '
        Me.Cmb_TCliente.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_TCliente.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_TCliente.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cmb_TCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_TCliente.FormattingEnabled = True
        Me.Cmb_TCliente.IntegralHeight = False
        Me.Cmb_TCliente.Location = New System.Drawing.Point(9, 29)
        Me.Cmb_TCliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_TCliente.Name = "Cmb_TCliente"
        Me.Cmb_TCliente.Size = New System.Drawing.Size(144, 37)
        Me.Cmb_TCliente.Sorted = True
        Me.Cmb_TCliente.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 26)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Label8.Size = New System.Drawing.Size(151, 45)
        Me.Label8.TabIndex = 107
        Me.Label8.Text = "              "
        '
        'Cmb_Dato
        '
        Me.Cmb_Dato.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Dato.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Dato.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Dato.FormattingEnabled = True
        Me.Cmb_Dato.IntegralHeight = False
        Me.Cmb_Dato.Location = New System.Drawing.Point(156, 29)
        Me.Cmb_Dato.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Dato.Name = "Cmb_Dato"
        Me.Cmb_Dato.Size = New System.Drawing.Size(460, 37)
        Me.Cmb_Dato.Sorted = True
        Me.Cmb_Dato.TabIndex = 1
        '
        'FrmClientes
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Chk_Direccion)
        Me.Controls.Add(Me.Chk_ID)
        Me.Controls.Add(Me.Dtp_Fecha)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Txt_Nombre)
        Me.Controls.Add(Me.Clientes)
        Me.Controls.Add(Me.Agregar)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cmb_Caja)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Correo)
        Me.Controls.Add(Me.Txt_Anexo)
        Me.Controls.Add(Me.Txt_Direccion)
        Me.Controls.Add(Me.Txt_Telefono)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Txt_Id)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmClientes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Clientes"
        CType(Me.Clientes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cmb_Caja As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Id As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Confirmar As Button
    Friend WithEvents Clientes As DataGridView
    Friend WithEvents Label3 As Label
    Friend WithEvents Txt_Telefono As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Direccion As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Txt_Anexo As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Txt_Correo As TextBox
    Friend WithEvents Txt_Nombre As TextBox
    Friend WithEvents Eliminar As Button
    Friend WithEvents Agregar As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents Dtp_Fecha As DateTimePicker
    Friend WithEvents Chk_ID As CheckBox
    Friend WithEvents Chk_Direccion As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Cmb_TCliente As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Cmb_Dato As ComboBox
    Friend WithEvents Buscar As Button
End Class
