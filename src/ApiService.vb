Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text

''' <summary>
''' Servicio HTTP genérico para conectarse a APIs REST
''' Diseñado para ser fácil de usar y adaptar según el servicio API elegido
''' </summary>
Public Class ApiService
    Implements IApiService

    ' ========== CONFIGURACIÓN DEL SERVICIO ==========
    Private _httpClient As HttpClient
    Private _baseUrl As String = String.Empty
    Private _timeout As Integer = 30000 ' 30 segundos por defecto
    Private _defaultHeaders As Dictionary(Of String, String)
    Private _lastRequestStatus As String = String.Empty

    ''' <summary>
    ''' Constructor con configuración por defecto
    ''' </summary>
    Public Sub New()
        _httpClient = New HttpClient()
        _defaultHeaders = New Dictionary(Of String, String)()

        ' The default timeout is 30000 milliseconds and applies to each request.
        _httpClient.Timeout = TimeSpan.FromMilliseconds(_timeout)
    End Sub

    ''' <summary>
    ''' Configura la URL base para todas las peticiones
    ''' </summary>
    ''' <param name="baseUrl">URL base (ej: https://api.servicio.com/v1)</param>
    Public Sub SetBaseUrl(baseUrl As String) Implements IApiService.SetBaseUrl
        ' Trailing slashes are removed so BuildFullUrl adds exactly one. For example, "v1/"
        ' plus "items" gives "v1/items". A null argument throws here.
        _baseUrl = baseUrl.TrimEnd("/"c)
    End Sub

    ''' <summary>
    ''' Configura el timeout de las peticiones
    ''' </summary>
    ''' <param name="timeout">Timeout en milisegundos</param>
    Public Sub SetTimeout(timeout As Integer) Implements IApiService.SetTimeout
        _timeout = timeout
        ' HttpClient only accepts a new Timeout before its first request is sent, so a new client
        ' is created with it. The value is in milliseconds, for example 5000 gives five seconds.
        _httpClient = New HttpClient() With {.Timeout = TimeSpan.FromMilliseconds(timeout)}
    End Sub

    ''' <summary>
    ''' Configura headers por defecto que se enviarán en todas las peticiones
    ''' </summary>
    ''' <param name="headers">Diccionario con headers (ej: {"Authorization", "Bearer token"})</param>
    Public Sub SetDefaultHeaders(headers As Dictionary(Of String, String)) Implements IApiService.SetDefaultHeaders
        ' Nothing resets the headers to an empty set, so AddHeaders never loops over Nothing.
        ' The caller's dictionary is kept by reference, so later changes to it affect later
        ' requests.
        _defaultHeaders = If(headers, New Dictionary(Of String, String)())
    End Sub

    ' ========== PROPIEDADES PÚBLICAS ==========

    ''' <summary>
    ''' Obtiene el último estado de la petición para debug
    ''' </summary>
    Public Function GetLastRequestStatus() As String Implements IApiService.GetLastRequestStatus
        Return _lastRequestStatus
    End Function

    ' ========== MÉTODOS PRIVADOS ==========

    ''' <summary>
    ''' Construye la URL completa
    ''' </summary>
    Private Function BuildFullUrl(endpoint As String) As String
        ' With no base URL, the endpoint is used as given and must then be an absolute URL.
        If String.IsNullOrEmpty(_baseUrl) Then
            Return endpoint
        End If

        ' Si el endpoint comienza con "/", lo unimos directamente
        If endpoint.StartsWith("/") Then
            Return _baseUrl & endpoint
        Else
            Return _baseUrl & "/" & endpoint
        End If
    End Function

    ''' <summary>
    ''' Añade headers a la petición
    ''' </summary>
    Private Sub AddHeaders(request As HttpRequestMessage, headers As Dictionary(Of String, String))
        ' Headers por defecto
        Dim merged = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each header In _defaultHeaders
            ' A per-call header replaces a default with the same name.
            merged(header.Key) = header.Value
        Next

        ' Headers específicos de la petición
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

    ' ========== MÉTODOS PÚBLICOS ==========

    ''' <summary>
    ''' Verifica la conectividad con la API
    ''' </summary>
    Public Async Function CheckConnectivityAsync() As Task(Of Boolean) Implements IApiService.CheckConnectivityAsync
        Try
            ' Without a base URL, no request is sent.
            If String.IsNullOrEmpty(_baseUrl) Then Return False

            ' Intenta un GET simple a la raíz o health check
            Dim result = Await GetAsync("/health")
            ' Any response with a non-empty body counts as reachable, even an error status. An
            ' empty body counts as unreachable.
            Return Not String.IsNullOrEmpty(result)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Realiza una petición GET
    ''' </summary>
    Public Async Function GetAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.GetAsync
        Try
            ' All calls share this one field without locking, so overlapping requests
            ' overwrite each other's status.
            _lastRequestStatus = "Iniciando GET"

            Dim fullUrl = BuildFullUrl(endpoint)
            Dim request = New HttpRequestMessage(HttpMethod.Get, fullUrl)
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición GET"
            Dim response = Await _httpClient.SendAsync(request)

            ' A non-success status code does not throw. The response body is returned as for a
            ' success, and only this status text records the code.
            _lastRequestStatus = $"GET completado: {response.StatusCode}"

            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error GET: {ex.Message}"
            ' Every failure is rethrown as HttpRequestException with the original as the inner
            ' exception. This includes a null endpoint or data and a timeout, which surfaces
            ' as TaskCanceledException.
            Throw New HttpRequestException($"Error en petición GET: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Realiza una petición POST
    ''' </summary>
    Public Async Function PostAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PostAsync
        Try
            _lastRequestStatus = "Iniciando POST"

            Dim fullUrl = BuildFullUrl(endpoint)
            ' The body is always sent as UTF-8 with the type application/json.
            Dim content = New StringContent(data, Encoding.UTF8, "application/json")
            Dim request = New HttpRequestMessage(HttpMethod.Post, fullUrl) With {.Content = content}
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
    ''' Realiza una petición PUT
    ''' </summary>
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
    ''' Realiza una petición DELETE
    ''' </summary>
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

    ' ========== MÉTODOS DE UTILIDAD ==========

    ''' <summary>
    ''' Libera recursos
    ''' </summary>
    Public Sub Dispose()
        ' After this, every request fails and is reported through the catch blocks.
        _httpClient?.Dispose()
    End Sub

End Class
