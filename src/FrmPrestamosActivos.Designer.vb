Imports System.Windows.Forms

Partial Class FrmPrestamosActivos
    Inherits System.Windows.Forms.Form

    Private Grid As DataGridView
    Private CmbFiltroEstado As ComboBox
    Private BtnFiltrar As Button
    Private BtnDevolucion As Button
    Private BtnRefrescar As Button
    Private LblResumen As Label

End Class
