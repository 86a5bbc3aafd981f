<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmInventario
    Inherits Callavia.DpiFormBaseOptimized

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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Historial = New System.Windows.Forms.DataGridView()
        Me.Insumos = New System.Windows.Forms.DataGridView()
        Me.Asignados = New System.Windows.Forms.DataGridView()
        Me.Movimientos = New System.Windows.Forms.DataGridView()
        Me.Mtp_Fecha = New System.Windows.Forms.MonthCalendar()
        Me.Salidas = New System.Windows.Forms.DataGridView()
        Me.Daños = New System.Windows.Forms.DataGridView()
        Me.Dep = New System.Windows.Forms.Button()
        Me.Txt_Costo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Cmb_Producto = New System.Windows.Forms.ComboBox()
        Me.Crear = New System.Windows.Forms.Button()
        Me.Cargar = New System.Windows.Forms.Button()
        Me.Fisico = New System.Windows.Forms.DataGridView()
        Me.Gpb_Crear_Planilla = New System.Windows.Forms.GroupBox()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Inicial = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Examinar = New System.Windows.Forms.Button()
        Me.Txt_Ruta_Carpeta = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Gpb_Cargar_Planilla = New System.Windows.Forms.GroupBox()
        Me.Examinar_Planilla = New System.Windows.Forms.Button()
        Me.Txt_Ruta_Archivo = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Txt_Daños = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Historial_Insumo = New System.Windows.Forms.Button()
        Me.Calcular_Costo_Inventario = New System.Windows.Forms.Button()
        CType(Me.Historial, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Insumos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Asignados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Movimientos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Salidas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Daños, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Fisico, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Gpb_Crear_Planilla.SuspendLayout()
        Me.Gpb_Cargar_Planilla.SuspendLayout()
        Me.SuspendLayout()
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
        'Historial
        '
        Me.Historial.AllowUserToAddRows = False
        Me.Historial.AllowUserToDeleteRows = False
        Me.Historial.AllowUserToResizeColumns = False
        Me.Historial.AllowUserToResizeRows = False
        Me.Historial.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Historial.BackgroundColor = System.Drawing.Color.White
        Me.Historial.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Historial.DefaultCellStyle = DataGridViewCellStyle1
        Me.Historial.Location = New System.Drawing.Point(1756, 5)
        Me.Historial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Historial.MultiSelect = False
        Me.Historial.Name = "Historial"
        Me.Historial.ReadOnly = True
        Me.Historial.RowHeadersVisible = False
        Me.Historial.RowHeadersWidth = 62
        Me.Historial.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Historial.Size = New System.Drawing.Size(344, 215)
        Me.Historial.TabIndex = 6
        Me.Historial.Visible = False
        '
        'Insumos
        '
        Me.Insumos.AllowUserToAddRows = False
        Me.Insumos.AllowUserToDeleteRows = False
        Me.Insumos.AllowUserToResizeColumns = False
        Me.Insumos.AllowUserToResizeRows = False
        Me.Insumos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Insumos.BackgroundColor = System.Drawing.Color.White
        Me.Insumos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Insumos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Insumos.Location = New System.Drawing.Point(396, 5)
        Me.Insumos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Insumos.Name = "Insumos"
        Me.Insumos.ReadOnly = True
        Me.Insumos.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Insumos.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Insumos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
        Me.Insumos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Insumos.Size = New System.Drawing.Size(812, 774)
        Me.Insumos.TabIndex = 6
        '
        'Asignados
        '
        Me.Asignados.AllowUserToAddRows = False
        Me.Asignados.AllowUserToDeleteRows = False
        Me.Asignados.BackgroundColor = System.Drawing.Color.White
        Me.Asignados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Asignados.DefaultCellStyle = DataGridViewCellStyle4
        Me.Asignados.Location = New System.Drawing.Point(1756, 400)
        Me.Asignados.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Asignados.Name = "Asignados"
        Me.Asignados.ReadOnly = True
        Me.Asignados.RowHeadersWidth = 62
        Me.Asignados.Size = New System.Drawing.Size(344, 131)
        Me.Asignados.TabIndex = 6
        Me.Asignados.Visible = False
        '
        'Movimientos
        '
        Me.Movimientos.AllowUserToAddRows = False
        Me.Movimientos.AllowUserToDeleteRows = False
        Me.Movimientos.BackgroundColor = System.Drawing.Color.White
        Me.Movimientos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Movimientos.DefaultCellStyle = DataGridViewCellStyle5
        Me.Movimientos.Location = New System.Drawing.Point(1756, 229)
        Me.Movimientos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Movimientos.Name = "Movimientos"
        Me.Movimientos.ReadOnly = True
        Me.Movimientos.RowHeadersWidth = 62
        Me.Movimientos.Size = New System.Drawing.Size(344, 162)
        Me.Movimientos.TabIndex = 6
        Me.Movimientos.Visible = False
        '
        'Mtp_Fecha
        '
        Me.Mtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Mtp_Fecha.Location = New System.Drawing.Point(12, 5)
        Me.Mtp_Fecha.Margin = New System.Windows.Forms.Padding(14)
        Me.Mtp_Fecha.MinDate = New Date(2018, 5, 23, 0, 0, 0, 0)
        Me.Mtp_Fecha.Name = "Mtp_Fecha"
        Me.Mtp_Fecha.TabIndex = 10
        '
        'Salidas
        '
        Me.Salidas.AllowUserToAddRows = False
        Me.Salidas.AllowUserToDeleteRows = False
        Me.Salidas.AllowUserToResizeColumns = False
        Me.Salidas.AllowUserToResizeRows = False
        Me.Salidas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Salidas.BackgroundColor = System.Drawing.Color.White
        Me.Salidas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Salidas.DefaultCellStyle = DataGridViewCellStyle6
        Me.Salidas.Location = New System.Drawing.Point(1216, 5)
        Me.Salidas.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Salidas.MultiSelect = False
        Me.Salidas.Name = "Salidas"
        Me.Salidas.ReadOnly = True
        Me.Salidas.RowHeadersVisible = False
        Me.Salidas.RowHeadersWidth = 62
        Me.Salidas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Salidas.Size = New System.Drawing.Size(546, 417)
        Me.Salidas.TabIndex = 11
        '
        'Daños
        '
        Me.Daños.AllowUserToAddRows = False
        Me.Daños.AllowUserToDeleteRows = False
        Me.Daños.AllowUserToResizeColumns = False
        Me.Daños.AllowUserToResizeRows = False
        Me.Daños.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Daños.BackgroundColor = System.Drawing.Color.White
        Me.Daños.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Daños.DefaultCellStyle = DataGridViewCellStyle7
        Me.Daños.Location = New System.Drawing.Point(1218, 432)
        Me.Daños.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Daños.MultiSelect = False
        Me.Daños.Name = "Daños"
        Me.Daños.ReadOnly = True
        Me.Daños.RowHeadersVisible = False
        Me.Daños.RowHeadersWidth = 62
        Me.Daños.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Daños.Size = New System.Drawing.Size(546, 347)
        Me.Daños.TabIndex = 12
        '
        'Dep
        '
        Me.Dep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Dep.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Dep.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Dep.Location = New System.Drawing.Point(74, 775)
        Me.Dep.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dep.Name = "Dep"
        Me.Dep.Size = New System.Drawing.Size(38, 48)
        Me.Dep.TabIndex = 96
        Me.Dep.Text = "Dep"
        Me.Dep.UseVisualStyleBackColor = True
        Me.Dep.Visible = False
        '
        'Txt_Costo
        '
        Me.Txt_Costo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Costo.Location = New System.Drawing.Point(838, 778)
        Me.Txt_Costo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Costo.Name = "Txt_Costo"
        Me.Txt_Costo.Size = New System.Drawing.Size(372, 35)
        Me.Txt_Costo.TabIndex = 99
        Me.Txt_Costo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(500, 778)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(379, 35)
        Me.Label1.TabIndex = 100
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Avaluo Inventario Actual:     "
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(16, 811)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(147, 35)
        Me.Label6.TabIndex = 102
        Me.Label6.Tag = "Titulo Control"
        Me.Label6.Text = "Busqueda"
        Me.Label6.Visible = False
        '
        'Cmb_Producto
        '
        Me.Cmb_Producto.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Producto.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Producto.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Producto.FormattingEnabled = True
        Me.Cmb_Producto.IntegralHeight = False
        Me.Cmb_Producto.Location = New System.Drawing.Point(162, 809)
        Me.Cmb_Producto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Producto.Name = "Cmb_Producto"
        Me.Cmb_Producto.Size = New System.Drawing.Size(373, 37)
        Me.Cmb_Producto.TabIndex = 101
        Me.Cmb_Producto.Visible = False
        '
        'Crear
        '
        Me.Crear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Crear.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Crear.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Crear.Location = New System.Drawing.Point(237, 131)
        Me.Crear.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Crear.Name = "Crear"
        Me.Crear.Size = New System.Drawing.Size(132, 85)
        Me.Crear.TabIndex = 3
        Me.Crear.Text = "Crear"
        Me.Crear.UseVisualStyleBackColor = True
        '
        'Cargar
        '
        Me.Cargar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cargar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cargar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cargar.Location = New System.Drawing.Point(125, 114)
        Me.Cargar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cargar.Name = "Cargar"
        Me.Cargar.Size = New System.Drawing.Size(132, 57)
        Me.Cargar.TabIndex = 1
        Me.Cargar.Text = "Cargar"
        Me.Cargar.UseVisualStyleBackColor = True
        '
        'Fisico
        '
        Me.Fisico.AllowUserToAddRows = False
        Me.Fisico.AllowUserToDeleteRows = False
        Me.Fisico.AllowUserToResizeColumns = False
        Me.Fisico.AllowUserToResizeRows = False
        Me.Fisico.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Fisico.BackgroundColor = System.Drawing.Color.White
        Me.Fisico.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Fisico.DefaultCellStyle = DataGridViewCellStyle8
        Me.Fisico.Location = New System.Drawing.Point(1755, 540)
        Me.Fisico.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Fisico.Name = "Fisico"
        Me.Fisico.ReadOnly = True
        Me.Fisico.RowHeadersVisible = False
        Me.Fisico.RowHeadersWidth = 62
        Me.Fisico.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Fisico.Size = New System.Drawing.Size(546, 135)
        Me.Fisico.TabIndex = 104
        Me.Fisico.Visible = False
        '
        'Gpb_Crear_Planilla
        '
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Txt_Cantidad)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Label4)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Txt_Inicial)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Label2)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Examinar)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Txt_Ruta_Carpeta)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Label5)
        Me.Gpb_Crear_Planilla.Controls.Add(Me.Crear)
        Me.Gpb_Crear_Planilla.Location = New System.Drawing.Point(12, 257)
        Me.Gpb_Crear_Planilla.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Crear_Planilla.Name = "Gpb_Crear_Planilla"
        Me.Gpb_Crear_Planilla.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Crear_Planilla.Size = New System.Drawing.Size(375, 232)
        Me.Gpb_Crear_Planilla.TabIndex = 105
        Me.Gpb_Crear_Planilla.TabStop = False
        Me.Gpb_Crear_Planilla.Text = "Crear Planilla"
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(135, 175)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(92, 35)
        Me.Txt_Cantidad.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(5, 175)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(181, 35)
        Me.Label4.TabIndex = 112
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Cantidad:     "
        '
        'Txt_Inicial
        '
        Me.Txt_Inicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Inicial.Location = New System.Drawing.Point(135, 131)
        Me.Txt_Inicial.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Inicial.Name = "Txt_Inicial"
        Me.Txt_Inicial.Size = New System.Drawing.Size(91, 35)
        Me.Txt_Inicial.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(5, 131)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 35)
        Me.Label2.TabIndex = 110
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Desde:     "
        '
        'Examinar
        '
        Me.Examinar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Examinar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Examinar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Examinar.Location = New System.Drawing.Point(115, 29)
        Me.Examinar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Examinar.Name = "Examinar"
        Me.Examinar.Size = New System.Drawing.Size(147, 43)
        Me.Examinar.TabIndex = 0
        Me.Examinar.Text = "Examinar"
        Me.Examinar.UseVisualStyleBackColor = True
        '
        'Txt_Ruta_Carpeta
        '
        Me.Txt_Ruta_Carpeta.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Ruta_Carpeta.Location = New System.Drawing.Point(79, 82)
        Me.Txt_Ruta_Carpeta.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Ruta_Carpeta.Name = "Txt_Ruta_Carpeta"
        Me.Txt_Ruta_Carpeta.ReadOnly = True
        Me.Txt_Ruta_Carpeta.Size = New System.Drawing.Size(290, 35)
        Me.Txt_Ruta_Carpeta.TabIndex = 106
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(5, 82)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 35)
        Me.Label5.TabIndex = 107
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Ruta:     "
        '
        'Gpb_Cargar_Planilla
        '
        Me.Gpb_Cargar_Planilla.Controls.Add(Me.Examinar_Planilla)
        Me.Gpb_Cargar_Planilla.Controls.Add(Me.Txt_Ruta_Archivo)
        Me.Gpb_Cargar_Planilla.Controls.Add(Me.Label3)
        Me.Gpb_Cargar_Planilla.Controls.Add(Me.Cargar)
        Me.Gpb_Cargar_Planilla.Location = New System.Drawing.Point(12, 492)
        Me.Gpb_Cargar_Planilla.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Cargar_Planilla.Name = "Gpb_Cargar_Planilla"
        Me.Gpb_Cargar_Planilla.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gpb_Cargar_Planilla.Size = New System.Drawing.Size(376, 183)
        Me.Gpb_Cargar_Planilla.TabIndex = 106
        Me.Gpb_Cargar_Planilla.TabStop = False
        Me.Gpb_Cargar_Planilla.Text = "Cargar Planilla"
        '
        'Examinar_Planilla
        '
        Me.Examinar_Planilla.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Examinar_Planilla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Examinar_Planilla.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Examinar_Planilla.Location = New System.Drawing.Point(114, 20)
        Me.Examinar_Planilla.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Examinar_Planilla.Name = "Examinar_Planilla"
        Me.Examinar_Planilla.Size = New System.Drawing.Size(147, 43)
        Me.Examinar_Planilla.TabIndex = 0
        Me.Examinar_Planilla.Text = "Examinar"
        Me.Examinar_Planilla.UseVisualStyleBackColor = True
        '
        'Txt_Ruta_Archivo
        '
        Me.Txt_Ruta_Archivo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Ruta_Archivo.Location = New System.Drawing.Point(80, 68)
        Me.Txt_Ruta_Archivo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Ruta_Archivo.Name = "Txt_Ruta_Archivo"
        Me.Txt_Ruta_Archivo.ReadOnly = True
        Me.Txt_Ruta_Archivo.Size = New System.Drawing.Size(290, 35)
        Me.Txt_Ruta_Archivo.TabIndex = 109
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 68)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(126, 35)
        Me.Label3.TabIndex = 110
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Ruta:     "
        '
        'Imprimir
        '
        Me.Imprimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Imprimir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Imprimir.Location = New System.Drawing.Point(302, 770)
        Me.Imprimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(81, 43)
        Me.Imprimir.TabIndex = 113
        Me.Imprimir.Text = "Formato"
        Me.Imprimir.UseVisualStyleBackColor = True
        Me.Imprimir.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(151, 683)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(225, 25)
        Me.ProgressBar1.TabIndex = 110
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(14, 678)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(375, 35)
        Me.Label10.TabIndex = 111
        Me.Label10.Tag = "Titulo Control"
        Me.Label10.Text = "Progreso:                             "
        '
        'Txt_Daños
        '
        Me.Txt_Daños.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Daños.Location = New System.Drawing.Point(1416, 778)
        Me.Txt_Daños.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Daños.Name = "Txt_Daños"
        Me.Txt_Daños.Size = New System.Drawing.Size(349, 35)
        Me.Txt_Daños.TabIndex = 112
        Me.Txt_Daños.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.White
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(1218, 778)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(249, 35)
        Me.Label7.TabIndex = 113
        Me.Label7.Tag = "Titulo Control"
        Me.Label7.Text = "Costeo Daños:     "
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Historial_Insumo
        '
        Me.Historial_Insumo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Historial_Insumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Historial_Insumo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Historial_Insumo.Location = New System.Drawing.Point(120, 765)
        Me.Historial_Insumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Historial_Insumo.Name = "Historial_Insumo"
        Me.Historial_Insumo.Size = New System.Drawing.Size(147, 43)
        Me.Historial_Insumo.TabIndex = 114
        Me.Historial_Insumo.Text = "Historial"
        Me.Historial_Insumo.UseVisualStyleBackColor = True
        '
        'Calcular_Costo_Inventario
        '
        Me.Calcular_Costo_Inventario.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Calcular_Costo_Inventario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Calcular_Costo_Inventario.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Calcular_Costo_Inventario.Location = New System.Drawing.Point(838, 775)
        Me.Calcular_Costo_Inventario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Calcular_Costo_Inventario.Name = "Calcular_Costo_Inventario"
        Me.Calcular_Costo_Inventario.Size = New System.Drawing.Size(46, 43)
        Me.Calcular_Costo_Inventario.TabIndex = 115
        Me.Calcular_Costo_Inventario.Text = "$"
        Me.Calcular_Costo_Inventario.UseVisualStyleBackColor = True
        Me.Calcular_Costo_Inventario.Visible = False
        '
        'FrmInventario
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1778, 868)
        Me.ControlBox = False
        Me.Controls.Add(Me.Calcular_Costo_Inventario)
        Me.Controls.Add(Me.Imprimir)
        Me.Controls.Add(Me.Historial_Insumo)
        Me.Controls.Add(Me.Txt_Daños)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Gpb_Cargar_Planilla)
        Me.Controls.Add(Me.Gpb_Crear_Planilla)
        Me.Controls.Add(Me.Fisico)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Cmb_Producto)
        Me.Controls.Add(Me.Txt_Costo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Dep)
        Me.Controls.Add(Me.Daños)
        Me.Controls.Add(Me.Salidas)
        Me.Controls.Add(Me.Mtp_Fecha)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Movimientos)
        Me.Controls.Add(Me.Asignados)
        Me.Controls.Add(Me.Insumos)
        Me.Controls.Add(Me.Historial)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmInventario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Inventario"
        CType(Me.Historial, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Insumos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Asignados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Movimientos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Salidas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Daños, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Fisico, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Gpb_Crear_Planilla.ResumeLayout(False)
        Me.Gpb_Crear_Planilla.PerformLayout()
        Me.Gpb_Cargar_Planilla.ResumeLayout(False)
        Me.Gpb_Cargar_Planilla.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cerrar As Button
    Friend WithEvents Historial As DataGridView
    Friend WithEvents Insumos As DataGridView
    Friend WithEvents Asignados As DataGridView
    Friend WithEvents Movimientos As DataGridView
    Friend WithEvents Mtp_Fecha As MonthCalendar
    Friend WithEvents Salidas As DataGridView
    Friend WithEvents Daños As DataGridView
    Friend WithEvents Dep As Button
    Friend WithEvents Txt_Costo As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Cmb_Producto As ComboBox
    Friend WithEvents Crear As Button
    Friend WithEvents Cargar As Button
    Friend WithEvents Fisico As DataGridView
    Friend WithEvents Gpb_Crear_Planilla As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Txt_Ruta_Carpeta As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Examinar As Button
    Friend WithEvents Txt_Cantidad As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Inicial As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Gpb_Cargar_Planilla As GroupBox
    Friend WithEvents Examinar_Planilla As Button
    Friend WithEvents Txt_Ruta_Archivo As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Label10 As Label
    Friend WithEvents Txt_Daños As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Imprimir As Button
    Friend WithEvents Historial_Insumo As Button
    Friend WithEvents Calcular_Costo_Inventario As Button
End Class
