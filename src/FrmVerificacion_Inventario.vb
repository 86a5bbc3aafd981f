Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Windows.Forms.ComboBox
Imports FireSharp.Config
Imports FireSharp.Response
Imports FireSharp.Interfaces

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmVerificacion_Inventario
    Inherits Callavia.DpiFormBaseOptimized

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ' Identifica la sesión activa. Permite ver y borrar quién envió qué.

    ' Cache interno para detectar cambios de backend (alojamiento/local) y recargar automáticamente.

    ''' <summary>
    ''' These filter controls are plain Private fields without WithEvents, so their events can only
    ''' be wired with AddHandler, not Handles.
    ''' </summary>
    Private Cmb_FiltroGrupo As ComboBox
    Private Lbl_FiltroGrupo As Label
    Private Lbl_CantidadInsumos As Label
    Private Gpb_FiltroGrupo As GroupBox

    ''' <summary>
    ''' The paging counters start at zero.
    ''' </summary>
    Private _pageIndex As Integer
    Private _pageSize As Integer
    Private _totalItems As Integer
    Private _totalPages As Integer
    Private _grupoFiltroActual As String

    ' Cache ligera para mostrar el último valor verificado en el grid (cantidades + daños)
    ' Clave = [Nombre] & "|" & [Cod_Interno]
    Private _valoresVerificacion As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

    ' Flag de solo lectura cuando la máquina está en otra sucursal
    Private _modoSoloLectura As Boolean

    ' Guarda el último diagnóstico de "máquina autorizada" que validó la máquina activa.
    ' La usamos para etiquetar las filas del panel inferior ya descargadas.
    ' Así el admin identifica de quién proviene cada conjunto de datos.
    Private _lastMachineAuthDiag As String

    ' ============================================================
    ' SECCIÓN: CONTROLES DE PAGINACIÓN INVENTARIO
    ' ============================================================
    Private Pnl_PaginacionInventario As Panel
    ''' <summary>
    ''' The paging buttons are not WithEvents either, so their Click handlers must be attached with
    ''' AddHandler.
    ''' </summary>
    Private BtnPrimeraInventario As Button
    Private BtnAnteriorInventario As Button
    Private BtnSiguienteInventario As Button
    Private BtnUltimaInventario As Button
    Private Lbl_PaginaInventario As Label
    Private Cmb_PageSizeInventario As ComboBox
    Private Lbl_PageSizeInventario As Label

    ' ============================================================
    ' CONTROLES ADICIONALES PARA INVENTARIO
    ' ============================================================
    Private Cmb_ModoVisualizacion As ComboBox
    ''' <summary>
    ''' The view-mode and filter controls are also plain fields, so their events need AddHandler.
    ''' </summary>
    Private Lbl_ModoVisualizacion As Label
    Private Cmb_CategoriaInventario As ComboBox          ' (0=Todos, 1=Diferencias)
    Private Lbl_CategoriaInventario As Label
    Private Cmb_MetodoFiltro As ComboBox                      ' (Grupos, Por Número)
    Private Lbl_MetodoFiltro As Label
    Private Cmb_GrupoFiltro As ComboBox
    Private Lbl_GrupoFiltro As Label
    Private Cmb_CantidadFiltro As ComboBox
    Private Lbl_CantidadFiltro As Label

#Region "Configuración de Grupos de Cajas"

    ''' <summary>
    ''' Grupos predeterminados de insumos por número de caja.
    ''' </summary>
    Private ReadOnly GRUPOS_PREDETERMINADOS() As String = {"General"}

#End Region

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' MyBase.Dispose is in the Finally block so the base form is still released even if
        ' disposing the components container throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing is True), not
            ' when disposal comes from the finalizer path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
