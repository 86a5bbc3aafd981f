Option Compare Text

Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.IO
Imports System.Text.Json

Public Class InventarioDescargaListener
    Implements IDisposable

    Public Const PUERTO As Integer               = 5959
    Public Const PATH_DESCARGA As String         = "/inventario/descarga/"

    ''' <summary>
    ''' This is raised on the background listen task, not on the thread that called Start. Any
    ''' exception a handler throws ends up as a 500 reply to the client.
    ''' </summary>
    Public Event DescargaRecibida(insumos As List(Of InsumoDescarga))

    Private _listener As HttpListener
    Private _cts      As CancellationTokenSource
    Private _task     As Task
    ''' <summary>
    ''' This is set true only after the listener has started, and it is cleared by Stop.
    ''' ListenLoopAsync checks it before waiting for each request.
    ''' </summary>
    Private _running  As Boolean = False

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return _running
        End Get
    End Property

    Public Function Start() As Boolean
        Try
            ' A second Start while already running returns True without registering another
            ' listener.
            If _running Then Return True
            _listener = New HttpListener()
            _listener.Prefixes.Add($"http://localhost:{PUERTO}{PATH_DESCARGA}")
            ' If the prefix cannot be registered this throws, and both catches report False with
            ' _running left false.
            _listener.Start()
            _cts = New CancellationTokenSource()
            _running = True
            _task = Task.Run(AddressOf ListenLoopAsync)
            Return True
        Catch ex As HttpListenerException
            _running = False
            Return False
        Catch ex As Exception
            _running = False
            Return False
        End Try
    End Function

    Public Sub [Stop]()
        Try
            If Not _running Then Return
            _running = False
            Try : _cts?.Cancel() : Catch : End Try
            Try
                ' Stopping and closing the listener makes the pending GetContextAsync throw
                ' HttpListenerException or ObjectDisposedException, and that is what ends
                ' ListenLoopAsync.
                _listener?.Stop()
                _listener?.Close()
            Catch
            End Try
        Catch ex As Exception
            ' silent
        End Try
    End Sub

    ''' <summary>
    ''' This is the synchronous twin of WriteJson, used inside Catch blocks where VB does not allow
    ''' Await. The length is set before writing because headers go out ahead of the body.
    ''' </summary>
    Private Sub WriteJsonSync(res As HttpListenerResponse, json As String)
        Try
            res.ContentType = "application/json"
            Dim buf = Encoding.UTF8.GetBytes(json)
            res.ContentLength64 = buf.Length
            res.OutputStream.Write(buf, 0, buf.Length)
        Catch
        End Try
    End Sub

    Private _disposed As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The guard makes repeated Dispose calls stop the listener only once.
        If _disposed Then Return
        _disposed = True
        [Stop]()
    End Sub

    ' ── Listen loop ───────────────────────────────────────────────────────────

    Private Async Function ListenLoopAsync() As Task
        ' Requests are served one at a time: each is fully handled before the next
        ' GetContextAsync, so a slow DescargaRecibida handler delays later posts. Other exceptions
        ' are ignored and the loop keeps going.
        While _running
            Try
                Dim ctx As HttpListenerContext = Await _listener.GetContextAsync()
                Await HandleContextAsync(ctx)
            Catch ex As HttpListenerException
                Exit While
            Catch ex As ObjectDisposedException
                Exit While
            Catch ex As Exception
            End Try
        End While
    End Function

    ' ── Handle one request ────────────────────────────────────────────────────

    Private Async Function HandleContextAsync(ctx As HttpListenerContext) As Task
        Dim req = ctx.Request
        Dim res = ctx.Response
        Try
            If req.HttpMethod <> "POST" Then
                res.StatusCode = 405
                Await WriteJson(res, "{""error"":""method not allowed -- use POST""}")
                Return
            End If

            ' Read body
            Dim body As String
            Using reader As New StreamReader(req.InputStream, req.ContentEncoding)
                body = Await reader.ReadToEndAsync()
            End Using

            If String.IsNullOrWhiteSpace(body) Then
                res.StatusCode = 400
                Await WriteJson(res, "{""error"":""empty body""}")
                Return
            End If

            ' Parse: expect { "insumos": [ { "id":1, "nombre":"...", "cantidad_fisica":10.5 } ] }
            Dim insumos As New List(Of InsumoDescarga)()
            Try
                Using doc As JsonDocument = JsonDocument.Parse(body)
                    Dim root = doc.RootElement
                    Dim insumosEl As JsonElement = Nothing
                    ' If "insumos" is missing or is not an array, the list stays empty and the
                    ' reply is the "no insumos" 400. A root that is not an object makes
                    ' TryGetProperty throw, which gives a 500.
                    If root.TryGetProperty("insumos", insumosEl) AndAlso insumosEl.ValueKind = JsonValueKind.Array Then
                        For Each item In insumosEl.EnumerateArray()
                            Dim insumo As New InsumoDescarga()

                            Dim idEl As JsonElement = Nothing
                            ' The id may be a number or a numeric string ("42" becomes 42). An
                            ' unparsable string leaves Id at 0, and a fractional number makes
                            ' GetInt64 throw, which gives a 500.
                            If item.TryGetProperty("id", idEl) Then
                                If idEl.ValueKind = JsonValueKind.Number Then
                                    insumo.Id = idEl.GetInt64()
                                ElseIf idEl.ValueKind = JsonValueKind.String Then
                                    Long.TryParse(idEl.GetString(), insumo.Id)
                                End If
                            End If

                            Dim nombreEl As JsonElement = Nothing
                            ' A missing or non-string nombre keeps the default empty string.
                            If item.TryGetProperty("nombre", nombreEl) AndAlso nombreEl.ValueKind = JsonValueKind.String Then
                                insumo.Nombre = nombreEl.GetString()
                            End If

                            Dim cantEl As JsonElement = Nothing
                            If item.TryGetProperty("cantidad_fisica", cantEl) Then
                                If cantEl.ValueKind = JsonValueKind.Number Then
                                    insumo.CantidadFisica = cantEl.GetDecimal()
                                ElseIf cantEl.ValueKind = JsonValueKind.String Then
                                    ' A string quantity is parsed with the current culture; on
                                    ' failure CantidadFisica is 0.
                                    Decimal.TryParse(cantEl.GetString(), insumo.CantidadFisica)
                                End If
                            End If

                            ' Every array element is added, even one with none of the fields (all
                            ' defaults).
                            insumos.Add(insumo)
                        Next
                    End If
                End Using
            Catch ex As JsonException
                res.StatusCode = 400
                ' Quotes in the parser message are escaped so the reply stays valid JSON.
                WriteJsonSync(res, $"{{""error"":""invalid JSON: {ex.Message.Replace("""", "\""")}""}}")
                Return
            End Try

            ' For example, {"insumos":[]} ends here with a 400.
            If insumos.Count = 0 Then
                res.StatusCode = 400
                Await WriteJson(res, "{""error"":""no insumos in payload""}")
                Return
            End If

            ' Dispatch event
            Try
                ' Handlers run before the reply is written, so the client sees "ok" only after all
                ' of them return.
                RaiseEvent DescargaRecibida(insumos)
            Catch ex As Exception
                Throw
            End Try

            res.StatusCode = 200
            ' For example, two items give {"received":2,"status":"ok"}.
            Await WriteJson(res, $"{{""received"":{insumos.Count},""status"":""ok""}}")

        Catch ex As Exception
            Try
                res.StatusCode = 500
                WriteJsonSync(res, $"{{""error"":""internal: {ex.Message.Replace("""", "\""")}""}}")
            Catch
            End Try
        Finally
            ' Closing sends the response and frees the connection on every path, including the
            ' early returns.
            Try : res.Close() : Catch : End Try
        End Try
    End Function

    ' ── JSON writer ──────────────────────────────────────────────────────────

    Private Async Function WriteJson(res As HttpListenerResponse, json As String) As Task
        Try
            res.ContentType = "application/json"
            Dim buf = Encoding.UTF8.GetBytes(json)
            res.ContentLength64 = buf.Length
            Await res.OutputStream.WriteAsync(buf, 0, buf.Length)
        Catch
        End Try
    End Function

End Class

' ── Modelo de insumo ─────────────────────────────────────────────────────────

Public Class InsumoDescarga
    ''' <summary>
    ''' Id and CantidadFisica stay 0 when the payload omits them or they fail to parse.
    ''' </summary>
    Public Property Id As Long
    Public Property Nombre As String = ""
    Public Property CantidadFisica As Decimal
End Class
