Partial Class FrmNuevoPrestamo
    Inherits System.Windows.Forms.Form

    ' ─── Controles ───────────────────────────────────────────────
    Private CmbArticulo As ComboBox
    Private TxtCliente As TextBox
    Private NudCantidad As NumericUpDown
    Private DtpFechaSalida As DateTimePicker
    Private DtpFechaEsperada As DateTimePicker
    Private TxtObservaciones As TextBox
    Private LblDisponible As Label
    Private BtnRegistrar As Button
    Private BtnCancelar As Button
End Class
