Partial Class FrmConfiguracionGeneral
    Inherits System.Windows.Forms.Form

    Private TabMain As TabControl
    Private TabEmpresa As TabPage
    Private TxtNombreEmpresa As TextBox
    Private TxtNit As TextBox
    Private TxtTelefono As TextBox
    Private TxtCiudad As TextBox
    Private TxtDireccion As TextBox
    Private TxtEmail As TextBox
    Private TxtRepresentante As TextBox
    Private WithEvents BtnRestaurarEmpresa As Button
    Private TabApariencia As TabPage
    Private TxtLogoUrl As TextBox
    Private WithEvents BtnPreviewLogo As Button
    Private WithEvents BtnSeleccionarLogo As Button
    Private PicPreviewLogo As PictureBox
    Private LblLogoStatus As Label
    Private TxtFondoUrl As TextBox
    Private WithEvents BtnPreviewFondo As Button
    Private LblFondoStatus As Label
    Private CmbTemaColor As ComboBox
    Private TabAgente As TabPage
    Private TxtWebhookUrl As TextBox
    Private TxtWebhookToken As TextBox
    Private WithEvents ChkFuncionesWeb As CheckBox
    Private WithEvents ChkNotificaciones As CheckBox
    Private WithEvents ChkWebhookActivo As CheckBox
    Private WithEvents BtnProbarWebhook As Button
    Private LblWebhookStatus As Label
    Private NudPollingInterval As NumericUpDown
    Private LstNotificaciones As ListBox
    Private TabRutas As TabPage
    Private TxtRutaDatos As TextBox
    Private WithEvents BtnSeleccionarRuta As Button
    Private WithEvents BtnVerificarRuta As Button
    Private WithEvents BtnBackup As Button
    Private LblRutaActual As Label
    Private LblArchivosDatos As Label
    Private LblArchivosRegistros As Label
    Private LblArchivosConfig As Label
    Private TabAvanzado As TabPage
    Private WithEvents CmbEntorno As ComboBox
    Private LblEntornoActual As Label
    Private TxtApiUrlProduccion As TextBox
    Private TxtApiUrlDesarrollo As TextBox
    Private WithEvents BtnProbarApi As Button
    Private LblApiStatus As Label
    Private LblVersionApp As Label
    Private LblBusinessId As Label
    Private WithEvents ChkModoDebug As CheckBox
    Private TxtLogDiagnostico As TextBox
    Private WithEvents BtnProductosV15 As Button
    Private TabImpresion As TabPage
    Private WithEvents RdbFormatoPOS As RadioButton
    Private WithEvents RdbFormatoCarta As RadioButton
    Private WithEvents BtnImpresionPreview As Button
    Private LblImpresionInfo As Label
    Private TabModulos As TabPage
    Private WithEvents CmbModoInventario As ComboBox
    Private TabDesarrollo As TabPage
    Private CmbModoPrograma As ComboBox
    Private ChkDevPreciosMultiples As CheckBox
    Private NudDevCantidadPrecios As NumericUpDown
    Private ChkDevCotizaciones As CheckBox
    Private ChkDevImportacionPDFs As CheckBox
    Private ChkDevAsignacionInsumos As CheckBox
    Private ChkDevFormulariosEmpresa As CheckBox
    Private CmbDevModoVenta As ComboBox
    Private NudDevCantidadMesas As NumericUpDown
    Private NudDevLimiteImpresion As NumericUpDown
    Private ChkDevClientesCallavia As CheckBox
    Private CmbDevTipoIdentificacion As ComboBox
    Private CmbDevSeguridad As ComboBox
    Private ChkDevUseSQLite As CheckBox
    Private LblDevDbStatus As Label
    Private WithEvents BtnDevMigrar As Button
    Private WithEvents BtnDevSyncPostgres As Button
    Private LblDevSyncStatus As Label
    Private WithEvents BtnGuardar As Button
    Private WithEvents BtnCancelar As Button
    Private LblEstado As Label

End Class
