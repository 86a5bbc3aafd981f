Partial Class FrmCapacitacionV15
    Inherits System.Windows.Forms.Form

    Private CmbColaborador As ComboBox
    Private FlowTemas As FlowLayoutPanel
    Private PanelEstudio As Panel
    Private LblTituloVista As Label
End Class
