<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVentas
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

    Friend WithEvents Cmb_Producto As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Txt_Cantidad As System.Windows.Forms.TextBox
    Friend WithEvents Txt_Precio As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Ordenes As System.Windows.Forms.DataGridView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Txt_Total As System.Windows.Forms.TextBox
    Friend WithEvents Registrar As System.Windows.Forms.Button
    Friend WithEvents Cerrar As System.Windows.Forms.Button
    Friend WithEvents Eliminar_Todo As System.Windows.Forms.Button
    Friend WithEvents Imprimir_Factura As System.Windows.Forms.CheckBox
    Friend WithEvents Imprimir_Orden As System.Windows.Forms.CheckBox
    Friend WithEvents HojaImpresion As System.Drawing.Printing.PrintDocument
    Friend WithEvents HojaImpresion2 As System.Drawing.Printing.PrintDocument
    Friend WithEvents Anotaciones As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Direccion As System.Windows.Forms.TextBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents Eliminar As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Solo_Orden As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Txt_Inventario As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Txt_Modelo As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Cmb_Tecnico As System.Windows.Forms.ComboBox
    Friend WithEvents Txt_Placa As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Confirmar As System.Windows.Forms.Button
    Friend WithEvents Gpb_Moto As System.Windows.Forms.GroupBox
    Friend WithEvents Eliminar_Datos As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Txt_ID As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Txt_Codigo As System.Windows.Forms.TextBox
    Friend WithEvents Cmb_Precio As System.Windows.Forms.ComboBox
    Friend WithEvents Gpb_Cliente As System.Windows.Forms.GroupBox
    Friend WithEvents Cmb_Dato As System.Windows.Forms.ComboBox
    Friend WithEvents Cmb_TCliente As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Txt_Cliente As System.Windows.Forms.TextBox
    Friend WithEvents Cliente_Nuevo As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Pre_Venta As System.Windows.Forms.Button
    Friend WithEvents Tlt_Cantidad As System.Windows.Forms.ToolTip
    Friend WithEvents Tlt_Preventa As System.Windows.Forms.ToolTip
    Friend WithEvents Nup_Ordenes As System.Windows.Forms.NumericUpDown
    Friend WithEvents Orden_Unica As System.Windows.Forms.Button
    Friend WithEvents HojaImpresion3 As System.Drawing.Printing.PrintDocument
    Friend WithEvents Orden_Online As System.Windows.Forms.Button
    Friend WithEvents Gpb_Imprimir As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_LLevar As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Mesa As System.Windows.Forms.RadioButton
    Friend WithEvents Rdb_Domicilio As System.Windows.Forms.RadioButton
    Friend WithEvents Txt_Telefono As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Gpb_Venta As System.Windows.Forms.GroupBox
    Friend WithEvents Rdb_Recoger As System.Windows.Forms.RadioButton
    Friend WithEvents Adicion_Orden As System.Windows.Forms.Button
    Friend WithEvents Separar As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button

    Private _cartaRenderer As CartaFacturaRenderer
End Class
