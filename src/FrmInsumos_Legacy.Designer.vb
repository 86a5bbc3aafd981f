<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmInsumos_Legacy
    Inherits DpiFormBaseOptimized

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Agregar = New System.Windows.Forms.Button()
        Me.Lista_Insumos = New System.Windows.Forms.DataGridView()
        Me.Txt_Insumo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Dtp_Fecha = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Dep = New System.Windows.Forms.Button()
        Me.Txt_Costo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Costos = New System.Windows.Forms.DataGridView()
        CType(Me.Lista_Insumos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Costos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cerrar
        '
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cerrar.Location = New System.Drawing.Point(919, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(146, 43)
        Me.Cerrar.TabIndex = 5
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Eliminar
        '
        Me.Eliminar.BackColor = System.Drawing.Color.Silver
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Eliminar.ForeColor = System.Drawing.Color.Black
        Me.Eliminar.Location = New System.Drawing.Point(21, 897)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(146, 43)
        Me.Eliminar.TabIndex = 6
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = False
        '
        'Agregar
        '
        Me.Agregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Agregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Agregar.Location = New System.Drawing.Point(922, 82)
        Me.Agregar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Agregar.Name = "Agregar"
        Me.Agregar.Size = New System.Drawing.Size(134, 49)
        Me.Agregar.TabIndex = 4
        Me.Agregar.Text = "Agregar"
        Me.Agregar.UseVisualStyleBackColor = True
        '
        'Lista_Insumos
        '
        Me.Lista_Insumos.AllowUserToAddRows = False
        Me.Lista_Insumos.AllowUserToDeleteRows = False
        Me.Lista_Insumos.AllowUserToResizeColumns = False
        Me.Lista_Insumos.AllowUserToResizeRows = False
        Me.Lista_Insumos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Lista_Insumos.BackgroundColor = System.Drawing.Color.White
        Me.Lista_Insumos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Lista_Insumos.DefaultCellStyle = DataGridViewCellStyle1
        Me.Lista_Insumos.Location = New System.Drawing.Point(21, 145)
        Me.Lista_Insumos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Lista_Insumos.MultiSelect = False
        Me.Lista_Insumos.Name = "Lista_Insumos"
        Me.Lista_Insumos.RowHeadersVisible = False
        Me.Lista_Insumos.RowHeadersWidth = 62
        Me.Lista_Insumos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Lista_Insumos.Size = New System.Drawing.Size(1035, 742)
        Me.Lista_Insumos.TabIndex = 7
        '
        'Txt_Insumo
        '
        Me.Txt_Insumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Insumo.Location = New System.Drawing.Point(161, 32)
        Me.Txt_Insumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Insumo.Name = "Txt_Insumo"
        Me.Txt_Insumo.Size = New System.Drawing.Size(895, 35)
        Me.Txt_Insumo.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(21, 32)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 35)
        Me.Label1.TabIndex = 7
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Item:"
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(21, 87)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(141, 35)
        Me.Label2.TabIndex = 8
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Cantidad:"
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(162, 87)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(90, 35)
        Me.Txt_Cantidad.TabIndex = 1
        '
        'Dtp_Fecha
        '
        Me.Dtp_Fecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha.Location = New System.Drawing.Point(412, 87)
        Me.Dtp_Fecha.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dtp_Fecha.Name = "Dtp_Fecha"
        Me.Dtp_Fecha.Size = New System.Drawing.Size(130, 35)
        Me.Dtp_Fecha.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(275, 87)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(141, 35)
        Me.Label3.TabIndex = 9
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Fecha:"
        '
        'Dep
        '
        Me.Dep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Dep.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dep.Location = New System.Drawing.Point(201, 906)
        Me.Dep.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Dep.Name = "Dep"
        Me.Dep.Size = New System.Drawing.Size(33, 43)
        Me.Dep.TabIndex = 98
        Me.Dep.Text = "Dep"
        Me.Dep.UseVisualStyleBackColor = True
        Me.Dep.Visible = False
        '
        'Txt_Costo
        '
        Me.Txt_Costo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Costo.Location = New System.Drawing.Point(704, 87)
        Me.Txt_Costo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Costo.Name = "Txt_Costo"
        Me.Txt_Costo.Size = New System.Drawing.Size(200, 35)
        Me.Txt_Costo.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(570, 87)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(141, 35)
        Me.Label4.TabIndex = 10
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Costo:"
        '
        'Costos
        '
        Me.Costos.AllowUserToAddRows = False
        Me.Costos.AllowUserToDeleteRows = False
        Me.Costos.AllowUserToResizeColumns = False
        Me.Costos.AllowUserToResizeRows = False
        Me.Costos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.Costos.BackgroundColor = System.Drawing.Color.White
        Me.Costos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Costos.DefaultCellStyle = DataGridViewCellStyle2
        Me.Costos.Location = New System.Drawing.Point(855, 145)
        Me.Costos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Costos.MultiSelect = False
        Me.Costos.Name = "Costos"
        Me.Costos.RowHeadersVisible = False
        Me.Costos.RowHeadersWidth = 62
        Me.Costos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.Costos.Size = New System.Drawing.Size(201, 742)
        Me.Costos.TabIndex = 11
        Me.Costos.Visible = False
        '
        'FrmInsumos_Legacy
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.ControlBox = False
        Me.Controls.Add(Me.Costos)
        Me.Controls.Add(Me.Txt_Costo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Dep)
        Me.Controls.Add(Me.Dtp_Fecha)
        Me.Controls.Add(Me.Cerrar)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Agregar)
        Me.Controls.Add(Me.Lista_Insumos)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Txt_Insumo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.Name = "FrmInsumos_Legacy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Materia Prima - Insumos"
        CType(Me.Lista_Insumos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Costos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cerrar As Button
    Friend WithEvents Eliminar As Button
    Friend WithEvents Agregar As Button
    Friend WithEvents Lista_Insumos As DataGridView
    Friend WithEvents Txt_Insumo As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Txt_Cantidad As TextBox
    Friend WithEvents Dtp_Fecha As DateTimePicker
    Friend WithEvents Label3 As Label
    Friend WithEvents Dep As Button
    Friend WithEvents Txt_Costo As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Costos As DataGridView
End Class
