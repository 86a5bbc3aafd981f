<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGestion_Grupos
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
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Cmb_Impresoras = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Txt_Grupo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Cerrar = New System.Windows.Forms.Button()
        Me.Confirmar = New System.Windows.Forms.Button()
        Me.Grupos = New System.Windows.Forms.DataGridView()
        Me.Eliminar = New System.Windows.Forms.Button()
        CType(Me.Grupos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cmb_Impresoras
        '
        Me.Cmb_Impresoras.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.Cmb_Impresoras.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.Cmb_Impresoras.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmb_Impresoras.FormattingEnabled = True
        Me.Cmb_Impresoras.IntegralHeight = False
        Me.Cmb_Impresoras.Location = New System.Drawing.Point(566, 17)
        Me.Cmb_Impresoras.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cmb_Impresoras.Name = "Cmb_Impresoras"
        Me.Cmb_Impresoras.Size = New System.Drawing.Size(254, 37)
        Me.Cmb_Impresoras.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(420, 18)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(269, 35)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Impresora:              "
        '
        'Txt_Grupo
        '
        Me.Txt_Grupo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txt_Grupo.Location = New System.Drawing.Point(158, 18)
        Me.Txt_Grupo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Txt_Grupo.Name = "Txt_Grupo"
        Me.Txt_Grupo.Size = New System.Drawing.Size(254, 35)
        Me.Txt_Grupo.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 18)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(170, 35)
        Me.Label2.TabIndex = 97
        Me.Label2.Text = "Grupo:        "
        '
        'Cerrar
        '
        Me.Cerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cerrar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Cerrar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Cerrar.Location = New System.Drawing.Point(915, 906)
        Me.Cerrar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cerrar.Name = "Cerrar"
        Me.Cerrar.Size = New System.Drawing.Size(141, 43)
        Me.Cerrar.TabIndex = 5
        Me.Cerrar.Text = "Cerrar"
        Me.Cerrar.UseVisualStyleBackColor = True
        '
        'Confirmar
        '
        Me.Confirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Confirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Confirmar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Confirmar.Location = New System.Drawing.Point(894, 14)
        Me.Confirmar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Confirmar.Name = "Confirmar"
        Me.Confirmar.Size = New System.Drawing.Size(171, 43)
        Me.Confirmar.TabIndex = 2
        Me.Confirmar.Text = "Confirmar"
        Me.Confirmar.UseVisualStyleBackColor = True
        '
        'Grupos
        '
        Me.Grupos.AllowUserToAddRows = False
        Me.Grupos.AllowUserToDeleteRows = False
        Me.Grupos.AllowUserToResizeRows = False
        Me.Grupos.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grupos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.Grupos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Grupos.DefaultCellStyle = DataGridViewCellStyle10
        Me.Grupos.Location = New System.Drawing.Point(12, 137)
        Me.Grupos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Grupos.MultiSelect = False
        Me.Grupos.Name = "Grupos"
        Me.Grupos.ReadOnly = True
        Me.Grupos.RowHeadersVisible = False
        Me.Grupos.RowHeadersWidth = 62
        Me.Grupos.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.Grupos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grupos.Size = New System.Drawing.Size(1044, 404)
        Me.Grupos.TabIndex = 3
        '
        'Eliminar
        '
        Me.Eliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Eliminar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Eliminar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Eliminar.Location = New System.Drawing.Point(12, 540)
        Me.Eliminar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Eliminar.Name = "Eliminar"
        Me.Eliminar.Size = New System.Drawing.Size(132, 43)
        Me.Eliminar.TabIndex = 4
        Me.Eliminar.Text = "Eliminar"
        Me.Eliminar.UseVisualStyleBackColor = True
        '
        'FrmGestion_Grupos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1078, 963)
        Me.Text = "Gestion Grupos"
        Me.ControlBox = False
        Me.Controls.Add(Me.Eliminar)
        Me.Controls.Add(Me.Grupos)
        Me.Controls.Add(Me.Confirmar)
        Me.Controls.Add(Me.Cmb_Impresoras)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Txt_Grupo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Cerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmGestion_Grupos"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.Grupos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Cmb_Impresoras As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Txt_Grupo As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Cerrar As Button
    Friend WithEvents Confirmar As Button
    Friend WithEvents Grupos As DataGridView
    Friend WithEvents Eliminar As Button
End Class
