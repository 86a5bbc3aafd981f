' Pushes rows from the local SQLite database to a remote HTTP sync API as JSON, using one POST to
' /api/sync/upload per table or per batch. SyncToPostgres and SyncAllToPostgres differ only in the
' table list they pass to SyncTables. SyncTables uploads each table in turn through SyncTable,
' then runs the financial phase, which covers recent payments, cash counts and expenses and sends
' them in batches through PostInBatches and PostRows. After that it records the successes in
' sync_control and triggers the insumos configuration download. LastError, SyncedTables,
' TotalRows, FailedTables and the client's default headers are instance state that every run of
' the instance resets and then updates. TrySyncSingleInsumoToPanelAsync is a shared,
' self-contained path that uploads one Insumos row with its own connection and HTTP client.
Imports System.Net.Http
Imports System.Text.Json

Public Class SQLiteToPostgresSyncService

    Private ReadOnly _httpClient As System.Net.Http.HttpClient
    ''' <summary>
    ''' Default table set for SyncToPostgres. SyncTable translates each name through the schema's
    ''' table map before querying, but the payload's "table" field keeps the name as listed here.
    ''' </summary>
    Private ReadOnly _tablesV15 As String() = {
        "Productos", "Insumos", "Insumos_Asignados",
        "Grupos_Productos", "Mesa"
    }

    ''' <summary>
    ''' One HttpClient serves every upload of this instance. Its 60-second timeout applies to each
    ''' POST, and SyncTables rebuilds its default headers at the start of every run.
    ''' </summary>
    Public Sub New()
        _httpClient = New System.Net.Http.HttpClient
        _httpClient.Timeout = System.TimeSpan.FromSeconds(60)
    End Sub

    ''' <summary>
    ''' Holds only the most recent error message. Each failing step overwrites it, so after a run
    ''' with several failures it describes the last one.
    ''' </summary>
    Public Property LastError As String = ""
    ''' <summary>
    ''' Counts only tables from the list passed to SyncTables that uploaded successfully, never the
    ''' financial tables.
    ''' </summary>
    Public Property SyncedTables As Integer = 0
    ''' <summary>
    ''' Counts rows the server accepted with a success status, across both the table uploads and
    ''' every financial batch. Empty tables add nothing.
    ''' </summary>
    Public Property TotalRows As Integer = 0
    ''' <summary>
    ''' Names of the uploads that failed in the current run, including "venta_pagos", "arqueo" and
    ''' "egresos" from the financial phase. Any entry makes SyncTables return False.
    ''' </summary>
    Public Property FailedTables As New System.Collections.Generic.List(Of String)
    ''' <summary>
    ''' True only when the last run skipped the financial phase because Sync_Financiero_Habilitado
    ''' was "No".
    ''' </summary>
    Public Property FinancieroOmitido As Boolean = False
    ''' <summary>
    ''' Raised once per listed table after its upload attempt, whether it succeeded or not. percent
    ''' is (i+1)/total×100, so with 5 tables the third reports 60. The financial phase raises no
    ''' progress.
    ''' </summary>
    Public Event SyncProgress(tableName As String, percent As Double)


    ''' <summary>
    ''' Maps DBNull and Nothing to Nothing so the JSON serializer writes null instead of a DBNull
    ''' object. Other values pass through unchanged.
    ''' </summary>
    Private Shared Function Nz(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is System.DBNull Then Return Nothing
        Return v
    End Function
    ' Helper: convierte a Decimal de forma tolerante (soporta null/DBNull/invariant)
    Private Shared Function ToDec(v As Object) As Decimal
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return New Decimal(0)
        Dim d As Decimal
        ' Formats the value with invariant culture and reparses it with NumberStyles.Any, so a
        ' Decimal 12.5 and the text "1,234.50" parse to 12.5 and 1234.50. Anything unparseable,
        ' such as "abc", yields 0 instead of throwing.
        If Decimal.TryParse(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return New Decimal(0)
    End Function


    ''' <summary>
    ''' Writes one sync_control row per listed table that is not in FailedTables, all stamped with
    ''' the same UTC ISO-8601 time and estado 'ok'. INSERT OR REPLACE overwrites an existing row
    ''' that conflicts on a unique key, so failed tables keep their earlier row. The financial table
    ''' names are not in the list and never get a row here. Exceptions are caught, so this
    ''' bookkeeping cannot change the sync result.
    ''' </summary>
    Private Sub UpdateSyncControl(svc As SQLiteV15DataService, tables As String())
        Try
            Dim nowIso As String = DateTime.UtcNow.ToString("o")
            For Each t In tables
                If Not FailedTables.Contains(t) Then
                    svc.ExecuteNonQuery(
                        "INSERT OR REPLACE INTO sync_control (tabla, ultima_sync, estado) " &
                        $"VALUES ('{t}', '{nowIso}', 'ok')"
                    )
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sincroniza las tablas principales de SQLite V15 hacia PostgreSQL.
    ''' </summary>
    Public Async Function SyncToPostgres(
        apiBaseUrl As String,
        apiKey As String,
        businessId As String
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' The result is True only when FailedTables ends the run empty, which includes the
        ' financial uploads.
        Return Await SyncTables(apiBaseUrl, apiKey, businessId, _tablesV15)
    End Function

    ''' <summary>
    ''' Sync completo de TODAS las tablas sincronizables del cliente.
    ''' Usa la fuente de verdad CallaviaSQLiteSchema.GetSyncableTableNames().
    ''' </summary>
    Public Async Function SyncAllToPostgres(
        apiBaseUrl As String,
        apiKey As String,
        businessId As String
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' The list comes from the schema class, so tables added there are uploaded without changes
        ' to this service.
        Dim allTables = Callavia.CallaviaSQLiteSchema.GetSyncableTableNames()
        Return Await SyncTables(apiBaseUrl, apiKey, businessId, allTables)
    End Function

    Private Async Function SyncTables(
        apiBaseUrl As String,
        apiKey As String,
        businessId As String,
        tables As String()
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' Runs in a fixed order: reset counters, check SQLite, set headers, upload each table, run
        ' the financial phase, write sync_control, then download the insumos config. Tables are
        ' awaited one at a time, and a failed table does not stop the rest.
        Try
            LastError = ""
            SyncedTables = 0
            TotalRows = 0
            FailedTables.Clear()

            Dim svc = New SQLiteV15DataService()
            If Not svc.IsAvailable Then
                LastError = "SQLite no disponible: " & svc.LastError
                Return False
            End If

            ' DefaultRequestHeaders.Add appends, so clearing first keeps repeated runs on this
            ' instance from sending duplicate Authorization or X-Business-Id values. Every later
            ' POST of this run, financial batches included, carries these headers.
            _httpClient.DefaultRequestHeaders.Clear()
            ' With an empty apiKey no Authorization header is sent at all.
            If Not String.IsNullOrEmpty(apiKey) Then
                _httpClient.DefaultRequestHeaders.Add("Authorization", $"Bearer {apiKey}")
            End If
            _httpClient.DefaultRequestHeaders.Add("X-Business-Id", businessId)

            ' With an empty table list the loop body never runs, so the progress division by total
            ' never happens with zero.
            Dim total = tables.Length
            For i = 0 To tables.Length - 1
                Dim tableName = tables(i)
                Dim ok = Await SyncTable(svc, apiBaseUrl, tableName, businessId)
                If ok Then
                    SyncedTables += 1
                Else
                    FailedTables.Add(tableName)
                End If
                RaiseEvent SyncProgress(tableName, (CDbl(i + 1) / total) * 100.0)
            Next

            ' Sync financiero: SOLO si NO esta explicitamente deshabilitado
            ' "Sync_Financiero_Habilitado" = "No" -> Sync normal SIN ventas/pagos/egresos
            ' Cualquier otro valor (Si, True, vacio, no configurado) -> SI sincroniza financiero
            FinancieroOmitido = False
            ' Defaults to enabled. Only a trimmed, case-insensitive "No" disables it, and if
            ' reading or trimming the setting throws, the default stays.
            Dim financieroHabilitado As Boolean = True
            Try
                Dim finVal = ConfigurationService.Instance.GetConfigValue("Sync_Financiero_Habilitado", "True")
                financieroHabilitado = Not finVal.Trim.Equals("No", StringComparison.OrdinalIgnoreCase)
            Catch
            End Try
            If financieroHabilitado Then
                Try
                    ' The Boolean from SyncFinanciero is ignored here. Its failures reach the
                    ' caller through the names it adds to FailedTables.
                    Await SyncFinanciero(svc, apiBaseUrl, businessId)
                Catch
                End Try
            Else
                FinancieroOmitido = True
            End If

            ' Runs after the financial phase but writes only the listed tables, checking them
            ' against FailedTables as it stands at this point.
            UpdateSyncControl(svc, tables)

            ' Sync configuracion de insumos
            Try
                ' Exceptions from this download are caught and never affect the return value.
                Await InsumosConfigDownloadService.SincronizarAsync(businessId, Nothing)
            Catch
                ' No bloquear el resultado principal por esta sync auxiliar
            End Try

            ' Financial failures count here too, so the result can be False even when SyncedTables
            ' equals the list length.
            Return FailedTables.Count = 0
        Catch ex As Exception
            ' Unlike the per-table messages, this stores ex.ToString(), stack trace included.
            LastError = ex.ToString()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole table in one query and sends every row in a single POST, with no batching.
    ''' An empty table counts as success and sends no request. Any failure sets LastError and
    ''' returns False, and TotalRows grows only on a success status.
    ''' </summary>
    Private Async Function SyncTable(
        svc As SQLiteV15DataService,
        apiBaseUrl As String,
        tableName As String,
        businessId As String
    ) As System.Threading.Tasks.Task(Of Boolean)

        Try
            Dim dt As System.Data.DataTable
            Try
                ' The default set keeps the Access names; callavia.db holds those tables under the schema's names.
                Dim mapa = Callavia.CallaviaSQLiteSchema.GetAccessToSQLiteTableMap()
                ' Falls back to the listed name when the map has no entry for it.
                dt = svc.ExecuteQuery($"SELECT * FROM [{If(mapa.ContainsKey(tableName), mapa(tableName), tableName)}]")
            Catch ex As Exception
                ' A table that can't be queried counts as failed, so it appears in FailedTables
                ' and keeps its previous sync_control row.
                LastError = $"Error en tabla {tableName}: {ex.Message}"
                Return False
            End Try

            If dt.Rows.Count = 0 Then Return True

            Dim allRows As New System.Collections.Generic.List(Of
                System.Collections.Generic.Dictionary(Of String, Object))

            For Each dr As System.Data.DataRow In dt.Rows
                Dim rowDict As New System.Collections.Generic.Dictionary(Of String, Object)
                For Each col As System.Data.DataColumn In dt.Columns
                    Dim rawVal = dr(col)
                    ' DBNull becomes Nothing so the JSON carries null. Other values keep their
                    ' .NET types for the serializer.
                    rowDict(col.ColumnName) = If(TypeOf rawVal Is System.DBNull, Nothing, rawVal)
                Next
                allRows.Add(rowDict)
            Next

            ' Same envelope that PostRows builds. table holds the listed name, not the mapped
            ' SQLite name, and row_count equals the number of rows sent.
            Dim payloadDict As New System.Collections.Generic.Dictionary(Of String, Object) From {
                {"table", tableName},
                {"business_id", businessId},
                {"rows", allRows},
                {"row_count", allRows.Count},
                {"synced_at", System.DateTime.UtcNow.ToString("o")}
            }

            Dim payloadDictTyped As System.Collections.Generic.Dictionary(Of String, Object) = payloadDict
            Dim jsonPayload = System.Text.Json.JsonSerializer.Serialize(
                payloadDictTyped,
                New System.Text.Json.JsonSerializerOptions With {.WriteIndented = False})

            Dim content = New System.Net.Http.StringContent(jsonPayload, System.Text.Encoding.UTF8, "application/json")
            ' TrimEnd strips trailing slashes from the base, so exactly one slash precedes
            ' "api/sync/upload".
            Dim uploadUrl = $"{apiBaseUrl.TrimEnd("/"c)}/api/sync/upload"

            Dim resp As System.Net.Http.HttpResponseMessage = Nothing
            Dim shouldRetry As Boolean = False

            Try
                ' Only HttpRequestException triggers the retry. A timeout surfaces as
                ' TaskCanceledException, skips the retry and lands in the outer catch as a failed
                ' table.
                resp = Await _httpClient.PostAsync(uploadUrl, content)
            Catch ex As System.Net.Http.HttpRequestException
                shouldRetry = True
            End Try

            If shouldRetry Then
                ' The single retry comes after a 2-second pause and uses a new StringContent built
                ' from the same JSON, not the first content object.
                Await System.Threading.Tasks.Task.Delay(2000)
                content = New System.Net.Http.StringContent(jsonPayload, System.Text.Encoding.UTF8, "application/json")
                Try
                    resp = Await _httpClient.PostAsync(uploadUrl, content)
                Catch ex As Exception
                    LastError = $"Error sincronizando {tableName} (retry): {ex.Message}"
                    Return False
                End Try
            End If

            ' A non-success response, such as 500, is not retried. Its body goes into LastError
            ' along with the numeric status.
            If resp IsNot Nothing AndAlso resp.IsSuccessStatusCode Then
                TotalRows += allRows.Count
                Return True
            Else
                Dim respBody As String = If(resp IsNot Nothing, Await resp.Content.ReadAsStringAsync(), "No response")
                LastError = $"Error sincronizando {tableName}: HTTP {If(resp IsNot Nothing, CInt(resp.StatusCode), 0)} - {respBody}"
                Return False
            End If

        Catch ex As Exception
            LastError = $"Error en tabla {tableName}: {ex.Message}"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sincroniza las tablas de datos financieros que pertenecen a la estructura
    ''' canónica SQLite V15.  
    ''' - venta_pagos  →  tabla canónica `venta_pagos` en POST /api/sync/upload
    ''' - egresos      →  tabla canónica `egresos`     en POST /api/sync/upload
    ''' - arqueo       →  tabla canónica `arqueo`      en POST /api/sync/upload
    ''' </summary>
    Private Async Function SyncFinanciero(
        svc As SQLiteV15DataService,
        apiBaseUrl As String,
        businessId As String
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' Derivar pagos de ventas recientes antes de subir
        Try
            ' Runs before the uploads so payments derived from recent sales are included in the
            ' venta_pagos query. Errors are ignored and the upload proceeds with the rows already
            ' present. All three financial queries use the same 92-day window.
            VentaPagosService.DerivarRecientes(svc.ConnectionString, 92)
        Catch
        End Try

        ' The three uploads run in this order, and each runs whatever the others' outcome. Each
        ' failure adds its name to FailedTables and overwrites LastError.
        Dim pagosOk = Await SyncVentaPagos(svc, apiBaseUrl, businessId, 92)
        If Not pagosOk Then FailedTables.Add("venta_pagos")

        Dim arqueosOk = Await SyncArqueos(svc, apiBaseUrl, businessId, 92)
        If Not arqueosOk Then FailedTables.Add("arqueo")

        Dim egresosOk = Await SyncEgresos(svc, apiBaseUrl, businessId, 92)
        If Not egresosOk Then FailedTables.Add("egresos")

        Return pagosOk AndAlso arqueosOk AndAlso egresosOk
    End Function

    ''' Venta pagos (ventas --> pagos + legacy derv-*)
    Private Async Function SyncVentaPagos(
        svc As SQLiteV15DataService,
        apiBaseUrl As String,
        businessId As String,
        dias As Integer
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' Selects payments whose fecha date falls within the last dias days, using at least 1 day,
        ' against SQLite's date('now'), which is UTC. numero_factura falls back to the sale's
        ' legacy_access_id, then to venta_id as text. sync_id is rewritten for legacy rows. A
        ' 'derv-' row whose sale has legacy_access_id 'A17' and medio 'efectivo' becomes
        ' 'derv-A17-efectivo'. 'credhack-5', matching creditos id 5 with legacy_access_id 'C9',
        ' becomes 'credhack-C9'. Other rows keep their own sync_id.
        Try
            ' venta_pagos: sync_id puede ser legacy (derv-X-medio, credhack-X) o el propio de la fila
            Dim dt = svc.ExecuteQuery(
                "SELECT vp.id, vp.venta_id, vp.medio, vp.monto, vp.fecha, vp.origen, vp.created_at,        COALESCE(v.numero_factura, v.legacy_access_id, CAST(vp.venta_id AS TEXT)) AS numero_factura,        CASE          WHEN vp.sync_id LIKE 'derv-%' AND v.legacy_access_id IS NOT NULL               THEN 'derv-' || v.legacy_access_id || '-' || vp.medio          WHEN vp.sync_id LIKE 'credhack-%' AND cr.legacy_access_id IS NOT NULL               THEN 'credhack-' || cr.legacy_access_id          ELSE vp.sync_id        END AS sync_id FROM venta_pagos vp LEFT JOIN ventas v ON v.id = vp.venta_id LEFT JOIN creditos cr ON ('credhack-' || cr.id) = vp.sync_id WHERE date(vp.fecha) >= date('now','-" & Math.Max(1, dias) & " days')"
            )

            ' No matching payments counts as success and sends nothing.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return True

            Dim all As New System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object))
            For Each dr As System.Data.DataRow In dt.Rows
                Dim row As New System.Collections.Generic.Dictionary(Of String, Object)
                For Each col As System.Data.DataColumn In dt.Columns
                    row(col.ColumnName) = Nz(dr(col))
                Next
                all.Add(row)
            Next

            ' Payments go in batches of 1000 rows.
            Return Await PostInBatches("venta_pagos", all, apiBaseUrl, businessId, 1000)
        Catch ex As Exception
            LastError = $"Error sync venta_pagos: {ex.Message}"
            Return False
        End Try
    End Function

    ''' Egresos
    Private Async Function SyncEgresos(
        svc As SQLiteV15DataService,
        apiBaseUrl As String,
        businessId As String,
        dias As Integer
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' The loop below reads the sync_id and id columns. If either is missing, the lookup throws
        ' and the whole egresos upload is reported as failed.
        Try
            Dim dt = svc.ExecuteQuery("SELECT * FROM egresos WHERE date(fecha) >= date('now','-" & Math.Max(1, dias) & " days')")
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return True

            Dim all As New System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object))
            For Each dr As System.Data.DataRow In dt.Rows
                Dim row As New System.Collections.Generic.Dictionary(Of String, Object)
                For Each col As System.Data.DataColumn In dt.Columns
                    row(col.ColumnName) = Nz(dr(col))
                Next
                ' sync_id: para egresos que aun no fueron sincronizados el sync_id puede ser NULL o vacio.
                ' Si esta vacio, se genera: "egreso-" + legacy_access_id o "egreso-v{id}" como fallback.
                If row("sync_id") Is Nothing OrElse String.IsNullOrWhiteSpace(row("sync_id").ToString()) Then
                    ' Prefers the trimmed legacy_access_id when that column exists and holds
                    ' non-blank text, so " 55 " gives "egreso-55". Otherwise it uses the local id,
                    ' so 8 gives "egreso-v8". Here the generated value is only placed in the
                    ' payload.
                    Dim legacyId = If(dt.Columns.Contains("legacy_access_id"), dr("legacy_access_id"), Nothing)
                    If legacyId IsNot Nothing AndAlso Not TypeOf legacyId Is System.DBNull AndAlso Not String.IsNullOrWhiteSpace(legacyId.ToString()) Then
                        row("sync_id") = "egreso-" & legacyId.ToString().Trim()
                    Else
                        row("sync_id") = "egreso-v" & Convert.ToInt64(dr("id")).ToString()
                    End If
                End If
                all.Add(row)
            Next

            Return Await PostInBatches("egresos", all, apiBaseUrl, businessId, 1000)
        Catch ex As Exception
            LastError = $"Error sync egresos: {ex.Message}"
            Return False
        End Try
    End Function

    '  Arqueos  (arqueos + arqueo_detalle + arqueo_billetes)
    Private Async Function SyncArqueos(
        svc As SQLiteV15DataService,
        apiBaseUrl As String,
        businessId As String,
        dias As Integer
    ) As System.Threading.Tasks.Task(Of Boolean)

        ' Reshapes each arqueo into a header with nested detalle and billetes lists, which costs
        ' two extra queries per arqueo.
        Try
            Dim dt = svc.ExecuteQuery("SELECT * FROM arqueos WHERE date(fecha) >= date('now','-" & Math.Max(1, dias) & " days')")
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return True

            Dim all As New System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object))
            For Each dr As System.Data.DataRow In dt.Rows
                ' A NULL id makes Convert.ToInt64 throw, which fails the whole arqueo upload
                ' through the catch below.
                Dim oid As Long = Convert.ToInt64(dr("id"))
                ' sync_id: si falta, se usa "arqueo-{id}"
                Dim syncId As String
                ' Only NULL triggers the fallback, so an empty-string sync_id is sent unchanged.
                ' For id 12 the fallback is "arqueo-12", which is also sent as the row's id.
                If dr("sync_id") Is System.DBNull.Value OrElse dr("sync_id") Is Nothing Then
                    syncId = "arqueo-" & oid.ToString()
                Else
                    syncId = dr("sync_id").ToString()
                End If

                Dim detalles As New System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object))
                ' Detalles (medio/monto) desde arqueo_detalle
                Dim dd = svc.ExecuteQuery("SELECT medio, monto FROM arqueo_detalle WHERE arqueo_id=" & oid)
                If dd IsNot Nothing Then
                    For Each drd As System.Data.DataRow In dd.Rows
                        detalles.Add(New System.Collections.Generic.Dictionary(Of String, Object) From {
                            {"medio", Nz(drd("medio"))},
                            {"monto", ToDec(drd("monto"))}
                        })
                    Next
                End If

                ' Billetes desde arqueo_billetes
                Dim billetes As New System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object))
                Dim totalEfectivoFromBilletes As Decimal = 0
                Dim db = svc.ExecuteQuery("SELECT denominacion, cantidad FROM arqueo_billetes WHERE arqueo_id=" & oid)
                If db IsNot Nothing Then
                    For Each drb As System.Data.DataRow In db.Rows
                        Dim den As Decimal = ToDec(drb("denominacion"))
                        Dim cant As Decimal = ToDec(drb("cantidad"))
                        ' Cash is counted from denominations, so 2 × 2000 plus 3 × 200 gives 4600.
                        totalEfectivoFromBilletes += (den * cant)
                        billetes.Add(New System.Collections.Generic.Dictionary(Of String, Object) From {
                            {"denominacion", den},
                            {"cantidad", cant}
                        })
                    Next
                End If

                ' Valores de cabecera desde arqueos
                Dim saldoInicial As Decimal = ToDec(dr("saldo_inicial"))
                Dim totalIngresos As Decimal = ToDec(dr("total_ingresos"))
                Dim totalEgresos As Decimal = ToDec(dr("total_egresos"))
                Dim saldoFinal As Decimal = ToDec(dr("saldo_final"))

                ' total_efectivo: si hay billetes, usar su suma; si no, saldoFinal
                Dim totalEfectivo As Decimal
                ' A sum of 0, from no billetes rows or all-zero counts, falls back to the stored
                ' saldo_final.
                If totalEfectivoFromBilletes > 0 Then
                    totalEfectivo = totalEfectivoFromBilletes
                Else
                    totalEfectivo = saldoFinal
                End If

                ' saldoEsperado: lo que deberia haber en caja
                ' saldoEsperado = saldoInicial + totalIngresos - totalEgresos
                Dim saldoEsperado As Decimal = saldoInicial + totalIngresos - totalEgresos

                ' The payload's saldo_final is totalEfectivo, not necessarily the stored column,
                ' and id is the sync_id string. With saldo_inicial 1000, ingresos 5000 and egresos
                ' 1200, saldo_esperado is 4800. If billetes sum to 4600, the row sends saldo_final
                ' 4600 and diferencia -200.
                all.Add(New System.Collections.Generic.Dictionary(Of String, Object) From {
                    {"id", syncId},
                    {"sync_id", syncId},
                    {"fecha", Nz(dr("fecha"))},
                    {"hora", Nz(dr("hora"))},
                    {"usuario_id", Nz(dr("usuario_id"))},
                    {"caja", Nz(dr("caja"))},
                    {"saldo_inicial", saldoInicial},
                    {"ingresos", totalIngresos},
                    {"egresos", totalEgresos},
                    {"saldo_esperado", saldoEsperado},
                    {"saldo_final", totalEfectivo},
                    {"diferencia", totalEfectivo - saldoEsperado},
                    {"detalle", detalles},
                    {"billetes", billetes}
                })
            Next

            ' Arqueos go in batches of 200 rows, smaller than the 1000 used for payments and
            ' expenses.
            Return Await PostInBatches("arqueo", all, apiBaseUrl, businessId, 200)
        Catch ex As Exception
            LastError = $"Error sync arqueo: {ex.Message}"
            Return False
        End Try
    End Function

    ''' Helper: chunker generico para cualquier tabla financiera
    Private Async Function PostInBatches(
        table As String,
        all As System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object)),
        apiBaseUrl As String,
        businessId As String,
        batchSize As Integer
    ) As System.Threading.Tasks.Task(Of Boolean)
        ' Sends consecutive slices in order, so 2500 rows with batchSize 1000 go as 1000, 1000 and
        ' 500. An empty list sends nothing and returns True.
        Dim i As Integer = 0
        While i < all.Count
            Dim len = Math.Min(batchSize, all.Count - i)
            Dim slice = all.GetRange(i, len)
            Dim ok = Await PostRows(table, slice, apiBaseUrl, businessId)
            ' Stops at the first failed batch. Earlier batches are already accepted and later ones
            ' are never sent, so a partial upload is reported as a failure.
            If Not ok Then Return False
            ' batchSize must be positive. With 0, len is 0, PostRows returns True for the empty
            ' slice, and i never advances.
            i += batchSize
        End While
        Return True
    End Function

    ''' Helper: POST para filas ya armadas
    Private Async Function PostRows(
        table As String,
        rows As System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of String, Object)),
        apiBaseUrl As String,
        businessId As String
    ) As System.Threading.Tasks.Task(Of Boolean)
        ' Builds the same envelope as SyncTable and applies the same single retry on
        ' HttpRequestException after 2 seconds. TotalRows grows by this batch's size only on a
        ' success status.
        Try
            If rows Is Nothing OrElse rows.Count = 0 Then Return True

            Dim payload As New System.Collections.Generic.Dictionary(Of String, Object) From {
                {"table", table},
                {"business_id", businessId},
                {"rows", rows},
                {"row_count", rows.Count},
                {"synced_at", System.DateTime.UtcNow.ToString("o")}
            }
            Dim jsonPayload = System.Text.Json.JsonSerializer.Serialize(
                payload,
                New System.Text.Json.JsonSerializerOptions With {.WriteIndented = False})
            Dim uploadUrl = $"{apiBaseUrl.TrimEnd("/"c)}/api/sync/upload"

            Dim resp1 As System.Net.Http.HttpResponseMessage = Nothing
            Dim shouldRetry As Boolean = False
            Try
                Dim ct = New System.Net.Http.StringContent(jsonPayload, System.Text.Encoding.UTF8, "application/json")
                ' As in SyncTable, a timeout throws TaskCanceledException, which is not retried
                ' and ends in the outer catch.
                resp1 = Await _httpClient.PostAsync(uploadUrl, ct)
            Catch ex As System.Net.Http.HttpRequestException
                shouldRetry = True
            End Try

            If shouldRetry Then
                Await System.Threading.Tasks.Task.Delay(2000)
                Dim ct = New System.Net.Http.StringContent(jsonPayload, System.Text.Encoding.UTF8, "application/json")
                Try
                    resp1 = Await _httpClient.PostAsync(uploadUrl, ct)
                Catch ex As System.Exception
                    LastError = $"Error POST {table} (retry): {ex.Message}"
                    Return False
                End Try
            End If

            If resp1 Is Nothing OrElse Not resp1.IsSuccessStatusCode Then
                Dim body As String = If(resp1 IsNot Nothing,
                    Await resp1.Content.ReadAsStringAsync(),
                    "No response")
                LastError = $"Error POST {table}: HTTP {If(resp1 IsNot Nothing, CInt(resp1.StatusCode), 0)} - {body}"
                Return False
            Else
                TotalRows += rows.Count
                Return True
            End If
        Catch ex As Exception
            LastError = $"Error POST {table}: {ex.Message}"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sincroniza un insumo individual al panel PostgreSQL via sync/upload.
    ''' Lee la fila real de SQLite por ID para incluir todos los campos.
    ''' Reintento automatico 1 vez ante error de red.
    ''' </summary>
    Public Shared Async Function TrySyncSingleInsumoToPanelAsync(
        insumoLocalId As Long,
        businessId As String,
        connectionString As String
    ) As Task
        ' Independent of any instance: it uses its own connection and HttpClient and returns no
        ' result. Every failure ends in a silent return or in the catch below.
        Try
            ' The first key is tried first, and the second is read only when the first yields an
            ' empty value.
            Dim apiBaseUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            If String.IsNullOrEmpty(apiBaseUrl) Then
                apiBaseUrl = ConfigurationService.Instance.GetConfigValue("API_URL_Production", "")
            End If
            Dim apiKey = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")

            ' Without a URL or with a blank businessId, nothing is read or sent.
            If String.IsNullOrEmpty(apiBaseUrl) OrElse String.IsNullOrWhiteSpace(businessId) Then Return

            ' Leer la fila real de SQLite para tener todos los campos correctos
            Dim dt As New DataTable()
            Using cn As New System.Data.SQLite.SQLiteConnection(connectionString)
                cn.Open()
                ' The id is bound as a parameter, and a missing row returns without any request.
                Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT * FROM Insumos WHERE id = @id", cn)
                    cmd.Parameters.AddWithValue("@id", insumoLocalId)
                    Using dr = cmd.ExecuteReader()
                        dt.Load(dr)
                    End Using
                End Using
            End Using

            If dt.Rows.Count = 0 Then Return

            Dim allRows As New List(Of Dictionary(Of String, Object))
            Dim row = dt.Rows(0)
            Dim rowDict As New Dictionary(Of String, Object)
            For Each col As DataColumn In dt.Columns
                Dim rawVal = row(col)
                rowDict(col.ColumnName) = If(TypeOf rawVal Is DBNull, Nothing, rawVal)
            Next
            allRows.Add(rowDict)

            ' Same envelope as the batch uploads plus sync_source, with the table name "Insumos"
            ' sent unchanged.
            Dim payloadDict As New Dictionary(Of String, Object) From {
                {"table", "Insumos"},
                {"business_id", businessId},
                {"rows", allRows},
                {"row_count", 1},
                {"synced_at", DateTime.UtcNow.ToString("o")},
                {"sync_source", "auto_post_b15_t6"}
            }

            Dim jsonPayload As String = JsonSerializer.Serialize(payloadDict, New JsonSerializerOptions With {.WriteIndented = False})

            Using client As New HttpClient()
                ' A fresh client with a 20-second timeout, disposed by the Using block after this
                ' single upload.
                client.Timeout = TimeSpan.FromSeconds(20)
                If Not String.IsNullOrEmpty(apiKey) Then client.DefaultRequestHeaders.Add("Authorization", $"Bearer {apiKey}")
                client.DefaultRequestHeaders.Add("X-Business-Id", businessId)

                Dim content = New StringContent(jsonPayload, System.Text.Encoding.UTF8, "application/json")
                Dim uploadUrl = $"{apiBaseUrl.TrimEnd("/"c)}/api/sync/upload"
                Dim resp As HttpResponseMessage = Nothing
                Dim shouldRetry As Boolean = False

                Try
                    ' Only HttpRequestException gets the single retry after 2 seconds, and a
                    ' failed retry returns with no further action.
                    resp = Await client.PostAsync(uploadUrl, content)
                Catch ex As HttpRequestException
                    shouldRetry = True
                End Try

                If shouldRetry Then
                    Await Task.Delay(2000)
                    content = New StringContent(jsonPayload, System.Text.Encoding.UTF8, "application/json")
                    Try
                        resp = Await client.PostAsync(uploadUrl, content)
                    Catch ex As Exception
                        Return
                    End Try
                End If

                If resp Is Nothing OrElse Not resp.IsSuccessStatusCode Then
                    Dim status = If(resp IsNot Nothing, resp.StatusCode, Nothing)
                    Dim body = If(resp IsNot Nothing, Await resp.Content.ReadAsStringAsync(), "no response")
                End If
            End Using
        Catch ex As Exception
        End Try
    End Function

End Class
