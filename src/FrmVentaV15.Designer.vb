Partial Class FrmVentaV15
    Inherits System.Windows.Forms.Form

    Friend PanelBarcode As FlowLayoutPanel
    Private TxtBarcode As TextBox
    Private LblBarcodeUltimo As Label
    Private TxtBuscar As TextBox
    Friend PanelCinta As FlowLayoutPanel
    Private NudCantidad As NumericUpDown
    Friend CmbNivel As ComboBox
    Friend LblNivel As Label
    Private TxtPrecioBox As TextBox
    Private FlowChips As FlowLayoutPanel
    Private FlowProductos As FlowLayoutPanel
    Private _lstAutocomplete As ListBox
    Private LblTituloPedido As Label
    Private GridPedido As DataGridView
    Private LblItems As Label
    Friend PanelCliente As Panel
    Private TxtTelefono As TextBox
    Private TxtCliente As TextBox
    Friend PanelNota As Panel
    Private TxtNota As TextBox
    Friend PanelModos As FlowLayoutPanel
    Friend PanelDomicilio As Panel
    Private TxtDireccion As TextBox
    Private CmbMetodo As ComboBox
    Private LblSubtotalVal As Label
    Friend PanelPropina As Panel
    Private TxtPropina As TextBox
    Private LblTotalVal As Label
    Private TxtRecibido As TextBox
    Private LblCambioVal As Label
    Private PanelMultiple As Panel
    Private PanelCredito As Panel
    Private LblClienteCredito As Label
    Private BtnClienteBuscar As Button
    Private TxtMultiEfectivo As TextBox
    Private TxtMultiTransfer As TextBox
    Private ChkFactura As CheckBox
    Private ChkOrden As CheckBox
    Private BtnComandaOrden As Button
    Private BtnComandaMas As Button
End Class
