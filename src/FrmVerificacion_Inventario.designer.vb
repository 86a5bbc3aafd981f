Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Caja = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Filtro = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Verificar = New System.Windows.Forms.Button()
        Me.Inventario = New System.Windows.Forms.DataGridView()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Gpb_Busqueda = New System.Windows.Forms.GroupBox()
        Me.Txt_Daños_Dia = New System.Windows.Forms.TextBox()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Gpb_Listado = New System.Windows.Forms.GroupBox()
        Me.Cargar = New System.Windows.Forms.Button()
        Me.Cargar_Ajustes = New System.Windows.Forms.Button()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Verificaciones_Inventario = New System.Windows.Forms.DataGridView()
        Me.Filtrar = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.HojaImpresion = New System.Drawing.Printing.PrintDocument()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.BtnDescargarInventarioWeb = New System.Windows.Forms.Button()
        CType(Me.Inventario, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Busqueda.SuspendLayout()
        Me.Gpb_Listado.SuspendLayout()
        CType(Me.Verificaciones_Inventario, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_Caja
        '
        Me.Cmb_Caja.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Caja.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Caja.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Caja.FormattingEnabled = True
        Me.Cmb_Caja.IntegralHeight = False
        Me.Cmb_Caja.Location = New System.Drawing.Point(1249, 645)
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
        Me.Label1.Location = New System.Drawing.Point(9, 46)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(218, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Fecha:              "
        '
        'Txt_Filtro
        '
        Me.Txt_Filtro.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Filtro.Location = New System.Drawing.Point(111, 25)
        Me.Txt_Filtro.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Filtro.Name = "Txt_Filtro"
        Me.Txt_Filtro.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Filtro.TabIndex = 96
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 25)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Filtro:        "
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
        'Verificar
        '
        Me.Verificar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Verificar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Verificar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Verificar.Location = New System.Drawing.Point(178, 811)
        Me.Verificar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Verificar.Name = "Verificar"
        Me.Verificar.Size = New System.Drawing.Size(134, 43)
        Me.Verificar.TabIndex = 99
        Me.Verificar.Text = "Verificar"
        Me.Verificar.UseVisualStyleBackColor = True
        Me.Verificar.Visible = False
        '
        'Inventario
        '
        Me.Inventario.AllowUserToAddRows = False
        Me.Inventario.AllowUserToDeleteRows = False
        Me.Inventario.AllowUserToResizeRows = False
        Me.Inventario.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Inventario.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Inventario.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.Inventario.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Inventario.DefaultCellStyle = DataGridViewCellStyle12
        Me.Inventario.Location = New System.Drawing.Point(18, 18)
        Me.Inventario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Inventario.Name = "Inventario"
        Me.Inventario.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Inventario.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.Inventario.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.Inventario.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Inventario.Size = New System.Drawing.Size(989, 795)
        Me.Inventario.TabIndex = 101
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(18, 811)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(148, 43)
        Me.Confirmar.TabIndex = 102
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Gpb_Busqueda
        '
        Me.Gpb_Busqueda.Controls.Add(Me.Txt_Daños_Dia)
        Me.Gpb_Busqueda.Controls.Add(Me.Imprimir)
        Me.Gpb_Busqueda.Controls.Add(Me.Label3)
        Me.Gpb_Busqueda.Controls.Add(Me.Gpb_Listado)
        Me.Gpb_Busqueda.Controls.Add(Me.Dtp_Fecha)
        Me.Gpb_Busqueda.Controls.Add(Me.Verificaciones_Inventario)
        Me.Gpb_Busqueda.Controls.Add(Me.Label1)
        Me.Gpb_Busqueda.Location = New System.Drawing.Point(1024, 18)
        Me.Gpb_Busqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Busqueda.Name = "Gpb_Busqueda"
        Me.Gpb_Busqueda.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Busqueda.Size = New System.Drawing.Size(741, 437)
        Me.Gpb_Busqueda.TabIndex = 103
        Me.Gpb_Busqueda.TabStop = False
        Me.Gpb_Busqueda.Text = "Parametros de Busqueda de Reportes"
        '
        'Txt_Daños_Dia
        '
        Me.Txt_Daños_Dia.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Daños_Dia.Location = New System.Drawing.Point(498, 278)
        Me.Txt_Daños_Dia.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Daños_Dia.Name = "Txt_Daños_Dia"
        Me.Txt_Daños_Dia.Size = New System.Drawing.Size(236, 35)
        Me.Txt_Daños_Dia.TabIndex = 105
        Me.Txt_Daños_Dia.Visible = False
        '
        'Imprimir
        '
        Me.Imprimir.Enabled = False
        Me.Imprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Imprimir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Imprimir.Location = New System.Drawing.Point(400, 352)
        Me.Imprimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(148, 52)
        Me.Imprimir.TabIndex = 106
        Me.Imprimir.Text = "Imprimir"
        Me.Imprimir.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(328, 278)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(246, 35)
        Me.Label3.TabIndex = 106
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Total Daños:        "
        Me.Label3.Visible = False
        '
        'Gpb_Listado
        '
        Me.Gpb_Listado.Controls.Add(Me.Cargar)
        Me.Gpb_Listado.Controls.Add(Me.Cargar_Ajustes)
        Me.Gpb_Listado.Location = New System.Drawing.Point(9, 328)
        Me.Gpb_Listado.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Listado.Name = "Gpb_Listado"
        Me.Gpb_Listado.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Listado.Size = New System.Drawing.Size(368, 94)
        Me.Gpb_Listado.TabIndex = 106
        Me.Gpb_Listado.TabStop = False
        Me.Gpb_Listado.Text = "Cargar Listado"
        '
        'Cargar
        '
        Me.Cargar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cargar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cargar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cargar.Location = New System.Drawing.Point(24, 25)
        Me.Cargar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cargar.Name = "Cargar"
        Me.Cargar.Size = New System.Drawing.Size(148, 52)
        Me.Cargar.TabIndex = 104
        Me.Cargar.Text = "Completo"
        Me.Cargar.UseVisualStyleBackColor = True
        '
        'Cargar_Ajustes
        '
        Me.Cargar_Ajustes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cargar_Ajustes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cargar_Ajustes.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cargar_Ajustes.Location = New System.Drawing.Point(200, 25)
        Me.Cargar_Ajustes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cargar_Ajustes.Name = "Cargar_Ajustes"
        Me.Cargar_Ajustes.Size = New System.Drawing.Size(148, 52)
        Me.Cargar_Ajustes.TabIndex = 105
        Me.Cargar_Ajustes.Text = "Ajustes"
        Me.Cargar_Ajustes.UseVisualStyleBackColor = True
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(111, 46)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(172, 35)
        Me.Dtp_Fecha.TabIndex = 104
        '
        'Verificaciones_Inventario
        '
        Me.Verificaciones_Inventario.AllowUserToAddRows = False
        Me.Verificaciones_Inventario.AllowUserToDeleteRows = False
        Me.Verificaciones_Inventario.AllowUserToResizeRows = False
        Me.Verificaciones_Inventario.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Verificaciones_Inventario.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle14
        Me.Verificaciones_Inventario.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Verificaciones_Inventario.DefaultCellStyle = DataGridViewCellStyle15
        Me.Verificaciones_Inventario.Location = New System.Drawing.Point(9, 115)
        Me.Verificaciones_Inventario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Verificaciones_Inventario.MultiSelect = False
        Me.Verificaciones_Inventario.Name = "Verificaciones_Inventario"
        Me.Verificaciones_Inventario.ReadOnly = True
        Me.Verificaciones_Inventario.RowHeadersVisible = False
        Me.Verificaciones_Inventario.RowHeadersWidth = 62
        Me.Verificaciones_Inventario.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Verificaciones_Inventario.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Verificaciones_Inventario.Size = New System.Drawing.Size(723, 203)
        Me.Verificaciones_Inventario.TabIndex = 104
        '
        'Filtrar
        '
        Me.Filtrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Filtrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Filtrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Filtrar.Location = New System.Drawing.Point(358, 21)
        Me.Filtrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Filtrar.Name = "Filtrar"
        Me.Filtrar.Size = New System.Drawing.Size(148, 43)
        Me.Filtrar.TabIndex = 104
        Me.Filtrar.Text = "Filtrar"
        Me.Filtrar.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Txt_Filtro)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Filtrar)
        Me.GroupBox2.Location = New System.Drawing.Point(1024, 466)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(741, 154)
        Me.GroupBox2.TabIndex = 105
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Parametros de Filtro"
        Me.GroupBox2.Visible = False
        '
        'HojaImpresion
        '
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(1033, 654)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(90, 39)
        Me.Button1.TabIndex = 105
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'BtnDescargarInventarioWeb
        '
        Me.BtnDescargarInventarioWeb.Enabled = False
        Me.BtnDescargarInventarioWeb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnDescargarInventarioWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.BtnDescargarInventarioWeb.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnDescargarInventarioWeb.Location = New System.Drawing.Point(320, 811)
        Me.BtnDescargarInventarioWeb.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.BtnDescargarInventarioWeb.Name = "BtnDescargarInventarioWeb"
        Me.BtnDescargarInventarioWeb.Size = New System.Drawing.Size(200, 43)
        Me.BtnDescargarInventarioWeb.TabIndex = 106
        Me.BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"
        Me.BtnDescargarInventarioWeb.UseVisualStyleBackColor = True
        '
        'FrmVerificacion_Inventario
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.Controls.Add(Me.BtnDescargarInventarioWeb)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Gpb_Busqueda)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Inventario)
        Me.Controls.Add(Me.Verificar)
        Me.Controls.Add(Me.Cmb_Caja)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "FrmVerificacion_Inventario"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Verificacion Inventario"
        CType(Me.Inventario, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Busqueda.ResumeLayout(False)
        Me.Gpb_Busqueda.PerformLayout()
        Me.Gpb_Listado.ResumeLayout(False)
        CType(Me.Verificaciones_Inventario, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Cmb_Caja As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Filtro As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Verificar As Button
    Friend WithEvents Inventario As DataGridView
    Friend WithEvents Confirmar As Button
    Friend WithEvents Gpb_Busqueda As GroupBox
    Friend WithEvents Verificaciones_Inventario As DataGridView
    Friend WithEvents Cargar As Button
    Friend WithEvents Dtp_Fecha As DateTimePicker
    Friend WithEvents Gpb_Listado As GroupBox
    Friend WithEvents Cargar_Ajustes As Button
    Friend WithEvents Filtrar As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Imprimir As Button
    Friend WithEvents HojaImpresion As System.Drawing.Printing.PrintDocument
    Friend WithEvents Label3 As Label
    Friend WithEvents Txt_Daños_Dia As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents BtnDescargarInventarioWeb As Button
End Class
