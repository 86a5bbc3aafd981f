<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigDesarrolloV15
    Inherits DpiFormBaseOptimized

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' FrmConfigDesarrolloV15
        ' 
        AutoScaleDimensions = New SizeF(9F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(720, 700)
        Name = "FrmConfigDesarrolloV15"
        Text = "Configuracion Desarrollo V1.5"
        StartPosition = FormStartPosition.CenterScreen
        ResumeLayout(False)
    End Sub

    Private TabMain As TabControl
    Private TabModulo As TabPage
    Private TabApariencia As TabPage
    Private PanelBottom As Panel

    Private WithEvents BtnGuardar As Button
    Private WithEvents BtnCancelar As Button

    ' Controles de modulo
    Private ChkPreciosMultiples As CheckBox
    Private NudCantidadPrecios As NumericUpDown
    Private ChkCotizaciones As CheckBox
    Private ChkImportacionPDFs As CheckBox
    Private ChkAsignacionInsumos As CheckBox
    Private ChkFormulariosEmpresa As CheckBox
    Private ChkClientesCallavia As CheckBox
    Private ChkModuloAlquiler As CheckBox
    Private ChkModuloServicios As CheckBox
    Private CmbModoVenta As ComboBox
    Private CmbTipoIdentificacion As ComboBox
    Private CmbSeguridad As ComboBox
    Private NudCantidadMesas As NumericUpDown
    Private NudLimiteImpresion As NumericUpDown

    ' Tema
    Private CmbTema As ComboBox

    ' Impresion
    Private TabImpresion As TabPage
    Private WithEvents RdbFormatoPOS As RadioButton
    Private WithEvents RdbFormatoCarta As RadioButton
    Private TxtImpFactura As TextBox
    Private TxtImpOrden As TextBox
    Private TxtImpOrden2 As TextBox
    Private CmbExtensionFactura As ComboBox
    Private NudCantidadOrdenes As NumericUpDown

    ' Base de Datos
    Private TabBaseDatos As TabPage
    Private WithEvents BtnSyncPostgres As Button
    Private WithEvents BtnSyncColaboradores As Button
    Private LblDbStatus As Label
    Private LblSyncStatus As Label
    Private LblSyncColabStatus As Label
    Private WithEvents BtnMigrarLegacy As Button
    Private ProgMigLegacy As ProgressBar
    Private LblMigLegacyTabla As Label
    Private LblMigLegacyResumen As Label
    Private TxtMigLegacyLog As TextBox

    ' Conexion
    Private TabConexion As TabPage
    Private TxtApiUrl As TextBox
    Private TxtApiToken As TextBox
    Private TxtBusinessId As TextBox
    Private WithEvents BtnProbarConexion As Button
    Private LblConexionStatus As Label

End Class
