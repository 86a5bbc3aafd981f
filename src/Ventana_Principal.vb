' Main window form holding menu items and separators as WithEvents fields, so event handlers can
' attach to them with Handles clauses, plus an integer counter.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Ventana_Principal
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' With WithEvents, assigning a new item to a field moves its Handles-bound handlers to the new
    ''' item.
    ''' </summary>
    Friend WithEvents NotificacionesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator
    Friend WithEvents ArqueoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    Friend WithEvents PresupuestoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ConsolidadoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ControlCajaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EstadoDeResultadosToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' An unassigned Integer field, so it starts at zero.
    ''' </summary>
    Private m_ChildFormNumber As Integer

End Class
