<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProductosV15
    Inherits FrmBaseListadoVisual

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

    ' Controles principales usados por el form
    Private Txt_Producto As System.Windows.Forms.TextBox
    Private Txt_Precio As System.Windows.Forms.TextBox
    Private Txt_Precio2 As System.Windows.Forms.TextBox
    Private Txt_Precio3 As System.Windows.Forms.TextBox
    Private WithEvents Cmb_Inventario As System.Windows.Forms.ComboBox
    Private Txt_Cantidad As System.Windows.Forms.TextBox
    Private Txt_Costo As System.Windows.Forms.TextBox
    Private WithEvents _cmbSeccion As System.Windows.Forms.ComboBox
    Private _lstCategorias As System.Windows.Forms.CheckedListBox
    Private WithEvents _cmbGrupo As System.Windows.Forms.ComboBox

    ' Tablas para la pestaña Básico (se guardan para recuperarlas después)
    Private _tblBasico As System.Windows.Forms.TableLayoutPanel
    Private _tblConfig As System.Windows.Forms.TableLayoutPanel

    'Método requerido para la compatibilidad con el Diseñador
    'No se puede modificar usando el editor de código.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FrmProductosV15
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "FrmProductosV15"
        Me.ResumeLayout(False)

    End Sub

End Class
