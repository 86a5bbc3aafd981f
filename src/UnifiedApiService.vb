Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text

''' <summary>
''' Servicio unificado de APIs HTTP que proporciona una interfaz centralizada
''' para comunicaciones con el servidor Callavia mediante diferentes métodos HTTP
''' </summary>
Public Class UnifiedApiService
    Implements IApiService

    Private Shared _instance As UnifiedApiService
    Private Shared _sharedHttpClient As HttpClient ' HttpClient compartido para reutilizar recursos
    Private Shared ReadOnly _lock As New Object()
    Private Shared ReadOnly _httpClientLock As New Object() ' Lock específico para HttpClient compartido
    Private _baseUrl As String = String.Empty
    Private _timeout As Integer = 30000
    Private _defaultHeaders As Dictionary(Of String, String)
    Private _lastRequestStatus As String = String.Empty
    Private _retryCount As Integer = 3
    Private _retryDelay As Integer = 1000
    ' Token de autenticación Bearer para API
    Private _bearerToken As String = String.Empty

    ' ===== CACHE SIMPLE PARA GETS (Gap 14) =====
    ' Cache para métodos GET con TTL configurable para mejorar rendimiento (Gap 14: Cache de respuestas GET)
    Private _cache As Dictionary(Of String, CacheItem) = New Dictionary(Of String, CacheItem)
    Private ReadOnly _cacheLock As New Object()
    Private _defaultCacheTtl As TimeSpan = TimeSpan.FromMinutes(5)

    ' ===== CIRCUIT BREAKER (Gap 15) =====
    ' Circuit breaker para prevenir llamadas repetidas a endpoints fallando (Gap 15: Circuit breaker)
    Private _failureCount As Integer = 0
    Private _lastFailureTime As DateTime = DateTime.MinValue
    Private ReadOnly _circuitBreakerThreshold As Integer = 5
    Private ReadOnly _circuitBreakerTimeout As TimeSpan = TimeSpan.FromMinutes(1) ' Timeout de 1 minuto para el circuit breaker

    ' Accede a la instancia única de UnifiedApiService (singleton)
    Public Shared ReadOnly Property Instance As UnifiedApiService
        Get
            ' Double-checked locking creates only one instance even when several threads ask for
            ' it at once.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New UnifiedApiService()
                    End If

                End SyncLock
            End If

            Return _instance
        End Get
    End Property

    ' Acceso al HttpClient compartido con inicialización lazy thread-safe
    Private ReadOnly Property HttpClient As HttpClient
        Get
            If _sharedHttpClient Is Nothing Then
                SyncLock _httpClientLock
                    If _sharedHttpClient Is Nothing Then
                        ' The client is created once and shared by every request. Its timeout
                        ' comes from _timeout at creation time.
                        _sharedHttpClient = New HttpClient() With {
                            .Timeout = TimeSpan.FromMilliseconds(_timeout)
                        }
                        _sharedHttpClient.DefaultRequestHeaders.Add("User-Agent", "CallaviaDesktop/2.0")
                    End If

                End SyncLock
            End If

            Return _sharedHttpClient
        End Get
    End Property

    ' Constructor privado que inicializa diccionarios y configuración por defecto
    Private Sub New()
        _defaultHeaders = New Dictionary(Of String, String)()
        ' Note: API configuration is set through setBaseUrl() method during initialization
    End Sub

    ' ===== MÉTODOS DE CONFIGURACIÓN =====
    ' Establece la URL base para todas las peticiones
    Public Sub SetBaseUrl(baseUrl As String) Implements IApiService.SetBaseUrl
        ' baseUrl must not be Nothing, because TrimEnd is called on it.
        _baseUrl = baseUrl.TrimEnd("/"c)
    End Sub

    ' Establece el timeout para las peticiones HTTP
    Public Sub SetTimeout(timeout As Integer) Implements IApiService.SetTimeout
        _timeout = timeout
        ' HttpClient only accepts a new Timeout before its first request is sent, so a new shared
        ' client is created with it.
        Dim client As New HttpClient() With {.Timeout = TimeSpan.FromMilliseconds(timeout)}
        client.DefaultRequestHeaders.Add("User-Agent", "CallaviaDesktop/2.0")
        _sharedHttpClient = client
    End Sub

    ' Establece headers por defecto que se aplicarán a todas las peticiones
    Public Sub SetDefaultHeaders(headers As Dictionary(Of String, String)) Implements IApiService.SetDefaultHeaders
        ' The caller's dictionary is kept, not copied, so later changes to it affect every
        ' request. Replacing it drops any Authorization entry, so SetBearerToken must be called
        ' after this.
        _defaultHeaders = If(headers, New Dictionary(Of String, String)())
    End Sub

    ' Establece el token Bearer para autenticación en todas las peticiones
    Public Sub SetBearerToken(token As String)
        _bearerToken = token
        ' Actualizar headers por defecto con el token si existe, de lo contrario remover headers de autenticación
        If Not String.IsNullOrEmpty(token) Then
            If _defaultHeaders Is Nothing Then
                _defaultHeaders = New Dictionary(Of String, String)()
            End If

            If _defaultHeaders.ContainsKey("Authorization") Then
                _defaultHeaders("Authorization") = $"Bearer {token}"
            Else
                _defaultHeaders.Add("Authorization", $"Bearer {token}")
            End If
        ElseIf _defaultHeaders IsNot Nothing AndAlso _defaultHeaders.ContainsKey("Authorization") Then
            _defaultHeaders.Remove("Authorization")
        End If
    End Sub

    ' Configura el número de reintentos para peticiones fallidas
    Public Sub SetRetryCount(retryCount As Integer)
        ' At least one attempt is always made.
        _retryCount = Math.Max(1, retryCount)
    End Sub

    ' Configura el delay entre reintentos en milisegundos
    Public Sub SetRetryDelay(delay As Integer)
        ' Delays are kept at 100 ms or more. This is the first wait, and each later wait doubles
        ' it.
        _retryDelay = Math.Max(100, delay)
    End Sub

    ' Obtiene el estado de la última petición realizada
    Public Function GetLastRequestStatus() As String Implements IApiService.GetLastRequestStatus
        Return _lastRequestStatus
    End Function

    ' Construye la URL completa combinando base URL y endpoint
    Private Function BuildFullUrl(endpoint As String) As String
        ' With no base URL, the endpoint is used as given and must then be a full address.
        If String.IsNullOrEmpty(_baseUrl) Then
            Return endpoint
        End If

        ' The base has its trailing slash trimmed, so with base "root/" both "items" and "/items"
        ' give "root/items".
        If endpoint.StartsWith("/") Then
            Return _baseUrl & endpoint
        End If

        Return _baseUrl & "/" & endpoint
    End Function

    ' Agrega headers a la petición HTTP combinando defaults y específicos
    Private Sub AddHeaders(request As HttpRequestMessage, headers As Dictionary(Of String, String))
        ' Añadir headers por defecto
        For Each header In _defaultHeaders
            ' A header that cannot be added is skipped, so one bad entry does not stop the
            ' request.
            Try
                If header.Key.Equals("Authorization", StringComparison.OrdinalIgnoreCase) Then
                    ' Manejar el header de autorización de forma especial
                    request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", header.Value.Replace("Bearer ", ""))
                Else
                    request.Headers.Add(header.Key, header.Value)
                End If
            Catch ex As Exception
                ' Manejar el caso en que el header no pueda ser añadido
            End Try
        Next

        ' Añadir headers específicos de la llamada (sobrescriben los por defecto si hay conflicto)
        If headers IsNot Nothing Then
            For Each header In headers
                Try
                    If header.Key.Equals("Authorization", StringComparison.OrdinalIgnoreCase) Then
                        ' Manejar el header de autorización de forma especial
                        request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", header.Value.Replace("Bearer ", ""))
                    Else
                        request.Headers.Add(header.Key, header.Value)
                    End If
                Catch ex As Exception
                    ' Manejar el caso en que el header no pueda ser añadido
                End Try
            Next
        End If
    End Sub

    ' Verifica si el circuit breaker está abierto
    Private Function IsCircuitOpen() As Boolean
        ' Once the count reaches the threshold, calls are refused until a full timeout has passed
        ' since the last failure. The next check after that sets the count to zero, so five new
        ' failures are needed to open it again.
        If _failureCount >= _circuitBreakerThreshold Then
            Dim timeSinceLastFailure = DateTime.Now - _lastFailureTime
            If timeSinceLastFailure < _circuitBreakerTimeout Then
                Return True
            End If

            ' Si ha pasado el timeout, resetear el circuit breaker
            _failureCount = 0
        End If

        Return False
    End Function

    ' Registra un fallo y actualiza el contador del circuit breaker
    Private Sub RecordFailure()
        _failureCount += 1
        _lastFailureTime = DateTime.Now
    End Sub

    ' Registra un éxito y resetea el contador del circuit breaker
    Private Sub RecordSuccess()
        ' Any success closes the breaker by clearing the whole failure count, not just one
        ' failure.
        If _failureCount > 0 Then
            _failureCount = 0
        End If
    End Sub

    ' ===== CACHE SIMPLE PARA GETS (Gap 14) =====
    ' Obtiene un valor del cache si existe y no ha expirado
    Private Function GetFromCache(key As String) As String
        SyncLock _cacheLock
            ' Expired entries are removed only when their own key is read again.
            If _cache.ContainsKey(key) AndAlso Not _cache(key).IsExpired() Then
                Return _cache(key).Data
            Else
                ' Eliminar entrada expirada
                If _cache.ContainsKey(key) Then
                    _cache.Remove(key)
                End If

                Return Nothing
            End If

        End SyncLock
    End Function

    ' Almacena un valor en el cache con TTL especificado
    Private Sub SetCache(key As String, value As String, ttl As TimeSpan)
        SyncLock _cacheLock
            _cache(key) = New CacheItem(value, DateTime.Now.Add(ttl))
        End SyncLock
    End Sub

    ' Limpia completamente el cache
    Public Sub ClearCache()
        SyncLock _cacheLock
            _cache.Clear()
        End SyncLock
    End Sub

    ' Establece el TTL por defecto para el cache
    Public Sub SetDefaultCacheTtl(minutes As Integer)
        ' Negative values become 0. With 0 an entry expires as soon as the clock moves past its
        ' creation time, so results are effectively never reused.
        _defaultCacheTtl = TimeSpan.FromMinutes(Math.Max(0, minutes))
    End Sub

    ''' <summary>
    ''' Item de cache con datos y fecha de expiración
    ''' </summary>
    Private Class CacheItem
        Public Property Data As String
        Public Property ExpiresAt As DateTime

        ''' <summary>
        ''' Constructor del item de cache
        ''' </summary>
        Public Sub New(data As String, expiresAt As DateTime)
            Me.Data = data
            Me.ExpiresAt = expiresAt
        End Sub

        ''' <summary>
        ''' Verifica si el item ha expirado
        ''' </summary>
        Public Function IsExpired() As Boolean
            ' An entry is still valid at the exact moment it expires, and only counts as expired
            ' once Now is later than that.
            Return DateTime.Now > ExpiresAt
        End Function
    End Class

    ''' <summary>
    ''' Realiza una petición GET unificada con soporte para cache y circuit breaker
    ''' </summary>
    Public Async Function GetAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.GetAsync
        ' The breaker is checked before the cache, so while it is open even a GET whose answer is
        ' still cached is refused.
        If IsCircuitOpen() Then
            _lastRequestStatus = "Circuit breaker abierto - rechazando petición"
            Throw New HttpRequestException("Circuit breaker está abierto. Demasiados fallos recientes.")
        End If

        ' The key is built from the endpoint alone, so calls to the same endpoint share one entry
        ' whatever headers they pass. Only successful results are stored, and a cache hit leaves
        ' the failure count as it is.
        Dim cacheKey = $"GET_{endpoint}"
        Dim cachedResult = GetFromCache(cacheKey)
        If cachedResult IsNot Nothing Then
            _lastRequestStatus = "GET desde cache"
            Return cachedResult
        End If

        Try
            Dim result = Await ExecuteWithRetryAsync(Function() GetAsyncInternal(endpoint, headers))
            SetCache(cacheKey, result, _defaultCacheTtl)
            RecordSuccess()
            Return result
        Catch ex As Exception
            ' A public call counts as one failure only after all of its retries are used up. With
            ' the defaults, five such calls open the breaker.
            RecordFailure()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Realiza una petición POST unificada con circuit breaker
    ''' </summary>
    Public Async Function PostAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PostAsync
        If IsCircuitOpen() Then
            _lastRequestStatus = "Circuit breaker abierto - rechazando petición"
            Throw New HttpRequestException("Circuit breaker está abierto. Demasiados fallos recientes.")
        End If

        Try
            Dim result = Await ExecuteWithRetryAsync(Function() PostAsyncInternal(endpoint, data, headers))
            RecordSuccess()
            Return result
        Catch ex As Exception
            RecordFailure()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Realiza una petición PUT unificada
    ''' </summary>
    Public Async Function PutAsync(endpoint As String, data As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.PutAsync
        If IsCircuitOpen() Then
            _lastRequestStatus = "Circuit breaker abierto - rechazando petición"
            Throw New HttpRequestException("Circuit breaker está abierto. Demasiados fallos recientes.")
        End If

        Try
            Dim result = Await ExecuteWithRetryAsync(Function() PutAsyncInternal(endpoint, data, headers))
            RecordSuccess()
            Return result
        Catch ex As Exception
            RecordFailure()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Realiza una petición DELETE unificada
    ''' </summary>
    Public Async Function DeleteAsync(endpoint As String, Optional headers As Dictionary(Of String, String) = Nothing) As Task(Of String) Implements IApiService.DeleteAsync
        If IsCircuitOpen() Then
            _lastRequestStatus = "Circuit breaker abierto - rechazando petición"
            Throw New HttpRequestException("Circuit breaker está abierto. Demasiados fallos recientes.")
        End If

        Try
            Dim result = Await ExecuteWithRetryAsync(Function() DeleteAsyncInternal(endpoint, headers))
            RecordSuccess()
            Return result
        Catch ex As Exception
            RecordFailure()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Verifica la conectividad con el servidor
    ''' </summary>
    Public Async Function CheckConnectivityAsync() As Task(Of Boolean) Implements IApiService.CheckConnectivityAsync
        Try
            If String.IsNullOrEmpty(_baseUrl) Then
                Return False
            End If

            ' This goes through GetAsync, so a cached health answer may be returned for up to the
            ' cache TTL. A failed check also counts toward the breaker.
            Dim result = Await GetAsync("/health")
            Return Not String.IsNullOrEmpty(result)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ejecuta una operación con reintentos automáticos (mejorado con exponential backoff)
    ''' </summary>
    Private Async Function ExecuteWithRetryAsync(operation As Func(Of Task(Of String))) As Task(Of String)
        Dim lastException As Exception = Nothing
        Dim retryDelay = _retryDelay
        Dim maxRetries = _retryCount

        ' With the defaults (3 attempts, 1000 ms), the waits are 1000 ms after the first attempt
        ' and 2000 ms after the second. No wait follows the last attempt, whose exception is then
        ' rethrown.
        For attempt = 1 To maxRetries
            ' Every failure is retried, including error status codes, because the internal methods
            ' turn them all into HttpRequestException.
            Try
                Return Await operation()
            Catch ex As HttpRequestException
                lastException = ex
                Dim innerException = ex.InnerException
            Catch ex As TaskCanceledException
                lastException = ex
            Catch ex As Exception
                lastException = ex
                Dim stackTrace = ex.StackTrace
            End Try

            If attempt < _retryCount AndAlso lastException IsNot Nothing Then
                Await Task.Delay(retryDelay)
                retryDelay *= 2 ' Exponential backoff
            End If
        Next

        ' If we reach here, all retries failed
        Throw lastException
    End Function

    ' ===== IMPLEMENTACIONES INTERNAS =====
    ' Métodos internos que realizan las peticiones HTTP reales con manejo de errores detallado

    Private Async Function GetAsyncInternal(endpoint As String, headers As Dictionary(Of String, String)) As Task(Of String)
        Try
            _lastRequestStatus = "Iniciando GET unificado"
            Dim fullUrl = BuildFullUrl(endpoint)

            Using request = New HttpRequestMessage(HttpMethod.Get, fullUrl)
                AddHeaders(request, headers)

                _lastRequestStatus = "Enviando petición GET"
                Using response = Await HttpClient.SendAsync(request)
                    ' The response body is read and included in the message, so error details returned by
                    ' the server are not lost.
                    If Not response.IsSuccessStatusCode Then
                        Dim errorContent = Await response.Content.ReadAsStringAsync()
                        Dim errorMessage = $"Error HTTP {response.StatusCode} ({response.ReasonPhrase}) - URL: {fullUrl}"
                        If Not String.IsNullOrEmpty(errorContent) Then
                            errorMessage &= $" - Contenido: {errorContent}"
                        End If
                        _lastRequestStatus = $"GET falló: {response.StatusCode}"
                        Throw New HttpRequestException(errorMessage)
                    End If

                    _lastRequestStatus = $"GET completado: {response.StatusCode}"
                    Return Await response.Content.ReadAsStringAsync()
                End Using
            End Using
        Catch ex As HttpRequestException
            _lastRequestStatus = $"Error GET: {ex.Message}"
            Throw
        Catch ex As TaskCanceledException
            ' A client timeout surfaces as TaskCanceledException and is rethrown as
            ' HttpRequestException carrying the configured timeout in milliseconds.
            Dim timeoutMessage = $"Timeout en GET - URL: {BuildFullUrl(endpoint)} - Timeout configurado: {_timeout}ms"
            _lastRequestStatus = "Error GET: Timeout"
            Throw New HttpRequestException(timeoutMessage, ex)
        Catch ex As Exception
            Dim detailedError = $"Error en petición GET - URL: {BuildFullUrl(endpoint)} - Tipo: {ex.GetType().Name} - Mensaje: {ex.Message}"
            _lastRequestStatus = $"Error GET: {ex.Message}"
            Throw New HttpRequestException(detailedError, ex)
        End Try
    End Function

    Private Async Function PostAsyncInternal(endpoint As String, data As String, headers As Dictionary(Of String, String)) As Task(Of String)
        Try
            _lastRequestStatus = "Iniciando POST unificado"
            Dim fullUrl = BuildFullUrl(endpoint)

            Dim content = New StringContent(data, Encoding.UTF8, "application/json")
            Using request = New HttpRequestMessage(HttpMethod.Post, fullUrl) With {
                .Content = content
            }
                AddHeaders(request, headers)

                _lastRequestStatus = "Enviando petición POST"
                Using response = Await HttpClient.SendAsync(request)
                    If Not response.IsSuccessStatusCode Then
                        Dim errorContent = Await response.Content.ReadAsStringAsync()
                        Dim errorMessage = $"Error HTTP {response.StatusCode} ({response.ReasonPhrase}) - URL: {fullUrl}"
                        If Not String.IsNullOrEmpty(errorContent) Then
                            errorMessage &= $" - Contenido: {errorContent}"
                        End If
                        _lastRequestStatus = $"POST falló: {response.StatusCode}"
                        Throw New HttpRequestException(errorMessage)
                    End If

                    _lastRequestStatus = $"POST completado: {response.StatusCode}"
                    Return Await response.Content.ReadAsStringAsync()
                End Using
            End Using
        Catch ex As HttpRequestException
            _lastRequestStatus = $"Error POST: {ex.Message}"
            Throw
        Catch ex As TaskCanceledException
            Dim timeoutMessage = $"Timeout en POST - URL: {BuildFullUrl(endpoint)} - Timeout configurado: {_timeout}ms"
            _lastRequestStatus = "Error POST: Timeout"
            Throw New HttpRequestException(timeoutMessage, ex)
        Catch ex As Exception
            Dim detailedError = $"Error en petición POST - URL: {BuildFullUrl(endpoint)} - Tipo: {ex.GetType().Name} - Mensaje: {ex.Message}"
            _lastRequestStatus = $"Error POST: {ex.Message}"
            Throw New HttpRequestException(detailedError, ex)
        End Try
    End Function

    Private Async Function PutAsyncInternal(endpoint As String, data As String, headers As Dictionary(Of String, String)) As Task(Of String)
        Try
            _lastRequestStatus = "Iniciando PUT unificado"
            Dim fullUrl = BuildFullUrl(endpoint)

            Dim content = New StringContent(data, Encoding.UTF8, "application/json")
            Using request = New HttpRequestMessage(HttpMethod.Put, fullUrl) With {
                .Content = content
            }
                AddHeaders(request, headers)

                _lastRequestStatus = "Enviando petición PUT"
                Using response = Await HttpClient.SendAsync(request)
                    If Not response.IsSuccessStatusCode Then
                        Dim errorContent = Await response.Content.ReadAsStringAsync()
                        _lastRequestStatus = $"PUT falló: {response.StatusCode} - {errorContent}"
                        Throw New HttpRequestException($"Error HTTP {response.StatusCode}: {errorContent}")
                    End If

                    _lastRequestStatus = $"PUT completado: {response.StatusCode}"
                    Return Await response.Content.ReadAsStringAsync()
                End Using
            End Using
        Catch ex As HttpRequestException
            _lastRequestStatus = $"Error PUT: {ex.Message}"
            Throw
        Catch ex As Exception
            _lastRequestStatus = $"Error PUT: {ex.Message}"
            Throw New HttpRequestException($"Error en petición PUT: {ex.Message}", ex)
        End Try
    End Function

    Private Async Function DeleteAsyncInternal(endpoint As String, headers As Dictionary(Of String, String)) As Task(Of String)
        Try
            _lastRequestStatus = "Iniciando DELETE unificado"
            Dim fullUrl = BuildFullUrl(endpoint)

            Using request = New HttpRequestMessage(HttpMethod.Delete, fullUrl)
                AddHeaders(request, headers)

                _lastRequestStatus = "Enviando petición DELETE"
                Using response = Await HttpClient.SendAsync(request)
                    If Not response.IsSuccessStatusCode Then
                        Dim errorContent = Await response.Content.ReadAsStringAsync()
                        _lastRequestStatus = $"DELETE falló: {response.StatusCode} - {errorContent}"
                        Throw New HttpRequestException($"Error HTTP {response.StatusCode}: {errorContent}")
                    End If

                    _lastRequestStatus = $"DELETE completado: {response.StatusCode}"
                    Return Await response.Content.ReadAsStringAsync()
                End Using
            End Using
        Catch ex As HttpRequestException
            _lastRequestStatus = $"Error DELETE: {ex.Message}"
            Throw
        Catch ex As Exception
            _lastRequestStatus = $"Error DELETE: {ex.Message}"
            Throw New HttpRequestException($"Error en petición DELETE: {ex.Message}", ex)
        End Try
    End Function

    ' Dispose - Limpia el cache (el HttpClient es compartido, por eso no se libera aquí)
    Public Sub Dispose()
        ' Only the cache is cleared. The HttpClient is shared across uses and stays alive.
        ClearCache()
    End Sub
End Class
