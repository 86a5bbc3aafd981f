' Wraps the backend's verification-config, category and user endpoints behind one shared instance.
' Each public method checks its input, gets the API base URL and an authorized HttpClient from the
' auth helper, builds an escaped URL, sends one request and maps the JSON reply to the canonical
' types. Read methods never throw to the caller; they fall back to a default config or an empty
' list, while write methods report success only as True on a 2xx status. The private readers
' accept a payload either wrapped in a "data" property or bare, and tolerate missing, null or
' string-typed fields. The enum crosses the wire as snake_case text through the two conversion
' helpers, so those two must change together.
Option Compare Text

Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Text.Json

''' <summary>
''' Cliente HTTP para el path canonico V12: /api/v1/businesses/{bid}/verificacion-config y
''' /api/v1/usuarios/{uid}.
'''
''' Endpoints soportados:
''' - GET   /api/v1/businesses/{bid}/verificacion-config          -> tipoConteo canonico
''' - PATCH /api/v1/businesses/{bid}/verificacion-config          -> actualiza tipoConteo
''' - GET   /api/v1/categorias?businessId={bid}&amp;rol=grupo         -> grupos de conteo del tenant
''' - GET   /api/v1/usuarios?businessId={bid}                     -> colaboradores del tenant
''' - PATCH /api/v1/usuarios/{uid}/grupo-conteo                   -> asigna grupo principal + reemplazo
'''
''' Helper de auth: Callavia.CallaviaApiAuthHelper.CreateAuthorizedClientAsync + BuildUrl.
'''
''' Mapeo canonico: el backend retorna/recibe tipoConteo como string snake_case
''' ("total"/"parcial_alfabetico"/"parcial_aleatorio").
''' </summary>
Public NotInheritable Class VerificacionConfigV12ApiClient

    ''' <summary>
    ''' Created lazily by Instance and stays Nothing until the first access.
    ''' </summary>
    Private Shared _instance As VerificacionConfigV12ApiClient
    ''' <summary>
    ''' Guards only the creation of _instance; requests themselves run without any locking.
    ''' </summary>
    Private Shared ReadOnly _lock As New Object()

    ''' <summary>Singleton thread-safe (double-checked lock).</summary>
    Public Shared ReadOnly Property Instance As VerificacionConfigV12ApiClient
        Get
            ' The outer check skips the lock once the instance exists. The inner check, inside the
            ' lock, stops two threads that both saw Nothing from each creating an instance.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New VerificacionConfigV12ApiClient()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Private, so Instance is the only way to obtain an object. The class keeps no per-instance
    ''' data, so every caller shares the same behavior.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Conversion String -> TipoConteoCanonico. Default Total ante string vacio o desconocido.
    ''' </summary>
    Private Shared Function TipoConteoFromString(s As String) As TipoConteoCanonico
        ' Null becomes "" and spacing and case are removed, so " Parcial_Aleatorio " maps to
        ' ParcialAleatorio. Anything else, including "total", "" and unknown text, maps to Total.
        Dim t As String = If(s, "").Trim().ToLowerInvariant()
        If t = "parcial_alfabetico" Then Return TipoConteoCanonico.ParcialAlfabetico
        If t = "parcial_aleatorio" Then Return TipoConteoCanonico.ParcialAleatorio
        Return TipoConteoCanonico.Total
    End Function

    ''' <summary>Conversion TipoConteoCanonico -> string snake_case (contrato backend).</summary>
    Private Shared Function TipoConteoToString(t As TipoConteoCanonico) As String
        ' Must stay the inverse of TipoConteoFromString: each value written here must read back as
        ' the same enum value. Any enum value not listed falls through to "total".
        Select Case t
            Case TipoConteoCanonico.ParcialAlfabetico : Return "parcial_alfabetico"
            Case TipoConteoCanonico.ParcialAleatorio  : Return "parcial_aleatorio"
            Case Else                                  : Return "total"
        End Select
    End Function

    ''' <summary>Lee un string de un JsonElement con fallback seguro al valor por defecto.</summary>
    Private Shared Function LeerString(el As JsonElement, prop As String, def As String) As String
        Dim v As JsonElement = Nothing
        ' A missing property and JSON null both yield def. Strings come back as their unescaped
        ' text, while numbers, booleans and objects come back as raw JSON text, so 5 becomes "5".
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = JsonValueKind.Null Then Return def
        If v.ValueKind = JsonValueKind.String Then Return v.GetString()
        Return v.ToString()
    End Function

    ''' <summary>Lee un int de un JsonElement (acepta number JSON o string numerico). Default ante faltante.</summary>
    Private Shared Function LeerInt(el As JsonElement, prop As String, def As Integer) As Integer
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = JsonValueKind.Null Then Return def
        ' A number that fits Int32 is returned directly; otherwise the text is parsed, so "12"
        ' gives 12. When the value is present but not parseable, TryParse leaves i at 0, so the
        ' result is 0 whatever def is.
        Dim i As Integer = def
        If v.ValueKind = JsonValueKind.Number AndAlso v.TryGetInt32(i) Then Return i
        Integer.TryParse(v.ToString(), i)
        Return i
    End Function

    ''' <summary>Lee un Integer?; null cuando la propiedad falta o es JSON null.</summary>
    Private Shared Function LeerIntNullable(el As JsonElement, prop As String) As Integer?
        Dim v As JsonElement = Nothing
        If Not el.TryGetProperty(prop, v) Then Return Nothing
        If v.ValueKind = JsonValueKind.Null Then Return Nothing
        Dim i As Integer = 0
        ' Unlike LeerInt there is no fallback value: a number too large for Int32, or text such as
        ' "abc", gives Nothing. A present 0 still gives 0, so callers can tell "no group" apart
        ' from group 0.
        If v.ValueKind = JsonValueKind.Number AndAlso v.TryGetInt32(i) Then Return i
        Dim s As String = v.ToString()
        If Integer.TryParse(s, i) Then Return i
        Return Nothing
    End Function

    ''' <summary>Trunca strings largos para logs seguros.</summary>
    Private Shared Function Truncar(s As String, max As Integer) As String
        ' Null and empty both give "". The "..." suffix is added only when text was cut, so the
        ' result can be up to max+3 characters long.
        If String.IsNullOrEmpty(s) Then Return ""
        Return If(s.Length > max, s.Substring(0, max) & "...", s)
    End Function

    ''' <summary>
    ''' PATCH /api/v1/usuarios/{uid}/grupo-conteo. Asigna grupoConteoId y grupoConteoReemplazoId
    ''' en rt_usuarios. Ambos null permitidos (limpiar). Retorna True ante HTTP 2xx.
    ''' Cualquier error (incluido 404) retorna False; la UI debe avisar al usuario.
    ''' </summary>
    Public Async Function PatchUsuarioGrupoConteoAsync(usuarioUid As String, grupoConteoId As Integer?, grupoConteoReemplazoId As Integer?) As Task(Of Boolean)
        Try
            ' A blank uid, a missing base URL or a missing client all return False before any
            ' request is sent.
            If String.IsNullOrWhiteSpace(usuarioUid) Then Return False
            Dim apiBase As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(apiBase) Then
                Return False
            End If
            ' A client is created for each call, passing 20 to the helper, and Using disposes it
            ' when the method returns.
            Using client As HttpClient = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If client Is Nothing Then Return False
                ' EscapeDataString keeps slashes or spaces in the uid inside a single path
                ' segment.
                Dim url As String = CallaviaApiAuthHelper.BuildUrl(apiBase, $"/api/v1/usuarios/{Uri.EscapeDataString(usuarioUid)}/grupo-conteo")
                ' Nothing values serialize as JSON null, so both keys are always sent; two Nothing
                ' arguments send {"grupoConteoId":null,"grupoConteoReemplazoId":null}, which
                ' clears both assignments.
                Dim payload As String = JsonSerializer.Serialize(New Dictionary(Of String, Object) From {
                    {"grupoConteoId", If(grupoConteoId.HasValue, CType(grupoConteoId.Value, Object), Nothing)},
                    {"grupoConteoReemplazoId", If(grupoConteoReemplazoId.HasValue, CType(grupoConteoReemplazoId.Value, Object), Nothing)}
                })
                Dim content As New StringContent(payload, Encoding.UTF8, "application/json")
                ' The verb is built from the string "PATCH" and sent through SendAsync together
                ' with the JSON body.
                Dim req As New HttpRequestMessage(New HttpMethod("PATCH"), url) With {.Content = content}
                Dim res As HttpResponseMessage = Await client.SendAsync(req)
                If Not res.IsSuccessStatusCode Then
                    ' Backend pendiente (404) o cualquier error -> retorna False para que la UI
                    ' decida mostrar toast. NO fail-open silencioso.
                    Dim body As String = Await res.Content.ReadAsStringAsync()
                    Return False
                End If
                Return True
            End Using
        Catch ex As Exception
        End Try
        ' Reached only after an exception was caught, so failures in the helper, serialization or
        ' the network all report False without throwing.
        Return False
    End Function

    ''' <summary>
    ''' GET /api/v1/businesses/{businessId}/verificacion-config. Devuelve siempre una instancia
    ''' canonica; si Response.data es null o tipoConteo es "" cae al default Total.
    ''' </summary>
    Public Async Function GetVerificacionConfigAsync(businessId As String) As Task(Of VerificacionConfigCanonica)
        ' Created before the Try so that every exit, including early returns and the Catch, hands
        ' back this instance. Only a successful parse below changes its TipoConteo.
        Dim resultado As New VerificacionConfigCanonica()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then Return resultado
            Dim apiBase As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(apiBase) Then
                Return resultado
            End If
            Using client As HttpClient = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If client Is Nothing Then Return resultado
                Dim url As String = CallaviaApiAuthHelper.BuildUrl(apiBase, $"/api/v1/businesses/{Uri.EscapeDataString(businessId)}/verificacion-config")
                Dim res As HttpResponseMessage = Await client.GetAsync(url)
                Dim body As String = Await res.Content.ReadAsStringAsync()
                ' Any non-2xx status returns resultado as constructed.
                If Not res.IsSuccessStatusCode Then
                    ' Fallback defensivo: 404/500 -> default Total.
                    Return resultado
                End If
                ' Invalid JSON throws here and is caught below, which also returns the unparsed
                ' instance.
                Using doc As JsonDocument = JsonDocument.Parse(body)
                    Dim dataEl As JsonElement = Nothing
                    ' Accepts {"data":{"tipoConteo":"parcial_alfabetico"}} or the bare
                    ' {"tipoConteo":...}. A root that is not an object makes TryGetProperty throw,
                    ' and the Catch turns that into the default.
                    If Not doc.RootElement.TryGetProperty("data", dataEl) Then dataEl = doc.RootElement
                    If dataEl.ValueKind = JsonValueKind.Object Then
                        ' A missing or null tipoConteo reads as "total", and "" or unknown text
                        ' also maps to Total. Only the two partial strings change the result.
                        Dim tipoStr As String = LeerString(dataEl, "tipoConteo", "total")
                        resultado.TipoConteo = TipoConteoFromString(tipoStr)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Only exceptions are logged; a blank id, a missing base URL and HTTP failures return
            ' without logging.
            Log.Warn($"VerificacionConfigV12ApiClient.GetVerificacionConfigAsync: {ex.Message}")
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' PATCH /api/v1/businesses/{businessId}/verificacion-config con body {"tipoConteo":"..."}.
    ''' Retorna True ante HTTP 2xx. No post-processing del response (idempotente).
    ''' </summary>
    Public Async Function PatchVerificacionConfigAsync(businessId As String, tipoConteo As TipoConteoCanonico) As Task(Of Boolean)
        Try
            If String.IsNullOrWhiteSpace(businessId) Then Return False
            Dim apiBase As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(apiBase) Then
                Return False
            End If
            Using client As HttpClient = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If client Is Nothing Then Return False
                Dim url As String = CallaviaApiAuthHelper.BuildUrl(apiBase, $"/api/v1/businesses/{Uri.EscapeDataString(businessId)}/verificacion-config")
                ' The enum goes through TipoConteoToString, so ParcialAleatorio sends
                ' {"tipoConteo":"parcial_aleatorio"}.
                Dim payload As String = JsonSerializer.Serialize(New Dictionary(Of String, Object) From {
                    {"tipoConteo", TipoConteoToString(tipoConteo)}
                })
                Dim content As New StringContent(payload, Encoding.UTF8, "application/json")
                Dim req As New HttpRequestMessage(New HttpMethod("PATCH"), url) With {.Content = content}
                Dim res As HttpResponseMessage = Await client.SendAsync(req)
                If Not res.IsSuccessStatusCode Then
                    Dim body As String = Await res.Content.ReadAsStringAsync()
                    Return False
                End If
                Return True
            End Using
        Catch ex As Exception
        End Try
        ' Reached only when an exception was caught, so client, serialization or network failures
        ' report False instead of propagating.
        Return False
    End Function

    ''' <summary>GET /api/v1/categorias?businessId={bid}&amp;rol=grupo. Devuelve List vacio ante fallo.</summary>
    Public Async Function ListarGruposCategoriaAsync(businessId As String) As Task(Of List(Of GrupoCategoria))
        ' Returned on every failure path, so callers always get a list and never Nothing.
        Dim lista As New List(Of GrupoCategoria)()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then Return lista
            Dim apiBase As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(apiBase) Then
                Log.Warn("VerificacionConfigV12ApiClient.ListarGruposCategoriaAsync: TokenProvider no configurado o baseUrl vacia")
                Return lista
            End If
            Using client As HttpClient = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If client Is Nothing Then Return lista
                ' Only businessId is escaped; rol=grupo is a fixed literal in the query string.
                Dim url As String = CallaviaApiAuthHelper.BuildUrl(apiBase, $"/api/v1/categorias?businessId={Uri.EscapeDataString(businessId)}&rol=grupo")
                Dim res As HttpResponseMessage = Await client.GetAsync(url)
                Dim body As String = Await res.Content.ReadAsStringAsync()
                If Not res.IsSuccessStatusCode Then
                    Log.Warn($"GET categorias HTTP {CInt(res.StatusCode)} body={Truncar(body, 200)}")
                    Return lista
                End If
                Using doc As JsonDocument = JsonDocument.Parse(body)
                    Dim dataEl As JsonElement = Nothing
                    ' The OrElse order matters: TryGetProperty is called only on an object root,
                    ' so a bare array root such as [{"id":1}] is used directly instead of
                    ' throwing.
                    If doc.RootElement.ValueKind <> JsonValueKind.Object OrElse Not doc.RootElement.TryGetProperty("data", dataEl) Then dataEl = doc.RootElement
                    If dataEl.ValueKind <> JsonValueKind.Array Then Return lista
                    For Each el As JsonElement In dataEl.EnumerateArray()
                        ' Non-object entries are skipped rather than failing the whole list. An
                        ' object without id or nombre is still added, with 0 or "".
                        If el.ValueKind <> JsonValueKind.Object Then Continue For
                        lista.Add(New GrupoCategoria() With {
                            .Id = LeerInt(el, "id", 0),
                            .Nombre = LeerString(el, "nombre", "")
                        })
                    Next
                End Using
            End Using
        Catch ex As Exception
            ' Parse and network exceptions are logged here; any groups added before the exception
            ' remain in the returned list.
            Log.Warn($"VerificacionConfigV12ApiClient.ListarGruposCategoriaAsync: {ex.Message}")
        End Try
        Return lista
    End Function

    ''' <summary>GET /api/v1/usuarios?businessId={bid}. Devuelve List vacio ante fallo.</summary>
    Public Async Function ListarUsuariosColaboradoresAsync(businessId As String) As Task(Of List(Of UsuarioColaborador))
        Dim lista As New List(Of UsuarioColaborador)()
        Try
            If String.IsNullOrWhiteSpace(businessId) Then Return lista
            Dim apiBase As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(apiBase) Then
                Log.Warn("VerificacionConfigV12ApiClient.ListarUsuariosColaboradoresAsync: TokenProvider no configurado o baseUrl vacia")
                Return lista
            End If
            Using client As HttpClient = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If client Is Nothing Then Return lista
                ' The list is filtered only by businessId, with the id escaped the same way as in
                ' the other URLs.
                Dim url As String = CallaviaApiAuthHelper.BuildUrl(apiBase, $"/api/v1/usuarios?businessId={Uri.EscapeDataString(businessId)}")
                Dim res As HttpResponseMessage = Await client.GetAsync(url)
                Dim body As String = Await res.Content.ReadAsStringAsync()
                If Not res.IsSuccessStatusCode Then
                    Log.Warn($"GET usuarios HTTP {CInt(res.StatusCode)} body={Truncar(body, 200)}")
                    Return lista
                End If
                Using doc As JsonDocument = JsonDocument.Parse(body)
                    Dim dataEl As JsonElement = Nothing
                    ' Same unwrapping as the categories call: a root array or a "data" array, and
                    ' any other shape yields an empty list.
                    If doc.RootElement.ValueKind <> JsonValueKind.Object OrElse Not doc.RootElement.TryGetProperty("data", dataEl) Then dataEl = doc.RootElement
                    If dataEl.ValueKind <> JsonValueKind.Array Then Return lista
                    For Each el As JsonElement In dataEl.EnumerateArray()
                        If el.ValueKind <> JsonValueKind.Object Then Continue For
                        lista.Add(New UsuarioColaborador() With {
                            .Id = LeerString(el, "uid", LeerString(el, "id", "")),
                            .Nombre = LeerString(el, "nombre", LeerString(el, "name", "")),
                            .GrupoConteoId = LeerIntNullable(el, "grupoConteoId"),
                            .GrupoConteoNombre = LeerString(el, "grupoConteoNombre", ""),
                            .GrupoConteoReemplazoId = LeerIntNullable(el, "grupoConteoReemplazoId"),
                            .GrupoConteoReemplazoNombre = LeerString(el, "grupoConteoReemplazoNombre", "")
                        })
                    Next
                End Using
            End Using
        Catch ex As Exception
            ' As with the groups list, entries parsed before an exception are still returned.
            Log.Warn($"VerificacionConfigV12ApiClient.ListarUsuariosColaboradoresAsync: {ex.Message}")
        End Try
        Return lista
    End Function

End Class
