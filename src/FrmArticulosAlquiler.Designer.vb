Partial Class FrmArticulosAlquiler
    Inherits System.Windows.Forms.Form

    Private Grid            As DataGridView
    Private BtnNuevo        As Button
    Private BtnGuardar      As Button
    Private BtnEliminar     As Button
    Private BtnRefrescar    As Button
    Private TxtCodigo       As TextBox
    Private TxtNombre       As TextBox
    Private NudTotal        As NumericUpDown
    Private NudDisponible   As NumericUpDown
    Private NudCosto        As NumericUpDown
    Private CmbPeriodo      As ComboBox
    Private ChkActivo       As CheckBox
    Private PnlDetalle      As Panel
End Class
