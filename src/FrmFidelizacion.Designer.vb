<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFidelizacion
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
        Me.Cmb_ID = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Cliente = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Gestionar = New System.Windows.Forms.Button()
        Me.Compras = New System.Windows.Forms.DataGridView()
        Me.Txt_Puntos = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Puntos = New System.Windows.Forms.DataGridView()
        Me.Acumular = New System.Windows.Forms.Button()
        Me.Redimir = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Txt_Puntos_Totales = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Anular = New System.Windows.Forms.Button()
        CType(Me.Compras, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Puntos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cmb_ID
        '
        Me.Cmb_ID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_ID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_ID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_ID.FormattingEnabled = True
        Me.Cmb_ID.IntegralHeight = False
        Me.Cmb_ID.Location = New System.Drawing.Point(124, 12)
        Me.Cmb_ID.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_ID.Name = "Cmb_ID"
        Me.Cmb_ID.Size = New System.Drawing.Size(268, 37)
        Me.Cmb_ID.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 14)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(228, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Cliente:              "
        '
        'Txt_Cliente
        '
        Me.Txt_Cliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cliente.Location = New System.Drawing.Point(140, 25)
        Me.Txt_Cliente.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cliente.Name = "Txt_Cliente"
        Me.Txt_Cliente.ReadOnly = True
        Me.Txt_Cliente.Size = New System.Drawing.Size(391, 35)
        Me.Txt_Cliente.TabIndex = 96
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 25)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(193, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Nombre:        "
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
        Me.Cerrar.TabIndex = 2
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Gestionar
        '
        Me.Gestionar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Gestionar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Gestionar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Gestionar.Location = New System.Drawing.Point(404, 11)
        Me.Gestionar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gestionar.Name = "Gestionar"
        Me.Gestionar.Size = New System.Drawing.Size(153, 43)
        Me.Gestionar.TabIndex = 1
        Me.Gestionar.Text = "Gestionar"
        Me.Gestionar.UseVisualStyleBackColor = True
        '
        'Compras
        '
        Me.Compras.AllowUserToAddRows = False
        Me.Compras.AllowUserToDeleteRows = False
        Me.Compras.AllowUserToResizeRows = False
        Me.Compras.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Compras.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Compras.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Compras.DefaultCellStyle = DataGridViewCellStyle2
        Me.Compras.Location = New System.Drawing.Point(9, 69)
        Me.Compras.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Compras.MultiSelect = False
        Me.Compras.Name = "Compras"
        Me.Compras.ReadOnly = True
        Me.Compras.RowHeadersVisible = False
        Me.Compras.RowHeadersWidth = 62
        Me.Compras.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Compras.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Compras.Size = New System.Drawing.Size(526, 622)
        Me.Compras.TabIndex = 101
        '
        'Txt_Puntos
        '
        Me.Txt_Puntos.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Puntos.Location = New System.Drawing.Point(116, 700)
        Me.Txt_Puntos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Puntos.Name = "Txt_Puntos"
        Me.Txt_Puntos.ReadOnly = True
        Me.Txt_Puntos.Size = New System.Drawing.Size(98, 35)
        Me.Txt_Puntos.TabIndex = 102
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 700)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(179, 35)
        Me.Label3.TabIndex = 103
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Puntos:        "
        '
        'Puntos
        '
        Me.Puntos.AllowUserToAddRows = False
        Me.Puntos.AllowUserToDeleteRows = False
        Me.Puntos.AllowUserToResizeRows = False
        Me.Puntos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Puntos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Puntos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Puntos.DefaultCellStyle = DataGridViewCellStyle4
        Me.Puntos.Location = New System.Drawing.Point(8, 72)
        Me.Puntos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Puntos.MultiSelect = False
        Me.Puntos.Name = "Puntos"
        Me.Puntos.ReadOnly = True
        Me.Puntos.RowHeadersVisible = False
        Me.Puntos.RowHeadersWidth = 62
        Me.Puntos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Puntos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Puntos.Size = New System.Drawing.Size(526, 622)
        Me.Puntos.TabIndex = 104
        '
        'Acumular
        '
        Me.Acumular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Acumular.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Acumular.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Acumular.Location = New System.Drawing.Point(364, 700)
        Me.Acumular.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Acumular.Name = "Acumular"
        Me.Acumular.Size = New System.Drawing.Size(171, 43)
        Me.Acumular.TabIndex = 109
        Me.Acumular.Text = "Acumular"
        Me.Acumular.UseVisualStyleBackColor = True
        '
        'Redimir
        '
        Me.Redimir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Redimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Redimir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Redimir.Location = New System.Drawing.Point(363, 28)
        Me.Redimir.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Redimir.Name = "Redimir"
        Me.Redimir.Size = New System.Drawing.Size(171, 43)
        Me.Redimir.TabIndex = 1
        Me.Redimir.Text = "Redimir"
        Me.Redimir.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 29)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(205, 35)
        Me.Label5.TabIndex = 112
        Me.Label5.Tag = "Titulo Control"
        Me.Label5.Text = "Cantidad:        "
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(135, 29)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(91, 35)
        Me.Txt_Cantidad.TabIndex = 0
        '
        'Txt_Puntos_Totales
        '
        Me.Txt_Puntos_Totales.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Puntos_Totales.Location = New System.Drawing.Point(213, 704)
        Me.Txt_Puntos_Totales.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Puntos_Totales.Name = "Txt_Puntos_Totales"
        Me.Txt_Puntos_Totales.ReadOnly = True
        Me.Txt_Puntos_Totales.Size = New System.Drawing.Size(91, 35)
        Me.Txt_Puntos_Totales.TabIndex = 113
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 704)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(283, 35)
        Me.Label4.TabIndex = 114
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Puntos Totales:        "
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Compras)
        Me.GroupBox1.Controls.Add(Me.Txt_Puntos)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Txt_Cliente)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Acumular)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 86)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(548, 754)
        Me.GroupBox1.TabIndex = 115
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Acumulacion de Puntos"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Anular)
        Me.GroupBox2.Controls.Add(Me.Puntos)
        Me.GroupBox2.Controls.Add(Me.Txt_Cantidad)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Txt_Puntos_Totales)
        Me.GroupBox2.Controls.Add(Me.Redimir)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Location = New System.Drawing.Point(566, 83)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(548, 757)
        Me.GroupBox2.TabIndex = 116
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Redencion de Puntos"
        '
        'Anular
        '
        Me.Anular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Anular.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Anular.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Anular.Location = New System.Drawing.Point(363, 704)
        Me.Anular.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Anular.Name = "Anular"
        Me.Anular.Size = New System.Drawing.Size(171, 43)
        Me.Anular.TabIndex = 110
        Me.Anular.Text = "Anular"
        Me.Anular.UseVisualStyleBackColor = True
        Me.Anular.Visible = False
        '
        'FrmFidelizacion
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1774, 864)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Gestionar)
        Me.Controls.Add(Me.Cmb_ID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFidelizacion"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fidelizacion"
        CType(Me.Compras, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Puntos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Cmb_ID As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Txt_Cliente As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Gestionar As System.Windows.Forms.Button
    Friend WithEvents Compras As System.Windows.Forms.DataGridView
    Friend WithEvents Txt_Puntos As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Puntos As System.Windows.Forms.DataGridView
    Friend WithEvents Acumular As System.Windows.Forms.Button
    Friend WithEvents Redimir As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Txt_Cantidad As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Puntos_Totales As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Anular As System.Windows.Forms.Button
End Class
