Partial Class FrmSinInternet
    Inherits Form

    ' ── Controles internos ──
    Private lblContador As Label
    Private lblEstado As Label
    Private btnReintentar As Button
    Private tmr As Timer

End Class
