<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmArticulosAlquilerV15
    Inherits Callavia.FrmBaseListadoVisual

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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

    Private Txt_Codigo As TextBox
    Private Txt_Nombre As TextBox
    Private Txt_CantidadTotal As TextBox
    Private Txt_Disponible As TextBox
    Private Txt_CostoAlquiler As TextBox
    Private Cmb_Periodo As ComboBox
    Private Cmb_Activo As ComboBox
    Private pbArticulo As PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FrmArticulosAlquilerV15
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmArticulosAlquilerV15"
        Me.ResumeLayout(False)

    End Sub
End Class
