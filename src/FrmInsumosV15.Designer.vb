<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmInsumosV15
    Inherits Callavia.FrmBaseListadoVisual

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FrmInsumosV15
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmInsumosV15"
        Me.ResumeLayout(False)

    End Sub

    Private Txt_Insumo As System.Windows.Forms.TextBox
    Private Txt_Costo As System.Windows.Forms.TextBox
    Private Cmb_Grupo As System.Windows.Forms.ComboBox
    Private pbInsumo As System.Windows.Forms.PictureBox
    Private Txt_CantidadPorUnidad As System.Windows.Forms.TextBox
    Private Txt_UmbralDiscrepancia As System.Windows.Forms.TextBox
    Private Cmb_UnidadConteo As System.Windows.Forms.ComboBox
    Private Txt_SubEstadosConfig As System.Windows.Forms.TextBox
    Private _tblBasico As System.Windows.Forms.TableLayoutPanel
    Private _tblConfig As System.Windows.Forms.TableLayoutPanel
End Class
