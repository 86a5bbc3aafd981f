<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfiguracion_Inventario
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Item = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Cantidad = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Configuraciones = New System.Windows.Forms.DataGridView()
        Me.Cmb_Insumo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Eliminar = New System.Windows.Forms.Button()
        Me.Cmb_Tipo = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Gestion = New System.Windows.Forms.Button()
        CType(Me.Configuraciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmb_Item
        '
        Me.Cmb_Item.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Item.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Item.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Item.FormattingEnabled = True
        Me.Cmb_Item.IntegralHeight = False
        Me.Cmb_Item.Location = New System.Drawing.Point(132, 72)
        Me.Cmb_Item.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Item.Name = "Cmb_Item"
        Me.Cmb_Item.Size = New System.Drawing.Size(631, 37)
        Me.Cmb_Item.Sorted = True
        Me.Cmb_Item.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 74)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Tag = "Titulo Control"
        Me.Label1.Text = "Item:              "
        '
        'Txt_Cantidad
        '
        Me.Txt_Cantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Cantidad.Location = New System.Drawing.Point(693, 120)
        Me.Txt_Cantidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Cantidad.Name = "Txt_Cantidad"
        Me.Txt_Cantidad.Size = New System.Drawing.Size(70, 35)
        Me.Txt_Cantidad.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(550, 120)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(205, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Tag = "Titulo Control"
        Me.Label2.Text = "Cantidad:        "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(917, 887)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 6
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(887, 112)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 4
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Configuraciones
        '
        Me.Configuraciones.AllowUserToAddRows = False
        Me.Configuraciones.AllowUserToDeleteRows = False
        Me.Configuraciones.AllowUserToResizeRows = False
        Me.Configuraciones.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Configuraciones.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Configuraciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Configuraciones.DefaultCellStyle = DataGridViewCellStyle2
        Me.Configuraciones.Location = New System.Drawing.Point(18, 169)
        Me.Configuraciones.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Configuraciones.MultiSelect = False
        Me.Configuraciones.Name = "Configuraciones"
        Me.Configuraciones.ReadOnly = True
        Me.Configuraciones.RowHeadersVisible = False
        Me.Configuraciones.RowHeadersWidth = 62
        Me.Configuraciones.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Configuraciones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Configuraciones.Size = New System.Drawing.Size(1040, 713)
        Me.Configuraciones.TabIndex = 5
        '
        'Cmb_Insumo
        '
        Me.Cmb_Insumo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Insumo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Insumo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Insumo.FormattingEnabled = True
        Me.Cmb_Insumo.IntegralHeight = False
        Me.Cmb_Insumo.Location = New System.Drawing.Point(132, 122)
        Me.Cmb_Insumo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Insumo.Name = "Cmb_Insumo"
        Me.Cmb_Insumo.Size = New System.Drawing.Size(374, 37)
        Me.Cmb_Insumo.Sorted = True
        Me.Cmb_Insumo.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(18, 123)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(233, 35)
        Me.Label3.TabIndex = 103
        Me.Label3.Tag = "Titulo Control"
        Me.Label3.Text = "Insumo:              "
        '
        'Eliminar
        '
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Eliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Eliminar.Location = New System.Drawing.Point(18, 887)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(171, 43)
        Me.Eliminar.TabIndex = 7
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = True
        '
        'Cmb_Tipo
        '
        Me.Cmb_Tipo.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Tipo.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Tipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Tipo.FormattingEnabled = True
        Me.Cmb_Tipo.IntegralHeight = False
        Me.Cmb_Tipo.Location = New System.Drawing.Point(132, 21)
        Me.Cmb_Tipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Tipo.Name = "Cmb_Tipo"
        Me.Cmb_Tipo.Size = New System.Drawing.Size(184, 37)
        Me.Cmb_Tipo.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(18, 22)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(194, 35)
        Me.Label4.TabIndex = 105
        Me.Label4.Tag = "Titulo Control"
        Me.Label4.Text = "Tipo:              "
        '
        'Gestion
        '
        Me.Gestion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Gestion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Gestion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Gestion.Location = New System.Drawing.Point(338, 18)
        Me.Gestion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Gestion.Name = "Gestion"
        Me.Gestion.Size = New System.Drawing.Size(171, 43)
        Me.Gestion.TabIndex = 106
        Me.Gestion.Text = "Gestion"
        Me.Gestion.UseVisualStyleBackColor = True
        Me.Gestion.Visible = False
        '
        'FrmConfiguracion_Inventario
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1074, 959)
        Me.ControlBox = False
        Me.Controls.Add(Me.Gestion)
        Me.Controls.Add(Me.Configuraciones)
        Me.Controls.Add(Me.Cmb_Tipo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Cmb_Insumo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cmb_Item)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Cantidad)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfiguracion_Inventario"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuracion de Inventario"
        CType(Me.Configuraciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cmb_Item As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Cantidad As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Confirmar As Button
    Friend WithEvents Configuraciones As DataGridView
    Friend WithEvents Cmb_Insumo As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Eliminar As Button
    Friend WithEvents Cmb_Tipo As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Gestion As Button
End Class
