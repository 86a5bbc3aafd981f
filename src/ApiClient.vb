Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' Cliente para interactuar con el API
''' </summary>
Public Class ApiClient
    Implements IApiService

    Private _httpClient As HttpClient
    Private _baseUrl As String = String.Empty
    ''' <summary>
    ''' 30000 ms is 30 seconds, applied in the constructor.
    ''' </summary>
    Private _timeout As Integer = 30000
    Private _defaultHeaders As Dictionary(Of String, String)
    Private _lastRequestStatus As String = String.Empty

    ''' <summary>
    ''' Crea una nueva instancia del cliente API
    ''' </summary>
    Public Sub New()
        _httpClient = New HttpClient()
        _defaultHeaders = New Dictionary(Of String, String)()
        _httpClient.Timeout = TimeSpan.FromMilliseconds(_timeout)
    End Sub

    ''' <summary>
    ''' Configura la URL base para todas las solicitudes
    ''' </summary>
    ''' <param name="baseUrl">URL base</param>
    Public Sub SetBaseUrl(baseUrl As String) Implements IApiService.SetBaseUrl
        ' All trailing slashes are removed, so BuildFullUrl inserts exactly one. A null argument
        ' throws.
        _baseUrl = baseUrl.TrimEnd("/"c)
    End Sub

    ''' <summary>
    ''' Configura el tiempo de espera para las solicitudes
    ''' </summary>
    ''' <param name="timeout">Tiempo de espera en milisegundos</param>
    Public Sub SetTimeout(timeout As Integer) Implements IApiService.SetTimeout
        _timeout = timeout
        ' HttpClient accepts a new Timeout only before its first request, so a new client is
        ' created with it. Zero or negative values other than infinite are rejected.
        _httpClient = New HttpClient() With {.Timeout = TimeSpan.FromMilliseconds(timeout)}
    End Sub

    ''' <summary>
    ''' Configura los encabezados por defecto para todas las solicitudes
    ''' </summary>
    ''' <param name="headers">Colección de encabezados</param>
    Public Sub SetDefaultHeaders(headers As Dictionary(Of String, String)) Implements IApiService.SetDefaultHeaders
        ' The caller's dictionary is kept, not copied, so later changes to it affect later
        ' requests. Nothing resets to an empty set.
        _defaultHeaders = If(headers, New Dictionary(Of String, String)())
    End Sub

    ''' <summary>
    ''' Obtiene el estado de la última solicitud realizada
    ''' </summary>
    ''' <returns>Estado de la última solicitud</returns>
    Public Function GetLastRequestStatus() As String Implements IApiService.GetLastRequestStatus
        Return _lastRequestStatus
    End Function

    ''' <summary>
    ''' Construye una URL completa a partir de un endpoint
    ''' </summary>
    ''' <param name="endpoint">Endpoint relativo o absoluto</param>
    ''' <returns>URL completa</returns>
    Private Function BuildFullUrl(endpoint As String) As String
        Dim fullUrl As String

        ' Without a base URL the endpoint is used unchanged, so it must already be absolute.
        If String.IsNullOrEmpty(_baseUrl) Then
            fullUrl = endpoint
        Else
            If endpoint.StartsWith("/") Then
                fullUrl = _baseUrl & endpoint
            Else
                fullUrl = _baseUrl & "/" & endpoint
            End If
        End If

        Return fullUrl
    End Function

    ''' <summary>
    ''' Agrega encabezados a un mensaje HTTP
    ''' </summary>
    ''' <param name="request">Mensaje HTTP</param>
    ''' <param name="headers">Encabezados a agregar</param>
    Private Sub AddHeaders(request As HttpRequestMessage, headers As Dictionary(Of String, String))
        ' Agregar encabezados por defecto
        Dim merged = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each header In _defaultHeaders
            ' A key in both dictionaries is sent once, with the per-call value.
            merged(header.Key) = header.Value
        Next

        ' Agregar encabezados específicos
        If headers IsNot Nothing Then
            For Each header In headers
                merged(header.Key) = header.Value
            Next
        End If

        ' Content headers such as Content-Type go on the content, when the request has one.
        For Each header In merged
            If Not request.Headers.TryAddWithoutValidation(header.Key, header.Value) AndAlso request.Content IsNot Nothing Then
                request.Content.Headers.Remove(header.Key)
                request.Content.Headers.TryAddWithoutValidation(header.Key, header.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Libera los recursos utilizados por el cliente
    ''' </summary>
    Public Sub Dispose()
        _httpClient?.Dispose()
    End Sub

    ''' <summary>
    ''' Verifica la conectividad con el API
    ''' </summary>
    ''' <returns>Verdadero si la conexión es exitosa</returns>
    Public Async Function CheckConnectivityAsync() As Task(Of Boolean) Implements IApiService.CheckConnectivityAsync
        Try
            ' No request is attempted until a base URL is set, because "/health" alone is not an
            ' absolute address.
            If String.IsNullOrEmpty(_baseUrl) Then
                Return False
            End If

            ' Intentar una solicitud de ping o health check
            Dim response = Await GetAsync("/health")
            ' Any non-empty body from /health counts as reachable, whatever its status code. An
            ' empty body or any exception counts as unreachable.
            Return Not String.IsNullOrEmpty(response)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Realiza una solicitud GET
    ''' </summary>
    ''' <param name="endpoint">Endpoint</param>
    ''' <param name="headers">Encabezados adicionales</param>
    ''' <returns>Respuesta</returns>
    Public Async Function GetAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.GetAsync
        Try
            ' One field serves all requests, so overlapping calls overwrite each other's status.
            _lastRequestStatus = "Iniciando GET"

            Dim fullUrl = BuildFullUrl(endpoint)
            Dim request = New HttpRequestMessage(HttpMethod.Get, fullUrl)
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición GET"
            Dim response = Await _httpClient.SendAsync(request)

            ' A 4xx or 5xx reply does not throw here. Its body is returned like any other, and
            ' only this status text records the code.
            _lastRequestStatus = $"GET completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error GET: {ex.Message}"
            ' Every failure is rethrown as HttpRequestException with the original as inner
            ' exception. This includes a timeout, a null endpoint and use after Dispose.
            Throw New HttpRequestException($"Error en petición GET: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Realiza una solicitud POST
    ''' </summary>
    ''' <param name="endpoint">Endpoint</param>
    ''' <param name="data">Datos en formato JSON</param>
    ''' <param name="headers">Encabezados adicionales</param>
    ''' <returns>Respuesta</returns>
    Public Async Function PostAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PostAsync
        Try
            _lastRequestStatus = "Iniciando POST"

            Dim fullUrl = BuildFullUrl(endpoint)
            ' The text is sent as UTF-8 with type application/json and is not checked as JSON. A
            ' null data throws and is wrapped.
            Dim content = New StringContent(data, Encoding.UTF8, "application/json")
            Dim request = New HttpRequestMessage(HttpMethod.Post, fullUrl) With {
                .Content = content
            }
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición POST"
            Dim response = Await _httpClient.SendAsync(request)

            _lastRequestStatus = $"POST completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error POST: {ex.Message}"
            Throw New HttpRequestException($"Error en petición POST: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Realiza una solicitud PUT
    ''' </summary>
    ''' <param name="endpoint">Endpoint</param>
    ''' <param name="data">Datos en formato JSON</param>
    ''' <param name="headers">Encabezados adicionales</param>
    ''' <returns>Respuesta</returns>
    Public Async Function PutAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PutAsync
        Try
            _lastRequestStatus = "Iniciando PUT"

            Dim fullUrl = BuildFullUrl(endpoint)
            Dim content = New StringContent(data, Encoding.UTF8, "application/json")
            Dim request = New HttpRequestMessage(HttpMethod.Put, fullUrl) With {.Content = content}
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición PUT"
            Dim response = Await _httpClient.SendAsync(request)

            _lastRequestStatus = $"PUT completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error PUT: {ex.Message}"
            Throw New HttpRequestException($"Error en petición PUT: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Realiza una solicitud DELETE
    ''' </summary>
    ''' <param name="endpoint">Endpoint</param>
    ''' <param name="headers">Encabezados adicionales</param>
    ''' <returns>Respuesta</returns>
    Public Async Function DeleteAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.DeleteAsync
        Try
            _lastRequestStatus = "Iniciando DELETE"

            Dim fullUrl = BuildFullUrl(endpoint)
            Dim request = New HttpRequestMessage(HttpMethod.Delete, fullUrl)
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición DELETE"
            Dim response = Await _httpClient.SendAsync(request)

            _lastRequestStatus = $"DELETE completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error DELETE: {ex.Message}"
            Throw New HttpRequestException($"Error en petición DELETE: {ex.Message}", ex)
        End Try
    End Function
End Class
