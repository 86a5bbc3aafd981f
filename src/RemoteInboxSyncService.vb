Option Compare Text

Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

''' <summary>
''' Servicio de sync hibrida LOCAL-FIRST para entidades creadas en iOS que
''' necesitan volver a replicarse en SQLite Desktop cuando el usuario abre
''' la app Desktop despues de estar offline durante semanas.
'''
''' Pull-only (no necesitamos resolver conflictos en este flujo):
'''   - egresos           (iOS captura recibo -> escribe local + outbox enoua;
'''                        Desktop pull-ea al reconectar y replica en SQLite
'''                        local, asi un comprador puede ver lo que hizo otro)
'''   - egreso_items      (mismo flujo, items hijo del egreso capturado)
'''   - movimientos_inventario (entrada/salida/ajuste capturados remoto)
'''
''' Flujo:
'''   Timer tick (cada N segundos, default 10s)
'''   1. GET /api/v1/sync/desktop/inbox?business_id=X&amp;since=T
'''   2. Para cada item: deserializa segun `entidad`, UPSERT por sync_id en
'''      SQLite via servicio correspondiente (Egreso/EgresoItem/
'''      MovimientoInventario)
'''   3. POST /api/v1/sync/desktop/inbox/:syncId/ack (marca como procesado)
'''   4. Emite evento del dominio traducido a MainForm para refresh grilla
'''
''' Backoff: si N fetch consecutivos fallan (5xx / timeout), se multiplica
''' el intervalo hasta un cap (5 min). Al primer 200 resetea a base.
'''
''' Singleton. Start() se llama desde MainForm al logearse / abrir la app.
''' Stop() al cerrar la app o al hacer logout. Idempotente.
'''
''' NOTA: espeja el patron de PizarraSyncService (polling inverso). COMPLIANCE
''' 2027: si el backend aun no expone /sync/desktop/inbox, el cliente loguea
''' 404 y emite LastError pero NO crashea (mismo contrato que pizarra).
''' </summary>
Public Class RemoteInboxSyncService

#Region "Singleton Instance"
    Private Shared _instance As RemoteInboxSyncService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As RemoteInboxSyncService
        Get
            ' Double-checked locking: the outer test skips the lock once the instance exists,
            ' and the inner test stops two racing threads from both constructing one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New RemoteInboxSyncService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property
#End Region

#Region "Fields"
    Private _timer As System.Timers.Timer
    Private _apiBaseUrl As String = ""
    Private _businessId As String = ""
    Private _apiKey As String = ""
    Private _sqliteConnectionString As String = ""
    Private _isRunning As Boolean = False
    Private _polling As Integer = 0
    Private _egresoItemAplicado As Boolean = False

    ' Persiste el ultimo ts aplicado para que el proximo poll pida solo lo
    ' nuevo. Cliente puede persistir en SQLite metadata si necesita
    ' sobreviv al restart de app.
    Private _lastSyncTimestamp As String = ""

    ' Backoff
    Private _consecutiveFailures As Integer = 0
    Private Const BACKOFF_CAP_MS As Double = 300000 ' 5 min
    Private Const BACKOFF_MAX_EXPONENT As Integer = 5
#End Region

#Region "Properties"
    ''' <summary>
    ''' Base interval read by Start, ApplyBackoff and ResetBackoff. A change while running takes
    ''' effect at the next one of those.
    ''' </summary>
    Public Property PollIntervalMs As Double = 10000
    Public Property LastError As String = ""
    ''' <summary>
    ''' Counts only egresos whose upsert succeeded; egreso items and raw_json rows are not
    ''' counted.
    ''' </summary>
    Public Property TotalEgresosRecibidos As Integer = 0
    Public Property TotalMovimientosRecibidos As Integer = 0
#End Region

#Region "Events"
    ' Emitido despues de procesar cada egreso recibido (Desktop UI puede
    ' refrescar).
    Public Event EgresoRecibido(egreso As EgresoSyncDto)
    ' Emitido despues de procesar cada movimiento recibido.
    Public Event MovInventarioRecibido(mov As MovimientoInventarioSyncDto)
    ''' <summary>
    ''' Raised on the timer thread like the other events; handlers must marshal to the UI
    ''' thread.
    ''' </summary>
    Public Event SyncFailed(errorMsg As String)
#End Region

#Region "Public API"
    Public ReadOnly Property IsRunning As Boolean
        Get
            Return _isRunning
        End Get
    End Property

    ''' <summary>
    ''' Private, so Instance is the only way in. The timer is created here unstarted, and
    ''' Elapsed is wired exactly once.
    ''' </summary>
    Private Sub New()
        _timer = New System.Timers.Timer()
        ' AutoReset keeps the timer ticking after each Elapsed; only Stop halts it.
        _timer.AutoReset = True
        AddHandler _timer.Elapsed, AddressOf OnTimerElapsed
    End Sub

    ' File logger (rotacion 5MB × 2) para diagnosticar polling que paro en
    ' el parque / backgrounds_scanner. Sin esto, si el timer muere por
    ' exception silenciada o InvokeRequired desconectado NO hay forma de
    ' saberlo post-mortem (Debug.WriteLine solo va a debugger attachado).
    ' Path: Variables_Generales.Ruta\Logs\inbox_sync.log con fallback AppDir
    Private Shared Sub LogToFile(level As String, message As String)
        ' Logging must never throw into its callers, so every failure ends in the catch-all
        ' and the line is dropped.
        Try
            Dim logDir As String
            Try
                ' Any failure reading Ruta falls back to the application directory.
                logDir = If(Not String.IsNullOrEmpty(Callavia.Variables_Generales.Ruta), Callavia.Variables_Generales.Ruta.TrimEnd("\"c, "/"c), AppDomain.CurrentDomain.BaseDirectory)
            Catch
                logDir = AppDomain.CurrentDomain.BaseDirectory
            End Try
            Dim fullLogDir As String = Path.Combine(logDir, "Logs")
            If Not Directory.Exists(fullLogDir) Then Directory.CreateDirectory(fullLogDir)
            Dim logPath As String = Path.Combine(fullLogDir, "inbox_sync.log")
            Dim line As String = String.Format("[{0:yyyy-MM-dd HH:mm:ss.fff}] [{1}] {2}{3}", DateTime.Now, level, message, Environment.NewLine)
            ' The file is opened, appended and closed on every call, and timestamps use local
            ' time.
            File.AppendAllText(logPath, line)
        Catch
            ' No-op
        End Try
    End Sub

    ''' <summary>
    ''' Configura el servicio con las credenciales de backend + connection
    ''' string SQLite. MainForm llama esto al startup (config persistido)
    ''' UNA vez antes de Start().
    ''' </summary>
    Public Sub Configure(apiBaseUrl As String, businessId As String,
                         Optional apiKey As String = "",
                         Optional sqliteConnectionString As String = "")
        ' Trailing slashes are removed so appending "/api/..." never yields "//". apiBaseUrl
        ' must not be Nothing, or TrimEnd throws.
        _apiBaseUrl = apiBaseUrl.TrimEnd("/"c)
        _businessId = businessId
        ' UNICA fuente de verdad de la key remota: la pasada por MainForm
        ' desde Business.ApiKey (server-authoritative, mismo valor que se usa
        ' en CloudApiClient y SyncApiClient). El caller DEBE pasarla NO vacia;
        ' si llega vacia se loguea WARN y se sigue (el poll dara 401). NO se
        ' lee UserSettings.ApiKey (no coincide con el Bearer del servidor ->
        ' polling 401 permanente). Cliente legacy/salon solo.
        _apiKey = apiKey
        If String.IsNullOrEmpty(sqliteConnectionString) Then
            Try
                Dim dbDir As String = If(Not String.IsNullOrEmpty(Callavia.Variables_Generales.Ruta),
                    Callavia.Variables_Generales.Ruta.TrimEnd("\"c, "/"c),
                    AppDomain.CurrentDomain.BaseDirectory)
                ' The default database is callavia.db in Ruta, or in the application directory
                ' when Ruta is empty or unreadable, with foreign keys enabled.
                _sqliteConnectionString = String.Format("Data Source={0};Version=3;foreign keys=true;",
                    Path.Combine(dbDir, "callavia.db"))
            Catch
                _sqliteConnectionString = String.Format("Data Source={0};Version=3;foreign keys=true;",
                    Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "callavia.db"))
            End Try
        Else
            _sqliteConnectionString = sqliteConnectionString
        End If

        LogToFile("INFO", "=== Configure rev 1028 (POLLING-STOP-BUG-V1 T1 instrumentacion) ===")
        LogToFile("INFO", String.Format("connStr={0}", _sqliteConnectionString))
        ' Only the key length is logged, never the key itself.
        LogToFile("INFO", String.Format("baseUrl={0} businessId={1} apiKeyLen={2}", apiBaseUrl, businessId, If(String.IsNullOrEmpty(apiKey), 0, apiKey.Length)))

        ' Diagnostico timezone: server usa ts positivos +
        ' offset local; delta= desktop_idle - server_last deberia ser ~0..5min.
        ' Si esto se ve >1h sabemos que el bug es server-side filter; si es ~0
        ' sabemos que el filter funciona y el timer desktop esta muerto.
        LogToFile("INFO", String.Format("DateTime.Now={0:o} (Kind={1})", DateTime.Now, DateTime.Now.Kind))
        LogToFile("INFO", String.Format("DateTime.UtcNow={0:o}", DateTime.UtcNow))
        Try
            LogToFile("INFO", String.Format("TimeZone Local={0} BaseUtcOffset={1}", TimeZoneInfo.Local.Id, TimeZoneInfo.Local.BaseUtcOffset))
        Catch
        End Try

        ' Cobertura: 401 en poll implica apiKey vacia/invalida y el inbox remota
        ' NO funciona (delta de PENDING minutos crece sin procesarse). Loguea
        ' WARN una vez por Configure para alertar log-tail sin requerir Start().
        If String.IsNullOrEmpty(apiKey) Then
            LogToFile("WARN", "Configure called with EMPTY apiKey - polling fallara con 401 si server requiere Bearer token")
        End If

        ' CRITICO: aplicar schema DDL para idempotencia (crea tablas
        ' egresos/egreso_items/movimientos_inventario si Desktop nunca las
        ' usa pero sync_inbox ya tiene entries). No-op si existen.
        ' Sin esto: "no such table: main.egresos" -> fetch falla -> no
        ' polling -> items iOS nunca aterrizan.
        Try
            ' Schema failures are logged and swallowed, so Configure does not throw for them
            ' and Start can still run.
            Using conn As New SQLiteConnection(_sqliteConnectionString)
                conn.Open()
                CallaviaSQLiteSchema.ApplySchema(conn)

                ' Verificacion post-migration: confirmar
                ' que la columna sync_id existe en las 2 tablas. Si ApplySchema
                ' no propago la migration del schema canonico, el polling
                ' va a romperse silenciosamente (ProcessEgreso pierde dedup
                ' por sync_id). Loguear.
                Try
                    Using cmdCheck As New SQLiteCommand("SELECT COUNT(*) FROM pragma_table_info('egresos') WHERE name='sync_id'", conn)
                        Dim egresosHasSync As Integer = Convert.ToInt32(cmdCheck.ExecuteScalar())
                        LogToFile("INFO", String.Format("egresos.sync_id existe: {0} (1=si, 0=no)", egresosHasSync))
                    End Using
                    Using cmdCheck2 As New SQLiteCommand("SELECT COUNT(*) FROM pragma_table_info('movimientos_inventario') WHERE name='sync_id'", conn)
                        Dim movsHasSync As Integer = Convert.ToInt32(cmdCheck2.ExecuteScalar())
                        LogToFile("INFO", String.Format("movimientos_inventario.sync_id existe: {0} (1=si, 0=no)", movsHasSync))
                    End Using
                Catch ex As Exception
                    LogToFile("WARN", String.Format("Verificacion post-ApplySchema fallo: {0}", ex.Message))
                End Try
            End Using
            LogToFile("INFO", "ApplySchema OK")
        Catch ex As Exception
            LogToFile("ERROR", String.Format("ApplySchema FALLO: {0}: {1}", ex.GetType().Name, ex.Message))
            LogToFile("ERROR", String.Format("StackTrace: {0}", ex.StackTrace))
        End Try
    End Sub

    ''' <summary>
    ''' Arranca el polling. Idempotente.
    ''' </summary>
    Public Sub Start()
        LogToFile("INFO", String.Format("Start() called - prev_running={0} configured_url={1} configured_biz={2}", _isRunning, Not String.IsNullOrEmpty(_apiBaseUrl), Not String.IsNullOrEmpty(_businessId)))
        If _isRunning Then
            LogToFile("WARN", "Start() ignored - already running (idempotente)")
            Return
        End If
        ' An unconfigured Start logs and returns without throwing; IsRunning stays False.
        If String.IsNullOrEmpty(_apiBaseUrl) OrElse String.IsNullOrEmpty(_businessId) Then
            LogToFile("ERROR", String.Format("Start() FAILED - no configurado (baseUrl='{0}' bizId='{1}')", _apiBaseUrl, _businessId))
            Return
        End If

        ' Each Start begins at the base interval with the failure count cleared, even if a
        ' backoff was in effect at the last Stop.
        _consecutiveFailures = 0
        _timer.Interval = PollIntervalMs
        _timer.Start()
        _isRunning = True
        LogToFile("INFO", String.Format("Start() OK - polling cada {0}s, timer.Enabled={1}, timer.Interval={2}ms", (PollIntervalMs / 1000), _timer.Enabled, _timer.Interval))
    End Sub

    ''' <summary>
    ''' Para el polling. Idempotente.
    ''' </summary>
    Public Sub [Stop]()
        ' Loggear QUIEN llama Stop() para
        ' descartar dispose del form / shutdown temprano como causa del
        ' timer muerto.
        Dim caller As String = "(unknown)"
        Try
            ' Frame 1 is the direct caller of Stop. If it cannot be read, the caller stays
            ' "(unknown)".
            Dim st As New StackFrame(1)
            Dim m As System.Reflection.MethodBase = st.GetMethod
            If m IsNot Nothing Then caller = String.Format("{0}.{1}", m.DeclaringType?.Name, m.Name)
        Catch
        End Try
        LogToFile("WARN", String.Format("Stop() called by {0} - was_running={1} fails={2} interval={3}ms", caller, _isRunning, _consecutiveFailures, _timer.Interval))
        ' Calling Stop again just stops the timer again. The cursor, counters and failure
        ' count are kept.
        _timer.Stop()
        _isRunning = False
    End Sub
#End Region

#Region "Tick: polling + apply + ack"

    ' Procesa la respuesta JSON del endpoint /inbox. Acepta varios shapes:
    '   { data: { items: [...], lastTimestamp: "..." } }
    '   { data: [...] }
    '   { items: [...] } | [...] directo
    Private Function ProcesarRespuesta(json As String, client As HttpClient) As Integer
        Dim itemsProcesados As Integer = 0
        Dim lastTs As String = ""
        Try
            Using doc = JsonDocument.Parse(json)
                Dim root = doc.RootElement
                Dim itemsEl As JsonElement = Nothing
                If root.ValueKind = JsonValueKind.Object Then
                    Dim dataEl As JsonElement = Nothing
                    If root.TryGetProperty("data", dataEl) Then
                        If dataEl.ValueKind = JsonValueKind.Object Then
                            ' data: { items: [...], lastTimestamp }
                            If Not dataEl.TryGetProperty("items", itemsEl) Then
                                itemsEl = Nothing
                            End If
                            Dim lastEl As JsonElement = Nothing
                            If (dataEl.TryGetProperty("lastTimestamp", lastEl) OrElse
                                dataEl.TryGetProperty("last_timestamp", lastEl)) AndAlso
                               lastEl.ValueKind = JsonValueKind.String Then
                                lastTs = lastEl.GetString()
                            End If
                        ElseIf dataEl.ValueKind = JsonValueKind.Array Then
                            itemsEl = dataEl
                        End If
                    ElseIf root.TryGetProperty("items", itemsEl) Then
                        ' directo
                    End If
                ElseIf root.ValueKind = JsonValueKind.Array Then
                    itemsEl = root
                End If

                ' A missing items property leaves itemsEl at its default, whose ValueKind is
                ' Undefined. This one check therefore covers absent, null and non-array items
                ' alike.
                If itemsEl.ValueKind <> JsonValueKind.Array Then
                    Return 0
                End If

                For Each item In itemsEl.EnumerateArray()
                    If ProcesarItem(item, client) Then
                        itemsProcesados += 1
                    End If
                Next
            End Using

            ' The since cursor moves only for the shape with a data object holding
            ' lastTimestamp or last_timestamp as a string; the other shapes leave it as it
            ' was. It is set after every item has been attempted, whether each one succeeded
            ' or not.
            If Not String.IsNullOrEmpty(lastTs) Then
                _lastSyncTimestamp = lastTs
            End If
        Catch ex As Exception
        End Try
        ' On any parse or processing exception, the count reached so far is returned and the
        ' cursor is left unchanged.
        Return itemsProcesados
    End Function

    ' Procesa UN item del inbox. Lee entidad, deserializa payload segun
    ' ese tipo, llama al Service correspondiente para UPSERT y ack.
    ' Devuelve True si se proceso OK (para incrementar contador).
    Private Function ProcesarItem(item As JsonElement, client As HttpClient) As Boolean
        Try
            ' Fallback arguments are evaluated before the outer call, so all three keys are
            ' read and the first one present as a string, number or boolean wins. A numeric id
            ' comes back as its raw text, e.g. 42 becomes "42".
            Dim entidad As String = GetJsonString(item, "entidad",
                GetJsonString(item, "type",
                GetJsonString(item, "entityType", "")))
            If String.IsNullOrEmpty(entidad) Then Return False

            Dim syncId As String = GetJsonString(item, "sync_id",
                GetJsonString(item, "syncId",
                GetJsonString(item, "id", "")))

            ' Inbox de Callavia suele devolver el payload anidado en `payload`
            ' o `data`. Probamos ambos.
            Dim payload As JsonElement = Nothing
            ' Envelopes are tried in the order payload, data, record. If none exists, the item
            ' itself is read as the payload, so flat items with fields beside entidad also
            ' work.
            If Not item.TryGetProperty("payload", payload) AndAlso
               Not item.TryGetProperty("data", payload) AndAlso
               Not item.TryGetProperty("record", payload) Then
                payload = item
            End If

            ' Matching runs on the lowercased name, and Option Compare Text also makes these
            ' Case comparisons case-insensitive. The ack carries the canonical entity name,
            ' not the alias that was received.
            Select Case entidad.ToLowerInvariant()
                Case "egreso"
                    Dim egreso = DeserializeEgreso(payload, syncId)
                    If egreso Is Nothing OrElse String.IsNullOrEmpty(egreso.SyncId) Then Return False
                    ' The ack goes out only after the Process call returns, and True counts
                    ' the item. The POST is waited for, since the poll's client is disposed
                    ' when the poll ends.
                    Dim egresosAntes As Integer = TotalEgresosRecibidos
                    ProcessEgresoFromSync(egreso)
                    If TotalEgresosRecibidos = egresosAntes Then Return False
                    AcknowledgeItem(client, egreso.SyncId, "egreso").Wait()
                    Return True

                Case "movimiento_inventario", "movimiento", "mov_inventario"
                    Dim mov = DeserializeMovInventario(payload, syncId)
                    If mov Is Nothing OrElse String.IsNullOrEmpty(mov.SyncId) Then Return False
                    Dim movsAntes As Integer = TotalMovimientosRecibidos
                    ProcessMovInventarioFromSync(mov)
                    If TotalMovimientosRecibidos = movsAntes Then Return False
                    AcknowledgeItem(client, mov.SyncId, "movimiento_inventario").Wait()
                    Return True

                Case "egreso_item", "egreso_items"
                    Dim item_e = DeserializeEgresoItem(payload, syncId)
                    If item_e Is Nothing OrElse String.IsNullOrEmpty(item_e.SyncId) Then Return False
                    ProcessEgresoItemFromSync(item_e)
                    If Not _egresoItemAplicado Then Return False
                    AcknowledgeItem(client, item_e.SyncId, "egreso_item").Wait()
                    Return True

                Case Else
                    ' Entidades sin handler.
                    Return False
            End Select
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' --- Deserializers payload -> DTO -------------------------------

    Private Function DeserializeEgreso(payload As JsonElement, fallbackSyncId As String) As EgresoSyncDto
        If payload.ValueKind <> JsonValueKind.Object Then Return Nothing

        Dim dto As New EgresoSyncDto()
        Dim pSyncId As String = GetJsonString(payload, "sync_id",
            GetJsonString(payload, "syncId",
            GetJsonString(payload, "id", "")))
        ' A payload-level id wins over the envelope id passed as fallbackSyncId. With neither,
        ' SyncId is empty and ProcesarItem rejects the item before any write.
        dto.SyncId = If(String.IsNullOrEmpty(pSyncId), fallbackSyncId, pSyncId)
        dto.BusinessId = GetJsonString(payload, "business_id",
            GetJsonString(payload, "businessId", _businessId))
        dto.ProveedorSyncId = GetJsonString(payload, "proveedor_sync_id",
            GetJsonString(payload, "proveedorSyncId", ""))
        dto.FacturaId = GetJsonString(payload, "factura_id",
            GetJsonString(payload, "facturaId", ""))
        dto.FechaOperativa = GetJsonDateTime(payload, "fecha_operativa",
            GetJsonDateTime(payload, "fechaOperativa", Date.Today))
        dto.NumeroFactura = GetJsonString(payload, "numero_factura",
            GetJsonString(payload, "numeroFactura", ""))
        dto.Concepto = GetJsonString(payload, "concepto", "")
        dto.Subtotal = GetJsonDecimal(payload, "subtotal", 0D)
        dto.Impuesto = GetJsonDecimal(payload, "impuesto", 0D)
        dto.Total = GetJsonDecimal(payload, "total", 0D)
        dto.MetodoPago = GetJsonString(payload, "metodo_pago",
            GetJsonString(payload, "metodoPago", "Caja"))
        dto.RawJson = GetJsonString(payload, "raw_json",
            GetJsonString(payload, "rawJson", ""))
        ' An explicit JSON null for confianza_ocr returns Nothing at once, and the camelCase
        ' key is not consulted. Only an absent key falls through.
        dto.ConfianzaOcr = GetJsonDecimalNullable(payload, "confianza_ocr",
            GetJsonDecimalNullable(payload, "confianzaOcr", Nothing))
        dto.UsuarioId = GetJsonIntegerNullable(payload, "usuario_id",
            GetJsonIntegerNullable(payload, "usuarioId", Nothing))
        Return dto
    End Function

    ' Deserializa un EgresoItemSyncDto del payload del inbox. El backend debe
    ' enviar: id / sync_id, egreso_sync_id (FK), orden, concepto,
    ' cantidad, valor_unitario, usuario_id (opcional).
    Private Function DeserializeEgresoItem(payload As JsonElement, fallbackSyncId As String) As EgresoItemSyncDto
        If payload.ValueKind <> JsonValueKind.Object Then Return Nothing
        Dim dto As New EgresoItemSyncDto()
        Dim pSyncId As String = GetJsonString(payload, "sync_id",
            GetJsonString(payload, "syncId",
            GetJsonString(payload, "id", "")))
        dto.SyncId = If(String.IsNullOrEmpty(pSyncId), fallbackSyncId, pSyncId)
        dto.BusinessId = GetJsonString(payload, "business_id",
            GetJsonString(payload, "businessId", _businessId))
        dto.EgresoSyncId = GetJsonString(payload, "egreso_sync_id",
            GetJsonString(payload, "egresoSyncId", ""))
        ' An explicit null orden yields Nothing rather than the fallback. GetValueOrDefault
        ' turns that into 0, so Orden is always an integer.
        dto.Orden = GetJsonIntegerNullable(payload, "orden",
            GetJsonIntegerNullable(payload, "order", 0)).GetValueOrDefault(0)
        dto.Concepto = GetJsonString(payload, "concepto",
            GetJsonString(payload, "descripcion",
            GetJsonString(payload, "description", "")))
        ' A missing quantity defaults to 1 here. InsertEgresoItemsFromRawJson and
        ' DeserializeMovInventario default it to 0 instead.
        dto.Cantidad = GetJsonDecimal(payload, "cantidad",
            GetJsonDecimal(payload, "quantity", 1D))
        dto.ValorUnitario = GetJsonDecimal(payload, "valor_unitario",
            GetJsonDecimal(payload, "valorUnitario",
            GetJsonDecimal(payload, "precio_unitario",
            GetJsonDecimal(payload, "precioUnitario", 0D))))
        ' Relacion con la WorkList (productos) propagada del flujo
        ' recibo -> pagos -> realizado -> Pagar egreso. Sin estos, los
        ' remotos solo se veian por concepto.
        dto.InsumoSyncId = GetJsonString(payload, "insumo_sync_id",
            GetJsonString(payload, "insumoSyncId", ""))
        ' With no insumo name the concept is used, and ProcessEgresoItemFromSync looks up the
        ' local insumo by this name.
        dto.InsumoNombre = GetJsonString(payload, "insumo_nombre",
            GetJsonString(payload, "insumoNombre", dto.Concepto))
        dto.UsuarioId = GetJsonIntegerNullable(payload, "usuario_id",
            GetJsonIntegerNullable(payload, "usuarioId", Nothing))
        Return dto
    End Function

    Private Function DeserializeMovInventario(payload As JsonElement, fallbackSyncId As String) As MovimientoInventarioSyncDto
        If payload.ValueKind <> JsonValueKind.Object Then Return Nothing

        Dim dto As New MovimientoInventarioSyncDto()
        Dim pSyncId As String = GetJsonString(payload, "sync_id",
            GetJsonString(payload, "syncId",
            GetJsonString(payload, "id", "")))
        dto.SyncId = If(String.IsNullOrEmpty(pSyncId), fallbackSyncId, pSyncId)
        dto.BusinessId = GetJsonString(payload, "business_id",
            GetJsonString(payload, "businessId", _businessId))
        dto.FacturaItemId = GetJsonString(payload, "factura_item_id",
            GetJsonString(payload, "facturaItemId", ""))
        dto.EgresoSyncId = GetJsonString(payload, "egreso_sync_id",
            GetJsonString(payload, "egresoSyncId", ""))
        dto.InsumoSyncId = GetJsonString(payload, "insumo_sync_id",
            GetJsonString(payload, "insumoSyncId", ""))
        dto.InsumoNombre = GetJsonString(payload, "insumo_nombre",
            GetJsonString(payload, "insumoNombre",
            GetJsonString(payload, "concepto",
            GetJsonString(payload, "descripcion", ""))))
        ' Tipo defaults to ENTRADA when absent, and EsInventariable defaults to True when the
        ' key is missing or its value is not recognised.
        dto.Tipo = GetJsonString(payload, "tipo", "ENTRADA")
        dto.Cantidad = GetJsonDecimal(payload, "cantidad", 0D)
        dto.PrecioUnitario = GetJsonDecimal(payload, "precio_unitario",
            GetJsonDecimal(payload, "precioUnitario", 0D))
        dto.CostoTotal = GetJsonDecimal(payload, "costo_total",
            GetJsonDecimal(payload, "costoTotal", 0D))
        dto.EsInventariable = GetJsonBoolean(payload, "es_inventariable",
            GetJsonBoolean(payload, "esInventariable", True))
        dto.RawJson = GetJsonString(payload, "raw_json",
            GetJsonString(payload, "rawJson", ""))
        dto.Fecha = GetJsonDateTime(payload, "fecha", Date.Today)
        dto.Nota = GetJsonString(payload, "nota", "")
        dto.UsuarioId = GetJsonIntegerNullable(payload, "usuario_id",
            GetJsonIntegerNullable(payload, "usuarioId", Nothing))
        ' Audit-trail (no PK). iOS manda colaborador_uuid + usuario_nombre.
        dto.ColaboradorUuid = GetJsonString(payload, "colaborador_uuid",
            GetJsonString(payload, "colaboradorUuid", ""))
        dto.UsuarioNombre = GetJsonString(payload, "usuario_nombre",
            GetJsonString(payload, "usuarioNombre",
            GetJsonString(payload, "usuario", "")))
        Return dto
    End Function

    ' --- Aplicar a SQLite ------------------------------------------

    ''' <summary>
    ''' UPSERT de un egreso recibido remotamente. Lo delega al
    ''' EgresoService.UpsertFromSync. Dispara el evento EgresoRecibido
    ''' para que MainForm refresque la grilla.
    ''' </summary>
    Public Sub ProcessEgresoFromSync(payload As EgresoSyncDto)
        If payload Is Nothing OrElse String.IsNullOrEmpty(payload.SyncId) Then
            LogToFile("WARN", "ProcessEgresoFromSync: payload nulo o sin SyncId, skip")
            Return
        End If
        Try
            LogToFile("DEBUG", String.Format("ProcessEgreso START sync_id={0} concepto='{1}' total={2} fecha={3:yyyy-MM-dd}",
                payload.SyncId, payload.Concepto, payload.Total, payload.FechaOperativa))
            Dim svc As New EgresoService(_sqliteConnectionString)
            Dim localId As Integer = svc.UpsertFromSync(payload)
            ' Incremented only after UpsertFromSync returns without throwing.
            TotalEgresosRecibidos += 1
            LogToFile("INFO", String.Format("ProcessEgreso OK sync_id={0} -> local_id={1}", payload.SyncId, localId))

            ' Si el egreso llegó con raw_json
            ' conteniendo `items[]`, precarga la tabla `egreso_items` en el
            ' cliente para que la comanda visualizador muestre la lista
            ' remota. Idempotente: si ya existen items para ese egreso, no
            ' duplica. Solo ejecuta si el local_id es válido (>0).
            If localId > 0 AndAlso Not String.IsNullOrEmpty(payload.RawJson) Then
                ' Item loading runs only when the upsert reported a positive local id and
                ' raw_json is present. A failure here is logged and still lets EgresoRecibido
                ' fire.
                Try
                    InsertEgresoItemsFromRawJson(localId, payload.RawJson, payload.UsuarioId)
                Catch ex As Exception
                    LogToFile("ERROR", String.Format("InsertEgresoItemsFromRawJson FAIL local_id={0} {1}: {2}",
                        localId, ex.GetType().Name, ex.Message))
                End Try
            End If

            ' Raised on a thread-pool thread of System.Timers.Timer, not the UI thread, so
            ' Windows Forms handlers must marshal to the form before touching controls.
            RaiseEvent EgresoRecibido(payload)
        Catch ex As Exception
            LastError = "ProcessEgresoFromSync(" & payload.SyncId & "): " & ex.Message
            LogToFile("ERROR", String.Format("ProcessEgreso FAIL sync_id={0} {1}: {2}",
                payload.SyncId, ex.GetType().Name, ex.Message))
            LogToFile("ERROR", String.Format("StackTrace: {0}", ex.StackTrace))
        End Try
    End Sub

    ''' <summary>
    ''' UPSERT de un EgresoItem remoto. Resuelve FKs (egreso_id local via
    ''' egreso_sync_id, insumo_id si existe) ANTES de hacer INSERT/UPDATE
    ''' en la tabla egreso_items. Idempotente por sync_id.
    '''
    ''' Si el egreso padre no existe local todavia (caso raro, el parent
    ''' vino despues del item), se loggea WARN y se skipea; el proximo
    ''' polling (siguiente cycle) re-procesara el item una vez que el
    ''' egreso padre llegue.
    ''' </summary>
    Public Sub ProcessEgresoItemFromSync(payload As EgresoItemSyncDto)
        _egresoItemAplicado = False
        If payload Is Nothing OrElse String.IsNullOrEmpty(payload.SyncId) Then
            LogToFile("WARN", "ProcessEgresoItemFromSync: payload nulo o sin SyncId, skip")
            Return
        End If
        Try
            LogToFile("DEBUG", String.Format("ProcessEgresoItem START sync_id={0} egreso_sync_id={1} concepto='{2}' cant={3} vu={4}",
                payload.SyncId, payload.EgresoSyncId, payload.Concepto, payload.Cantidad, payload.ValorUnitario))

            Using conn As New SQLiteConnection(_sqliteConnectionString)
                conn.Open()
                ' Parent lookup, insumo lookup, existence check and write share one
                ' transaction, so a failure at any step leaves egreso_items unchanged.
                Using trans As SQLiteTransaction = conn.BeginTransaction()
                    Try
                        ' 1. Resolver egreso_id local via egreso_sync_id.
                        Dim localEgresoId As Object = Nothing
                        If Not String.IsNullOrWhiteSpace(payload.EgresoSyncId) Then
                            Using cmd As New SQLiteCommand("SELECT id FROM egresos WHERE sync_id = @sid LIMIT 1", conn, trans)
                                cmd.Parameters.AddWithValue("@sid", payload.EgresoSyncId)
                                localEgresoId = cmd.ExecuteScalar()
                            End Using
                        End If
                        ' An empty egreso_sync_id, or one with no local egreso, rolls back and
                        ' returns normally: no exception, no LastError, no SyncFailed.
                        If localEgresoId Is Nothing OrElse IsDBNull(localEgresoId) Then
                            LogToFile("WARN", String.Format("ProcessEgresoItem: egreso local NO encontrado para egreso_sync_id={0} -- skip (outbox reintentara)",
                                payload.EgresoSyncId))
                            trans.Rollback()
                            Return
                        End If
                        Dim localEgresoIdInt As Integer = Convert.ToInt32(localEgresoId)

                        ' 2. Resolver insumo_id local via insumo_nombre (best effort).
                        Dim localInsumoId As Object = DBNull.Value
                        Dim insumoNombre As String = If(payload.InsumoNombre, "").Trim()
                        If Not String.IsNullOrWhiteSpace(insumoNombre) Then
                            Try
                                ' The insumo is matched by exact stored name. No match, or a
                                ' failing query, leaves insumo_id NULL instead of aborting the
                                ' item.
                                Using cmd As New SQLiteCommand("SELECT id FROM insumos WHERE nombre = @nombre LIMIT 1", conn, trans)
                                    cmd.Parameters.AddWithValue("@nombre", insumoNombre)
                                    Dim insumoResult = cmd.ExecuteScalar()
                                    If insumoResult IsNot Nothing AndAlso Not IsDBNull(insumoResult) Then
                                        localInsumoId = insumoResult
                                    End If
                                End Using
                            Catch
                                ' Sin match de insumo, sigue con insumo_id NULL.
                            End Try
                        End If

                        ' 3. Validar/normalizar campos.
                        Dim conceptoTrim As String = If(payload.Concepto, "").Trim()
                        ' A blank concept becomes "(sin concepto)", and longer ones are cut to
                        ' their first 250 characters.
                        If String.IsNullOrEmpty(conceptoTrim) Then conceptoTrim = "(sin concepto)"
                        If conceptoTrim.Length > 250 Then conceptoTrim = conceptoTrim.Substring(0, 250)
                        ' A quantity of 0 or below becomes 1, and a negative unit price
                        ' becomes 0. For example, cantidad -2 and valor_unitario -5 are stored
                        ' as 1 and 0.
                        Dim safeCantidad As Decimal = If(payload.Cantidad > 0, payload.Cantidad, 1D)
                        Dim safeVU As Decimal = If(payload.ValorUnitario >= 0, payload.ValorUnitario, 0D)

                        ' 4. Buscar item local por sync_id (colision).
                        Dim existingId As Integer = 0
                        Try
                            Using cmd As New SQLiteCommand("SELECT id FROM egreso_items WHERE sync_id = @sid LIMIT 1", conn, trans)
                                cmd.Parameters.AddWithValue("@sid", payload.SyncId)
                                Dim check = cmd.ExecuteScalar()
                                If check IsNot Nothing AndAlso Not IsDBNull(check) Then
                                    existingId = Convert.ToInt32(check)
                                End If
                            End Using
                        Catch
                            ' Si la columna sync_id no existe (schema viejo), existingId queda 0.
                        End Try

                        ' sync_id decides between UPDATE and INSERT, so delivering the same
                        ' item again rewrites one row. The UPDATE also rewrites egreso_id,
                        ' moving the row to whichever parent egreso_sync_id now resolves to.
                        If existingId > 0 Then
                            ' UPDATE.
                            Using cmd As New SQLiteCommand(
                                "UPDATE egreso_items SET egreso_id=@eid, orden=@ord, concepto=@con, cantidad=@cant, valor_unitario=@vu, insumo_id=@iid, usuario_id=@uid WHERE id=@xid", conn, trans)
                                cmd.Parameters.AddWithValue("@eid", localEgresoIdInt)
                                cmd.Parameters.AddWithValue("@ord", payload.Orden)
                                cmd.Parameters.AddWithValue("@con", conceptoTrim)
                                cmd.Parameters.AddWithValue("@cant", safeCantidad)
                                cmd.Parameters.AddWithValue("@vu", safeVU)
                                cmd.Parameters.AddWithValue("@iid", localInsumoId)
                                cmd.Parameters.AddWithValue("@uid", If(payload.UsuarioId.HasValue, CObj(payload.UsuarioId.Value), DBNull.Value))
                                cmd.Parameters.AddWithValue("@xid", existingId)
                                cmd.ExecuteNonQuery()
                            End Using
                            LogToFile("INFO", String.Format("ProcessEgresoItem UPDATE existingId={0} egreso_id={1}", existingId, localEgresoIdInt))
                        Else
                            ' INSERT.
                            Using cmd As New SQLiteCommand(
                                "INSERT INTO egreso_items (egreso_id, orden, concepto, cantidad, valor_unitario, insumo_id, usuario_id, sync_id) VALUES (@eid, @ord, @con, @cant, @vu, @iid, @uid, @sid)", conn, trans)
                                cmd.Parameters.AddWithValue("@eid", localEgresoIdInt)
                                cmd.Parameters.AddWithValue("@ord", payload.Orden)
                                cmd.Parameters.AddWithValue("@con", conceptoTrim)
                                cmd.Parameters.AddWithValue("@cant", safeCantidad)
                                cmd.Parameters.AddWithValue("@vu", safeVU)
                                cmd.Parameters.AddWithValue("@iid", localInsumoId)
                                cmd.Parameters.AddWithValue("@uid", If(payload.UsuarioId.HasValue, CObj(payload.UsuarioId.Value), DBNull.Value))
                                cmd.Parameters.AddWithValue("@sid", payload.SyncId)
                                cmd.ExecuteNonQuery()
                            End Using
                            LogToFile("INFO", String.Format("ProcessEgresoItem INSERT egreso_id={0} sync_id={1}",
                                localEgresoIdInt, payload.SyncId))
                        End If
                        trans.Commit()
                        _egresoItemAplicado = True
                    Catch
                        trans.Rollback()
                        ' Rethrows after rollback so the outer handler records LastError and
                        ' raises SyncFailed.
                        Throw
                    End Try
                End Using
            End Using
            TotalEgresosRecibidos = TotalEgresosRecibidos
        Catch ex As Exception
            LastError = "ProcessEgresoItemFromSync(" & payload.SyncId & "): " & ex.Message
            LogToFile("ERROR", String.Format("ProcessEgresoItem FAIL sync_id={0} {1}: {2}",
                payload.SyncId, ex.GetType().Name, ex.Message))
            LogToFile("ERROR", "StackTrace: " & ex.StackTrace)
            RaiseEvent SyncFailed(LastError)
        End Try
    End Sub

    ''' <summary>
    ''' Inserta los items contenidos en el
    ''' <paramref name="rawJsonStr"/> (estructura <c>{"items":[...]}</c>)
    ''' como filas en la tabla local <c>egreso_items</c>, vinculándolas al
    ''' <paramref name="localEgresoId"/>. La inserción es idempotente: si ya
    ''' existen items para ese egreso (count > 0), se skipea para evitar
    ''' duplicados (el sync puede llegar más de una vez o el caller puede
    ''' reintentar).
    ''' Best-effort: parse JSON local; items con todos los campos vacíos se
    ''' omiten sin abortar la transacción.
    ''' </summary>
    Private Sub InsertEgresoItemsFromRawJson(localEgresoId As Integer, rawJsonStr As String, usuarioId As Integer?)
        ' Idempotencia rápida: si ya hay items para este egreso, salimos.
        Using conn As New SQLiteConnection(_sqliteConnectionString)
            conn.Open()
            ' Any existing row for this egreso makes the whole load skip, whether it came from
            ' an earlier raw_json load or from synced egreso_item entries. The count runs on
            ' its own connection, outside the insert transaction.
            Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM egreso_items WHERE egreso_id = @id", conn)
                cmd.Parameters.AddWithValue("@id", localEgresoId)
                Dim existingCount As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                If existingCount > 0 Then
                    LogToFile("DEBUG", String.Format(
                        "InsertEgresoItems skip - ya hay {0} items para egreso_id={1}",
                        existingCount, localEgresoId))
                    Return
                End If
            End Using
        End Using

        ' Parse JSON: { "items": [ {...}, ... ] }
        Dim itemsArr As JsonElement = Nothing
        Try
            Using doc = JsonDocument.Parse(rawJsonStr)
                Dim root = doc.RootElement
                If root.ValueKind = JsonValueKind.Object Then
                    If Not root.TryGetProperty("items", itemsArr) Then
                        LogToFile("DEBUG", String.Format(
                            "InsertEgresoItems sin propiedad 'items' en raw_json egreso_id={0}",
                            localEgresoId))
                        Return
                    End If
                ElseIf root.ValueKind = JsonValueKind.Array Then
                    itemsArr = root
                Else
                    LogToFile("DEBUG", String.Format(
                        "InsertEgresoItems raw_json no es Object ni Array egreso_id={0}",
                        localEgresoId))
                    Return
                End If

                If itemsArr.ValueKind <> JsonValueKind.Array Then
                    LogToFile("DEBUG", String.Format(
                        "InsertEgresoItems 'items' no es array egreso_id={0}",
                        localEgresoId))
                    Return
                End If

                ' Insert dentro de transacción para atomicidad.
                Using conn As New SQLiteConnection(_sqliteConnectionString)
                    conn.Open()
                    Using trans As SQLiteTransaction = conn.BeginTransaction()
                        Try
                            Dim inserted As Integer = 0
                            Dim contador As Integer = 0
                            For Each itemEl In itemsArr.EnumerateArray()
                                If itemEl.ValueKind <> JsonValueKind.Object Then Continue For
                                contador += 1
                                Dim concepto As String = GetJsonString(itemEl, "concepto",
                                    GetJsonString(itemEl, "descripcion",
                                    GetJsonString(itemEl, "nombre", "")))
                                ' Here a missing quantity is 0. An item with a blank concept
                                ' and zero quantity is dropped whatever its price.
                                Dim cantidad As Decimal = GetJsonDecimal(itemEl, "cantidad", 0D)
                                Dim valorUnitario As Decimal = GetJsonDecimal(itemEl, "valor_unitario",
                                    GetJsonDecimal(itemEl, "valorUnitario",
                                    GetJsonDecimal(itemEl, "precio_unitario",
                                    GetJsonDecimal(itemEl, "precioUnitario", 0D))))

                                ' Skip items completamente vacíos (best-effort cleanup
                                ' de Haiku OCR que devuelve items basura).
                                If String.IsNullOrWhiteSpace(concepto) AndAlso cantidad = 0D Then
                                    Continue For
                                End If

                                ' FK egreso_id + orden para preservar el orden original
                                Dim orden As Integer = 0
                                ' orden is taken from the item when it is an integer, given as
                                ' a number or a string; otherwise the position is used.
                                ' contador counts every object element, skipped empty ones
                                ' included, so in [A, empty, B] B gets orden 3. A value like
                                ' "2.5" fails Integer.TryParse and falls back to the position.
                                Dim ordenStr As String = GetJsonString(itemEl, "orden", contador.ToString())
                                If Not Integer.TryParse(ordenStr, orden) Then orden = contador

                                ' INSERT sin insumo_id (sin búsqueda por nombre - keep simple).
                                Using iCmd As New SQLiteCommand(
                                    "INSERT INTO egreso_items (egreso_id, orden, concepto, cantidad, valor_unitario, usuario_id) " &
                                    "VALUES (@egresoId, @orden, @concepto, @cantidad, @valor, @usuarioId)",
                                    conn, trans)
                                    ' These rows get no sync_id and no insumo_id. The concept
                                    ' is trimmed but not defaulted or truncated, and quantity
                                    ' and price are stored as read.
                                    iCmd.Parameters.AddWithValue("@egresoId", localEgresoId)
                                    iCmd.Parameters.AddWithValue("@orden", orden)
                                    iCmd.Parameters.AddWithValue("@concepto",
                                        If(concepto, "").Trim())
                                    iCmd.Parameters.AddWithValue("@cantidad", cantidad)
                                    iCmd.Parameters.AddWithValue("@valor", valorUnitario)
                                    iCmd.Parameters.AddWithValue("@usuarioId",
                                        If(usuarioId.HasValue, CObj(usuarioId.Value), DBNull.Value))
                                    iCmd.ExecuteNonQuery()
                                End Using
                                inserted += 1
                            Next

                            ' All rows from one raw_json commit together. A failed insert
                            ' rolls back the batch, and the rethrow lands in the catch below,
                            ' which only logs it and does not pass it on to the caller.
                            trans.Commit()
                            LogToFile("INFO", String.Format(
                                "InsertEgresoItems OK egreso_id={0} insertados={1}",
                                localEgresoId, inserted))
                        Catch
                            trans.Rollback()
                            Throw
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogToFile("ERROR", String.Format(
                "InsertEgresoItems parse fallo egreso_id={0}: {1}",
                localEgresoId, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' UPSERT de un movimiento_inventario remoto. Resuelve FKs
    ''' (egreso_id, insumo_id) sobre el payload antes del upsert. Dispara
    ''' MovInventarioRecibido para refresh.
    ''' </summary>
    Public Sub ProcessMovInventarioFromSync(payload As MovimientoInventarioSyncDto)
        If payload Is Nothing OrElse String.IsNullOrEmpty(payload.SyncId) Then
            LogToFile("WARN", "ProcessMovInventario: payload nulo o sin SyncId, skip")
            Return
        End If
        Try
            LogToFile("DEBUG", String.Format("ProcessMovInv START sync_id={0} tipo={1} cantidad={2} fecha={3:yyyy-MM-dd}",
                payload.SyncId, payload.Tipo, payload.Cantidad, payload.Fecha))
            Dim svc As New MovimientoInventarioService(_sqliteConnectionString)
            svc.UpsertFromSync(payload)
            TotalMovimientosRecibidos += 1
            LogToFile("INFO", String.Format("ProcessMovInv OK sync_id={0}", payload.SyncId))
            ' Raised from the timer thread only after a successful upsert; on failure
            ' SyncFailed is raised instead.
            RaiseEvent MovInventarioRecibido(payload)
        Catch ex As Exception
            LastError = "ProcessMovInventarioFromSync(" & payload.SyncId & "): " & ex.Message
            LogToFile("ERROR", String.Format("ProcessMovInv FAIL sync_id={0} {1}: {2}",
                payload.SyncId, ex.GetType().Name, ex.Message))
            LogToFile("ERROR", String.Format("StackTrace: {0}", ex.StackTrace))
            RaiseEvent SyncFailed(LastError)
        End Try
    End Sub

#End Region

#Region "Backoff / Acknowledge"

    Private Sub ApplyBackoff()
        _consecutiveFailures += 1
        ' The exponent stops at five while _consecutiveFailures keeps counting, so the log
        ' shows the real failure count even though the interval no longer grows.
        Dim exp As Integer = Math.Min(_consecutiveFailures, BACKOFF_MAX_EXPONENT)
        ' Doubles the base interval for each consecutive failure, up to five doublings, then
        ' caps it. With the default 10000 ms: 1 failure gives 20 s, 2 gives 40 s, 3 gives 80 s
        ' and 4 gives 160 s. Five or more would give 320 s, which is held at the 300 s cap.
        Dim newInterval As Double = Math.Min(PollIntervalMs * (2 ^ exp), BACKOFF_CAP_MS)
        _timer.Interval = newInterval
        LogToFile("WARN", String.Format("ApplyBackoff: fails={0} -> interval={1}s (cap={2}s, exp={3})",
            _consecutiveFailures, newInterval / 1000, BACKOFF_CAP_MS / 1000, exp))
    End Sub

    Private Sub ResetBackoff()
        If _consecutiveFailures > 0 Then
            Dim wasFails As Integer = _consecutiveFailures
            _consecutiveFailures = 0
            _timer.Interval = PollIntervalMs
            LogToFile("INFO", String.Format("ResetBackoff: was {0} fails -> interval base {1}s",
                wasFails, PollIntervalMs / 1000))
        End If
    End Sub

    ' POST al ack del item procesado. Best-effort: si falla
    ' el ack, el backend lo re-sirve en el proximo poll y aplicamos UPSERT
    ' idempotente por sync_id.
    Private Async Function AcknowledgeItem(client As HttpClient, syncId As String, entidad As String) As Task
        Try
            If String.IsNullOrEmpty(syncId) Then Return
            ' syncId and entidad are both URI-escaped. The poll's client is used, so the
            ' request carries the same Authorization header.
            Dim url As String = $"{_apiBaseUrl}/api/v1/sync/desktop/inbox/{Uri.EscapeDataString(syncId)}/ack?entidad={Uri.EscapeDataString(entidad)}"
            Dim content As New StringContent("", Encoding.UTF8, "application/json")
            ' The response status is not checked; only exceptions are caught, and they are
            ' dropped.
            Await client.PostAsync(url, content)
        Catch
            ' Silencioso. El retry idempotente lo cubre.
        End Try
    End Function

#End Region

#Region "Timer Elapsed"

    ''' <summary>
    ''' As an Async Sub, the Elapsed handler returns at the first Await. AutoReset keeps the
    ''' timer firing however the poll ends.
    ''' </summary>
    Private Async Sub OnTimerElapsed(sender As Object, e As System.Timers.ElapsedEventArgs)
        ' HEARTBEAT: prueba que el timer disparo (independiente de que
        ' PollInbox complete). Si el crash es por exception sin catch
        ' visible al timer (pre-.NET 6 default behaviour), el heartbeat
        ' aparece despues del tick y el siguiente heartbeat NO. Asi
        ' distinguimos "Timers.Timer stopped" de "PollInbox throws".
        LogToFile("HEARTBEAT", $"tick interval={_timer.Interval}ms running={_isRunning} fails={_consecutiveFailures} lastTs='{_lastSyncTimestamp}'")
        If System.Threading.Interlocked.CompareExchange(_polling, 1, 0) <> 0 Then Return
        Try
            ' PollInbox handles HTTP errors, network errors and timeouts itself. Only
            ' exceptions escaping it reach the catch below, which backs off and raises
            ' SyncFailed.
            Await PollInbox()
        Catch ex As Exception
            LastError = ex.Message
            LogToFile("ERROR", String.Format("OnTimerElapsed exception {0}: {1}", ex.GetType().Name, ex.Message))
            LogToFile("ERROR", String.Format("OnTimerElapsed StackTrace: {0}", ex.StackTrace))
            ApplyBackoff()
            RaiseEvent SyncFailed(ex.Message)
        Finally
            System.Threading.Interlocked.Exchange(_polling, 0)
        End Try
    End Sub

#End Region

#Region "Poll Inbox"

    ' GET inbox y procesa. _lastSyncTimestamp persistido en el campo;
    ' sobrevive entre ticks pero se pierde al restart de app. Cliente
    ' puede reanudar leyendo del sync_metadata si se agrega la tabla.
    '
    ' Endpoint pensado por backend (analogo al de pizarra):
    '   GET /api/v1/sync/desktop/inbox?business_id=X&since=TS
    ' Devuelve items con `entidad`, `id`/`sync_id`, `operation`, `payload`.
    Private Async Function PollInbox() As Task
        ' With no cursor yet, since is left out entirely. The cursor lives only in memory and
        ' survives Stop and Start, but after an app restart the first poll goes without it.
        Dim sinceParam As String = If(String.IsNullOrEmpty(_lastSyncTimestamp),
            "", $"&since={Uri.EscapeDataString(_lastSyncTimestamp)}")
        Dim url As String = $"{_apiBaseUrl}/api/v1/sync/desktop/inbox?business_id={Uri.EscapeDataString(_businessId)}{sinceParam}"
        ' A new client is created per tick and disposed when the poll finishes; requests give
        ' up after 15 s.
        Using client As New HttpClient()
            client.Timeout = TimeSpan.FromSeconds(15)
            If Not String.IsNullOrEmpty(_apiKey) Then
                ' An empty key sends no Authorization header at all.
                client.DefaultRequestHeaders.Add("Authorization", $"Bearer {_apiKey}")
            End If
            Try
                Dim response As HttpResponseMessage = Await client.GetAsync(url)

                ' A 404 returns with no backoff and no reset. The timer keeps whatever
                ' interval it already had, so the endpoint is polled at that rate and logged
                ' on every tick. LastError is not touched here.
                If response.StatusCode = HttpStatusCode.NotFound Then
                    LogToFile("WARN", "PollInbox 404 (endpoint no expuesto)")
                    ' Compliance 2027: backend podria aun no exponer inbox.
                    Return
                End If

                If Not response.IsSuccessStatusCode Then
                    LastError = $"HTTP {CInt(response.StatusCode)}"
                    LogToFile("WARN", String.Format("PollInbox HTTP {0}", CInt(response.StatusCode)))
                    ApplyBackoff()
                    Return
                End If

                Dim json As String = Await response.Content.ReadAsStringAsync()
                ' The preview is capped at 200 characters so large bodies do not flood the
                ' log.
                LogToFile("DEBUG", String.Format("PollInbox 200 - json length={0} preview={1}", json.Length, json.Substring(0, Math.Min(200, json.Length))))
                ' ProcesarRespuesta swallows its own exceptions, so every 200 response reaches
                ' ResetBackoff, even when no item could be applied.
                Dim procesados As Integer = ProcesarRespuesta(json, client)
                LogToFile("INFO", String.Format("PollInbox done: itemsProcesados={0} totalEgresos={1} totalMovInv={2}", procesados, TotalEgresosRecibidos, TotalMovimientosRecibidos))
                ResetBackoff()
            Catch ex As HttpRequestException
                ' Network errors and timeouts back off like an HTTP error. They leave LastError
                ' untouched and raise no SyncFailed.
                LogToFile("WARN", String.Format("PollInbox HttpRequestException: {0}", ex.Message))
                ApplyBackoff()
            Catch ex As TaskCanceledException
                LogToFile("WARN", String.Format("PollInbox TaskCanceledException (timeout 15s o cancel) - InnerException={0}", If(ex.InnerException IsNot Nothing, ex.InnerException.Message, "(none)")))
                ApplyBackoff()
            Catch ex As Exception
                LastError = ex.Message
                LogToFile("ERROR", String.Format("PollInbox Exception {0}: {1}", ex.GetType().Name, ex.Message))
                LogToFile("ERROR", String.Format("PollInbox StackTrace: {0}", ex.StackTrace))
                ApplyBackoff()
                RaiseEvent SyncFailed(ex.Message)
            End Try
        End Using
    End Function

#End Region

#Region "JSON Helpers"

    Private Shared Function GetJsonString(el As JsonElement, prop As String, defaultVal As String) As String
        Dim p As JsonElement = Nothing
        If el.ValueKind = JsonValueKind.Object AndAlso el.TryGetProperty(prop, p) Then
            If p.ValueKind = JsonValueKind.String Then Return p.GetString()
            If p.ValueKind = JsonValueKind.Number Then Return p.GetRawText()
            If p.ValueKind = JsonValueKind.True Then Return "true"
            If p.ValueKind = JsonValueKind.False Then Return "false"
        End If
        ' Null, objects, arrays and absent keys all yield the default.
        Return defaultVal
    End Function

    Private Shared Function GetJsonDecimal(el As JsonElement, prop As String, defaultVal As Decimal) As Decimal
        Dim p As JsonElement = Nothing
        If el.ValueKind = JsonValueKind.Object AndAlso el.TryGetProperty(prop, p) Then
            Dim d As Decimal
            If p.ValueKind = JsonValueKind.Number AndAlso p.TryGetDecimal(d) Then Return d
            If p.ValueKind = JsonValueKind.String Then
                Dim parsed As Decimal
                ' Invariant culture with NumberStyles.Any treats a comma as a group separator
                ' and a period as the decimal mark, so "1,234.50" gives 1234.50. Surrounding
                ' spaces and a leading sign are accepted.
                If Decimal.TryParse(p.GetString(), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
                    Return parsed
                End If
            End If
        End If
        Return defaultVal
    End Function

    Private Shared Function GetJsonDecimalNullable(el As JsonElement, prop As String, defaultVal As Decimal?) As Decimal?
        Dim p As JsonElement = Nothing
        If el.ValueKind = JsonValueKind.Object AndAlso el.TryGetProperty(prop, p) Then
            ' An explicit null returns Nothing, not defaultVal, so callers chaining a fallback
            ' key stop here.
            If p.ValueKind = JsonValueKind.Null Then Return Nothing
            Dim d As Decimal
            If p.ValueKind = JsonValueKind.Number AndAlso p.TryGetDecimal(d) Then Return d
            If p.ValueKind = JsonValueKind.String Then
                Dim parsed As Decimal
                If Decimal.TryParse(p.GetString(), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then
                    Return parsed
                End If
            End If
        End If
        Return defaultVal
    End Function

    Private Shared Function GetJsonIntegerNullable(el As JsonElement, prop As String, defaultVal As Integer?) As Integer?
        Dim p As JsonElement = Nothing
        If el.ValueKind = JsonValueKind.Object AndAlso el.TryGetProperty(prop, p) Then
            If p.ValueKind = JsonValueKind.Null Then Return Nothing
            Dim n As Integer
            ' Only JSON numbers that are whole and fit Int32 are accepted. A string like "7"
            ' or a number like 2.5 gives the default.
            If p.ValueKind = JsonValueKind.Number AndAlso p.TryGetInt32(n) Then Return n
        End If
        Return defaultVal
    End Function

    ' Devuelve el valor del bool si existe en el payload. Acepta true/false
    ' nativo + strings "true"/"false"/"1"/"0"/"yes"/"si"/"no".
    Private Shared Function GetJsonBoolean(el As JsonElement, prop As String, defaultVal As Boolean) As Boolean
        Dim p As JsonElement = Nothing
        If el.ValueKind = JsonValueKind.Object AndAlso el.TryGetProperty(prop, p) Then
            If p.ValueKind = JsonValueKind.True Then Return True
            If p.ValueKind = JsonValueKind.False Then Return False
            If p.ValueKind = JsonValueKind.String Then
                ' The text is trimmed and lowercased first. A JSON number 1 or 0 is not read
                ' as a boolean and yields the default.
                Dim s As String = p.GetString().Trim().ToLowerInvariant()
                If s = "true" OrElse s = "1" OrElse s = "yes" OrElse s = "si" Then Return True
                If s = "false" OrElse s = "0" OrElse s = "no" Then Return False
            End If
        End If
        Return defaultVal
    End Function

    Private Shared Function GetJsonDateTime(el As JsonElement, prop As String, defaultVal As Date) As Date
        Dim p As JsonElement = Nothing
        If el.ValueKind = JsonValueKind.Object AndAlso el.TryGetProperty(prop, p) Then
            If p.ValueKind = JsonValueKind.String Then
                Dim dt As Date
                ' Only strings are parsed. With RoundtripKind, "Z" gives a Utc value, an
                ' explicit offset is converted to local time, and no designator gives
                ' Unspecified.
                If Date.TryParse(p.GetString(), CultureInfo.InvariantCulture,
                                 DateTimeStyles.RoundtripKind, dt) Then
                    Return dt
                End If
            End If
        End If
        Return defaultVal
    End Function

#End Region

End Class
