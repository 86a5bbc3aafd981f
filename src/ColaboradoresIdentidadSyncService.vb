' Downloads the Panel's active collaborators page by page over HTTP with a bearer token, then
' matches each one against the local SQLite usuarios table inside a single transaction.
' SincronizarAsync drives the flow. DescargarColaboradoresAsync returns the list, or Nothing on
' failure with the reason left in the shared _motivoFallo field, which the caller reads right
' after the await. Inside the transaction, caches of local rows without a document, existing
' usernames and active counting groups are loaded once. They are updated as rows are matched or
' created, so later collaborators in the same run see earlier decisions.
Option Strict On
Option Explicit On

Imports System.Data.SQLite
Imports System.Globalization
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

''' <summary>
''' Sincronizacion de la IDENTIDAD de colaboradores desde el Panel (que es
''' la autoridad del documento/cedula) hacia la app de escritorio.
'''
''' Por que existe: El inventario se hace offline y se cuenta por documento.
''' Si la app no conoce la cedula del colaborador, no puede validar su
''' identidad. El Panel ya controla quien es activo/inactivo y trae los
''' documentos — aqui los bajamos y los alineamos con la base local SIN
''' importar el maestro (que pertenece al Panel).
'''
''' Flujo:
'''   1) Descarga los colaboradores del Panel vía la API endpoint
'''      <c>GET /api/v1/sync/desktop/colaboradores</c> (endpoint de bootstrap
'''      con paginacion cursor y Bearer=Webhook_Token).
'''   2) Reconcilia UNO-A-UNO con la tabla <c>usuarios</c> local en el
'''      orden: por documento > por nombre normalizado > crear nuevo. Los
'''      colaboradores sin documento se omiten.
'''   3) Hidrata la identidad CANONICA del Panel sobre la fila local
'''      (documento, uuid, nombre_completo, cargo, telefono, pin_hash,
'''      grupos de conteo).
'''
''' Es best-effort: cualquier falla retorna un resultado sin lanzar
''' excepciones. Solo se altera la identidad del usuario local.
''' </summary>
Public NotInheritable Class ColaboradoresIdentidadSyncService

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; it is used only through its
    ''' Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Resultado visible para el usuario.</summary>
    Public NotInheritable Class SyncResult
        ''' <summary>
        ''' Stays False unless SincronizarAsync commits the transaction; while False, Resumen shows
        ''' only ErrorMsg.
        ''' </summary>
        Public Property Ok As Boolean
        ''' <summary>
        ''' Counts every downloaded item, including those later skipped, so it equals Creados +
        ''' ReconciliadosPorNombre + ActualizadosPorDocumento + OmitidosSinDocumento.
        ''' </summary>
        Public Property TotalRemotos As Integer
        Public Property Creados As Integer
        Public Property ReconciliadosPorNombre As Integer
        Public Property ActualizadosPorDocumento As Integer
        Public Property OmitidosSinDocumento As Integer
        ''' <summary>
        ''' An ambiguous collaborator is still inserted, so it is counted here and in Creados as
        ''' well.
        ''' </summary>
        Public Property AmbiguosPorNombre As Integer
        ''' <summary>
        ''' Counts collaborators with a document whose main counting group name resolved to a local
        ''' group, whether the row was updated or created; the replacement group is not counted.
        ''' </summary>
        Public Property GruposAsignados As Integer
        Public Property ErrorMsg As String = ""

        ''' <summary>Texto corto para la alerta: ahora habla de
        ''' colaboradores (con documento), no de cuentas.</summary>
        Public Function Resumen() As String
            ' On failure the summary is just the error text, with none of the counters.
            If Not Ok Then
                Return $"No se pudo sincronizar: {ErrorMsg}"
            End If
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine($"Colaboradores del Panel: {TotalRemotos}")
            sb.AppendLine($"  - Creados nuevos:             {Creados}")
            sb.AppendLine($"  - Reconciliados por nombre:   {ReconciliadosPorNombre}")
            sb.AppendLine($"  - Actualizados por documento: {ActualizadosPorDocumento}")
            ' The optional lines appear only when their counter is nonzero; the final TrimEnd
            ' drops the newline left by the last AppendLine.
            If GruposAsignados > 0 Then
                sb.AppendLine($"  - Con grupo de conteo asignado:{GruposAsignados}")
            End If
            If OmitidosSinDocumento > 0 Then
                sb.AppendLine($"  - Omitidos (sin documento):   {OmitidosSinDocumento}")
            End If
            If AmbiguosPorNombre > 0 Then
                sb.AppendLine($"  - Ambiguos (revisar manual):  {AmbiguosPorNombre}")
            End If
            Return sb.ToString().TrimEnd()
        End Function
    End Class

    ''' <summary>Punto de entrada — descarga el maestro de colaboradores
    ''' del Panel y lo reconcilia uno-a-uno con la base local.</summary>
    Public Shared Async Function SincronizarAsync(businessId As String) As Task(Of SyncResult)
        ' A new result has Ok = False, so each early Return below reports failure without setting
        ' it.
        Dim res As New SyncResult()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then
                res.ErrorMsg = "El negocio no esta configurado (Business_Id vacio)."
                Return res
            End If

            Dim remotos As List(Of ColaboradorRemoto) =
                Await DescargarColaboradoresAsync(businessId)

            ' Nothing means the download failed; an empty list is a success that commits no
            ' changes and reports zero collaborators.
            If remotos Is Nothing Then
                ' _motivoFallo was just written by DescargarColaboradoresAsync; the generic text
                ' covers the case where it stayed empty.
                res.ErrorMsg = If(String.IsNullOrEmpty(_motivoFallo),
                    "No se pudo descargar colaboradores del Panel (sin conexión).",
                    _motivoFallo)
                Return res
            End If

            res.TotalRemotos = remotos.Count

            ' An empty string comes back when the data service is not the SQLite implementation or
            ' could not be obtained, so the sync stops before touching any data.
            Dim cs = ObtenerConnStringSQLite()
            If String.IsNullOrEmpty(cs) Then
                res.ErrorMsg = "La base local SQLite no esta disponible."
                Return res
            End If

            Dim usernamesUsados As New HashSet(Of String)
            ' No dejamos que 2 colaboradores remotos distintos colapsen al
            ' mismo username local. Lo inicializamos despues de abrir la
            ' conexion porque depende del estado actual de "usuarios".

            Using conn As New SQLiteConnection(cs)
                conn.Open()
                ' All lookups, updates and inserts share this transaction; an exception before
                ' Commit disposes it uncommitted, so the local table keeps its prior state and the
                ' catch reports the message.
                Using tx As SQLiteTransaction = conn.BeginTransaction()

                    ' Cache de candidatos locales por token de nombre — lo
                    ' usamos para reconciliar conteos historicos ANTES de
                    ' crear cuentas duplicadas.
                    Dim candidatosLocales = CargarLocalesSinDocumento(conn, tx)
                    ' Names arrive trimmed and lowercased, the same form DerivarUsuario uses when
                    ' checking and adding to this set.
                    usernamesUsados = New HashSet(Of String)(
                        CargarNombresExistentes(conn, tx))

                    ' Grupos de conteo activos del piso, por nombre.
                    Dim grupos = CargarGruposLocales(conn, tx)

                    ' Processing follows the download order: earlier collaborators claim usernames
                    ' and name candidates first.
                    For Each r In remotos
                        ' A null, empty or whitespace-only document sends the collaborator to the
                        ' skipped counter; only trimmed documents are compared and stored.
                        Dim doc = If(r.Documento, "").Trim()
                        If String.IsNullOrEmpty(doc) Then
                            res.OmitidosSinDocumento += 1
                            Continue For
                        End If
                        ' Blank or unknown group names resolve to DBNull, which
                        ' ActualizarIdentidad treats as keep the current group and
                        ' InsertarColaborador stores as NULL.
                        Dim grupoC = ResolverGrupoLocal(grupos, r.GrupoConteoNombre)
                        Dim grupoR = ResolverGrupoLocal(grupos, r.GrupoConteoReemplazoNombre)
                        If Not IsDBNull(grupoC) Then res.GruposAsignados += 1

                        ' 1) Nivel 1: si ya tenemos una fila local con
                        '    ese documento, hidratamos. Es la forma mas
                        '    estable de reconciliar.
                        Dim existenteId As Object = Scalar(conn, tx,
                            "SELECT id FROM usuarios WHERE documento = @doc LIMIT 1",
                            "@doc", doc)
                        ' Scalar returns Nothing both for no row and for a NULL id, so this branch
                        ' runs only for a real match.
                        If existenteId IsNot Nothing Then
                            ' The empty username leaves the local nombre column untouched for rows
                            ' matched by document.
                            ActualizarIdentidad(conn, tx, Convert.ToInt32(existenteId), r, doc, "", grupoC, grupoR)
                            res.ActualizadosPorDocumento += 1
                            Continue For
                        End If

                        ' 2) Nivel 2: buscar candidato local por tokens
                        '    del nombre completo. Si encaja sin ambiguedad,
                        '    reconciliamos en vez de crear.
                        Dim tokensRemoto = New HashSet(Of String)(Tokenizar(r.NombreCompleto))
                        ' A candidate matches when each of its name tokens appears among the
                        ' remote ones. For example, local "Ana Perez" gives {ana, perez}, and
                        ' remote "Ana María Pérez Gómez" gives {ana, maria, perez, gomez}, so it
                        ' matches.
                        Dim candidatos = candidatosLocales.Where(
                            Function(c) NombreEncaja(c.Tokens, tokensRemoto)
                        ).ToList()
                        ' Exactly one match is required; zero or several matches fall through to
                        ' creating a new row.
                        If candidatos.Count = 1 Then
                            ' The candidate's own current name does not count as taken for its own row.
                            Dim nombreActual As Object = Scalar(conn, tx,
                                "SELECT nombre FROM usuarios WHERE id = @id LIMIT 1",
                                "@id", candidatos(0).Id)
                            ' The stored name is trimmed and lowercased to match the form kept in
                            ' usernamesUsados.
                            If nombreActual IsNot Nothing Then usernamesUsados.Remove(Convert.ToString(nombreActual).Trim().ToLowerInvariant())
                            ' The matched row is renamed to a name derived from the Panel's full
                            ' name, unlike the document path, which keeps the local username.
                            Dim usernameDerivado = DerivarUsuario(r.NombreCompleto, usernamesUsados)
                            ActualizarIdentidad(conn, tx, candidatos(0).Id, r, doc, usernameDerivado, grupoC, grupoR)
                            ' Removing the matched candidate stops a later remote from reconciling
                            ' onto the same local row in this run; the row now has a document, so
                            ' later runs find it by document.
                            candidatosLocales.Remove(candidatos(0))
                            res.ReconciliadosPorNombre += 1
                        Else
                            If candidatos.Count > 1 Then
                                ' Ambiguo: preferimos no tocar nada y lo
                                ' creamos como entrada nueva. No inventamos
                                ' reconciliaciones.
                                res.AmbiguosPorNombre += 1
                            End If

                            ' The new username is reserved in usernamesUsados, so a later
                            ' collaborator with the same name gets a different one.
                            Dim usernameNuevo = DerivarUsuario(r.NombreCompleto, usernamesUsados)
                            InsertarColaborador(conn, tx, r, doc, usernameNuevo, grupoC, grupoR)
                            res.Creados += 1
                        End If
                    Next

                    ' Commit runs only after every remote item has been processed without an
                    ' exception.
                    tx.Commit()
                End Using
            End Using

            res.Ok = True
            Return res
        Catch ex As Exception
            ' Any exception from the database work is returned as the message instead of being
            ' thrown to the caller.
            res.Ok = False
            res.ErrorMsg = ex.Message
            Return res
        End Try
    End Function

    ' === Helpers internos ===

    Private NotInheritable Class ColaboradorRemoto
        ''' <summary>
        ''' The remote id is what ends up in the colaborador_uuid column.
        ''' </summary>
        Public Property Id As String
        Public Property Documento As String
        Public Property NombreCompleto As String
        Public Property Cargo As String
        Public Property Telefono As String
        Public Property PinHash As String
        Public Property Estado As String
        Public Property GrupoConteoNombre As String
        Public Property GrupoConteoReemplazoNombre As String
    End Class

    ''' <summary>
    ''' Pairs a local row id with its normalized name tokens, for matching by name.
    ''' </summary>
    Private NotInheritable Class LocalCandidato
        Public Property Id As Integer
        Public Property Tokens As List(Of String)
    End Class

    ''' <summary>
    ''' Only rows with a NULL or empty documento are loaded; rows that already have one can only be
    ''' matched by document.
    ''' </summary>
    Private Shared Function CargarLocalesSinDocumento(conn As SQLiteConnection, tx As SQLiteTransaction) As List(Of LocalCandidato)
        Dim list As New List(Of LocalCandidato)
        Using cmd As New SQLiteCommand("SELECT id, nombre FROM usuarios WHERE documento IS NULL OR documento = ''", conn, tx)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    ' A NULL nombre yields no tokens, which NombreEncaja never matches.
                    Dim nombre As String = If(dr.IsDBNull(1), "", dr.GetString(1))
                    list.Add(New LocalCandidato With {
                        .Id = Convert.ToInt32(dr.GetValue(0)),
                        .Tokens = Tokenizar(nombre)
                    })
                End While
            End Using
        End Using
        Return list
    End Function

    Private Shared Sub ActualizarIdentidad(conn As SQLiteConnection, tx As SQLiteTransaction,
                                          id As Integer, c As ColaboradorRemoto, doc As String,
                                          usuario As String, grupoConteoId As Object, grupoReemplazoId As Object)
        ' The nombre column enters the SET clause only when a username is given, and @usr is added
        ' under the same test, so the SQL and parameters stay in step.
        Dim usuarioSet As String = If(String.IsNullOrWhiteSpace(usuario), "", "nombre = @usr, ")
        ' NULLIF turns an empty remote value into NULL and COALESCE then keeps the local value, so
        ' blanks never erase data. documento is always overwritten, and a DBNull group keeps the
        ' current assignment.
        Using cmd As New SQLiteCommand(
            "UPDATE usuarios SET " & usuarioSet &
            "nombre_completo = COALESCE(NULLIF(@full, ''), nombre_completo), " &
            "documento = @doc, " &
            "cargo = COALESCE(NULLIF(@cargo, ''), cargo), " &
            "telefono = COALESCE(NULLIF(@tel, ''), telefono), " &
            "pin_hash = COALESCE(NULLIF(@pin, ''), pin_hash), " &
            "colaborador_uuid = COALESCE(NULLIF(@uuid, ''), colaborador_uuid), " &
            "grupo_conteo_id = COALESCE(@gc, grupo_conteo_id), " &
            "grupo_conteo_reemplazo_id = COALESCE(@gcr, grupo_conteo_reemplazo_id) " &
            "WHERE id = @id", conn, tx
        )
            If Not String.IsNullOrWhiteSpace(usuario) Then
                cmd.Parameters.AddWithValue("@usr", usuario)
            End If
            cmd.Parameters.AddWithValue("@full", If(c.NombreCompleto, ""))
            cmd.Parameters.AddWithValue("@doc", doc)
            cmd.Parameters.AddWithValue("@cargo", If(c.Cargo, ""))
            cmd.Parameters.AddWithValue("@tel", If(c.Telefono, ""))
            cmd.Parameters.AddWithValue("@pin", If(c.PinHash, ""))
            cmd.Parameters.AddWithValue("@uuid", If(c.Id, ""))
            cmd.Parameters.AddWithValue("@gc", grupoConteoId)
            cmd.Parameters.AddWithValue("@gcr", grupoReemplazoId)
            cmd.Parameters.AddWithValue("@id", id)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub InsertarColaborador(conn As SQLiteConnection, tx As SQLiteTransaction,
                                          c As ColaboradorRemoto, doc As String,
                                          usuario As String, grupoConteoId As Object, grupoReemplazoId As Object)
        ' A blank username falls back to one built from the document, so nombre is never empty.
        Dim user = If(usuario, "").Trim()
        If user.Length = 0 Then user = "Colaborador " & doc
        ' New rows are always inserted with rol 'Empleado' and activo = 1.
        Using cmd As New SQLiteCommand(
            "INSERT INTO usuarios (nombre, nombre_completo, documento, cargo, telefono, pin_hash, " &
            "colaborador_uuid, rol, activo, grupo_conteo_id, grupo_conteo_reemplazo_id) " &
            "VALUES (@n, @full, @doc, @cargo, @tel, @pin, @uuid, 'Empleado', 1, @gc, @gcr)", conn, tx
        )
            cmd.Parameters.AddWithValue("@n", user)
            cmd.Parameters.AddWithValue("@full", If(c.NombreCompleto, ""))
            cmd.Parameters.AddWithValue("@doc", doc)
            cmd.Parameters.AddWithValue("@cargo", If(c.Cargo, ""))
            cmd.Parameters.AddWithValue("@tel", If(c.Telefono, ""))
            cmd.Parameters.AddWithValue("@pin", If(c.PinHash, ""))
            cmd.Parameters.AddWithValue("@uuid", If(c.Id, ""))
            cmd.Parameters.AddWithValue("@gc", grupoConteoId)
            cmd.Parameters.AddWithValue("@gcr", grupoReemplazoId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Grupos de conteo locales (activos) indexados por nombre
    ''' normalizado (sin acentos, sin mayusculas).</summary>
    Private Shared Function CargarGruposLocales(conn As SQLiteConnection, tx As SQLiteTransaction) As Dictionary(Of String, Integer)
        ' Groups are keyed by trimmed, lowercased, accent-free name. If two active groups
        ' normalize to the same key, the last one read wins.
        Dim dic As New Dictionary(Of String, Integer)
        Using cmd As New SQLiteCommand("SELECT id, nombre FROM categorias WHERE rol = 'grupo' AND activo = 1", conn, tx)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    If Not dr.IsDBNull(1) Then
                        Dim key = QuitarAcentos(dr.GetString(1).Trim().ToLowerInvariant())
                        If key.Length > 0 Then dic(key) = Convert.ToInt32(dr.GetValue(0))
                    End If
                End While
            End Using
        End Using
        Return dic
    End Function

    ''' <summary>
    ''' The lookup applies the same normalization, so " Góndola A" finds a group named "gondola a".
    ''' A boxed Integer or DBNull is returned, ready to use as a SQL parameter.
    ''' </summary>
    Private Shared Function ResolverGrupoLocal(grupos As Dictionary(Of String, Integer), nombre As String) As Object
        If String.IsNullOrWhiteSpace(nombre) Then Return DBNull.Value
        Dim key = QuitarAcentos(nombre.Trim().ToLowerInvariant())
        Dim gid As Integer
        If grupos.TryGetValue(key, gid) Then Return gid
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Every non-null username is trimmed and lowercased, for case-insensitive uniqueness checks.
    ''' </summary>
    Private Shared Function CargarNombresExistentes(conn As SQLiteConnection, tx As SQLiteTransaction) As List(Of String)
        Dim list As New List(Of String)
        Using cmd As New SQLiteCommand("SELECT nombre FROM usuarios", conn, tx)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    If Not dr.IsDBNull(0) Then list.Add(dr.GetString(0).Trim().ToLowerInvariant())
                End While
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Tries first name + first surname, then adds the second surname, then numeric suffixes, and
    ''' reserves the chosen name in usados. For "Juan Carlos Pérez Gómez" it tries "Juan Pérez",
    ''' then "Juan Pérez Gómez", then "Juan Pérez 2". Case and accents are kept in the returned
    ''' name.
    ''' </summary>
    Private Shared Function DerivarUsuario(nombreCompleto As String, usados As HashSet(Of String)) As String
        Dim tokens = If(nombreCompleto, "").Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' A blank full name gives "Colaborador", or "Colaborador 2" and so on if taken.
        If tokens.Length = 0 Then Return UnicoEnSet("Colaborador", usados)

        Dim nombre = tokens(0)
        Dim apellido1 = ""
        Dim apellido2 = ""
        ' With three or more words, the last two are taken as surnames and middle words are
        ' dropped; with two words, the second is the only surname.
        If tokens.Length >= 3 Then
            apellido1 = tokens(tokens.Length - 2)
            apellido2 = tokens(tokens.Length - 1)
        ElseIf tokens.Length = 2 Then
            apellido1 = tokens(1)
        End If

        Dim candidato = (nombre & " " & apellido1).Trim()
        If Not usados.Contains(candidato.ToLowerInvariant()) Then
            usados.Add(candidato.ToLowerInvariant())
            Return candidato
        End If

        If apellido2.Length > 0 Then
            Dim expandido = (candidato & " " & apellido2).Trim()
            If Not usados.Contains(expandido.ToLowerInvariant()) Then
                usados.Add(expandido.ToLowerInvariant())
                Return expandido
            End If
        End If

        Return UnicoEnSet(candidato, usados)
    End Function

    ''' <summary>
    ''' Numbering starts at 2. If "colaborador" and "colaborador 2" are taken, "Colaborador 3" is
    ''' returned and added to the set.
    ''' </summary>
    Private Shared Function UnicoEnSet(baseUsr As String, usados As HashSet(Of String)) As String
        Dim candidato = baseUsr
        Dim i = 2
        While usados.Contains(candidato.ToLowerInvariant())
            candidato = $"{baseUsr} {i}"
            i += 1
        End While
        usados.Add(candidato.ToLowerInvariant())
        Return candidato
    End Function

    Private Shared Function ObtenerConnStringSQLite() As String
        ' Any exception while getting the service is swallowed and yields an empty string, which
        ' the caller reports as the SQLite database being unavailable.
        Try
            Dim svc = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
            If svc IsNot Nothing Then Return svc.ConnectionString
        Catch
        End Try
        Return ""
    End Function

    Private Shared Function Scalar(conn As SQLiteConnection, tx As SQLiteTransaction,
                                   sql As String, pName As String, pVal As Object) As Object
        Using cmd As New SQLiteCommand(sql, conn, tx)
            cmd.Parameters.AddWithValue(pName, pVal)
            Dim r = cmd.ExecuteScalar()
            ' No row and a NULL value both become Nothing, so callers need a single check.
            If r Is Nothing OrElse IsDBNull(r) Then Return Nothing
            Return r
        End Using
    End Function

    ''' <summary>True si todos los tokens del nombre local aparecen en
    ''' los tokens remotos. Conservador: evitamos falsos positivos que
    ''' exigiria reconciliar manualmente.</summary>
    Private Shared Function NombreEncaja(tokensLocal As List(Of String), tokensRemoto As HashSet(Of String)) As Boolean
        ' A local name with fewer than two tokens never matches, so a lone first name cannot claim
        ' a remote. The test runs one way only: the remote name may have extra tokens.
        If tokensLocal Is Nothing OrElse tokensLocal.Count < 2 Then Return False
        For Each t In tokensLocal
            If Not tokensRemoto.Contains(t) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Tokeniza en minusculas y sin acentos.</summary>
    Private Shared Function Tokenizar(nombre As String) As List(Of String)
        Dim tokens As New List(Of String)
        If String.IsNullOrWhiteSpace(nombre) Then Return tokens
        ' Splits on spaces, periods, commas and semicolons after lowercasing and removing accents.
        ' For example, "J. Pérez, Ana" gives j, perez, ana.
        Dim parts = QuitarAcentos(nombre.Trim().ToLowerInvariant()).Split(
            New Char() {" "c, "."c, ","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
        For Each p In parts
            Dim t = p.Trim()
            ' Tokens shorter than two characters are dropped, so in the example only perez and ana
            ' remain.
            If t.Length >= 2 Then tokens.Add(t)
        Next
        Return tokens
    End Function

    Private Shared Function QuitarAcentos(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        ' FormD splits letters like "é" or "ñ" into a base letter plus a combining mark. Those
        ' marks are dropped, and FormC recomposes the rest, so "Muñoz" becomes "Munoz".
        Dim normalized = s.Normalize(System.Text.NormalizationForm.FormD)
        Dim sb As New System.Text.StringBuilder()
        For Each ch In normalized
            If System.Globalization.CharUnicodeInfo.GetUnicodeCategory(ch) <> System.Globalization.UnicodeCategory.NonSpacingMark Then
                sb.Append(ch)
            End If
        Next
        Return sb.ToString().Normalize(System.Text.NormalizationForm.FormC)
    End Function

    ''' <summary>Motivo claro de la ultima falla de descarga (se muestra en
    ''' la alerta).</summary>
    Private Shared _motivoFallo As String = ""

    ''' <summary>Descarga colaboradores del Panel a traves de la API endpoint
    ''' autenticada por Bearer (Webhook_Token del negocio). Lista
    ''' colaboradores por empresa con paginacion cursor y devuelve
    ''' documento completo (cedula), nombre, grupo de conteo, etc.
    ''' </summary>
    Private Shared Async Function DescargarColaboradoresAsync(businessId As String) As Task(Of List(Of ColaboradorRemoto))
        Dim items As New List(Of ColaboradorRemoto)
        ' Clearing it first keeps a reason from an earlier run from showing up after a new
        ' failure.
        _motivoFallo = ""

        Try
            Dim apiBase = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(apiBase) Then
                _motivoFallo = "La URL del API no está configurada (Configuración → Avanzado)."
                Return Nothing
            End If

            ' A new client is created per download with a 20-second timeout per request; a timeout
            ' arrives as TaskCanceledException, caught below.
            Using client = New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(20)
                ' El Webhook_Token vive en Configuración.
                Dim tok = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
                If String.IsNullOrWhiteSpace(tok) Then
                    _motivoFallo = "Webhook_Token no está configurado (Configuración → Avanzado)."
                    Return Nothing
                End If
                client.DefaultRequestHeaders.Add("Authorization", $"Bearer {tok}")

                ' Cursor paging: the first request has no cursor, and each response supplies
                ' next_cursor for the next one.
                Dim cursor As String = ""
                Dim page = 0
                Do
                    page += 1
                    ' Paging stops after 20 pages without reporting an error, returning what was
                    ' collected. At limit=500, that is up to 10,000 items if the server honors the
                    ' limit.
                    If page > 20 Then Exit Do
                    Dim cursorParam = If(String.IsNullOrEmpty(cursor), "", $"&cursor={Uri.EscapeDataString(cursor)}")
                    Dim url = CallaviaApiAuthHelper.BuildUrl(apiBase,
                        $"/api/v1/sync/desktop/colaboradores?business_id={Uri.EscapeDataString(businessId)}" &
                        $"&include_inactive=false&limit=500{cursorParam}")
                    ' The body is read before the status checks; a failure status returns Nothing
                    ' and drops pages already collected.
                    Dim resp = Await client.GetAsync(url)
                    Dim body = Await resp.Content.ReadAsStringAsync()
                    If resp.StatusCode = HttpStatusCode.Unauthorized OrElse
                       resp.StatusCode = HttpStatusCode.Forbidden Then
                        _motivoFallo = $"Autenticación rechazada ({CInt(resp.StatusCode)}): revisa el token del negocio en Configuración."
                        Return Nothing
                    End If
                    If resp.StatusCode = HttpStatusCode.NotFound Then
                        _motivoFallo = "Endpoint colaboradores no disponible (404): API sin actualizar."
                        Return Nothing
                    End If
                    If Not resp.IsSuccessStatusCode Then
                        _motivoFallo = $"El servidor respondió HTTP {CInt(resp.StatusCode)} al bajar colaboradores."
                        Return Nothing
                    End If

                    ' Items are read either from the root object or from a "data" object wrapping
                    ' it. A page without an "items" array adds nothing.
                    Using doc = JsonDocument.Parse(body)
                        Dim bodyElem = doc.RootElement
                        Dim dataElem As JsonElement = Nothing
                        If doc.RootElement.TryGetProperty("data", dataElem) AndAlso dataElem.ValueKind = JsonValueKind.Object Then
                            bodyElem = dataElem
                        End If
                        Dim itemsElem As JsonElement = Nothing
                        If bodyElem.TryGetProperty("items", itemsElem) AndAlso itemsElem.ValueKind = JsonValueKind.Array Then
                            For Each it In itemsElem.EnumerateArray()
                                items.Add(New ColaboradorRemoto With {
                                    .Id = LeerString(it, "id", ""),
                                    .Documento = LeerString(it, "documento", ""),
                                    .NombreCompleto = LeerString(it, "nombre_completo", ""),
                                    .Cargo = LeerString(it, "cargo", ""),
                                    .Telefono = LeerString(it, "telefono", ""),
                                    .PinHash = LeerString(it, "pin_hash", ""),
                                    .Estado = LeerString(it, "estado", ""),
                                    .GrupoConteoNombre = LeerString(it, "grupo_conteo_nombre", ""),
                                    .GrupoConteoReemplazoNombre = LeerString(it, "grupo_conteo_reemplazo_nombre", "")
                                })
                            Next
                        End If
                        Dim hasMore As Boolean = False
                        Dim hasMoreElem As JsonElement = Nothing
                        ' has_more must be the JSON literal true. Paging ends when it is false or
                        ' missing, or when next_cursor is empty.
                        If bodyElem.TryGetProperty("has_more", hasMoreElem) AndAlso hasMoreElem.ValueKind = JsonValueKind.True Then
                            hasMore = True
                        End If
                        cursor = LeerString(bodyElem, "next_cursor", "")
                        If Not hasMore OrElse String.IsNullOrEmpty(cursor) Then Exit Do
                    End Using
                Loop
            End Using
            Return items
        Catch ex As TaskCanceledException
            _motivoFallo = "Tiempo de espera agotado: conexión lenta o sin internet."
            Return Nothing
        Catch ex As Exception
            _motivoFallo = $"Sin conexión con el servidor: {ex.Message}"
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A missing or null property gives the default, and a string is returned as is. Any other kind
    ''' comes back as its raw JSON text, so a numeric documento 12345 becomes "12345".
    ''' </summary>
    Private Shared Function LeerString(el As JsonElement, prop As String, def As String) As String
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = JsonValueKind.Null Then Return def
        If v.ValueKind = JsonValueKind.String Then Return v.GetString()
        Return v.ToString()
    End Function
    ''' <summary>
    ''' A string longer than max is cut to max characters plus "...". For example, ("abcdef", 3)
    ''' gives "abc...", so the result can be up to max + 3 long.
    ''' </summary>
    Private Shared Function Truncar(s As String, max As Integer) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return If(s.Length > max, s.Substring(0, max) & "...", s)
    End Function

End Class
