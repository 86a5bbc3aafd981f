Option Compare Text

Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' Escucha los pedidos del panel web. Cada tick hace el mismo pull que el boton Sincronizar de
''' FrmPedidosRemotosV15 (GET /api/sync/ordenes, dedupe por sync_id en pedidos/pedido_detalle)
''' y emite NewOrderReceived una vez por cada pedido importado.
'''
''' Singleton. VentanaPrincipalV15 llama Configure + Start al abrir y Stop al cerrar.
''' </summary>
Public Class RemoteOrderService

#Region "Singleton Instance"
    Private Shared _instance As RemoteOrderService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As RemoteOrderService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New RemoteOrderService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property
#End Region

    ''' <summary>Pedido recien importado, leido de pedidos/pedido_detalle.</summary>
    Public Class PedidoRemoto
        Public Property UsuarioPanel As String = ""
        Public Property Items As New List(Of VentaV15Service.LineaVenta)
        Public ReadOnly Property Total As Decimal
            Get
                Return Items.Sum(Function(l) l.Total)
            End Get
        End Property
    End Class

#Region "Fields"
    Private _timer As System.Timers.Timer
    Private _apiBaseUrl As String = ""
    Private _businessId As String = ""
    Private _apiKey As String = ""
    Private _sqliteConnectionString As String = ""
    Private _isRunning As Boolean = False
    ' 1 mientras un poll esta en curso; un tick que llega antes se salta.
    Private _polling As Integer = 0
#End Region

    Public Property PollIntervalMs As Double = 10000

    ' Emitido desde el thread del timer; los handlers marshallan a UI.
    Public Event NewOrderReceived(pedido As PedidoRemoto)

    Private Sub New()
        _timer = New System.Timers.Timer()
        _timer.AutoReset = True
        AddHandler _timer.Elapsed, AddressOf OnTimerElapsed
    End Sub

    ''' <summary>
    ''' La BD es la misma callavia.db de Ruta que usa FrmPedidosRemotosV15.
    ''' </summary>
    Public Sub Configure(apiBaseUrl As String, businessId As String, webhookToken As String)
        _apiBaseUrl = apiBaseUrl.TrimEnd("/"c)
        _businessId = businessId
        _apiKey = webhookToken
        Dim dbDir As String = If(Not String.IsNullOrEmpty(Variables_Generales.Ruta),
            Variables_Generales.Ruta.TrimEnd("\"c, "/"c), AppDomain.CurrentDomain.BaseDirectory)
        _sqliteConnectionString = $"Data Source={Path.Combine(dbDir, "callavia.db")};Version=3;"
    End Sub

    ''' <summary>Arranca el polling. Idempotente.</summary>
    Public Sub Start()
        If _isRunning OrElse String.IsNullOrEmpty(_apiBaseUrl) OrElse String.IsNullOrEmpty(_businessId) Then Return
        _timer.Interval = PollIntervalMs
        _timer.Start()
        _isRunning = True
    End Sub

    ''' <summary>Para el polling. Idempotente.</summary>
    Public Sub [Stop]()
        _timer.Stop()
        _isRunning = False
    End Sub

    Private Async Sub OnTimerElapsed(sender As Object, e As System.Timers.ElapsedEventArgs)
        If Threading.Interlocked.Exchange(_polling, 1) = 1 Then Return
        Try
            Dim nuevos As New List(Of Long)
            Await FrmPedidosRemotosV15.DescargarPedidosAsync(_apiBaseUrl, _apiKey, _businessId, _sqliteConnectionString, nuevos)
            For Each id As Long In nuevos
                RaiseEvent NewOrderReceived(LeerPedido(id))
            Next
        Catch ex As Exception
            ' Sin red o HTTP no-2xx: el siguiente tick reintenta.
            Debug.WriteLine($"RemoteOrderService: {ex.Message}")
        Finally
            Threading.Interlocked.Exchange(_polling, 0)
        End Try
    End Sub

    Private Function LeerPedido(id As Long) As PedidoRemoto
        Dim pedido As New PedidoRemoto()
        Using conn As New SQLiteConnection(_sqliteConnectionString)
            conn.Open()
            Using cmd As New SQLiteCommand("SELECT COALESCE(usuario_panel,'') FROM pedidos WHERE id = @id", conn)
                cmd.Parameters.AddWithValue("@id", id)
                pedido.UsuarioPanel = CStr(cmd.ExecuteScalar())
            End Using
            Using cmd As New SQLiteCommand("SELECT COALESCE(producto_id,0), COALESCE(nombre_producto,''), COALESCE(cantidad,1), COALESCE(precio,0), COALESCE(notas,'') FROM pedido_detalle WHERE pedido_id = @id ORDER BY id", conn)
                cmd.Parameters.AddWithValue("@id", id)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        pedido.Items.Add(New VentaV15Service.LineaVenta With {
                            .ProductoId = Convert.ToInt32(rd.GetValue(0)),
                            .Nombre = rd.GetString(1),
                            .Cantidad = Convert.ToDecimal(rd.GetValue(2)),
                            .Precio = Convert.ToDecimal(rd.GetValue(3)),
                            .Nota = rd.GetString(4)})
                    End While
                End Using
            End Using
        End Using
        Return pedido
    End Function

End Class
