Partial Class FrmErrorReport
    Inherits System.Windows.Forms.Form

    ' ── Componentes de UI ────────────────────────────────────────────────
    Private _lblTitulo As Label
    Private _lblSubtitulo As Label
    Private _lblContexto As Label
    Private _lblEstado As Label
    Private _pnlDetalles As Panel
    Private _txtDetalles As TextBox
    Private _btnAmpliar As Button
    Private _btnEnviar As Button
    Private _btnCerrar As Button
    Private _chkContinuar As CheckBox

End Class
