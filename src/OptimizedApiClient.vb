' Sends HTTP GET, POST, PUT and DELETE requests against a configurable base URL and returns each
' response body as a string. Successful GET bodies are kept in an in-memory cache for five
' minutes. Every request method follows the same path: it joins the endpoint to the base URL,
' copies default and per-call headers onto the request, and sends it through the one shared
' HttpClient. Along the way it records its progress in a status string that GetLastRequestStatus
' exposes. The setters work best before requests start, because SetTimeout swaps the client and
' SetBaseUrl changes every later URL and cache key.
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Text
Imports System.Net.Sockets

''' <summary>
''' Cliente API optimizado con cache de respuestas GET
''' </summary>
Public Class OptimizedApiClient
    Implements IApiService
    Private _httpClient As HttpClient
    Private _baseUrl As String = String.Empty
    ''' <summary>
    ''' Value is in milliseconds and is copied into the HttpClient timeout, both in the constructor
    ''' and in SetTimeout.
    ''' </summary>
    Private _timeout As Integer = 30000 ' 30 segundos por defecto
    Private _defaultHeaders As Dictionary(Of String, String)
    Private _lastRequestStatus As String = String.Empty
    ''' <summary>
    ''' Keyed by "GET_" plus the full URL. Expired entries are never removed here; they are only
    ''' ignored and then overwritten by the next successful GET for the same URL.
    ''' </summary>
    Private _cache As New Dictionary(Of String, CacheItem)
    Private Class CacheItem
        Public Property Data As String
        Public Property ExpiresAt As DateTime

        Public Sub New(ByVal data As String, ByVal expiresAt As DateTime)
            Me.Data = data
            Me.ExpiresAt = expiresAt
        End Sub

        ''' <summary>
        ''' Uses strictly greater than, so an entry is still served at the exact instant of
        ''' ExpiresAt.
        ''' </summary>
        Public Function IsExpired() As Boolean
            Return DateTime.Now > ExpiresAt
        End Function
    End Class

    Public Sub New()
        ' Inicializar el cliente HTTP
        _httpClient = New HttpClient()
        _defaultHeaders = New Dictionary(Of String, String)

        ' Configuración por defecto
        _httpClient.Timeout = TimeSpan.FromMilliseconds(_timeout)
    End Sub

    Public Sub SetBaseUrl(ByVal baseUrl As String) Implements IApiService.SetBaseUrl
        ' TrimEnd removes every trailing slash, so "…/v1//" becomes "…/v1" and BuildFullUrl adds
        ' exactly one separator. A null argument throws here.
        _baseUrl = baseUrl.TrimEnd("/"c)
    End Sub

    Public Sub SetTimeout(ByVal timeout As Integer) Implements IApiService.SetTimeout
        _timeout = timeout
        ' HttpClient rejects a Timeout change after its first request has been sent, so a new
        ' client carries the new value.
        _httpClient = New HttpClient() With {.Timeout = TimeSpan.FromMilliseconds(timeout)}
    End Sub

    Public Sub SetDefaultHeaders(ByVal headers As Dictionary(Of String, String)) Implements IApiService.SetDefaultHeaders
        ' A null argument resets the defaults to an empty dictionary, so AddHeaders can always
        ' enumerate them.
        _defaultHeaders = If(headers, New Dictionary(Of String, String))
    End Sub

    Public Function GetLastRequestStatus() As String Implements IApiService.GetLastRequestStatus
        Return _lastRequestStatus
    End Function

    ''' <summary>
    ''' Drops live and expired entries alike; besides Dispose, this is the only way the cache
    ''' shrinks.
    ''' </summary>
    Public Sub ClearCache()
        _cache.Clear()
    End Sub

    ''' <summary>
    ''' With base "…/v1", both "users" and "/users" give "…/v1/users". With no base set, the
    ''' endpoint is used unchanged, so it must then be an absolute URL for the HttpClient to send
    ''' it.
    ''' </summary>
    Private Function BuildFullUrl(ByVal endpoint As String) As String
        If String.IsNullOrEmpty(_baseUrl) Then
            Return endpoint
        End If

        If endpoint.StartsWith("/") Then
            Return _baseUrl & endpoint
        End If

        Return $"{_baseUrl}/{endpoint}"
    End Function

    ''' <summary>
    ''' Headers.Add appends values, so a name present in both dictionaries is sent with both values;
    ''' the per-call value does not replace the default. Content headers such as Content-Type are
    ''' rejected by request headers and throw, and the calling method turns that into an
    ''' HttpRequestException.
    ''' </summary>
    Private Sub AddHeaders(ByVal request As HttpRequestMessage, ByVal headers As Dictionary(Of String, String))
        ' Añadir headers por defecto
        For Each header In _defaultHeaders
            request.Headers.Add(header.Key, header.Value)
        Next

        ' Añadir headers específicos del request
        If headers IsNot Nothing Then
            For Each header In headers
                request.Headers.Add(header.Key, header.Value)
            Next
        End If
    End Sub

    Public Sub Dispose()
        _httpClient?.Dispose()
        _cache.Clear()
    End Sub

    ''' <summary>
    ''' Non-success status codes do not throw; the body is returned and the code shows up only in
    ''' the status string. Any exception, including a timeout, is rethrown as an
    ''' HttpRequestException that carries the original as its inner exception.
    ''' </summary>
    Public Async Function DeleteAsync(ByVal endpoint As String, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.DeleteAsync
        Try
            _lastRequestStatus = "Iniciando DELETE optimizado"

            Dim fullUrl As String = BuildFullUrl(endpoint)
            Dim request As New HttpRequestMessage(HttpMethod.Delete, fullUrl)
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición DELETE"
            Dim response As HttpResponseMessage = Await _httpClient.SendAsync(request)

            ' The status code is rendered by its enum name, for example "DELETE completado:
            ' NotFound".
            _lastRequestStatus = $"DELETE completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error DELETE: {ex.Message}"
            Throw New HttpRequestException($"Error en petición DELETE: {ex.Message}", ex)
        End Try
    End Function

    Public Async Function CheckConnectivityAsync() As Task(Of Boolean) Implements IApiService.CheckConnectivityAsync
        Try
            If String.IsNullOrEmpty(_baseUrl) Then Return False
            ' Any cached /health body is dropped first, so GetAsync contacts the server.
            ' Any non-empty body returns True, whatever the status code.
            _cache.Remove($"GET_{BuildFullUrl("/health")}")
            ' If GetAsync fails, it throws, and the Catch below turns that into False.
            Dim result = Await GetAsync("/health")
            Return Not String.IsNullOrEmpty(result)
        Catch
            Return False
        End Try
    End Function

    Public Async Function GetAsync(ByVal endpoint As String, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.GetAsync
        Try
            Dim cacheKey As String = $"GET_{BuildFullUrl(endpoint)}"

            ' A cache hit returns before the status is touched, so GetLastRequestStatus still
            ' describes the previous request. The key holds only the full URL, so calls with
            ' different headers share one entry.
            If _cache.ContainsKey(cacheKey) AndAlso Not _cache(cacheKey).IsExpired() Then
                Return _cache(cacheKey).Data
            End If

            _lastRequestStatus = "Iniciando GET optimizado"

            Dim fullUrl As String = BuildFullUrl(endpoint)
            Dim request As New HttpRequestMessage(HttpMethod.Get, fullUrl)
            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición GET"
            Dim response As HttpResponseMessage = Await _httpClient.SendAsync(request)

            _lastRequestStatus = $"GET completado: {response.StatusCode}"
            ' The body is read whatever the status, so an error body is returned to the caller but
            ' never cached.
            Dim content As String = Await response.Content.ReadAsStringAsync()

            ' Only successful responses are stored. An entry written at 10:00 local
            ' time is served until 10:05, and it stays in the dictionary until it is overwritten
            ' or ClearCache runs.
            If response.IsSuccessStatusCode Then
                _cache(cacheKey) = New CacheItem(content, DateTime.Now.AddMinutes(5))
            End If

            Return content
        Catch ex As Exception
            _lastRequestStatus = $"Error GET: {ex.Message}"
            Throw New HttpRequestException($"Error en petición GET: {ex.Message}", ex)
        End Try
    End Function

    Public Async Function PostAsync(ByVal endpoint As String, ByVal data As String, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PostAsync
        Try
            _lastRequestStatus = "Iniciando POST optimizado"

            Dim fullUrl As String = BuildFullUrl(endpoint)
            ' The data is sent as UTF-8 JSON without validation. A null value makes StringContent
            ' throw, which lands in the Catch as an HttpRequestException.
            Dim content As New StringContent(data, Encoding.UTF8, "application/json")
            Dim request As New HttpRequestMessage(HttpMethod.Post, fullUrl) With {
                .Content = content
            }

            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición POST"
            Dim response As HttpResponseMessage = Await _httpClient.SendAsync(request)

            _lastRequestStatus = $"POST completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error POST: {ex.Message}"
            Throw New HttpRequestException($"Error en petición POST: {ex.Message}", ex)
        End Try
    End Function

    Public Async Function PutAsync(ByVal endpoint As String, ByVal data As String, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PutAsync
        Try
            _lastRequestStatus = "Iniciando PUT optimizado"

            Dim fullUrl As String = BuildFullUrl(endpoint)
            Dim content As New StringContent(data, Encoding.UTF8, "application/json")
            Dim request As New HttpRequestMessage(HttpMethod.Put, fullUrl) With {
                .Content = content
            }

            AddHeaders(request, headers)

            _lastRequestStatus = "Enviando petición PUT"
            ' Like POST and DELETE, PUT leaves the GET cache untouched. A GET of the same URL can
            ' therefore return the pre-update body until its five minutes pass or ClearCache runs.
            Dim response As HttpResponseMessage = Await _httpClient.SendAsync(request)

            _lastRequestStatus = $"PUT completado: {response.StatusCode}"
            Return Await response.Content.ReadAsStringAsync()
        Catch ex As Exception
            _lastRequestStatus = $"Error PUT: {ex.Message}"
            Throw New HttpRequestException($"Error en petición PUT: {ex.Message}", ex)
        End Try
    End Function

End Class
