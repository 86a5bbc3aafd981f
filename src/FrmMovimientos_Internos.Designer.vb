<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMovimientos_Internos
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
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Lista_Movimientos = New System.Windows.Forms.DataGridView()
        Me.Gpb_Buqueda = New System.Windows.Forms.GroupBox()
        Me.Cmb_Bus_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Gpb_Filtro = New System.Windows.Forms.GroupBox()
        Me.Nup_Mes = New System.Windows.Forms.NumericUpDown()
        Me.Nup_Año = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Buscar = New System.Windows.Forms.Button()
        Me.Cmb_Bus_Producto = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Activar_Anular = New System.Windows.Forms.Button()
        Me.Cmb_Producto = New System.Windows.Forms.ComboBox()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.Lista_Movimientos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Buqueda.SuspendLayout()
        Me.Gpb_Filtro.SuspendLayout()
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(148, 18)
        Me.Cmb_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(240, 37)
        Me.Cmb_Tipo.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(21, 20)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Tipo:              "
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(579, 131)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(236, 35)
        Me.TextBox1.TabIndex = 96
        Me.TextBox1.Visible = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(404, 131)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(196, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Egresos:        "
        Me.Label2.Visible = False
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(924, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 95
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(885, 131)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 99
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Lista_Movimientos
        '
        Me.Lista_Movimientos.AllowUserToAddRows = False
        Me.Lista_Movimientos.AllowUserToDeleteRows = False
        Me.Lista_Movimientos.AllowUserToResizeRows = False
        Me.Lista_Movimientos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Lista_Movimientos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Lista_Movimientos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Lista_Movimientos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Lista_Movimientos.Location = New System.Drawing.Point(18, 195)
        Me.Lista_Movimientos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Lista_Movimientos.MultiSelect = False
        Me.Lista_Movimientos.Name = "Lista_Movimientos"
        Me.Lista_Movimientos.ReadOnly = True
        Me.Lista_Movimientos.RowHeadersVisible = False
        Me.Lista_Movimientos.RowHeadersWidth = 62
        Me.Lista_Movimientos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Lista_Movimientos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Lista_Movimientos.Size = New System.Drawing.Size(1047, 496)
        Me.Lista_Movimientos.TabIndex = 101
        '
        'Gpb_Buqueda
        '
        Me.Gpb_Buqueda.Controls.Add(Me.Cmb_Bus_Tipo)
        Me.Gpb_Buqueda.Controls.Add(Me.Label7)
        Me.Gpb_Buqueda.Controls.Add(Me.Gpb_Filtro)
        Me.Gpb_Buqueda.Controls.Add(Me.Buscar)
        Me.Gpb_Buqueda.Controls.Add(Me.Cmb_Bus_Producto)
        Me.Gpb_Buqueda.Controls.Add(Me.Label6)
        Me.Gpb_Buqueda.Location = New System.Drawing.Point(18, 755)
        Me.Gpb_Buqueda.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Buqueda.Name = "Gpb_Buqueda"
        Me.Gpb_Buqueda.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Buqueda.Size = New System.Drawing.Size(859, 154)
        Me.Gpb_Buqueda.TabIndex = 102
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
        Me.Cmb_Bus_Tipo.Location = New System.Drawing.Point(350, 92)
        Me.Cmb_Bus_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Bus_Tipo.Name = "Cmb_Bus_Tipo"
        Me.Cmb_Bus_Tipo.Size = New System.Drawing.Size(332, 37)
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
        Me.Label7.Size = New System.Drawing.Size(186, 35)
        Me.Label7.TabIndex = 110
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Tipo:             "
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
        'Cmb_Bus_Producto
        '
        Me.Cmb_Bus_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Bus_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Bus_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Bus_Producto.FormattingEnabled = True
        Me.Cmb_Bus_Producto.IntegralHeight = False
        Me.Cmb_Bus_Producto.Location = New System.Drawing.Point(350, 40)
        Me.Cmb_Bus_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Bus_Producto.Name = "Cmb_Bus_Producto"
        Me.Cmb_Bus_Producto.Size = New System.Drawing.Size(476, 37)
        Me.Cmb_Bus_Producto.Sorted = True
        Me.Cmb_Bus_Producto.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(207, 42)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(173, 35)
        Me.Label6.TabIndex = 31
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Producto:    "
        '
        'Activar_Anular
        '
        Me.Activar_Anular.BackColor = System.Drawing.Color.Silver
        Me.Activar_Anular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Activar_Anular.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Activar_Anular.ForeColor = System.Drawing.Color.Black
        Me.Activar_Anular.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Activar_Anular.Location = New System.Drawing.Point(21, 686)
        Me.Activar_Anular.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Activar_Anular.Name = "Activar_Anular"
        Me.Activar_Anular.Size = New System.Drawing.Size(198, 49)
        Me.Activar_Anular.TabIndex = 103
        Me.Activar_Anular.Text = "Activar/Anular"
        Me.Activar_Anular.UseVisualStyleBackColor = False
        '
        'Cmb_Producto
        '
        Me.Cmb_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Cmb_Producto.FormattingEnabled = True
        Me.Cmb_Producto.IntegralHeight = False
        Me.Cmb_Producto.Location = New System.Drawing.Point(148, 72)
        Me.Cmb_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Producto.Name = "Cmb_Producto"
        Me.Cmb_Producto.Size = New System.Drawing.Size(917, 37)
        Me.Cmb_Producto.Sorted = True
        Me.Cmb_Producto.TabIndex = 104
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.Txt_Cantidad.Location = New System.Drawing.Point(148, 131)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(170, 35)
        Me.Txt_Cantidad.TabIndex = 105
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(18, 131)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(165, 35)
        Me.Label3.TabIndex = 107
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Cantidad:   "
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(18, 74)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(205, 35)
        Me.Label4.TabIndex = 106
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Producto:        "
        '
        'FrmMovimientos_Internos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1074, 959)
        Me.ControlBox = False
        Me.Controls.Add(Me.Cmb_Producto)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Gpb_Buqueda)
        Me.Controls.Add(Me.Activar_Anular)
        Me.Controls.Add(Me.Lista_Movimientos)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cmb_Tipo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMovimientos_Internos"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Movimientos Internos"
        CType(Me.Lista_Movimientos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Buqueda.ResumeLayout(False)
        Me.Gpb_Filtro.ResumeLayout(False)
        CType(Me.Nup_Mes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Nup_Año, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmb_Tipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Confirmar As System.Windows.Forms.Button
    Friend WithEvents Lista_Movimientos As System.Windows.Forms.DataGridView
    Friend WithEvents Gpb_Buqueda As System.Windows.Forms.GroupBox
    Friend WithEvents Cmb_Bus_Tipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Gpb_Filtro As System.Windows.Forms.GroupBox
    Friend WithEvents Nup_Mes As System.Windows.Forms.NumericUpDown
    Friend WithEvents Nup_Año As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Buscar As System.Windows.Forms.Button
    Friend WithEvents Cmb_Bus_Producto As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Activar_Anular As System.Windows.Forms.Button
    Friend WithEvents Cmb_Producto As System.Windows.Forms.ComboBox
    Friend WithEvents Txt_Cantidad As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
