Partial Class FrmSinSuscripcion
    Inherits System.Windows.Forms.Form

    ' ── Label de mensaje DEV
    Private lblDevMsg As System.Windows.Forms.Label
    ' ── Label + boton de verificacion manual
    Private lblVerifyStatus As System.Windows.Forms.Label
    Private btnVerificar As System.Windows.Forms.Button
    ' ── Timer de auto-verificacion cada 5 minutos
    Private timerAutoVerify As System.Windows.Forms.Timer

End Class
