Option Compare Text

Imports System.IO

''' <summary>
''' Binarios nombrados en la configuracion (Logo_URL/Fondo_URL) y su copia local
''' (Logo_RutaLocal/Fondo_RutaLocal, por defecto en la carpeta de FrmPrimerArranque). Una
''' descarga se escribe como .pendiente y pasa a su lugar al completarse.
''' </summary>
Public Class ConfigurationRequestService

    Public Shared ReadOnly Property Instance As New ConfigurationRequestService()

    ' Clave URL, clave ruta local, archivo por defecto, descripcion de la clave.
    Private Shared ReadOnly _binarios As String()() = {
        New String() {"Logo_URL", "Logo_RutaLocal", "logo_negocio.png", "Ruta local del logo del negocio"},
        New String() {"Fondo_URL", "Fondo_RutaLocal", "fondo_negocio.jpg", "Ruta local del fondo del negocio"}}

    Private Sub New()
    End Sub

    Private Shared Function RutaLocal(binario As String()) As String
        Dim ruta As String = ConfigurationService.Instance.GetConfigValue(binario(1), "")
        If Not String.IsNullOrEmpty(ruta) Then Return ruta
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CallaviaDigital", binario(2))
    End Function

    ''' <summary>Descarga cada binario con URL http cuya copia local falta.</summary>
    Public Sub ReconciliarBinariosDesdeConfig(idEmpresaMostrar As String)
        For Each binario In _binarios
            Dim url As String = ConfigurationService.Instance.GetConfigValue(binario(0), "")
            Dim ruta As String = RutaLocal(binario)
            If Not url.StartsWith("http", StringComparison.OrdinalIgnoreCase) OrElse File.Exists(ruta) Then Continue For
            Dim ok As Boolean = Task.Run(Function() ImageDownloadService.DescargarArchivoAsync(url, ruta & ".pendiente")).Result
            If ok Then
                File.Move(ruta & ".pendiente", ruta)
                ConfigurationService.Instance.SetConfigValue(binario(1), ruta, "String", binario(3))
            End If
            LogService.Instance.Log(TypeDefinitions.LogType.ConfigInfo, If(ok, "BINARIO_DESCARGADO", "BINARIO_NO_DESCARGADO"), $"{binario(0)} empresa={idEmpresaMostrar} -> {ruta}")
        Next
    End Sub

    ''' <summary>Borra las descargas .pendiente que no llegaron a su lugar.</summary>
    Public Sub PurgarPendientesDescartadosSiQueda()
        For Each binario In _binarios
            Dim pendiente As String = RutaLocal(binario) & ".pendiente"
            If Not File.Exists(pendiente) Then Continue For
            File.Delete(pendiente)
            LogService.Instance.Log(TypeDefinitions.LogType.ConfigInfo, "BINARIO_PENDIENTE_PURGADO", pendiente)
        Next
    End Sub

End Class
