<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmIngresosV15
    Inherits Callavia.FrmBaseListadoVisual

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
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmIngresosV15"
        Me.ResumeLayout(False)
    End Sub

    Private tblDatos As TableLayoutPanel
    Private TxtFecha As TextBox
    Private TxtHora As TextBox
    Private TxtCliente As TextBox
    Private TxtSubtotal As TextBox
    Private TxtTotal As TextBox
    Private CmbMedioPago As ComboBox
    Private BtnEditarMetodo As Button
    Private TxtEstado As TextBox
    Private TxtUsuario As TextBox
    Private TxtTipoVenta As TextBox
    Private dgvHistorial As DataGridView
    Private lblHistorialHint As Label
    Private BtnAnularVenta As Button
    Private BtnActivarVenta As Button
    Private BtnImprimirCopia As Button
    Private dgvDetalleFactura As DataGridView
    Private RdbEstadoFactura As RadioButton
    Private RdbEstadoProducto As RadioButton
End Class
