' Wraps the server's category endpoints for three kinds of entry (seccion, categoria, grupo):
' listing by kind, fetching one, creating or updating, and deleting. One shared instance is
' exposed through Instance, and each call asks CallaviaApiAuthHelper for the base URL, the
' business id and a fresh authorised HttpClient. Responses are parsed with System.Text.Json, and
' DeserializarCategoria with its Leer helpers turns each JSON object into a CategoriaItem.
' Failures are never thrown to the caller: each method returns an empty list, 0, False or Nothing.
' Option Compare Text makes string comparisons with = and Select Case case-insensitive in this
' file.
Option Compare Text

''' <summary>
''' Cliente REST para Secciones / Categorias / Grupos en /api/v1/categorias.
''' Singleton thread-safe, HttpClient fresco por request via CallaviaApiAuthHelper,
''' respuestas JSON con envelope "data".
''' </summary>
Public NotInheritable Class CategoriasApiClient

    ''' <summary>
    ''' Holds the single instance, which is created lazily on the first read of Instance and shared
    ''' by every caller after that.
    ''' </summary>
    Private Shared _instance As CategoriasApiClient
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As CategoriasApiClient
        Get
            ' The outer check skips the lock once the instance exists, so later reads never take
            ' the lock.
            If _instance Is Nothing Then
                SyncLock _lock
                    ' A second check inside the lock means two threads that both passed the outer
                    ' check still construct only one instance.
                    If _instance Is Nothing Then
                        _instance = New CategoriasApiClient()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing for anything that is not a JSON object, so callers can skip it. Missing or
    ''' null fields fall back to defaults: {"id":5,"nombre":"Bebidas"} gives Rol Seccion, OrdenUx 99
    ''' and Activo True.
    ''' </summary>
    Private Function DeserializarCategoria(el As System.Text.Json.JsonElement) As CategoriaItem
        If el.ValueKind <> System.Text.Json.JsonValueKind.Object Then Return Nothing
        Return New CategoriaItem With {
            .Id = LeerInt(el, "id", 0),
            .Nombre = LeerString(el, "nombre", ""),
            .Rol = RolFromString(LeerString(el, "rol", "seccion")),
            .Tipo = LeerString(el, "tipo", Nothing),
            .Impresora = LeerString(el, "impresora", Nothing),
            .OrdenUx = LeerInt(el, "ordenUx", 99),
            .Color = LeerString(el, "color", Nothing),
            .Icono = LeerString(el, "icono", Nothing),
            .Activo = LeerBool(el, "activo", True)
        }
    End Function

    ''' <summary>
    ''' Any value other than Seccion or Categoria, including an undefined enum value, is sent as
    ''' "grupo".
    ''' </summary>
    Private Shared Function RolToString(r As CategoriaRol) As String
        Select Case r
            Case CategoriaRol.Seccion : Return "seccion"
            Case CategoriaRol.Categoria : Return "categoria"
            Case Else : Return "grupo"
        End Select
    End Function

    ''' <summary>
    ''' Unknown, empty or null text maps to Seccion. Input is trimmed and lowercased first, so "
    ''' Grupo " gives Grupo.
    ''' </summary>
    Private Shared Function RolFromString(s As String) As CategoriaRol
        Select Case (If(s, "")).Trim().ToLowerInvariant()
            Case "categoria" : Return CategoriaRol.Categoria
            Case "grupo" : Return CategoriaRol.Grupo
            Case Else : Return CategoriaRol.Seccion
        End Select
    End Function

    Private Shared Function LeerString(el As System.Text.Json.JsonElement, prop As String, def As String) As String
        Dim v As New System.Text.Json.JsonElement()
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = System.Text.Json.JsonValueKind.Null Then Return def
        ' Non-string values come back as their JSON text, so "impresora": 3 gives "3", and an
        ' object or array gives its raw JSON.
        If v.ValueKind = System.Text.Json.JsonValueKind.String Then Return v.GetString()
        Return v.ToString()
    End Function

    Private Shared Function LeerInt(el As System.Text.Json.JsonElement, prop As String, def As Integer) As Integer
        Dim v As New System.Text.Json.JsonElement()
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = System.Text.Json.JsonValueKind.Null Then Return def
        Dim r As Integer = def
        ' A quoted number such as "7" is not a JSON Number, so it falls through to
        ' Integer.TryParse below and gives 7.
        If v.ValueKind = System.Text.Json.JsonValueKind.Number AndAlso v.TryGetInt32(r) Then Return r
        ' If the number does not fit Int32, or the text does not parse, def is returned.
        ' For example, 3.5 or "abc" gives def.
        If Integer.TryParse(v.ToString(), r) Then Return r
        Return def
    End Function

    ''' <summary>
    ''' JSON numbers are not read as booleans: 1 or 0 become the text "1" or "0", which
    ''' Boolean.TryParse rejects, so def is returned.
    ''' </summary>
    Private Shared Function LeerBool(el As System.Text.Json.JsonElement, prop As String, def As Boolean) As Boolean
        Dim v As New System.Text.Json.JsonElement()
        If Not el.TryGetProperty(prop, v) Then Return def
        If v.ValueKind = System.Text.Json.JsonValueKind.True Then Return True
        If v.ValueKind = System.Text.Json.JsonValueKind.False Then Return False
        Dim r As Boolean = def
        ' A failed Boolean.TryParse gives def, so null or unrecognised text gives def.
        ' The text "true" in any casing gives True.
        If Boolean.TryParse(v.ToString(), r) Then Return r
        Return def
    End Function

    Private Shared Function Truncar(s As String, max As Integer) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return If(s.Length > max, s.Substring(0, max) + "...", s)
    End Function

    ''' <summary>
    ''' Returns an empty list when the configuration is missing, no client is available, the status
    ''' is not a success, or anything throws.
    ''' </summary>
    Public Async Function ListarAsync(rol As CategoriaRol) As Task(Of List(Of CategoriaItem))
        Dim salida As New List(Of CategoriaItem)
        Try
            Dim baseUrl = CallaviaApiAuthHelper.GetApiBaseUrl()
            Dim businessId = CallaviaApiAuthHelper.GetBusinessId()
            ' Both values are needed here, because the list is filtered by businessId in the query
            ' string.
            If String.IsNullOrWhiteSpace(baseUrl) OrElse String.IsNullOrWhiteSpace(businessId) Then
                Return salida
            End If
            Using http = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If http Is Nothing Then Return salida
                ' The business id is escaped so characters such as & or spaces cannot break the
                ' query string. The role goes through RolToString.
                Dim url = CallaviaApiAuthHelper.BuildUrl(baseUrl, $"/api/v1/categorias?businessId={System.Uri.EscapeDataString(businessId)}&rol={RolToString(rol)}")
                Dim resp = Await http.GetAsync(url)
                Dim body = Await resp.Content.ReadAsStringAsync()
                If Not resp.IsSuccessStatusCode Then Return salida
                Using doc = System.Text.Json.JsonDocument.Parse(body)
                    Dim data As New System.Text.Json.JsonElement()
                    ' The ValueKind check comes first because TryGetProperty throws on a
                    ' non-object root, which lets a bare JSON array be used directly as the data.
                    If doc.RootElement.ValueKind <> System.Text.Json.JsonValueKind.Object OrElse Not doc.RootElement.TryGetProperty("data", data) Then
                        data = doc.RootElement
                    End If
                    ' A data value that is not an array yields an empty list. Array entries that
                    ' are not objects are skipped.
                    If data.ValueKind = System.Text.Json.JsonValueKind.Array Then
                        For Each e In data.EnumerateArray()
                            Dim it = DeserializarCategoria(e)
                            If it IsNot Nothing Then salida.Add(it)
                        Next
                    End If
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return salida
    End Function

    ''' <summary>
    ''' Returns the id of the saved record, or 0 when the item is null, has a blank Nombre, or the
    ''' request fails.
    ''' </summary>
    Public Async Function GuardarAsync(item As CategoriaItem) As Task(Of Integer)
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Nombre) Then Return 0
        Try
            Dim baseUrl = CallaviaApiAuthHelper.GetApiBaseUrl()
            Dim businessId = CallaviaApiAuthHelper.GetBusinessId()
            If String.IsNullOrWhiteSpace(baseUrl) OrElse String.IsNullOrWhiteSpace(businessId) Then Return 0
            Using http = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If http Is Nothing Then Return 0
                ' A positive Id means an existing record and selects PATCH. Zero or a negative Id
                ' selects POST.
                Dim esUpdate = item.Id > 0
                Dim payload As New Dictionary(Of String, Object)
                payload("nombre") = item.Nombre
                ' businessId and rol are sent only on create, so an update never changes the owner
                ' or the kind of an entry.
                If Not esUpdate Then
                    payload("businessId") = businessId
                    payload("rol") = RolToString(item.Rol)
                End If
                If Not String.IsNullOrWhiteSpace(item.Tipo) Then payload("tipo") = item.Tipo
                If Not String.IsNullOrWhiteSpace(item.Impresora) Then payload("impresora") = item.Impresora
                ' Blank optional text fields are left out of the payload, while ordenUx is always
                ' sent. Activo is not sent at all.
                payload("ordenUx") = item.OrdenUx
                If Not String.IsNullOrWhiteSpace(item.Color) Then payload("color") = item.Color
                If Not String.IsNullOrWhiteSpace(item.Icono) Then payload("icono") = item.Icono

                Dim json = System.Text.Json.JsonSerializer.Serialize(payload)
                Dim content = New System.Net.Http.StringContent(json, System.Text.Encoding.UTF8, "application/json")
                Dim resp As System.Net.Http.HttpResponseMessage
                If esUpdate Then
                    Dim url = CallaviaApiAuthHelper.BuildUrl(baseUrl, $"/api/v1/categorias/{item.Id}")
                    Dim req As New System.Net.Http.HttpRequestMessage(New System.Net.Http.HttpMethod("PATCH"), url) With {.Content = content}
                    resp = Await http.SendAsync(req)
                Else
                    Dim url = CallaviaApiAuthHelper.BuildUrl(baseUrl, "/api/v1/categorias")
                    resp = Await http.PostAsync(url, content)
                End If
                Dim body = Await resp.Content.ReadAsStringAsync()
                If Not resp.IsSuccessStatusCode Then
                    Return 0
                End If
                Using doc = System.Text.Json.JsonDocument.Parse(body)
                    Dim data As New System.Text.Json.JsonElement()
                    ' Unlike ListarAsync there is no object check here. An empty body, non-JSON
                    ' text or a non-object root makes Parse or TryGetProperty throw, and the catch
                    ' turns that into 0.
                    If Not doc.RootElement.TryGetProperty("data", data) Then data = doc.RootElement
                    Dim resultado = DeserializarCategoria(data)
                    ' For a response of {"data":{"id":42}} this returns 42. If data is not an
                    ' object, item.Id is returned instead, which is 0 or less for a create.
                    Return If(resultado IsNot Nothing, resultado.Id, item.Id)
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Only the base URL is required, because the id alone identifies the record. Any non-success
    ''' status or exception gives False.
    ''' </summary>
    Public Async Function EliminarAsync(id As Integer) As Task(Of Boolean)
        If id <= 0 Then Return False
        Try
            Dim baseUrl = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(baseUrl) Then Return False
            Using http = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If http Is Nothing Then Return False
                Dim url = CallaviaApiAuthHelper.BuildUrl(baseUrl, $"/api/v1/categorias/{id}")
                Dim resp = Await http.DeleteAsync(url)
                If Not resp.IsSuccessStatusCode Then
                    Dim b = Await resp.Content.ReadAsStringAsync()
                    Return False
                End If
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive id, a non-success status, or any exception.
    ''' </summary>
    Public Async Function ObtenerAsync(id As Integer) As Task(Of CategoriaItem)
        If id <= 0 Then Return Nothing
        Try
            Dim baseUrl = CallaviaApiAuthHelper.GetApiBaseUrl()
            If String.IsNullOrWhiteSpace(baseUrl) Then Return Nothing
            Using http = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If http Is Nothing Then Return Nothing
                Dim url = CallaviaApiAuthHelper.BuildUrl(baseUrl, $"/api/v1/categorias/{id}")
                Dim resp = Await http.GetAsync(url)
                Dim body = Await resp.Content.ReadAsStringAsync()
                If Not resp.IsSuccessStatusCode Then Return Nothing
                Using doc = System.Text.Json.JsonDocument.Parse(body)
                    Dim el As New System.Text.Json.JsonElement()
                    ' Accepts both an enveloped {"data":{...}} and a bare object. A non-object
                    ' root throws here and is caught as Nothing.
                    If Not doc.RootElement.TryGetProperty("data", el) Then el = doc.RootElement
                    Return DeserializarCategoria(el)
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
