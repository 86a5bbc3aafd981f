Option Compare Text

''' <summary>
''' Vinculacion automatica en los arranques con Business_Id: vuelve a traer del Panel lo que
''' FrmPrimerArranque guardo al vincular (logo, fondo, webToken, colores) con
''' Funciones.SincronizarAparienciaAsync.
''' </summary>
Public Class SyncVincularService

    Public Shared ReadOnly Property Instance As New SyncVincularService()

    Private Sub New()
    End Sub

    Public Sub IniciarVinculacion(idEmpresaMostrar As String)
        LogService.Instance.Log(TypeDefinitions.LogType.ConfigInfo, "VINCULACION_STARTUP", $"Vinculacion iniciada para {idEmpresaMostrar}")
        SincronizarAparienciaAsync(idEmpresaMostrar).Wait()
    End Sub

End Class
