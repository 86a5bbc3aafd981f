Option Compare Text

''' <summary>
''' Credenciales de vinculacion de este equipo: el Business_Id que dejo FrmPrimerArranque.
''' </summary>
Public Class ClientAuthService

    Public Shared ReadOnly Property Instance As New ClientAuthService()

    Public Class CredencialesVinculacion
        Public Property IdEmpresaMostrar As String = ""
    End Class

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing sin Business_Id o con los valores que el programa trata como vacios ("default",
    ''' "Principal").
    ''' </summary>
    Public Function ObtenerYValidarCredenciales() As CredencialesVinculacion
        Dim businessId As String = ConfigurationService.Instance.GetConfigValue("Business_Id", "").Trim()
        If String.IsNullOrEmpty(businessId) OrElse businessId = "default" OrElse businessId = "Principal" Then Return Nothing
        Return New CredencialesVinculacion With {.IdEmpresaMostrar = businessId}
    End Function

End Class
