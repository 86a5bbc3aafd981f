<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmInventarioHubV15
    Inherits Callavia.FrmBaseListadoVisual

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
        ' Form base (modo listado-detalle vía FrmBaseListadoVisual)
        Me.SuspendLayout()
        '
        'FrmInventarioHubV15
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmInventarioHubV15"
        Me.ResumeLayout(False)

    End Sub

    ' ── V1.5: Controles del HUB de Insumos (se construyen en código) ─────────────
    Private Cmb_Insumo As System.Windows.Forms.ComboBox
    Private Dtp_Fecha As System.Windows.Forms.DateTimePicker
    Private Dtp_FechaFin As System.Windows.Forms.DateTimePicker
    Private Dtp_HistDesde As System.Windows.Forms.DateTimePicker
    Private Dtp_HistHasta As System.Windows.Forms.DateTimePicker
    Private Grid_Historial As System.Windows.Forms.DataGridView
    Private LblEntradasValor As System.Windows.Forms.Label
    Private LblSalidasValor As System.Windows.Forms.Label
    Private LblConsumoValor As System.Windows.Forms.Label
    Private LblServicioValor As System.Windows.Forms.Label
    Private Grid_Danos As System.Windows.Forms.DataGridView
    Private LblTotalDanosFooter As System.Windows.Forms.Label
    Private Dtp_DanosMes As System.Windows.Forms.DateTimePicker
    Private Grid_Kardex As System.Windows.Forms.DataGridView
    Private LblKardexHint As System.Windows.Forms.Label
    Private Grid_Empaques As System.Windows.Forms.DataGridView
    Private LblEmpaquesFooter As System.Windows.Forms.Label
    Private Dtp_EmpaquesMes As System.Windows.Forms.DateTimePicker
End Class
