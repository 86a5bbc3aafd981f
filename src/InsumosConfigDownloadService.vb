Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Text.Json

''' <summary>
''' Baja la configuracion de insumos (cantidad por unidad, umbral de discrepancia,
''' unidad de conteo, sub-estados, grupo) definida en el Panel Web hacia la tabla
''' local <c>insumos</c> en SQLite.
'''
''' Match local &lt;-&gt; remoto por sync_uuid. Si la tabla local no tiene el insumo,
''' el UPDATE no matchea y el resultado lo cuenta como sin match.
''' </summary>
Public NotInheritable Class InsumosConfigDownloadService

    ''' <summary>
    ''' Only shared members are used, so instances are not created.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Const HTTP_TIMEOUT_SECONDS As Integer = 20

    ''' <summary>Motivo del ultimo fallo de descarga, para que la UI lo muestre al usuario.</summary>
    Private Shared _motivoFallo As String = ""

    ''' <summary>Resultado de una sincronizacion.</summary>
    Public NotInheritable Class SyncResult
        Public Property Ok As Boolean
        Public Property TotalRemotos As Integer
        Public Property Aplicados As Integer
        Public Property SinMatch As Integer
        Public Property GrupoSinMapa As Integer
        Public Property ErrorMsg As String = ""

        ''' <summary>Resumen legible para el log de arranque / UI.</summary>
        Public Function Resumen() As String
            If Not Ok Then
                Return $"No se pudo bajar config de insumos: {ErrorMsg}"
            End If
            Dim sinMapa As String = If(GrupoSinMapa > 0, $", grupo sin mapa {GrupoSinMapa}", "")
            Return $"Config insumos del Panel: {TotalRemotos} (aplicados {Aplicados}, sin match local {SinMatch}{sinMapa})"
        End Function
    End Class

    ''' <summary>Fila de config parseada del JSON remoto.</summary>
    Private NotInheritable Class ConfigRemota
        Public Property SyncUuid As String
        Public Property CantidadPorUnidad As Object
        Public Property UmbralDiscrepancia As Object
        Public Property UnidadConteo As Object
        Public Property SubEstadosConfig As Object
        Public Property GrupoId As Object
    End Class

    ''' <summary>
    ''' Punto de entrada. Descarga la config de insumos del negocio y la aplica a la
    ''' tabla local <c>insumos</c>. Dos pasadas (red fuera de la transaccion SQLite):
    ''' 1) GET /api/v1/sync/desktop/insumos-config, 2) UPDATE por sync_uuid en una
    ''' transaccion corta.
    ''' </summary>
    ''' <param name="businessId">El Business_Id de la app, resuelto por el llamador.</param>
    ''' <param name="grupoMap">Mapa opcional grupo_id panel → grupo_id local. Null = el
    ''' grupo_id se aplica tal cual.</param>
    Public Shared Async Function SincronizarAsync(businessId As String,
                                                  Optional grupoMap As Dictionary(Of Integer, Integer) = Nothing) As Task(Of SyncResult)
        Dim res As New SyncResult()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then
                res.ErrorMsg = "El negocio no esta configurado (Business_Id vacio)."
                Return res
            End If

            ' 1) Modo online (red, fuera de la transaccion).
            Dim remotos = Await DescargarConfigAsync(businessId)
            If remotos Is Nothing Then
                ' Every Nothing path in DescargarConfigAsync sets a reason. This text is only
                ' a fallback.
                res.ErrorMsg = If(String.IsNullOrEmpty(_motivoFallo), "No se pudo descargar la config de insumos (sin conexión).", _motivoFallo)
                Return res
            End If
            ' This counts every parsed entry, including ones with a blank sync_uuid.
            res.TotalRemotos = remotos.Count

            Dim connStr = ObtenerConnStringSQLite()
            If String.IsNullOrEmpty(connStr) Then
                res.ErrorMsg = "La base local SQLite no esta disponible."
                Return res
            End If

            ' 2) Modo offline: aplica la config sobre la tabla local insumos.
            Using conn As New SQLiteConnection(connStr)
                conn.Open()
                ' Disposing the transaction without Commit discards every UPDATE, so a failure
                ' part-way leaves the local table untouched. The counters may still hold
                ' partial counts, but Resumen only shows ErrorMsg when Ok is False.
                Using tx = conn.BeginTransaction()
                    For Each c In remotos
                        ' Entries with a blank sync_uuid are skipped and counted neither as
                        ' applied nor as no-match, so TotalRemotos can exceed Aplicados +
                        ' SinMatch.
                        If String.IsNullOrWhiteSpace(c.SyncUuid) Then Continue For
                        Dim grupoVal = ResolverGrupo(c.GrupoId, grupoMap, res)
                        ' Every column is overwritten, so a field missing or null in the JSON
                        ' sets the local column to NULL. If several local rows share a
                        ' sync_uuid, they still count as one applied entry. If the same uuid
                        ' appears twice remotely, the last entry wins and both are counted.
                        If AplicarConfig(conn, tx, c, grupoVal) > 0 Then
                            res.Aplicados += 1
                        Else
                            res.SinMatch += 1
                        End If
                    Next
                    tx.Commit()
                End Using
            End Using

            ' Ok is set only after Commit. Any exception before this point leaves it False.
            res.Ok = True
        Catch ex As Exception
            res.Ok = False
            res.ErrorMsg = ex.Message
        End Try
        Return res
    End Function

    ''' <summary>
    ''' UPDATE por sync_uuid sobre la tabla local <c>insumos</c>.
    ''' Devuelve filas afectadas (0 = sin match).
    ''' </summary>
    Private Shared Function AplicarConfig(conn As SQLiteConnection, tx As SQLiteTransaction, c As ConfigRemota, grupoVal As Object) As Integer
        ' foto_url no se toca.
        Using cmd As New SQLiteCommand("UPDATE insumos SET cantidad_por_unidad = @cant, umbral_discrepancia_cantidad = @umbral, unidad_conteo = @unidad, sub_estados_config = @sub, grupo_id = @grupo WHERE sync_uuid = @uuid", conn, tx)
            cmd.Parameters.AddWithValue("@cant", c.CantidadPorUnidad)
            cmd.Parameters.AddWithValue("@umbral", c.UmbralDiscrepancia)
            cmd.Parameters.AddWithValue("@unidad", c.UnidadConteo)
            cmd.Parameters.AddWithValue("@sub", c.SubEstadosConfig)
            cmd.Parameters.AddWithValue("@grupo", grupoVal)
            cmd.Parameters.AddWithValue("@uuid", c.SyncUuid)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Resuelve el grupo_id remoto al local usando el mapa. Sin mapa el grupo_id se
    ''' aplica tal cual; con mapa y sin match (o sin grupo) queda NULL.
    ''' </summary>
    Private Shared Function ResolverGrupo(grupoIdRemoto As Object, grupoMap As Dictionary(Of Integer, Integer), res As SyncResult) As Object
        ' Without a map, the value passes through as parsed: an Integer or DBNull.
        If grupoMap Is Nothing Then Return grupoIdRemoto
        ' A missing or non-integer grupo_id becomes NULL here without counting as
        ' GrupoSinMapa.
        If Not TypeOf grupoIdRemoto Is Integer Then Return DBNull.Value
        Dim grupoIdLocal As Integer
        If grupoMap.TryGetValue(CInt(grupoIdRemoto), grupoIdLocal) Then Return grupoIdLocal
        ' Only integer ids absent from the map are counted. Their supply gets a NULL group
        ' rather than the panel id.
        res.GrupoSinMapa += 1
        Return DBNull.Value
    End Function

    ''' <summary>ConnStr de SQLite. Los servicios de datos de V15 exponen ConnectionString.</summary>
    Private Shared Function ObtenerConnStringSQLite() As String
        Try
            Dim svc As Object = V15DataServiceFactory.GetService()
            ' Any other service type, or any exception, yields "", which the caller reports as
            ' no local database.
            Dim sqliteSvc As SQLiteV15DataService = TryCast(svc, SQLiteV15DataService)
            If sqliteSvc IsNot Nothing Then Return sqliteSvc.ConnectionString
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ' --- Helpers de descarga: GET remoto + parseo JSON ---

    ''' <summary>
    ''' GET /api/v1/sync/desktop/insumos-config. Pasada de red fuera de la transaccion
    ''' SQLite. Devuelve Nothing si no hay URL/token o si hubo algun fallo
    ''' (con <see cref="_motivoFallo"/> seteado).
    ''' </summary>
    Private Shared Async Function DescargarConfigAsync(businessId As String) As Task(Of List(Of ConfigRemota))
        Dim lista As New List(Of ConfigRemota)()
        ' Reset on every call so a reason from an earlier attempt is never reported.
        _motivoFallo = ""
        Try
            Dim baseUrl As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(baseUrl) Then
                _motivoFallo = "La URL del API no está configurada (Configuración → Avanzado)."
                Return Nothing
            End If
            Using http As New HttpClient()
                ' After 20 seconds the request is cancelled and reported as a timeout.
                http.Timeout = TimeSpan.FromSeconds(HTTP_TIMEOUT_SECONDS)
                Dim webhookToken As String = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
                If String.IsNullOrWhiteSpace(webhookToken) Then
                    _motivoFallo = "Webhook_Token no está configurado (Configuración → Avanzado)."
                    Return Nothing
                End If
                http.DefaultRequestHeaders.Add("Authorization", $"Bearer {webhookToken}")
                ' The id is escaped so spaces or '&' cannot break the query string. For
                ' example, "a b" becomes "a%20b".
                Dim url = CallaviaApiAuthHelper.BuildUrl(baseUrl, $"/api/v1/sync/desktop/insumos-config?business_id={Uri.EscapeDataString(businessId)}")
                Dim resp = Await http.GetAsync(url)
                ' The body is read before the status checks, so it is consumed even on error
                ' responses.
                Dim body = Await resp.Content.ReadAsStringAsync()
                ' 401 and 403 are checked before 404 and the generic status check so they get
                ' a specific message.
                If resp.StatusCode = Net.HttpStatusCode.Unauthorized OrElse resp.StatusCode = Net.HttpStatusCode.Forbidden Then
                    _motivoFallo = $"Autenticación rechazada ({CInt(resp.StatusCode)}): revisa el token del negocio en Configuración."
                    Return Nothing
                End If
                If resp.StatusCode = Net.HttpStatusCode.NotFound Then
                    _motivoFallo = "Endpoint insumos-config no disponible (404): API sin actualizar."
                    Return Nothing
                End If
                If Not resp.IsSuccessStatusCode Then
                    _motivoFallo = $"El servidor respondió HTTP {CInt(resp.StatusCode)} al bajar la config."
                    Return Nothing
                End If

                ' Parseo: {"success","data":{"insumos":[...]}} o {"insumos":[...]}.
                Using doc = JsonDocument.Parse(body)
                    Dim payload = doc.RootElement
                    Dim dataEl As JsonElement = Nothing
                    ' Accepts both the wrapped shape and the bare one. "data" counts only when
                    ' it is an object.
                    If doc.RootElement.TryGetProperty("data", dataEl) AndAlso dataEl.ValueKind = JsonValueKind.Object Then
                        payload = dataEl
                    End If
                    Dim insumosEl As JsonElement = Nothing
                    ' A missing or non-array "insumos" yields an empty list, which the caller
                    ' treats as success with 0 entries.
                    If payload.TryGetProperty("insumos", insumosEl) AndAlso insumosEl.ValueKind = JsonValueKind.Array Then
                        For Each i In insumosEl.EnumerateArray()
                            lista.Add(New ConfigRemota With {
                                .SyncUuid = LeerString(i, "sync_uuid", ""),
                                .CantidadPorUnidad = LeerDecimalODbNull(i, "cantidad_por_unidad"),
                                .UmbralDiscrepancia = LeerDecimalODbNull(i, "umbral_discrepancia_cantidad"),
                                .UnidadConteo = LeerStringODbNull(i, "unidad_conteo"),
                                .SubEstadosConfig = LeerJsonODbNull(i, "sub_estados_config"),
                                .GrupoId = LeerIntODbNull(i, "grupo_id")
                            })
                        Next
                    End If
                End Using
            End Using
            Return lista
        Catch ex As TaskCanceledException
            _motivoFallo = "Tiempo de espera agotado: conexión lenta o sin internet."
            Return Nothing
        Catch ex As Exception
            _motivoFallo = $"Sin conexión con el servidor: {ex.Message}"
            Return Nothing
        End Try
    End Function

    ''' <summary>Lee una propiedad como string; default si falta o es null.</summary>
    Private Shared Function LeerString(el As JsonElement, prop As String, def As String) As String
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = JsonValueKind.Null Then Return def
        If v.ValueKind = JsonValueKind.String Then Return v.GetString()
        ' Non-string values come back as their text. For example, the number 42 gives "42".
        Return v.ToString()
    End Function

    ''' <summary>Lee un decimal; DBNull si falta, no es numero o no cabe en decimal.</summary>
    Private Shared Function LeerDecimalODbNull(el As JsonElement, prop As String) As Object
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return DBNull.Value
        If v.ValueKind <> JsonValueKind.Number Then Return DBNull.Value
        Dim d As Decimal
        ' Numbers outside the decimal range, such as 1e30, fail TryGetDecimal and become NULL.
        If v.TryGetDecimal(d) Then Return d
        Return DBNull.Value
    End Function

    ''' <summary>Lee un int (grupo_id panel); DBNull si falta o no es numero entero.</summary>
    Private Shared Function LeerIntODbNull(el As JsonElement, prop As String) As Object
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return DBNull.Value
        If v.ValueKind <> JsonValueKind.Number Then Return DBNull.Value
        Dim n As Integer
        ' Fractions such as 3.5, and values above Int32, such as 3000000000, become NULL.
        If v.TryGetInt32(n) Then Return n
        Return DBNull.Value
    End Function

    ''' <summary>Lee un string (unidad_conteo); DBNull si falta, no es string o es vacio.</summary>
    Private Shared Function LeerStringODbNull(el As JsonElement, prop As String) As Object
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return DBNull.Value
        If v.ValueKind <> JsonValueKind.String Then Return DBNull.Value
        Dim s = v.GetString()
        ' An empty string is stored as NULL, not as "".
        If String.IsNullOrEmpty(s) Then Return DBNull.Value
        Return s
    End Function

    ''' <summary>Lee un valor JSON crudo (sub_estados_config) como texto; DBNull si falta o es null.</summary>
    Private Shared Function LeerJsonODbNull(el As JsonElement, prop As String) As Object
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return DBNull.Value
        If v.ValueKind = JsonValueKind.Null Then Return DBNull.Value
        ' The raw JSON text is stored, so an object keeps its braces and a string keeps its
        ' quotes. For example, "abc" is stored as "abc" with the quote characters.
        Return v.GetRawText()
    End Function

    Private Shared Function Truncar(s As String, max As Integer) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return If(s.Length > max, s.Substring(0, max) + "...", s)
    End Function

End Class
