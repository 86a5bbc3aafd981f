' Downloads a business's training material (pensum, skills, topics and questions) from the Panel
' API in one HTTP call and copies it into local SQLite tables that serve as an offline cache.
' SincronizarAsync drives the process: it calls DescargarSnapshotAsync, which parses the JSON into
' private DTO lists plus a set of skill codes with audience 'colaborador', and then writes
' everything inside a single transaction through the Aplicar* upserts. Topics are kept only when
' their skill is in that set, and local topics not accepted in this run are marked inactive.
' Download failures come back as a null snapshot, and the reason is passed through the shared
' _motivoFallo field, so callers get a SyncResult with Ok False and can fall back to the existing
' local copy.
Imports System.Data.SQLite
Imports System.Net
Imports System.Net.Http
Imports System.Text.Json

''' <summary>
''' Baja desde el Panel el material del modulo Capacitacion: pensum, skills
''' y temas + preguntas. Todo hacia SQLite local (cache offline).
''' Si el Panel no esta disponible devuelve 'sin conexion' y el caller usa la
''' copia local.
''' </summary>
Public NotInheritable Class CapacitacionSyncDownloadService

    ''' <summary>
    ''' Outcome of one sync. The counters count rows sent to the upserts, and Ok is set only after
    ''' the transaction commits.
    ''' </summary>
    Public NotInheritable Class SyncResult
        Public Property Ok As Boolean
        Public Property PensumAplicados As Integer
        Public Property TemasAplicados As Integer
        Public Property PreguntasAplicadas As Integer
        ''' <summary>
        ''' Starts empty so Resumen never interpolates Nothing, even when a failure path forgot to
        ''' set a message.
        ''' </summary>
        Public Property ErrorMsg As String = ""

        ''' <summary>
        ''' Chooses the failure text when Ok is False and otherwise builds a count summary, for
        ''' example "Capacitacion del Panel: 2 pensum, 10 temas, 40 preguntas".
        ''' </summary>
        Public Function Resumen() As String
            If Not Ok Then Return $"No se pudo bajar capacitacion: {ErrorMsg}"
            Return $"Capacitacion del Panel: {PensumAplicados} pensum, {TemasAplicados} temas, {PreguntasAplicadas} preguntas"
        End Function
    End Class

    ' DTOs internos
    Private NotInheritable Class PensumRemoto
        Public Property Code As String
        Public Property Nombre As String
        ''' <summary>
        ''' Holds raw JSON text copied from the response, or "[]" when the field is missing or null.
        ''' It is stored as is in skill_codes.
        ''' </summary>
        Public Property SkillCodesJson As String
        Public Property Activo As Boolean
    End Class

    ''' <summary>
    ''' The properties typed Object hold either a non-empty String or DBNull.Value, so they can go
    ''' straight into SQL parameters and store NULL when the Panel sent nothing usable.
    ''' </summary>
    Private NotInheritable Class TemaRemoto
        Public Property Code As String
        Public Property SkillCode() As Object
        Public Property Categoria() As Object
        Public Property Nombre As String
        Public Property ResumenMaterial() As Object
        Public Property FuentesJson() As Object
        Public Property PrereqCode() As Object
        Public Property Orden As Integer
        Public Property QuestionCount As Integer
        Public Property Activo As Boolean
        Public Property AppliesTo As String = "all"
        ''' <summary>
        ''' Plain-string copy of skill_code used only for the audience filter. It comes from
        ''' LeerString, so a numeric skill_code 7 gives SkillCodeStr "7" while SkillCode stays
        ''' DBNull.
        ''' </summary>
        Public Property SkillCodeStr As String = ""
    End Class

    ''' <summary>
    ''' Question DTO. Code is the upsert key, and a blank PanelId is written as NULL.
    ''' </summary>
    Private NotInheritable Class PreguntaRemota
        Public Property PanelId As String
        Public Property Code As String
        Public Property Categoria As String
        Public Property Texto As String
        Public Property OpcionesJson As String
        Public Property Correcta As Integer
        Public Property Dificultad As Integer
        Public Property Explicacion() As Object
        Public Property Activo As Boolean
    End Class

    ''' <summary>
    ''' Private constructor, because the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Failure reason that DescargarSnapshotAsync writes and SincronizarAsync reads right after the
    ''' awaited call. It is Shared, so every call to the class uses this one value.
    ''' </summary>
    Private Shared _motivoFallo As String = ""

    ''' <summary>
    ''' Descarga y aplica el material de capacitacion del negocio. Devuelve SIN
    ''' conexion si el Panel no esta disponible (el caller usa la copia local).
    ''' </summary>
    Public Shared Async Function SincronizarAsync(businessId As String) As Task(Of SyncResult)
        ' Ok defaults to False, so every early Return reports failure.
        Dim r As New SyncResult()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then
                r.ErrorMsg = "El negocio no esta configurado (Business_Id vacio)."
                Return r
            End If

            ' Una sola llamada; trae pensum + temas + preguntas. Si falla (sin
            ' conexion) el caller usa la copia local.
            Dim snap = Await DescargarSnapshotAsync(businessId)
            ' A null snapshot means the download failed. The specific reason is used when one was
            ' recorded, otherwise a generic offline message.
            If snap Is Nothing Then
                r.ErrorMsg = If(String.IsNullOrEmpty(_motivoFallo), "No se pudo descargar capacitacion (sin conexión).", _motivoFallo)
                Return r
            End If

            ' The local database is checked only after a successful download. If the data service
            ' is not SQLite, the downloaded data is discarded and the caller is told the local
            ' base is unavailable.
            Dim connStr As String = ObtenerConnStringSQLite()
            If String.IsNullOrEmpty(connStr) Then
                r.ErrorMsg = "La base local SQLite no esta disponible."
                Return r
            End If

            Using conn As New SQLiteConnection(connStr)
                conn.Open()
                ' All upserts and the deactivation share one transaction. An exception before
                ' Commit leaves the Using block without committing, so a partial sync is not kept.
                Using tx As SQLiteTransaction = conn.BeginTransaction()
                    ' Every downloaded pensum row goes to AplicarPensum, which is not filtered by
                    ' audience.
                    For Each p In snap.Item1 : AplicarPensum(conn, tx, p) : r.PensumAplicados += 1 : Next

                    ' PODA por audiencia: conservar solo los temas cuyo skill esta
                    ' entre los skills de audiencia 'colaborador'.
                    Dim skillsColab = snap.Item4  ' hashset of codes
                    Dim temasAceptados As New List(Of String)

                    For Each t In snap.Item2
                        ' A topic with an empty skill code, or whose skill is not in the
                        ' 'colaborador' set, is neither written nor added to temasAceptados. The
                        ' set ignores case, so "VENTAS" matches "ventas".
                        If Not String.IsNullOrEmpty(t.SkillCodeStr) AndAlso skillsColab.Contains(t.SkillCodeStr) Then
                            AplicarTema(conn, tx, t)
                            temasAceptados.Add(t.Code)
                            r.TemasAplicados += 1
                        End If
                    Next

                    ' Desactivar los temas locales que ya NO vienen en el snapshot:
                    ' asi si el Panel renombra o borra un tema, la copia local deja
                    ' de mostrar material viejo.
                    If temasAceptados.Count > 0 Then
                        ' This step runs only when at least one topic was accepted. With zero
                        ' accepted topics, local rows keep their current activo value.
                        Using cmdOff As New SQLiteCommand("", conn, tx)
                            Dim nombresParam As New List(Of String)
                            For idx As Integer = 0 To temasAceptados.Count - 1
                                Dim nombreParam As String = "@c" & idx
                                nombresParam.Add(nombreParam)
                                cmdOff.Parameters.AddWithValue(nombreParam, CObj(temasAceptados(idx)))
                            Next
                            ' One parameter per accepted code. For accepted codes A and B the SQL
                            ' becomes "... WHERE code NOT IN (@c0,@c1)", which deactivates every
                            ' other local topic, including topics filtered out above by audience.
                            cmdOff.CommandText = "UPDATE capacitacion_temas SET activo = 0 WHERE code NOT IN (" & String.Join(",", nombresParam) & ")"
                            cmdOff.ExecuteNonQuery()
                        End Using
                    End If

                    ' Questions are not filtered by topic or skill. Every downloaded question is
                    ' upserted.
                    For Each q In snap.Item3 : AplicarPregunta(conn, tx, q) : r.PreguntasAplicadas += 1 : Next
                    tx.Commit()
                End Using
            End Using

            r.Ok = True
        Catch ex As Exception
            ' Any exception, including SQLite errors, becomes a failed result with the exception
            ' message instead of propagating to the caller.
            r.Ok = False
            r.ErrorMsg = ex.Message
        End Try
        Return r
    End Function

    Private Shared Sub AplicarPensum(conn As SQLiteConnection, tx As SQLiteTransaction, p As PensumRemoto)
        ' Rows without a code are skipped because code is the conflict key of the upsert.
        If String.IsNullOrWhiteSpace(p.Code) Then Return
        ' Insert-or-update keyed on code. SQLite accepts ON CONFLICT(code) only when code has a
        ' unique index or primary key. updated_at records local time at the moment of writing.
        Using cmd As New SQLiteCommand(
            "INSERT INTO capacitacion_pensum (code, nombre, skill_codes, activo, updated_at) " &
            "VALUES (@code, @nombre, @skills, @activo, datetime('now','localtime')) " &
            "ON CONFLICT(code) DO UPDATE SET nombre=excluded.nombre, skill_codes=excluded.skill_codes, " &
            "activo=excluded.activo, updated_at=excluded.updated_at", conn, tx)
            cmd.Parameters.AddWithValue("@code", CObj(p.Code))
            cmd.Parameters.AddWithValue("@nombre", CObj(p.Nombre))
            cmd.Parameters.AddWithValue("@skills", CObj(p.SkillCodesJson))
            ' Booleans are stored as 1 or 0.
            cmd.Parameters.AddWithValue("@activo", If(p.Activo, 1, 0))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub AplicarTema(conn As SQLiteConnection, tx As SQLiteTransaction, t As TemaRemoto)
        If String.IsNullOrWhiteSpace(t.Code) Then Return
        Using cmd As New SQLiteCommand(
            "INSERT INTO capacitacion_temas (code, skill_code, categoria, nombre, resumen_material, fuentes, prereq_code, orden, question_count, activo, applies_to, updated_at) " &
            "VALUES (@code, @skillCode, @categoria, @nombre, @resumen, @fuentes, @prereq, @orden, @qcount, @activo, @applies, datetime('now','localtime')) " &
            "ON CONFLICT(code) DO UPDATE SET skill_code=excluded.skill_code, categoria=excluded.categoria, " &
            "nombre=excluded.nombre, resumen_material=excluded.resumen_material, fuentes=excluded.fuentes, " &
            "prereq_code=excluded.prereq_code, orden=excluded.orden, question_count=excluded.question_count, " &
            "activo=excluded.activo, applies_to=excluded.applies_to, updated_at=excluded.updated_at", conn, tx)
            cmd.Parameters.AddWithValue("@code", CObj(t.Code))
            ' These Object parameters pass either text or DBNull.Value, as prepared by
            ' LeerStringODbNull and LeerJsonODbNull during parsing.
            cmd.Parameters.AddWithValue("@skillCode", CObj(t.SkillCode))
            cmd.Parameters.AddWithValue("@categoria", CObj(t.Categoria))
            cmd.Parameters.AddWithValue("@nombre", CObj(t.Nombre))
            cmd.Parameters.AddWithValue("@resumen", CObj(t.ResumenMaterial))
            cmd.Parameters.AddWithValue("@fuentes", CObj(t.FuentesJson))
            cmd.Parameters.AddWithValue("@prereq", CObj(t.PrereqCode))
            cmd.Parameters.AddWithValue("@orden", CObj(t.Orden))
            cmd.Parameters.AddWithValue("@qcount", CObj(t.QuestionCount))
            cmd.Parameters.AddWithValue("@activo", If(t.Activo, 1, 0))
            ' Default "all" si el servidor mandó vacío.
            cmd.Parameters.AddWithValue("@applies", CObj(If(String.IsNullOrWhiteSpace(t.AppliesTo), "all", t.AppliesTo)))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub AplicarPregunta(conn As SQLiteConnection, tx As SQLiteTransaction, q As PreguntaRemota)
        ' Rows without a code are skipped because code is the conflict key.
        If String.IsNullOrWhiteSpace(q.Code) Then Return
        Using cmd As New SQLiteCommand(
            "INSERT INTO capacitacion_preguntas (code, panel_id, categoria, texto, opciones, correcta, dificultad, explicacion, activo, updated_at) " &
            "VALUES (@code, @panelId, @categoria, @texto, @opciones, @correcta, @dificultad, @explicacion, @activo, datetime('now','localtime')) " &
            "ON CONFLICT(code) DO UPDATE SET panel_id=excluded.panel_id, categoria=excluded.categoria, " &
            "texto=excluded.texto, opciones=excluded.opciones, correcta=excluded.correcta, " &
            "dificultad=excluded.dificultad, explicacion=excluded.explicacion, activo=excluded.activo, " &
            "updated_at=excluded.updated_at", conn, tx)
            cmd.Parameters.AddWithValue("@code", CObj(q.Code))
            ' A blank panel id is stored as NULL instead of an empty string.
            cmd.Parameters.AddWithValue("@panelId", If(Not String.IsNullOrWhiteSpace(q.PanelId), CObj(q.PanelId), CObj(DBNull.Value)))
            cmd.Parameters.AddWithValue("@categoria", CObj(q.Categoria))
            cmd.Parameters.AddWithValue("@texto", CObj(q.Texto))
            cmd.Parameters.AddWithValue("@opciones", CObj(q.OpcionesJson))
            cmd.Parameters.AddWithValue("@correcta", CObj(q.Correcta))
            cmd.Parameters.AddWithValue("@dificultad", CObj(q.Dificultad))
            cmd.Parameters.AddWithValue("@explicacion", CObj(q.Explicacion))
            cmd.Parameters.AddWithValue("@activo", If(q.Activo, 1, 0))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function ObtenerConnStringSQLite() As String
        Try
            ' Returns the connection string only when the configured data service is the SQLite
            ' one. Any other service, a null service, or an exception gives "", which
            ' SincronizarAsync treats as no local database.
            Dim svc = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
            If svc IsNot Nothing Then Return svc.ConnectionString
        Catch
        End Try
        Return ""
    End Function

#Region "Descarga desde el Panel"

    ''' Descarga todo (pensum + temas + preguntas) en una sola llamada al endpoint.
    ''' Devuelve (Item1=pensum, Item2=temas, Item3=preguntas, Item4=skills
    ''' colaborador); NOTHING si el Panel no esta disponible.
    Private Shared Async Function DescargarSnapshotAsync(businessId As String) _
            As Task(Of Tuple(Of List(Of PensumRemoto), List(Of TemaRemoto), List(Of PreguntaRemota), HashSet(Of String)))
        ' Clears the previous reason so a stale message cannot be reported after this call.
        _motivoFallo = ""
        Dim baseUrl = CallaviaApiAuthHelper.GetApiBaseUrl()
        If String.IsNullOrWhiteSpace(baseUrl) Then
            _motivoFallo = "La URL del API no está configurada (Configuración → Avanzado)."
            Return Nothing
        End If
        Try
            Using client As New HttpClient()
                ' Twenty seconds. When the timeout is hit, HttpClient raises
                ' TaskCanceledException, which is handled below.
                client.Timeout = TimeSpan.FromSeconds(20)
                ' Autenticado con el token del negocio.
                Dim headerToken = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
                If String.IsNullOrWhiteSpace(headerToken) Then
                    _motivoFallo = "Webhook_Token no está configurado (Configuración → Avanzado)."
                    Return Nothing
                End If
                client.DefaultRequestHeaders.Add("Authorization", $"Bearer {headerToken}")

                ' The business id is URL-escaped because it goes into the query string.
                Dim urlTotal = CallaviaApiAuthHelper.BuildUrl(baseUrl,
                    $"/api/v1/sync/desktop/capacitacion?business_id={Uri.EscapeDataString(businessId)}")
                Dim respTotal = Await client.GetAsync(urlTotal)
                ' Status codes are checked from most to least specific. 401/403 and 404 get
                ' dedicated messages, and any other non-success code gets a generic HTTP message.
                If respTotal.StatusCode = HttpStatusCode.Unauthorized OrElse respTotal.StatusCode = HttpStatusCode.Forbidden Then
                    _motivoFallo = $"Autenticación rechazada ({CInt(respTotal.StatusCode)}): revisa el token del negocio en Configuración."
                    Return Nothing
                End If
                If respTotal.StatusCode = HttpStatusCode.NotFound Then
                    _motivoFallo = "Endpoint capacitacion no disponible (404): API sin actualizar."
                    Return Nothing
                End If
                If Not respTotal.IsSuccessStatusCode Then
                    _motivoFallo = $"El servidor respondió HTTP {CInt(respTotal.StatusCode)} al bajar capacitacion."
                    Return Nothing
                End If

                Dim jsonTotal As String = Await respTotal.Content.ReadAsStringAsync()
                Dim listaPensum As New List(Of PensumRemoto)
                Dim listaTemas As New List(Of TemaRemoto)
                Dim listaPreguntas As New List(Of PreguntaRemota)
                ' Skills (por code) cuya audiencia es 'colaborador': definen que
                ' temas se conservan localmente.
                Dim skillsColab As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' Accepts either a top-level object or one wrapped as {"data": {...}}. Invalid
                ' JSON, or a root that is not an object, throws and ends up in the general catch
                ' below.
                Using doc = JsonDocument.Parse(jsonTotal)
                    Dim root = doc.RootElement
                    Dim data As JsonElement = root
                    Dim dataEl As JsonElement = Nothing
                    ' The "data" property is used only if it is an object. Otherwise the root
                    ' itself is read.
                    If doc.RootElement.TryGetProperty("data", dataEl) AndAlso dataEl.ValueKind = JsonValueKind.Object Then
                        data = dataEl
                    End If
                    Dim el As JsonElement = Nothing
                    ' A missing section, or one that is not an array, leaves its list empty
                    ' instead of failing.
                    If data.TryGetProperty("pensum", el) AndAlso el.ValueKind = JsonValueKind.Array Then
                        ' El pensum alimenta la tabla capacitacion_pensum; la poda de
                        ' temas se deriva de la audiencia de los skills.
                        For Each x In el.EnumerateArray()
                            listaPensum.Add(New PensumRemoto With {
                                .Code = LeerString(x, "code", ""),
                                .Nombre = LeerString(x, "nombre", ""),
                                .SkillCodesJson = LeerJsonOVacio(x, "skill_codes"),
                                .Activo = LeerBool(x, "activo", True)
                            })
                        Next
                    End If

                    ' Skills con audiencia = 'colaborador' (independiente del pensum):
                    ' su code define que temas se aplican.
                    Dim sk As JsonElement = Nothing
                    If data.TryGetProperty("skills", sk) AndAlso sk.ValueKind = JsonValueKind.Array Then
                        For Each s In sk.EnumerateArray()
                            ' A skill without an audience counts as "interno" and is not added.
                            ' Only "colaborador", in any letter case, adds the skill's code.
                            If LeerString(s, "audience", "interno").Equals("colaborador", StringComparison.OrdinalIgnoreCase) Then
                                skillsColab.Add(LeerString(s, "code", ""))
                            End If
                        Next
                    End If

                    Dim tm As JsonElement = Nothing
                    If data.TryGetProperty("temas", tm) AndAlso tm.ValueKind = JsonValueKind.Array Then
                        For Each t In tm.EnumerateArray()
                            ' Defaults applied for missing fields: orden 99, question_count 0,
                            ' activo True, applies_to "all". Optional text fields become DBNull
                            ' when absent, null, non-string or empty.
                            listaTemas.Add(New TemaRemoto With {
                                .Code = LeerString(t, "code", ""),
                                .SkillCode = LeerStringODbNull(t, "skill_code"),
                                .SkillCodeStr = LeerString(t, "skill_code", ""),
                                .Categoria = LeerStringODbNull(t, "categoria"),
                                .Nombre = LeerString(t, "nombre", ""),
                                .ResumenMaterial = LeerStringODbNull(t, "resumen_material"),
                                .FuentesJson = LeerJsonODbNull(t, "fuentes"),
                                .PrereqCode = LeerStringODbNull(t, "prereq_code"),
                                .Orden = LeerInt(t, "orden", 99),
                                .QuestionCount = LeerInt(t, "question_count", 0),
                                .Activo = LeerBool(t, "activo", True),
                                .AppliesTo = LeerString(t, "applies_to", "all")
                            })
                        Next
                    End If

                    Dim pr As JsonElement = Nothing
                    If data.TryGetProperty("preguntas", pr) AndAlso pr.ValueKind = JsonValueKind.Array Then
                        For Each p In pr.EnumerateArray()
                            ' Defaults applied for missing fields: correcta 0, dificultad 1,
                            ' activo True. opciones becomes "[]" unless the value is a JSON array.
                            listaPreguntas.Add(New PreguntaRemota With {
                                .PanelId = LeerString(p, "panel_id", ""),
                                .Code = LeerString(p, "code", ""),
                                .Categoria = LeerString(p, "categoria", ""),
                                .Texto = LeerString(p, "texto", ""),
                                .OpcionesJson = LeerJsonOVacioArray(p, "opciones"),
                                .Correcta = LeerInt(p, "correcta", 0),
                                .Dificultad = LeerInt(p, "dificultad", 1),
                                .Explicacion = LeerStringODbNull(p, "explicacion"),
                                .Activo = LeerBool(p, "activo", True)
                            })
                        Next
                    End If
                End Using
                ' Tuple order matches SincronizarAsync: Item1 pensum, Item2 topics, Item3
                ' questions, Item4 skill codes.
                Return Tuple.Create(listaPensum, listaTemas, listaPreguntas, skillsColab)
            End Using
        Catch ex As TaskCanceledException
            _motivoFallo = "Tiempo de espera agotado: conexión lenta o sin internet."
            Return Nothing
        Catch ex As Exception
            _motivoFallo = $"Sin conexión con el servidor: {ex.Message}"
            Return Nothing
        End Try
    End Function

#Region "Helpers JSON"

    ''' <summary>
    ''' A missing field or JSON null gives the default. Strings are returned unquoted, and any other
    ''' kind comes back as JSON text, for example 5 becomes "5" and true becomes "True".
    ''' </summary>
    Private Shared Function LeerString(el As JsonElement, prop As String, def As String) As String
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = JsonValueKind.Null Then Return def
        If v.ValueKind = JsonValueKind.String Then Return v.GetString()
        Return v.ToString()
    End Function

    ''' <summary>
    ''' Returns a non-empty string or DBNull. Numbers, booleans, null, "" and missing fields all
    ''' give DBNull.
    ''' </summary>
    Private Shared Function LeerStringODbNull(el As JsonElement, prop As String) As Object
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return DBNull.Value
        If v.ValueKind <> JsonValueKind.String Then Return DBNull.Value
        Dim s = v.GetString()
        Return If(Not String.IsNullOrEmpty(s), CObj(s), DBNull.Value)
    End Function

    ''' <summary>
    ''' Only JSON numbers that fit in Int32 are used. 3.5, "3" or 3000000000 all fall back to the
    ''' default.
    ''' </summary>
    Private Shared Function LeerInt(el As JsonElement, prop As String, def As Integer) As Integer
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind <> JsonValueKind.Number Then Return def
        Dim n As Integer
        If v.TryGetInt32(n) Then Return n
        Return def
    End Function

    ''' <summary>
    ''' Only JSON true or false are read. 1, "true" or null give the default.
    ''' </summary>
    Private Shared Function LeerBool(el As JsonElement, prop As String, def As Boolean) As Boolean
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = JsonValueKind.True Then Return True
        If v.ValueKind = JsonValueKind.False Then Return False
        Return def
    End Function

    ''' <summary>
    ''' Keeps any non-null value as raw JSON text, whatever its kind, so {"a":1} is stored verbatim.
    ''' Missing or null gives "[]".
    ''' </summary>
    Private Shared Function LeerJsonOVacio(el As JsonElement, prop As String) As String
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) OrElse v.ValueKind = JsonValueKind.Null Then Return "[]"
        Return v.GetRawText()
    End Function

    ''' <summary>
    ''' Stricter than LeerJsonOVacio: anything that is not an array, including an object, gives
    ''' "[]".
    ''' </summary>
    Private Shared Function LeerJsonOVacioArray(el As JsonElement, prop As String) As String
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) OrElse v.ValueKind <> JsonValueKind.Array Then Return "[]"
        Return v.GetRawText()
    End Function

    ''' <summary>
    ''' Raw JSON text of any non-null value, or DBNull when missing or null.
    ''' </summary>
    Private Shared Function LeerJsonODbNull(el As JsonElement, prop As String) As Object
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) OrElse v.ValueKind = JsonValueKind.Null Then Return DBNull.Value
        Return v.GetRawText()
    End Function

#End Region

    ' Trunca textos largos a max caracteres.
    Private Shared Function Truncar(s As String, max As Integer) As String
        ' Null or empty gives "". The "..." suffix is added after cutting, so the result can be up
        ' to max+3 characters: "abcdef" with max 4 becomes "abcd...".
        If String.IsNullOrEmpty(s) Then Return ""
        Return If(s.Length > max, s.Substring(0, max) & "...", s)
    End Function

#End Region

End Class
