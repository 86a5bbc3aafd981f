<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAsignadorMasivoV15
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FrmAsignadorMasivoV15
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmAsignadorMasivoV15"
        Me.ResumeLayout(False)

    End Sub

    Private LblTitulo As System.Windows.Forms.Label
    Friend GridInsumos As System.Windows.Forms.DataGridView
    Friend GridProductos As System.Windows.Forms.DataGridView
    Friend WithEvents BtnAsignar As System.Windows.Forms.Button
    Friend LblEstado As System.Windows.Forms.Label
End Class
