Imports System.Threading.Tasks
Imports System.Collections.Generic

''' <summary>
''' Interfaz para un servicio de API genérico
''' </summary>
Public Interface IApiService

    ''' <summary>
    ''' Realiza una solicitud GET
    ''' </summary>
    Function GetAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String)

    ''' <summary>
    ''' Realiza una solicitud POST
    ''' </summary>
    Function PostAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String)

    ''' <summary>
    ''' Realiza una solicitud PUT
    ''' </summary>
    Function PutAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String)

    ''' <summary>
    ''' Realiza una solicitud DELETE
    ''' </summary>
    Function DeleteAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String)

    ''' <summary>
    ''' Configura la URL base
    ''' </summary>
    Sub SetBaseUrl(baseUrl As String)

    ''' <summary>
    ''' Configura tiempo de espera
    ''' </summary>
    Sub SetTimeout(timeout As Integer)

    ''' <summary>
    ''' Configura headers por defecto
    ''' </summary>
    Sub SetDefaultHeaders(headers As Dictionary(Of String, String))

    ''' <summary>
    ''' Verifica la conexión
    ''' </summary>
    Function CheckConnectivityAsync() As Task(Of Boolean)

    ''' <summary>
    ''' Obtiene el último estado de la solicitud
    ''' </summary>
    Function GetLastRequestStatus() As String

End Interface
