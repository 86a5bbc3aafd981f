Partial Class FrmDevolucion
    Inherits Form

    Private GridPrestamos As DataGridView
    Private NudDevuelta As NumericUpDown
    Private NudDanada As NumericUpDown
    Private NudCostoDano As NumericUpDown
    Private TxtObservaciones As TextBox
    Private LblInfoPrestamo As Label
    Private BtnRegistrar As Button
    Private BtnCancelar As Button

End Class
