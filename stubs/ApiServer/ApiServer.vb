' Stand-in for the vendor's HTTP API (licence, business setup, panel sign-in, desktop sync, training,
' categories, count sessions, cash counts, error reports, updates) and for the local Callavia Agent.
' Everything it keeps is in one JSON data file, read again on every request.
' Uso: ApiServer.exe [archivo de datos] [puerto API] [puerto agente]
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Serves HTTP on two local ports: requests on the agent port get a small set of agent replies, and
''' all others are routed by method and path segments to API handlers. Each request runs on a
''' thread-pool worker. API handlers work under one lock that reloads the whole JSON data file and
''' rewrites it only if its serialized text changed. A token maps to a business through a business's
''' webToken or the file's tokens map, and the sync, learning, categorias, businesses and usuarios
''' routes answer 401 without one. License validation always answers 403.
''' </summary>
Module ApiServer

    Private _archivo As String
    Private _puertoAgente As Integer
    Private ReadOnly _lock As New Object()

    Private Class Respuesta
        Public Estado As Integer
        Public Cuerpo As String
        Public Tipo As String = "application/json"
    End Class

    Sub Main(args As String())
        _archivo = Path.GetFullPath(If(args.Length > 0, args(0), "apiserver-data.json"))
        Dim puertoApi = If(args.Length > 1, CInt(args(1)), 5258)
        _puertoAgente = If(args.Length > 2, CInt(args(2)), 3000)
        If Not File.Exists(_archivo) Then
            Guardar(JObject.Parse("{""businesses"":[],""users"":[],""inbox"":[],""sync"":[],""capacitacion"":{},""colaboradores"":[],""insumosConfig"":[],""categorias"":[],""versiones"":{}}"))
        End If
        Dim listener As New HttpListener()
        For Each p In {puertoApi, _puertoAgente}
            listener.Prefixes.Add($"http://localhost:{p}/")
            listener.Prefixes.Add($"http://127.0.0.1:{p}/")
        Next
        listener.Start()
        Console.WriteLine($"ApiServer: API en {puertoApi}, agente en {_puertoAgente}, datos en {_archivo}")
        Do
            Dim ctx = listener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Atender(ctx))
        Loop
    End Sub

    Private Sub Atender(ctx As HttpListenerContext)
        Dim r As Respuesta
        Try
            Dim req = ctx.Request
            Dim cuerpo As String
            Using lector As New StreamReader(req.InputStream, Encoding.UTF8)
                cuerpo = lector.ReadToEnd()
            End Using
            Dim body = If(String.IsNullOrWhiteSpace(cuerpo), New JObject(), TryCast(Parse(cuerpo), JObject))
            If body Is Nothing Then
                r = Json(400, New With {.mensaje = "Se esperaba un objeto JSON"})
            ElseIf req.LocalEndPoint.Port = _puertoAgente Then
                r = Agente(req.HttpMethod & " " & req.Url.AbsolutePath.ToLowerInvariant(), body)
            Else
                Dim s = req.Url.AbsolutePath.Trim("/"c).Split("/"c).Select(Function(x) Uri.UnescapeDataString(x)).ToArray()
                Dim auth = If(req.Headers("Authorization"), "")
                Dim token = If(auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase), auth.Substring(7).Trim(), "")
                SyncLock _lock
                    Dim datos = Cargar()
                    Dim antes = datos.ToString(Formatting.None)
                    r = Api(datos, req.HttpMethod, s, req.QueryString, token, body)
                    If datos.ToString(Formatting.None) <> antes Then Guardar(datos)
                End SyncLock
            End If
        Catch ex As Exception
            r = Json(500, New With {.mensaje = ex.Message})
        End Try
        Console.WriteLine($"{ctx.Request.HttpMethod} {ctx.Request.Url.PathAndQuery} -> {r.Estado}")
        Try
            Dim bytes = Encoding.UTF8.GetBytes(r.Cuerpo)
            ctx.Response.StatusCode = r.Estado
            ctx.Response.ContentType = r.Tipo & "; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
            ' El cliente ya cerró la conexión.
        End Try
    End Sub

    Private Function Api(d As JObject, metodo As String, s As String(), q As Specialized.NameValueCollection, token As String, body As JObject) As Respuesta
        Dim ruta = String.Join("/", s).ToLowerInvariant()
        Dim n = s.Length
        Dim neg = NegocioDelToken(d, token)

        If metodo = "GET" AndAlso (ruta = "health" OrElse ruta = "api/health") Then Return Json(200, New With {.status = "ok"})

        ' Ninguna licencia se concede.
        If metodo = "POST" AndAlso ruta = "api/v1/license/validate" Then
            Return Json(403, New With {.error = "subscription_not_authorized", .message = "Suscripción no autorizada"})
        End If

        If metodo = "GET" AndAlso n = 5 AndAlso ruta.StartsWith("api/v1/license/business-setup/") Then
            Dim b = Lista(d, "businesses").FirstOrDefault(Function(x) Str(x, "installationCode") = s(4) OrElse Str(x, "businessId") = s(4))
            If b Is Nothing Then Return Json(404, New With {.mensaje = "Código no encontrado"})
            Dim copia = CType(b.DeepClone(), JObject)
            copia.Remove("installationCode")
            Return Json(200, copia)
        End If

        If metodo = "POST" AndAlso ruta = "api/auth/login" Then
            Dim u = Lista(d, "users").FirstOrDefault(Function(x) Str(body, "password") <> "" AndAlso
                Igual(Str(x, "email"), Str(body, "email")) AndAlso Str(x, "password") = Str(body, "password"))
            If u Is Nothing Then Return Json(401, New With {.mensaje = "Credenciales inválidas"})
            Dim bid = Str(u, "businessId")
            Return Json(200, New With {.token = NuevoToken(d, bid, Str(u, "email")), .businessId = bid, .negocioId = bid})
        End If

        If metodo = "POST" AndAlso ruta = "api/v1/license/auth-token" Then
            Dim empresa = Str(body, "empresa")
            Dim b = Lista(d, "businesses").FirstOrDefault(Function(x) empresa <> "" AndAlso
                (Igual(Str(x, "displayName"), empresa) OrElse Igual(Str(x, "legalName"), empresa)))
            If b Is Nothing OrElse Str(body, "fingerprint") = "" Then Return Json(401, New With {.message = "Empresa no registrada"})
            Dim bid = Str(b, "businessId")
            Return Json(200, New With {.token = NuevoToken(d, bid, "equipo:" & Str(body, "fingerprint")), .businessId = bid})
        End If

        If metodo = "GET" AndAlso ruta = "api/v1/version/stable" Then
            Dim v = Mapa(d, "versiones")(If(q("app"), ""))
            If v Is Nothing Then Return Json(404, New With {.mensaje = "Sin versión publicada"})
            Return Json(200, v)
        End If

        If metodo = "POST" AndAlso ruta = "api/diagnostics/error-report" Then
            Agregar(Lista(d, "errorReports"), body)
            Return Json(200, New With {.recibido = True})
        End If

        If metodo = "POST" AndAlso ruta = "api/arqueos" Then
            Dim id = Guid.NewGuid().ToString("N")
            body("id") = id
            Agregar(Lista(d, "arqueos"), body)
            Return Json(200, New With {.success = True, .guardado_postgres = True, .id = id, .mensaje = "Arqueo guardado exitosamente"})
        End If

        If ruta.StartsWith("api/inventario/") Then Return Inventario(d, metodo, s, q, neg, body)

        ' Lo que sigue pide el Webhook_Token del negocio o un token emitido arriba.
        If Not {"api/v1/sync/", "api/sync/", "api/v1/learning/", "api/v1/categorias", "api/v1/businesses/", "api/v1/usuarios"}.Any(Function(p) ruta.StartsWith(p)) Then
            Return Json(404, New With {.mensaje = "Ruta no encontrada"})
        End If
        If neg Is Nothing Then Return Json(401, New With {.mensaje = "Token inválido o ausente"})
        Dim bidQ = If(q("business_id"), q("businessId"))
        Dim prohibido = Json(403, New With {.mensaje = "El token no corresponde a este negocio"})
        Dim noExiste = Json(404, New With {.mensaje = "No encontrado"})

        If metodo = "GET" AndAlso ruta = "api/v1/sync/desktop/inbox" Then
            If Not Igual(bidQ, neg) Then Return prohibido
            Dim desde = If(q("since"), "")
            Dim items = Lista(d, "inbox").Where(Function(x) Igual(Str(x, "businessId"), neg) AndAlso Str(x, "acked_at") = "" AndAlso
                (desde = "" OrElse String.CompareOrdinal(Str(x, "created_at"), desde) > 0)).ToList()
            Dim ultimo = items.Select(Function(x) Str(x, "created_at")).Concat({desde}).OrderBy(Function(x) x, StringComparer.Ordinal).Last()
            Return Json(200, New With {.data = New With {.items = items, .lastTimestamp = ultimo}})
        End If

        If metodo = "POST" AndAlso n = 7 AndAlso ruta.StartsWith("api/v1/sync/desktop/inbox/") AndAlso s(6).ToLowerInvariant() = "ack" Then
            Dim it = Lista(d, "inbox").FirstOrDefault(Function(x) Igual(Str(x, "businessId"), neg) AndAlso
                (Str(x, "sync_id") = s(5) OrElse Str(x("payload"), "sync_id") = s(5)))
            If it Is Nothing Then Return noExiste
            it("acked_at") = Ahora()
            Return Json(200, New With {.ok = True})
        End If

        If metodo = "POST" AndAlso ruta = "api/sync/upload" Then
            Dim bid = Str(body, "business_id")
            If Not Igual(bid, neg) Then Return prohibido
            Dim tabla = Str(body, "table")
            Dim filas = If(TryCast(body("rows"), JArray), New JArray())
            Dim sync = Lista(d, "sync")
            Dim previas = sync.Where(Function(x) Igual(Str(x, "table"), tabla) AndAlso Igual(Str(x, "businessId"), bid)).
                GroupBy(Function(x) Str(x, "rowId")).ToDictionary(Function(g) g.Key, Function(g) g.First())
            For Each fila In filas
                Dim clave = {"sync_id", "sync_uuid", "id"}.Select(Function(k) Str(fila, k)).FirstOrDefault(Function(v) v <> "")
                If clave IsNot Nothing AndAlso previas.ContainsKey(clave) Then previas(clave).Remove()
                Dim nueva = JObject.FromObject(New With {.table = tabla, .businessId = bid, .rowId = If(clave, Guid.NewGuid().ToString("N")), .data = fila, .updatedAt = Ahora()})
                sync.Add(nueva)
                If clave IsNot Nothing Then previas(clave) = nueva
            Next
            Return Json(200, New With {.success = True, .table = tabla, .received = filas.Count})
        End If

        If metodo = "GET" AndAlso n = 3 AndAlso ruta.StartsWith("api/sync/") Then
            If Not Igual(bidQ, neg) Then Return prohibido
            Dim tam As Integer
            If Not Integer.TryParse(q("pageSize"), tam) Then tam = 50
            Dim items = Lista(d, "sync").Where(Function(x) Igual(Str(x, "table"), s(2)) AndAlso Igual(Str(x, "businessId"), neg)).
                Take(tam).Select(Function(x) New With {.rowId = Str(x, "rowId"), .data = x("data")})
            Return Json(200, New With {.data = New With {.items = items}})
        End If

        If metodo = "GET" AndAlso ruta = "api/v1/sync/desktop/capacitacion" Then
            If Not Igual(bidQ, neg) Then Return prohibido
            Return Json(200, If(Mapa(d, "capacitacion")(neg), New JObject()))
        End If

        If metodo = "POST" AndAlso ruta = "api/v1/learning/progress" Then
            If Str(body, "businessId") = "" Then body("businessId") = neg
            Agregar(Lista(d, "learningProgress"), body)
            Return Json(200, New With {.ok = True})
        End If

        If metodo = "GET" AndAlso ruta = "api/v1/sync/desktop/colaboradores" Then
            If Not Igual(bidQ, neg) Then Return prohibido
            Dim todos = Colaboradores(d, neg).Where(Function(x) q("include_inactive") = "true" OrElse Not Igual(Str(x, "estado"), "inactivo")).ToList()
            Dim desde, limite As Integer
            Integer.TryParse(q("cursor"), desde)
            If Not Integer.TryParse(q("limit"), limite) OrElse limite <= 0 Then limite = 500
            Dim hayMas = desde + limite < todos.Count
            Dim items = todos.Skip(desde).Take(limite).Select(Function(x) New With {
                .id = Str(x, "id"), .documento = Str(x, "documento"), .nombre_completo = Str(x, "nombre_completo"),
                .cargo = Str(x, "cargo"), .telefono = Str(x, "telefono"), .pin_hash = Str(x, "pin_hash"), .estado = Str(x, "estado"),
                .grupo_conteo_nombre = NombreCategoria(d, x("grupoConteoId")),
                .grupo_conteo_reemplazo_nombre = NombreCategoria(d, x("grupoConteoReemplazoId"))})
            Return Json(200, New With {.items = items, .has_more = hayMas, .next_cursor = If(hayMas, CStr(desde + limite), "")})
        End If

        If metodo = "GET" AndAlso ruta = "api/v1/sync/desktop/insumos-config" Then
            If Not Igual(bidQ, neg) Then Return prohibido
            Dim insumos = Lista(d, "insumosConfig").Where(Function(x) Igual(Str(x, "businessId"), neg)).Select(Function(x) New With {
                .sync_uuid = Str(x, "sync_uuid"), .cantidad_por_unidad = x("cantidad_por_unidad"),
                .umbral_discrepancia_cantidad = x("umbral_discrepancia_cantidad"), .unidad_conteo = x("unidad_conteo"),
                .sub_estados_config = x("sub_estados_config"), .grupo_id = x("grupo_id")})
            Return Json(200, New With {.insumos = insumos})
        End If

        If ruta = "api/v1/categorias" Then
            Dim cats = Lista(d, "categorias")
            If metodo = "GET" Then
                If Not Igual(bidQ, neg) Then Return prohibido
                Dim rol = q("rol")
                Return Json(200, cats.Where(Function(x) Igual(Str(x, "businessId"), neg) AndAlso (String.IsNullOrEmpty(rol) OrElse Igual(Str(x, "rol"), rol))))
            End If
            If metodo = "POST" Then
                If Not Igual(Str(body, "businessId"), neg) Then Return prohibido
                If Str(body, "nombre").Trim() = "" Then Return Json(400, New With {.mensaje = "nombre es obligatorio"})
                Dim nueva = CType(body.DeepClone(), JObject)
                nueva("id") = If(cats.Any(), cats.Max(Function(x) CInt(Val(Str(x, "id")))), 0) + 1
                If nueva("activo") Is Nothing Then nueva("activo") = True
                cats.Add(nueva)
                Return Json(201, nueva)
            End If
        End If

        If n = 4 AndAlso ruta.StartsWith("api/v1/categorias/") Then
            Dim cat = Lista(d, "categorias").FirstOrDefault(Function(x) Str(x, "id") = s(3) AndAlso Igual(Str(x, "businessId"), neg))
            If cat Is Nothing Then Return noExiste
            Select Case metodo
                Case "GET"
                    Return Json(200, cat)
                Case "PATCH"
                    For Each p In body.Properties().Where(Function(x) x.Name <> "id" AndAlso x.Name <> "businessId")
                        cat(p.Name) = p.Value
                    Next
                    Return Json(200, cat)
                Case "DELETE"
                    cat.Remove()
                    Return Json(200, New With {.ok = True})
            End Select
        End If

        If n = 5 AndAlso ruta.StartsWith("api/v1/businesses/") AndAlso ruta.EndsWith("/verificacion-config") Then
            If Not Igual(s(3), neg) Then Return prohibido
            Dim b = Lista(d, "businesses").FirstOrDefault(Function(x) Str(x, "businessId") = s(3))
            If b Is Nothing Then Return noExiste
            If metodo = "PATCH" Then b("tipoConteo") = Str(body, "tipoConteo")
            Return Json(200, New With {.tipoConteo = If(Str(b, "tipoConteo") = "", "total", Str(b, "tipoConteo"))})
        End If

        If metodo = "GET" AndAlso ruta = "api/v1/usuarios" Then
            If Not Igual(bidQ, neg) Then Return prohibido
            Return Json(200, Colaboradores(d, neg).Select(Function(x) New With {
                .uid = Str(x, "id"), .nombre = Str(x, "nombre_completo"),
                .grupoConteoId = x("grupoConteoId"), .grupoConteoNombre = NombreCategoria(d, x("grupoConteoId")),
                .grupoConteoReemplazoId = x("grupoConteoReemplazoId"), .grupoConteoReemplazoNombre = NombreCategoria(d, x("grupoConteoReemplazoId"))}))
        End If

        If metodo = "PATCH" AndAlso n = 5 AndAlso ruta.StartsWith("api/v1/usuarios/") AndAlso ruta.EndsWith("/grupo-conteo") Then
            Dim c = Colaboradores(d, neg).FirstOrDefault(Function(x) Str(x, "id") = s(3))
            If c Is Nothing Then Return noExiste
            c("grupoConteoId") = body("grupoConteoId")
            c("grupoConteoReemplazoId") = body("grupoConteoReemplazoId")
            Return Json(200, New With {.ok = True})
        End If

        Return Json(404, New With {.mensaje = "Ruta no encontrada"})
    End Function

    ' Sesiones de conteo de inventario (pantalla de verificación heredada y su página web de conteo).
    Private Function Inventario(d As JObject, metodo As String, s As String(), q As Specialized.NameValueCollection, neg As String, body As JObject) As Respuesta
        Dim ruta = String.Join("/", s).ToLowerInvariant()
        Dim n = s.Length
        Dim sesiones = Lista(d, "sesiones")
        ' Crear, borrar, listar y marcar llegan con el token del negocio.
        If neg Is Nothing AndAlso (metodo = "POST" OrElse metodo = "DELETE" OrElse ruta.StartsWith("api/inventario/negocio/")) Then
            Return Json(401, New With {.mensaje = "Token inválido o ausente"})
        End If

        If metodo = "GET" AndAlso ruta = "api/inventario/verificar-duplicado" Then
            Dim hoy = DateTime.Now.ToString("yyyy-MM-dd")
            Dim dup = sesiones.FirstOrDefault(Function(x) Igual(Str(x, "businessId"), q("businessId")) AndAlso Igual(Str(x, "tipo"), q("tipo")) AndAlso
                Igual(Str(x, "grupo"), q("grupo")) AndAlso Str(x, "descargado") <> "true" AndAlso Str(x, "fechaCreacion").StartsWith(hoy) AndAlso
                Not Igual(Str(x, "estado"), "Completado"))
            If dup Is Nothing Then Return Json(200, New With {.existeDuplicado = False})
            Return Json(200, New With {.existeDuplicado = True, .sesion = dup})
        End If

        If metodo = "POST" AndAlso ruta = "api/inventario/sesion" Then
            If Str(body, "businessId") = "" Then Return Json(400, New With {.mensaje = "businessId es obligatorio", .tipo = "ErrorDeValidacion"})
            If Not Igual(Str(body, "businessId"), neg) Then Return Json(403, New With {.mensaje = "El token no corresponde a este negocio"})
            Dim nueva = CType(body.DeepClone(), JObject)
            nueva("sesionId") = Guid.NewGuid().ToString("N")
            nueva("fechaCreacion") = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")
            If Str(nueva, "estado") = "" Then nueva("estado") = "Pendiente"
            nueva("descargado") = False
            sesiones.Add(nueva)
            Return Json(201, New With {.sesionId = Str(nueva, "sesionId"), .estado = Str(nueva, "estado"), .mensaje = "Sesión creada exitosamente"})
        End If

        If metodo = "GET" AndAlso n = 5 AndAlso s(2).ToLowerInvariant() = "negocio" AndAlso s(4).ToLowerInvariant() = "sesiones" Then
            If Not Igual(s(3), neg) Then Return Json(403, New With {.mensaje = "El token no corresponde a este negocio"})
            Dim limite As Integer
            If Not Integer.TryParse(q("limite"), limite) Then limite = 50
            Return Json(200, New With {.sesiones = sesiones.Where(Function(x) Igual(Str(x, "businessId"), s(3)) AndAlso
                (q("soloDisponibles") <> "true" OrElse Str(x, "descargado") <> "true")).Take(limite)})
        End If

        Dim sesion = If(n >= 4 AndAlso s(2).ToLowerInvariant() = "sesion", sesiones.FirstOrDefault(Function(x) Str(x, "sesionId") = s(3)), Nothing)
        If sesion Is Nothing Then Return Json(404, New With {.mensaje = "Sesión no encontrada"})
        If neg IsNot Nothing AndAlso Not Igual(Str(sesion, "businessId"), neg) Then Return Json(403, New With {.mensaje = "El token no corresponde a este negocio"})
        Dim insumos = If(TryCast(sesion("insumos"), JArray), New JArray())
        Dim accion = If(n >= 5, s(4).ToLowerInvariant(), "")

        If metodo = "GET" AndAlso n = 4 Then Return Json(200, sesion)
        If metodo = "DELETE" AndAlso n = 4 Then
            sesion.Remove()
            Return Json(200, New With {.mensaje = "Sesión eliminada exitosamente"})
        End If
        If metodo = "POST" AndAlso n = 5 AndAlso accion = "marcar-descargada" Then
            sesion("descargado") = True
            sesion("fechaDescarga") = Ahora()
            Return Json(200, New With {.mensaje = "Sesión marcada como descargada"})
        End If
        If metodo = "PUT" AndAlso n = 6 AndAlso accion = "insumo" Then
            Dim ins = insumos.FirstOrDefault(Function(x) Igual(Str(x, "insumo"), s(5)))
            If ins Is Nothing Then Return Json(404, New With {.mensaje = "Insumo no encontrado en la sesión"})
            If body("cantidad") Is Nothing Then Return Json(400, New With {.mensaje = "cantidad es obligatoria", .tipo = "ErrorDeValidacion"})
            ins("cantidadContada") = body("cantidad")
            If body("observaciones") IsNot Nothing Then ins("observaciones") = body("observaciones")
            sesion("estado") = If(insumos.All(Function(x) x("cantidadContada") IsNot Nothing), "Completado", "En_Proceso")
            Return Json(200, New With {.mensaje = "Conteo registrado exitosamente"})
        End If
        If metodo = "GET" AndAlso n = 5 AndAlso accion = "resultados" Then
            Dim difs = insumos.Where(Function(x) x("cantidadContada") IsNot Nothing).Select(Function(x) New With {
                .insumo = Str(x, "insumo"), .grupo = Str(x, "grupo"), .inventarioSistema = x("inventarioSistema"),
                .cantidadContada = x("cantidadContada"), .diferencia = Val(Str(x, "cantidadContada")) - Val(Str(x, "inventarioSistema"))}).ToList()
            Return Json(200, New With {
                .sesion = New With {.sesionId = Str(sesion, "sesionId"), .businessId = Str(sesion, "businessId"), .usuario = Str(sesion, "usuario"),
                                    .estado = Str(sesion, "estado"), .fechaCreacion = Str(sesion, "fechaCreacion")},
                .estado = Str(sesion, "estado"), .diferencias = difs,
                .resumen = New With {.insumosTotales = insumos.Count, .insumosContados = difs.Count, .conDiferencia = difs.Where(Function(x) x.diferencia <> 0).Count()}})
        End If
        Return Json(404, New With {.mensaje = "Ruta no encontrada"})
    End Function

    ' Callavia Agent: responde su estado y acusa recibo de lo que se le manda.
    Private Function Agente(ruta As String, body As JObject) As Respuesta
        Select Case ruta
            Case "GET /health"
                Return Json(200, New With {.status = "ok"})
            Case "GET /api/status"
                Return Json(200, New With {.status = "ok", .agente = "Callavia Agent (sustituto local)"})
            Case "POST /api/command"
                Return Texto($"Comando recibido: {Str(body, "command")} {body("parameters")?.ToString(Formatting.None)}")
            Case "POST /api/task"
                Return Texto($"Tarea recibida: {Str(body, "task")} {body("data")?.ToString(Formatting.None)}")
        End Select
        Return Json(404, New With {.mensaje = "Ruta no encontrada"})
    End Function

    ' ---- datos ----

    Private Function Parse(texto As String) As JToken
        Using lector As New JsonTextReader(New StringReader(texto)) With {.DateParseHandling = DateParseHandling.None}
            Return JToken.ReadFrom(lector)
        End Using
    End Function

    Private Function Cargar() As JObject
        Return CType(Parse(File.ReadAllText(_archivo, Encoding.UTF8)), JObject)
    End Function

    ' Se escribe aparte y se reemplaza de una vez: quien lee el archivo nunca lo ve a medio escribir.
    Private Sub Guardar(d As JObject)
        File.WriteAllText(_archivo & ".tmp", d.ToString(Formatting.Indented), New UTF8Encoding(False))
        If File.Exists(_archivo) Then File.Replace(_archivo & ".tmp", _archivo, Nothing) Else File.Move(_archivo & ".tmp", _archivo)
    End Sub

    Private Function Lista(d As JObject, nombre As String) As JArray
        If TypeOf d(nombre) IsNot JArray Then d(nombre) = New JArray()
        Return CType(d(nombre), JArray)
    End Function

    Private Function Mapa(d As JObject, nombre As String) As JObject
        If TypeOf d(nombre) IsNot JObject Then d(nombre) = New JObject()
        Return CType(d(nombre), JObject)
    End Function

    Private Sub Agregar(lista As JArray, registro As JObject)
        registro("receivedAt") = Ahora()
        lista.Add(registro)
    End Sub

    Private Function Colaboradores(d As JObject, bid As String) As IEnumerable(Of JToken)
        Return Lista(d, "colaboradores").Where(Function(x) Igual(Str(x, "businessId"), bid))
    End Function

    Private Function NombreCategoria(d As JObject, id As JToken) As String
        Dim clave = If(id Is Nothing OrElse id.Type = JTokenType.Null, "", id.ToString())
        Return Str(Lista(d, "categorias").FirstOrDefault(Function(x) clave <> "" AndAlso Str(x, "id") = clave), "nombre")
    End Function

    ' Un token por negocio y usuario (o equipo); se guarda en "tokens" del archivo.
    Private Function NuevoToken(d As JObject, bid As String, quien As String) As String
        Dim tokens = Mapa(d, "tokens")
        Dim previo = tokens.Properties().FirstOrDefault(Function(p) Str(p.Value, "businessId") = bid AndAlso Str(p.Value, "quien") = quien)
        If previo IsNot Nothing Then Return previo.Name
        Dim nuevo = Guid.NewGuid().ToString("N")
        tokens(nuevo) = JObject.FromObject(New With {.businessId = bid, .quien = quien, .emitido = Ahora()})
        Return nuevo
    End Function

    Private Function NegocioDelToken(d As JObject, token As String) As String
        If token = "" Then Return Nothing
        Dim b = Lista(d, "businesses").FirstOrDefault(Function(x) Str(x, "webToken") = token)
        If b IsNot Nothing Then Return Str(b, "businessId")
        Dim t = If(TypeOf d("tokens") Is JObject, d("tokens")(token), Nothing)
        Return If(t Is Nothing, Nothing, Str(t, "businessId"))
    End Function

    Private Function Str(t As JToken, clave As String) As String
        Dim v = If(TypeOf t Is JObject, t(clave), Nothing)
        If v Is Nothing OrElse v.Type = JTokenType.Null Then Return ""
        Return If(v.Type = JTokenType.String, CStr(v), v.ToString(Formatting.None))
    End Function

    Private Function Igual(a As String, b As String) As Boolean
        Return Not String.IsNullOrEmpty(a) AndAlso String.Equals(a.Trim(), If(b, "").Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Ahora() As String
        Return DateTime.UtcNow.ToString("o")
    End Function

    Private Function Json(estado As Integer, cuerpo As Object) As Respuesta
        Return New Respuesta With {.Estado = estado, .Cuerpo = JsonConvert.SerializeObject(cuerpo)}
    End Function

    Private Function Texto(cuerpo As String) As Respuesta
        Return New Respuesta With {.Estado = 200, .Cuerpo = cuerpo, .Tipo = "text/plain"}
    End Function

End Module
