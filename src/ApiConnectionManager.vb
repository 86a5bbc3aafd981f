Imports System.Net.Http
Imports System.Collections.Concurrent

Public Class ApiConnectionManager
    Private Shared _instance As ApiConnectionManager
    Private _connections As New ConcurrentDictionary(Of String, HttpClient)
    Private _connectionPools As New ConcurrentDictionary(Of String, Queue(Of HttpClient))
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As ApiConnectionManager
        Get
            ' The check outside the lock skips locking once the instance exists, and the second
            ' check inside stops two threads from both creating one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New ApiConnectionManager()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ' Obtiene o crea una conexión persistente para una URL específica
    Public Function GetConnection(baseUrl As String) As HttpClient
        ' If baseUrl is not an absolute URI, the Uri constructor throws and the caller gets a new
        ' client with no BaseAddress that is never stored or closed here.
        Try
            ' The whole URL is lowercased, so addresses differing only in case share one client,
            ' whose BaseAddress keeps the casing of the first call.
            Dim key As String = baseUrl.ToLower()
            
            If _connections.ContainsKey(key) Then
                Return _connections(key)
            End If

            ' Crear nueva conexión
            Dim client As New HttpClient() With {
                .BaseAddress = New Uri(baseUrl),
                .Timeout = TimeSpan.FromSeconds(30)
            }

            _connections.TryAdd(key, client)
            Return client
        Catch ex As Exception
            ' En caso de error, retornar una nueva conexión temporal
            Return New HttpClient()
        End Try
    End Function

    ' Obtiene una conexión del pool (nombre específico)
    Public Function GetConnectionFromPool(poolName As String) As HttpClient
        Try
            ' Asking for an unknown pool name creates that pool empty.
            If Not _connectionPools.ContainsKey(poolName) Then
                _connectionPools.TryAdd(poolName, New Queue(Of HttpClient)())
            End If

            Dim pool = _connectionPools(poolName)
            ' An empty pool gives a new client that has no BaseAddress, so callers must pass
            ' absolute URIs.
            SyncLock pool
                If pool.Count > 0 Then
                    Return pool.Dequeue()
                End If
            End SyncLock

            ' Si no hay conexiones disponibles, crear una nueva
            Return CreateNewConnection()
        Catch ex As Exception
            Return CreateNewConnection()
        End Try
    End Function

    ' Retorna una conexión al pool para reutilizarla
    Public Sub ReturnConnectionToPool(poolName As String, client As HttpClient)
        Try
            If Not _connectionPools.ContainsKey(poolName) Then
                _connectionPools.TryAdd(poolName, New Queue(Of HttpClient)())
            End If

            Dim pool = _connectionPools(poolName)
            
            ' Limitar el tamaño del pool a 10 conexiones
            SyncLock pool
                If pool.Count < 10 Then
                    pool.Enqueue(client)
                    Return
                End If
            End SyncLock
            client.Dispose()
        Catch ex As Exception
            client.Dispose()
        End Try
    End Sub

    Private Function CreateNewConnection() As HttpClient
        Try
            Return New HttpClient() With {
                .Timeout = TimeSpan.FromSeconds(30)
            }
        Catch ex As Exception
            Return New HttpClient()
        End Try
    End Function

    ' Cierra una conexión específica
    Public Sub CloseConnection(baseUrl As String)
        Try
            Dim key As String = baseUrl.ToLower()
            If _connections.ContainsKey(key) Then
                Dim client As HttpClient = _connections(key)
                client.Dispose()
                ' The client is disposed before removal, so it must no longer be used by anyone
                ' holding it.
                _connections.TryRemove(key, client)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Cierra todas las conexiones
    Public Sub CloseAllConnections()
        Try
            For Each kvp In _connections
                kvp.Value.Dispose()
            Next
            _connections.Clear()

            For Each kvp In _connectionPools
                SyncLock kvp.Value
                    While kvp.Value.Count > 0
                        Dim client = kvp.Value.Dequeue()
                        client.Dispose()
                    End While
                End SyncLock
            Next
            _connectionPools.Clear()
        Catch ex As Exception
        End Try
    End Sub

    ' Obtiene estadísticas de conexiones
    Public Function GetConnectionStats() As Dictionary(Of String, Object)
        Dim stats As New Dictionary(Of String, Object)

        Try
            stats("ActiveConnections") = _connections.Count
            stats("ConnectionPools") = _connectionPools.Count
            
            Dim totalPoolConnections As Integer = 0
            For Each kvp In _connectionPools
                totalPoolConnections += kvp.Value.Count
            Next
            stats("PoolConnections") = totalPoolConnections
        Catch ex As Exception
        End Try

        Return stats
    End Function

    ' Ajusta el timeout de todas las conexiones
    Public Sub SetGlobalTimeout(timeout As Integer)
        Try
            For Each kvp In _connections
                ' The value is in seconds and reaches only per-URL clients, not pooled ones. A
                ' client that has sent a request cannot take a new timeout, so each is replaced
                ' by a new client for the same address; one already handed out keeps the old.
                _connections(kvp.Key) = New HttpClient() With {.BaseAddress = kvp.Value.BaseAddress, .Timeout = TimeSpan.FromSeconds(timeout)}
            Next
        Catch ex As Exception
        End Try
    End Sub

    ' Verifica si una conexión sigue viva
    Public Async Function CheckConnectionHealthAsync(baseUrl As String) As Task(Of Boolean)
        Try
            Dim client = GetConnection(baseUrl)
            Dim response = Await client.GetAsync("/health")
            Return response.IsSuccessStatusCode
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
