' Wraps inventory operations in one lazily created shared instance: GetCurrentInventory and
' GetLowStockProducts work on records built in memory, while the asynchronous session methods
' exchange JSON with an inventory REST API through UnifiedApiService, whose base URL the
' constructor sets. A caller creates a session with CrearSesionInventarioAsync and keeps the
' returned sesionId. It then uses that id to record counts with ActualizarConteoInsumoAsync and to
' read the session or its differences. Apart from Instance, the public methods catch their
' exceptions and return a default instead: an empty string, False, Nothing, an empty dictionary or
' a partial list. Option Compare Text makes = and <> on strings case-insensitive in this file.
Option Compare Text

Imports System.Text.Json

Public Class InventoryService
    ''' <summary>
    ''' Holds the single instance and is assigned only inside the lock in Instance.
    ''' </summary>
    Private Shared _instance As InventoryService
    Private ReadOnly _apiService As UnifiedApiService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As InventoryService
        Get
            ' The outer check skips locking once the instance exists; the inner check stops two
            ' threads that both passed the outer check from each building an instance.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New InventoryService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Private Sub New()
        ' Setting the base URL here changes the object returned by UnifiedApiService.Instance, so
        ' other users of that object see the same URL.
        _apiService = UnifiedApiService.Instance
        ' Obtener la URL base desde la configuración local
        Try
            Dim baseUrl = LocalConfigurationService.Instance.GetApiUrl()
            _apiService.SetBaseUrl(baseUrl)
        Catch ex As Exception
            ' En caso de error, usar URL hardcodeada como fallback
            Dim fallbackUrl = If(API_MODE = "Development", API_URL_DEVELOPMENT, "https://api.inventory-backend.example")
            ' Any exception from reading the configuration or from the first SetBaseUrl lands
            ' here; because of Option Compare Text, an API_MODE of "development" also selects the
            ' development URL. An exception thrown in this Catch escapes the constructor and
            ' surfaces from Instance.
            _apiService.SetBaseUrl(fallbackUrl)
        End Try
    End Sub

    Public Function GetCurrentInventory() As List(Of Dictionary(Of String, Object))
        ' Implementación para obtener inventario actual
        Dim products As New List(Of Dictionary(Of String, Object))
        Try
            ' Aquí iría la lógica real de obtención
            ' Por ahora devolvemos datos de ejemplo
            For i As Integer = 1 To 10
                ' Each field is derived from i; for i = 3 this gives Stock 80, Precio 1300 and
                ' Categoria "Categoría 1", because 3 Mod 3 is 0.
                Dim product As New Dictionary(Of String, Object) From {
                    {"Id", i},
                    {"Nombre", $"Producto {i}"},
                    {"Stock", 50 + (i * 10)},
                    {"StockMinimo", 20},
                    {"Precio", 1000 + (i * 100)},
                    {"Categoria", $"Categoría {(i Mod 3) + 1}"}
                }
                products.Add(product)
            Next
        Catch ex As Exception
        End Try
        ' After an exception, the list holds only the records added before it.
        Return products
    End Function

    Public Function UpdateStock(productId As Integer, newStock As Integer) As Boolean
        ' Implementación para actualizar stock
        Try
            ' Aquí iría la lógica de actualización
            ' Por ahora devolvemos éxito
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetLowStockProducts() As List(Of Dictionary(Of String, Object))
        ' Implementación para obtener productos con stock bajo
        Dim lowStockProducts As New List(Of Dictionary(Of String, Object))
        Try
            ' Filters the output of GetCurrentInventory. With its records, stock runs from 60 to
            ' 150 against a minimum of 20, so nothing qualifies.
            Dim allProducts = GetCurrentInventory()
            For Each product In allProducts
                Dim stock As Integer = CInt(product("Stock"))
                Dim minStock As Integer = CInt(product("StockMinimo"))
                ' Equality counts as low: a stock of 20 against a minimum of 20 is included.
                If stock <= minStock Then
                    lowStockProducts.Add(product)
                End If
            Next
        Catch ex As Exception
        End Try
        Return lowStockProducts
    End Function

    ' ==================== MÉTODOS DE SINCRONIZACIÓN CON WEB ====================

    ''' <summary>
    ''' Crea o actualiza una sesión de inventario con conteos físicos
    ''' </summary>
    Public Async Function CrearSesionInventarioAsync(businessId As String, usuario As String, Optional observaciones As String = "", Optional insumos As List(Of Dictionary(Of String, Object)) = Nothing) As Task(Of String)
        Try
            ' Missing arguments, an empty response, a response without sesionId and any exception
            ' all produce the same empty string.
            If String.IsNullOrEmpty(businessId) OrElse String.IsNullOrEmpty(usuario) Then Return String.Empty

            Dim payload As New Dictionary(Of String, Object) From {
                {"businessId", businessId},
                {"usuario", usuario},
                {"estado", "Pendiente"},
                {"observaciones", If(String.IsNullOrEmpty(observaciones), "", observaciones)}
            }

            If insumos IsNot Nothing AndAlso insumos.Count > 0 Then
                Dim insumosList As New List(Of Dictionary(Of String, Object))
                For Each insumo In insumos
                    ' Each entry is cut down to two keys. A missing "insumo" becomes "" and a
                    ' missing "inventarioSistema" becomes 0. A value that CDec cannot convert
                    ' throws and makes the whole call return empty.
                    insumosList.Add(New Dictionary(Of String, Object) From {
                        {"insumo", If(insumo.ContainsKey("insumo"), insumo("insumo").ToString(), "")},
                        {"inventarioSistema", If(insumo.ContainsKey("inventarioSistema"), CDec(insumo("inventarioSistema")), 0D)}
                    })
                Next
                payload.Add("insumos", insumosList)
            End If

            ' PropertyNamingPolicy does not rename dictionary keys, so the payload keys go out
            ' exactly as written above.
            Dim options = New JsonSerializerOptions With {
                .PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
                .WriteIndented = False
            }
            Dim jsonPayload As String = JsonSerializer.Serialize(payload, options)
            Dim response As String = Await _apiService.PostAsync("/api/inventario/sesion", jsonPayload, Nothing)

            If String.IsNullOrEmpty(response) Then Return String.Empty

            Dim deserializeOptions = New JsonSerializerOptions With {
                .PropertyNameCaseInsensitive = True
            }
            Dim resultDoc = JsonSerializer.Deserialize(Of JsonElement)(response, deserializeOptions)
            ' JsonElement property lookups match exact names; PropertyNameCaseInsensitive only
            ' affects binding to typed objects. A non-object response makes TryGetProperty throw,
            ' which leads to an empty result.
            If resultDoc.TryGetProperty("sesionId", Nothing) Then
                Return resultDoc.GetProperty("sesionId").GetString()
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Obtiene los detalles de una sesión de inventario
    ''' </summary>
    Public Async Function ObtenerSesionInventarioAsync(sesionId As String) As Task(Of Dictionary(Of String, Object))
        Try
            ' Returns Nothing for every failure, unlike ObtenerResultadosInventarioAsync, which
            ' returns an empty dictionary.
            If String.IsNullOrEmpty(sesionId) Then Return Nothing

            Dim response As String = Await _apiService.GetAsync($"/api/inventario/sesion/{Uri.EscapeDataString(sesionId)}", Nothing)

            If String.IsNullOrEmpty(response) Then Return Nothing

            Dim deserializeOptions = New JsonSerializerOptions With {
                .PropertyNameCaseInsensitive = True
            }
            Dim resultDoc = JsonSerializer.Deserialize(Of JsonElement)(response, deserializeOptions)
            Dim resultDict As New Dictionary(Of String, Object)

            ' Only these four top-level fields and insumos are copied. GetString throws when a
            ' field is not a JSON string or null, which makes the whole call return Nothing.
            If resultDoc.TryGetProperty("sesionId", Nothing) Then
                resultDict.Add("sesionId", resultDoc.GetProperty("sesionId").GetString())
            End If
            If resultDoc.TryGetProperty("businessId", Nothing) Then
                resultDict.Add("businessId", resultDoc.GetProperty("businessId").GetString())
            End If
            If resultDoc.TryGetProperty("estado", Nothing) Then
                resultDict.Add("estado", resultDoc.GetProperty("estado").GetString())
            End If
            If resultDoc.TryGetProperty("usuario", Nothing) Then
                resultDict.Add("usuario", resultDoc.GetProperty("usuario").GetString())
            End If
            If resultDoc.TryGetProperty("insumos", Nothing) Then
                Dim insumosList As New List(Of Dictionary(Of String, Object))
                Dim insumosElement = resultDoc.GetProperty("insumos")
                For Each insumoItem In insumosElement.EnumerateArray()
                    Dim insumoDict As New Dictionary(Of String, Object)
                    For Each prop In insumoItem.EnumerateObject()
                        ' Values are kept as raw JSON text: a number 5 is stored as "5" and a
                        ' string abc keeps its quotes as "\"abc\"", so callers must parse them. A
                        ' repeated property name makes Add throw.
                        insumoDict.Add(prop.Name, prop.Value.GetRawText())
                    Next
                    insumosList.Add(insumoDict)
                Next
                resultDict.Add("insumos", insumosList)
            End If

            Return resultDict

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Actualiza el conteo físico de un insumo en una sesión
    ''' </summary>
    Public Async Function ActualizarConteoInsumoAsync(sesionId As String, insumo As String, cantidad As Decimal, Optional observaciones As String = "") As Task(Of Boolean)
        Try
            ' The insumo name is escaped into the URL path, so names with spaces or slashes stay a
            ' single segment.
            If String.IsNullOrEmpty(sesionId) OrElse String.IsNullOrEmpty(insumo) Then Return False

            Dim payload As New Dictionary(Of String, Object) From {
                {"cantidad", cantidad}
            }

            If Not String.IsNullOrEmpty(observaciones) Then
                payload.Add("observaciones", observaciones)
            End If

            Dim options = New JsonSerializerOptions With {
                .PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
                .WriteIndented = False
            }
            Dim jsonPayload As String = JsonSerializer.Serialize(payload, options)
            Dim response As String = Await _apiService.PutAsync($"/api/inventario/sesion/{Uri.EscapeDataString(sesionId)}/insumo/{Uri.EscapeDataString(insumo)}", jsonPayload, Nothing)

            If String.IsNullOrEmpty(response) Then Return False

            ' Verificar respuesta de éxito
            Dim deserializeOptions = New JsonSerializerOptions With {
                .PropertyNameCaseInsensitive = True
            }
            Dim resultDoc = JsonSerializer.Deserialize(Of JsonElement)(response, deserializeOptions)
            If resultDoc.TryGetProperty("mensaje", Nothing) Then
                Dim mensaje = resultDoc.GetProperty("mensaje").GetString()
                ' Success requires a mensaje containing "exitosamente" in any case. A null mensaje
                ' makes IndexOf throw and the result False.
                Return mensaje.IndexOf("exitosamente", StringComparison.OrdinalIgnoreCase) >= 0
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obtiene los resultados del inventario con diferencias calculadas
    ''' </summary>
    Public Async Function ObtenerResultadosInventarioAsync(sesionId As String) As Task(Of Dictionary(Of String, Object))
        Try
            ' Failures return an empty dictionary, so callers check for the "sesion" and
            ' "diferencias" keys rather than for Nothing.
            If String.IsNullOrEmpty(sesionId) Then Return New Dictionary(Of String, Object)

            Dim response As String = Await _apiService.GetAsync($"/api/inventario/sesion/{Uri.EscapeDataString(sesionId)}/resultados", Nothing)

            If String.IsNullOrEmpty(response) Then Return New Dictionary(Of String, Object)

            Dim deserializeOptions = New JsonSerializerOptions With {
                .PropertyNameCaseInsensitive = True
            }
            Dim resultDoc = JsonSerializer.Deserialize(Of JsonElement)(response, deserializeOptions)
            Dim resultDict As New Dictionary(Of String, Object)

            ' Extraer información de sesión
            If resultDoc.TryGetProperty("sesion", Nothing) Then
                Dim sesionDict As New Dictionary(Of String, Object)
                Dim sesionElement = resultDoc.GetProperty("sesion")
                For Each prop In sesionElement.EnumerateObject()
                    ' As in ObtenerSesionInventarioAsync, each session value is stored as its raw
                    ' JSON text, quotes included for strings.
                    sesionDict.Add(prop.Name, prop.Value.GetRawText())
                Next
                resultDict.Add("sesion", sesionDict)
            End If

            ' Extraer diferencias
            If resultDoc.TryGetProperty("diferencias", Nothing) Then
                Dim diferenciasList As New List(Of Dictionary(Of String, Object))
                Dim diferenciasElement = resultDoc.GetProperty("diferencias")
                ' EnumerateArray throws if diferencias is not a JSON array. The Catch then
                ' discards everything collected, including the sesion block.
                For Each diffItem In diferenciasElement.EnumerateArray()
                    Dim diffDict As New Dictionary(Of String, Object)
                    For Each prop In diffItem.EnumerateObject()
                        diffDict.Add(prop.Name, prop.Value.GetRawText())
                    Next
                    diferenciasList.Add(diffDict)
                Next
                resultDict.Add("diferencias", diferenciasList)
            End If

            Return resultDict

        Catch ex As Exception
            Return New Dictionary(Of String, Object)
        End Try
    End Function

End Class
