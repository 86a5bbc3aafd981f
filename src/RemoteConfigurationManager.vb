' Keeps two application configuration stores, each a string-to-object dictionary reached through a
' lazily created shared instance. RemoteConfigurationManager fills its cache with an HTTP GET on
' the base URL plus "/api/config" and pushes changes with a PUT to the same address. It refetches
' only when the last successful exchange is more than five minutes old. LocalConfigurationService
' loads a JSON file next to the executable and turns raw JSON values into plain values. It writes
' a default set when the file is absent or unreadable, and it saves the whole file after each
' change.
Option Compare Text

Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

Public Class RemoteConfigurationManager
    Private Shared _instance As RemoteConfigurationManager
    Private _httpClient As HttpClient
    Private _configUrl As String = String.Empty
    Private _cachedConfig As New Dictionary(Of String, Object)()
    Private _lastUpdate As DateTime = DateTime.MinValue

    Public Shared ReadOnly Property Instance As RemoteConfigurationManager
        Get
            ' The outer test skips the lock once the instance exists, and the inner test stops two
            ' threads that both saw Nothing from each building one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New RemoteConfigurationManager()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Private Shared ReadOnly _lock As New Object()

    Public Sub New()
        _httpClient = New HttpClient()
        _httpClient.Timeout = TimeSpan.FromSeconds(30)
    End Sub

    Public Sub SetConfigUrl(configUrl As String)
        _configUrl = configUrl.TrimEnd("/"c)
    End Sub

    Public Function GetConfigValue(key As String, Optional defaultValue As Object = Nothing) As Object
        Try
            ' Reads the cache only and makes no network call. Any exception, such as from a
            ' Nothing key, yields defaultValue. Values from a fetch are JsonElement instances.
            If _cachedConfig.ContainsKey(key) Then
                Return _cachedConfig(key)
            End If
            Return defaultValue
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Sub SetConfigValue(key As String, value As Object)
        Try
            ' Changes only the cache; nothing is sent to the server, and a later successful fetch
            ' replaces the whole cache, dropping this value.
            _cachedConfig(key) = value
        Catch ex As Exception

        End Try
    End Sub

    Public Function NeedsUpdate() As Boolean
        ' _lastUpdate starts at DateTime.MinValue, so the first check is True. After an update at
        ' 10:00, a check at 10:04 gives False and one at 10:06 gives True.
        Return (DateTime.Now - _lastUpdate) > TimeSpan.FromMinutes(5)
    End Function

    Public Sub Dispose()
        _httpClient?.Dispose()
    End Sub

    Public Async Function GetRemoteConfigAsync() As Task(Of Dictionary(Of String, Object))
        Try
            If String.IsNullOrEmpty(_configUrl) Then
                Return New Dictionary(Of String, Object)()
            End If

            ' A non-success status returns a new empty dictionary and leaves the cache and
            ' timestamp untouched. An exception, such as the 30-second timeout, returns the
            ' current cache instead.
            Dim response = Await _httpClient.GetAsync($"{_configUrl}/api/config")
            If response.IsSuccessStatusCode Then
                Dim json = Await response.Content.ReadAsStringAsync()
                _cachedConfig = JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(json)
                _lastUpdate = DateTime.Now
                Return _cachedConfig
            End If

            Return New Dictionary(Of String, Object)()

        Catch ex As Exception
            Return _cachedConfig
        End Try
    End Function

    Public Async Function UpdateRemoteConfigAsync(config As Dictionary(Of String, Object)) As Task(Of Boolean)
        Try
            If String.IsNullOrEmpty(_configUrl) Then
                Return False
            End If

            Dim json = JsonSerializer.Serialize(config)
            Dim content As New StringContent(json, Encoding.UTF8, "application/json")
            ' The cache changes only after the server accepts the PUT. It then holds the caller's
            ' dictionary object itself, so later edits by the caller show up in it.
            Dim response = Await _httpClient.PutAsync($"{_configUrl}/api/config", content)

            If response.IsSuccessStatusCode Then
                _cachedConfig = config
                _lastUpdate = DateTime.Now
                Return True
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Async Function SyncConfigAsync() As Task(Of Boolean)
        Try
            ' GetRemoteConfigAsync catches its own exceptions, so this returns True even when the
            ' fetch failed. A failed fetch leaves _lastUpdate unchanged, so the next call tries
            ' again.
            If NeedsUpdate() Then
                Await GetRemoteConfigAsync()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

Public Class LocalConfigurationService
    Private Shared _instance As LocalConfigurationService
    Private _configPath As String
    Private _config As New Dictionary(Of String, Object)()

    Public Shared ReadOnly Property Instance As LocalConfigurationService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New LocalConfigurationService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Private Shared ReadOnly _lock As New Object()

    Public Sub New()
        ' The constructor loads at once, so creating the instance can write a default file into
        ' the executable's folder.
        _configPath = IO.Path.Combine(Application.StartupPath, "config.json")
        LoadConfig()
    End Sub

    Public Sub LoadConfig()
        Try
            If IO.File.Exists(_configPath) Then
                Dim json = IO.File.ReadAllText(_configPath, System.Text.Encoding.UTF8)
                _config = JsonSerializer.Deserialize(Of Dictionary(Of String, Object))(json)
                ' Iterates a copied key list so that values can be replaced inside the loop. A
                ' file holding only null deserializes to Nothing and throws here, and the catch
                ' then writes defaults over it.
                For Each key In New List(Of String)(_config.Keys)
                    _config(key) = FromJsonElement(_config(key))
                Next
            Else
                _config = New Dictionary(Of String, Object)()
                CreateDefaultConfig()
            End If
        Catch ex As Exception
            _config = New Dictionary(Of String, Object)()
            CreateDefaultConfig()
        End Try
    End Sub

    Private Shared Function FromJsonElement(value As Object) As Object
        ' Numbers take the narrowest fit: 42 becomes Integer, 3000000000 (above 2147483647)
        ' becomes Long, and 1.5 becomes Double. Objects and arrays stay JsonElement.
        If Not TypeOf value Is JsonElement Then Return value
        Dim element = DirectCast(value, JsonElement)
        Select Case element.ValueKind
            Case JsonValueKind.String
                Return element.GetString()
            Case JsonValueKind.True
                Return True
            Case JsonValueKind.False
                Return False
            Case JsonValueKind.Null
                Return Nothing
            Case JsonValueKind.Number
                Dim intValue As Integer
                If element.TryGetInt32(intValue) Then Return intValue
                Dim longValue As Long
                If element.TryGetInt64(longValue) Then Return longValue
                Return element.GetDouble()
        End Select
        Return value
    End Function

    Public Sub SaveConfig()
        Try
            ' Errors are swallowed, so a caller gets no sign that the file was not written.
            Dim json = JsonSerializer.Serialize(_config, New JsonSerializerOptions() With {.WriteIndented = True})
            IO.File.WriteAllText(_configPath, json, System.Text.Encoding.UTF8)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CreateDefaultConfig()
        _config("DatabaseConnection") = "Datos.accdb"
        _config("Theme") = "Light"
        _config("Language") = "es-ES"
        _config("AutoSave") = True
        _config("AutoBackup") = False
        _config("LogLevel") = "Info"
        ' Each caller empties or replaces _config first, so GetApiUrl finds no ApiUrl entry here
        ' and returns the current mode's default.
        _config("ApiUrl") = GetApiUrl()
        SaveConfig()
    End Sub

    Public Function GetApiUrl() As String
        Dim currentMode = Variables_Generales.API_MODE
        Dim productionUrl = "https://api.configservice.example"
        Dim developmentUrl = Variables_Generales.API_URL_DEVELOPMENT
        Dim defaultApiUrl As String

        ' Option Compare Text makes these = and <> tests case-insensitive, so "development" also
        ' matches. The Contains checks below stay case-sensitive.
        If currentMode = "Development" Then
            defaultApiUrl = developmentUrl
        Else
            defaultApiUrl = productionUrl
        End If

        ' In Development, a stored address containing localhost is returned, while in Production
        ' it yields the production URL. A non-local address that differs from both built-in URLs
        ' is returned in any mode. A stored value equal to either built-in URL is replaced by the
        ' current mode's default.
        If _config.ContainsKey("ApiUrl") Then
            Dim configUrl = _config("ApiUrl").ToString().Trim()
            If Not String.IsNullOrEmpty(configUrl) Then
                Dim isLocal = configUrl.Contains("localhost") OrElse configUrl.Contains("127.0.0.1")
                If currentMode = "Development" AndAlso isLocal Then
                    Return configUrl
                End If
                If currentMode = "Production" AndAlso isLocal Then
                    Return defaultApiUrl
                End If
                If configUrl <> productionUrl AndAlso configUrl <> developmentUrl Then
                    Return configUrl
                End If
            End If
        End If
        Return defaultApiUrl
    End Function

    Public Function GetValue(key As String, Optional defaultValue As Object = Nothing) As Object
        Try
            If _config.ContainsKey(key) Then
                Return _config(key)
            End If
            Return defaultValue
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Sub SetValue(key As String, value As Object)
        Try
            _config(key) = value
            SaveConfig()
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetAllConfig() As Dictionary(Of String, Object)
        ' Returns a shallow copy: adding or removing keys on it leaves the stored config alone,
        ' but mutable values are shared.
        Return New Dictionary(Of String, Object)(_config)
    End Function

    Public Sub SetAllConfig(config As Dictionary(Of String, Object))
        Try
            ' Copies the argument; a Nothing argument throws inside the Try and leaves the current
            ' config as it was.
            _config = New Dictionary(Of String, Object)(config)
            SaveConfig()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub RemoveKey(key As String)
        Try
            If _config.ContainsKey(key) Then
                _config.Remove(key)
                SaveConfig()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Function HasKey(key As String) As Boolean
        Return _config.ContainsKey(key)
    End Function

    Public Sub ResetToDefaults()
        Try
            _config.Clear()
            CreateDefaultConfig()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SetConfigPath(configPath As String)
        _configPath = configPath
        ' Reloads at once; if the new file is missing, defaults replace the in-memory config and
        ' are written to that path.
        LoadConfig()
    End Sub

    Public Function GetConfigPath() As String
        Return _configPath
    End Function
End Class
