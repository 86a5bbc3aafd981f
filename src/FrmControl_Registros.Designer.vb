<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmControl_Registros
    Inherits System.Windows.Forms.Form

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
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Caja = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Total_Ordenes = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Filtrar = New System.Windows.Forms.Button()
        Me.Ordenes = New System.Windows.Forms.DataGridView()
        Me.Registros = New System.Windows.Forms.DataGridView()
        Me.Txt_Total_Registros = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txt_Diferencia = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Txt_Total_Impresas = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Inconsistencias = New System.Windows.Forms.DataGridView()
        Me.Dtp_Fecha_Registros = New System.Windows.Forms.DateTimePicker()
        Me.Label10 = New System.Windows.Forms.Label()
        CType(Me.Ordenes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Registros, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Inconsistencias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmb_Caja
        '
        Me.Cmb_Caja.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Caja.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Caja.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Caja.FormattingEnabled = True
        Me.Cmb_Caja.IntegralHeight = False
        Me.Cmb_Caja.Location = New System.Drawing.Point(590, 395)
        Me.Cmb_Caja.Name = "Cmb_Caja"
        Me.Cmb_Caja.Size = New System.Drawing.Size(161, 28)
        Me.Cmb_Caja.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(475, 396)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 26)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Caja:              "
        '
        'Txt_Total_Ordenes
        '
        Me.Txt_Total_Ordenes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Ordenes.Location = New System.Drawing.Point(177, 453)
        Me.Txt_Total_Ordenes.Name = "Txt_Total_Ordenes"
        Me.Txt_Total_Ordenes.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Total_Ordenes.TabIndex = 96
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(23, 453)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(194, 26)
        Me.Label2.TabIndex = 97
        Me.Label2.Text = "Total Comandas:        "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(1134, 506)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(94, 28)
        Me.Cerrar.TabIndex = 95
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Filtrar
        '
        Me.Filtrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Filtrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Filtrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Filtrar.Location = New System.Drawing.Point(741, 451)
        Me.Filtrar.Name = "Filtrar"
        Me.Filtrar.Size = New System.Drawing.Size(107, 28)
        Me.Filtrar.TabIndex = 99
        Me.Filtrar.Text = "Filtrar"
        Me.Filtrar.UseVisualStyleBackColor = True
        '
        'Ordenes
        '
        Me.Ordenes.AllowUserToAddRows = False
        Me.Ordenes.AllowUserToDeleteRows = False
        Me.Ordenes.AllowUserToResizeRows = False
        Me.Ordenes.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Ordenes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Ordenes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Ordenes.DefaultCellStyle = DataGridViewCellStyle2
        Me.Ordenes.Location = New System.Drawing.Point(12, 51)
        Me.Ordenes.MultiSelect = False
        Me.Ordenes.Name = "Ordenes"
        Me.Ordenes.ReadOnly = True
        Me.Ordenes.RowHeadersVisible = False
        Me.Ordenes.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Ordenes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Ordenes.Size = New System.Drawing.Size(415, 385)
        Me.Ordenes.TabIndex = 101
        '
        'Registros
        '
        Me.Registros.AllowUserToAddRows = False
        Me.Registros.AllowUserToDeleteRows = False
        Me.Registros.AllowUserToResizeRows = False
        Me.Registros.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Registros.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.Registros.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Registros.DefaultCellStyle = DataGridViewCellStyle4
        Me.Registros.Location = New System.Drawing.Point(433, 51)
        Me.Registros.MultiSelect = False
        Me.Registros.Name = "Registros"
        Me.Registros.ReadOnly = True
        Me.Registros.RowHeadersVisible = False
        Me.Registros.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Registros.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Registros.Size = New System.Drawing.Size(415, 385)
        Me.Registros.TabIndex = 102
        '
        'Txt_Total_Registros
        '
        Me.Txt_Total_Registros.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Registros.Location = New System.Drawing.Point(576, 453)
        Me.Txt_Total_Registros.Name = "Txt_Total_Registros"
        Me.Txt_Total_Registros.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Total_Registros.TabIndex = 103
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(433, 453)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(181, 26)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "Total Registros:        "
        '
        'Txt_Diferencia
        '
        Me.Txt_Diferencia.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Diferencia.Location = New System.Drawing.Point(177, 511)
        Me.Txt_Diferencia.Name = "Txt_Diferencia"
        Me.Txt_Diferencia.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Diferencia.TabIndex = 105
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(23, 511)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(171, 26)
        Me.Label4.TabIndex = 106
        Me.Label4.Text = "Diferencia:              "
        '
        'Txt_Total_Impresas
        '
        Me.Txt_Total_Impresas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Total_Impresas.Location = New System.Drawing.Point(177, 482)
        Me.Txt_Total_Impresas.Name = "Txt_Total_Impresas"
        Me.Txt_Total_Impresas.Size = New System.Drawing.Size(159, 26)
        Me.Txt_Total_Impresas.TabIndex = 107
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(23, 482)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(179, 26)
        Me.Label5.TabIndex = 108
        Me.Label5.Text = "Total Impresas:        "
        '
        'Inconsistencias
        '
        Me.Inconsistencias.AllowUserToAddRows = False
        Me.Inconsistencias.AllowUserToDeleteRows = False
        Me.Inconsistencias.AllowUserToResizeRows = False
        Me.Inconsistencias.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Inconsistencias.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.Inconsistencias.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Inconsistencias.DefaultCellStyle = DataGridViewCellStyle6
        Me.Inconsistencias.Location = New System.Drawing.Point(854, 51)
        Me.Inconsistencias.MultiSelect = False
        Me.Inconsistencias.Name = "Inconsistencias"
        Me.Inconsistencias.ReadOnly = True
        Me.Inconsistencias.RowHeadersVisible = False
        Me.Inconsistencias.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Inconsistencias.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Inconsistencias.Size = New System.Drawing.Size(391, 385)
        Me.Inconsistencias.TabIndex = 109
        '
        'Dtp_Fecha_Registros
        '
        Me.Dtp_Fecha_Registros.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dtp_Fecha_Registros.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.Dtp_Fecha_Registros.Location = New System.Drawing.Point(103, 9)
        Me.Dtp_Fecha_Registros.Name = "Dtp_Fecha_Registros"
        Me.Dtp_Fecha_Registros.Size = New System.Drawing.Size(105, 26)
        Me.Dtp_Fecha_Registros.TabIndex = 111
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(12, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(116, 26)
        Me.Label10.TabIndex = 110
        Me.Label10.Text = "&Fecha:         "
        '
        'FrmControl_Registros
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1249, 537)
        Me.Text = "FrmBase"
        Me.ControlBox = False
        Me.Controls.Add(Me.Dtp_Fecha_Registros)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Inconsistencias)
        Me.Controls.Add(Me.Txt_Total_Impresas)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Txt_Diferencia)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Txt_Total_Registros)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Registros)
        Me.Controls.Add(Me.Ordenes)
        Me.Controls.Add(Me.Filtrar)
        Me.Controls.Add(Me.Cmb_Caja)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Total_Ordenes)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmControl_Registros"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.Ordenes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Registros, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Inconsistencias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmb_Caja As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Total_Ordenes As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Filtrar As Button
    Friend WithEvents Ordenes As DataGridView
    Friend WithEvents Registros As DataGridView
    Friend WithEvents Txt_Total_Registros As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Txt_Diferencia As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Txt_Total_Impresas As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Inconsistencias As DataGridView
    Friend WithEvents Dtp_Fecha_Registros As DateTimePicker
    Friend WithEvents Label10 As Label
End Class
