<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmClientesV15
    Inherits FrmBaseListadoVisual

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Private tblInf As TableLayoutPanel
    Private tblNotas As TableLayoutPanel
    Private TxtNombre As TextBox
    Private TxtIdDoc As TextBox
    Private DtpFechaNac As DateTimePicker
    Private TxtTelefono As TextBox
    Private TxtDireccion As TextBox
    Private TxtAnexo As TextBox
    Private TxtCorreo As TextBox

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ' 
        ' FrmClientesV15
        ' 
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmClientesV15"
        Me.ResumeLayout(False)
    End Sub
End Class
