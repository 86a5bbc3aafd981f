' Wraps an HTTP/JSON client for an agent server at a configurable base URL, exposed as a lazily
' created shared instance. Commands and tasks are POSTed as JSON envelopes to /api/command and
' /api/task, status is read from /api/status, and reachability from /health. Each request method
' catches its own failures and reports them through its return value. Every request reads the
' shared base URL and HttpClient at call time, so SetBaseUrl belongs before requests and Dispose
' after the last one.
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Threading.Tasks
Imports System.Collections.Generic

''' <summary>
''' Servicio para integrar Callavia CM con el agente
''' </summary>
Public Class AgentIntegrationService
    Private Shared _instance As AgentIntegrationService
    Private _httpClient As HttpClient
    ''' <summary>
    ''' Default used until SetBaseUrl is called; request paths are appended to it with a leading
    ''' slash.
    ''' </summary>
    Private _baseUrl As String = "http://localhost:3000"
    ''' <summary>
    ''' Changed only by CheckConnectionAsync and Disconnect; other requests succeeding or failing
    ''' leave it as it is.
    ''' </summary>
    Private _isConnected As Boolean = False
    Private Shared ReadOnly _lock As New Object

    ''' <summary>
    ''' Instancia única del servicio (Singleton)
    ''' </summary>
    Public Shared ReadOnly Property Instance() As AgentIntegrationService
        Get
            ' The outer check skips the lock once the instance exists; the inner check stops two
            ' threads that both saw Nothing from each creating one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New AgentIntegrationService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        _httpClient = New HttpClient()
        ' A request running past 30 seconds is cancelled, and the request methods' catch blocks
        ' turn that into an error result.
        _httpClient.Timeout = TimeSpan.FromSeconds(30)
    End Sub

    ''' <summary>
    ''' Configura la URL del servidor del agente
    ''' </summary>
    Public Sub SetBaseUrl(baseUrl As String)
        _baseUrl = baseUrl.TrimEnd("/"c)
    End Sub
    
    ''' <summary>
    ''' Obtiene la URL base actual
    ''' </summary>
    Public Function GetBaseUrl() As String
        Return _baseUrl
    End Function
    
    ''' <summary>
    ''' Verifica si el servicio está conectado
    ''' </summary>
    Public Function IsConnected() As Boolean
        Return _isConnected
    End Function
    
    ''' <summary>
    ''' Desconecta del servicio
    ''' </summary>
    Public Sub Disconnect()
        _isConnected = False
    End Sub
    
    ''' <summary>
    ''' Libera recursos del servicio
    ''' </summary>
    Public Sub Dispose()
        ' After this, requests throw ObjectDisposedException, which the catch blocks return as
        ' error values.
        _httpClient?.Dispose()
    End Sub

    ''' <summary>
    ''' Envía un comando al agente
    ''' </summary>
    Public Async Function SendCommandAsync(command As String, parameters As Dictionary(Of String, Object)) As Task(Of String)
        Try
            ' The timestamp is local time with no offset, formatted to the second.
            Dim payload = New Dictionary(Of String, Object) From {
                {"command", command},
                {"parameters", parameters},
                {"timestamp", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
            }

            Dim jsonContent = JsonSerializer.Serialize(payload)
            Dim httpContent = New StringContent(jsonContent, Encoding.UTF8, "application/json")

            Dim response As HttpResponseMessage = Await _httpClient.PostAsync($"{_baseUrl}/api/command", httpContent)

            If response.IsSuccessStatusCode Then
                Return Await response.Content.ReadAsStringAsync()
            Else
                ' Non-success codes give the enum name, so 404 becomes "Error: NotFound"; failures
                ' come back as strings, not exceptions.
                Return $"Error: {response.StatusCode}"
            End If

        Catch ex As Exception
            Return $"Error: {ex.Message}"
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el estado actual del agente
    ''' </summary>
    Public Async Function GetAgentStatusAsync() As Task(Of Dictionary(Of String, Object))
        Try
            Dim response As HttpResponseMessage = Await _httpClient.GetAsync($"{_baseUrl}/api/status")

            If response.IsSuccessStatusCode Then
                ' Deserializing into Object values leaves each value as a JsonElement; a body of
                ' "null" returns Nothing, and malformed JSON falls into the catch below.
                Dim responseContent As String = Await response.Content.ReadAsStringAsync()
                ' Deserializar la respuesta JSON
                Return JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(responseContent)
            Else
                ' Same two keys as the catch block, so a caller can check "status" for "error" in
                ' both failure cases.
                Return New Dictionary(Of String, Object) From {
                    {"status", "error"},
                    {"message", "No se pudo obtener el estado"}
                }
            End If

        Catch ex As Exception
            Return New Dictionary(Of String, Object) From {
                {"status", "error"},
                {"message", ex.Message}
            }
        End Try
    End Function

    ''' <summary>
    ''' Ejecuta una tarea específica en el agente
    ''' </summary>
    Public Async Function ExecuteTaskAsync(taskName As String, taskData As Dictionary(Of String, Object)) As Task(Of String)
        Try
            Dim payload = New Dictionary(Of String, Object) From {
                {"task", taskName},
                {"data", taskData},
                {"timestamp", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
            }

            Dim jsonContent = JsonSerializer.Serialize(payload)
            Dim httpContent = New StringContent(jsonContent, Encoding.UTF8, "application/json")

            Dim response As HttpResponseMessage = Await _httpClient.PostAsync($"{_baseUrl}/api/task", httpContent)

            If response.IsSuccessStatusCode Then
                Return Await response.Content.ReadAsStringAsync()
            Else
                Return $"Error ejecutando tarea: {response.StatusCode}"
            End If

        Catch ex As Exception
            Return $"Error: {ex.Message}"
        End Try
    End Function

    ''' <summary>
    ''' Verifica la conexión con el agente
    ''' </summary>
    Public Async Function CheckConnectionAsync() As Task(Of Boolean)
        Try
            Dim response As HttpResponseMessage = Await _httpClient.GetAsync($"{_baseUrl}/health")
            ' A non-2xx reply from /health also marks the service disconnected, not only a network
            ' failure.
            _isConnected = response.IsSuccessStatusCode
            Return _isConnected

        Catch ex As Exception
            _isConnected = False
            Return False
        End Try
    End Function

End Class
