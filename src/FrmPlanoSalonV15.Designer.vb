Partial Class FrmPlanoSalonV15
    Inherits Form

    ' ── MAQUETACIÓN ─────────────────────────────────────────────────────────────
    Private PanelHeaderVista As Panel
    Private LblTitulo As Label
    Private LblTurno As Label
    Private PanelLeyenda As Panel
    Private FlowTiles As FlowLayoutPanel
    Private PanelSidebar As Panel
    Private PanelDomicilios As Panel
    Private FlowDomicilios As FlowLayoutPanel
    Private LblDomiciliosBadge As Label
    Private PanelResumen As Panel
    Private LblResOcupadas As Label
    Private LblResPorCobrar As Label
    Private WithEvents TimerRefresco As Timer

    Private BtnToggleSalon As Button
    Private BtnToggleDomicilios As Button
    Private BtnToggleLlevar As Button

End Class
