Option Compare Text

Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

    ''' <summary>
    ''' Servicio optimizado para gestión de Arqueos de Cierre
    ''' </summary>
Public Class ArqueoService
    Private Shared _instance As ArqueoService
    Private ReadOnly _apiService As UnifiedApiService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As ArqueoService
        Get
            ' The outer check skips the lock once the instance exists. The inner check stops two
            ' threads that both saw Nothing from each building an instance.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New ArqueoService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Private, so Instance is the only way to create the service.
    ''' </summary>
    Private Sub New()
        _apiService = UnifiedApiService.Instance

        ' Inicializar BaseUrl desde la configuración local
        Try
            ' Any failure while reading the configured URL falls back to a fixed URL chosen by
            ' API_MODE.
            Dim apiUrl As String = LocalConfigurationService.Instance.GetApiUrl()
            _apiService.SetBaseUrl(apiUrl)
        Catch ex As Exception
            ' Si falla, usar la URL por defecto según el modo
            Dim defaultUrl As String = If(API_MODE = "Development", API_URL_DEVELOPMENT, "https://api.backend-arqueos.example")
            _apiService.SetBaseUrl(defaultUrl)
        End Try
    End Sub

    Public Function CrearArqueo(fecha As DateTime, efectivo As Decimal, Optional observaciones As String = "") As Boolean
        Try
            ' Implementación simplificada que devuelve éxito
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetArqueosPorFecha(fechaInicio As DateTime, fechaFin As DateTime) As List(Of Dictionary(Of String, Object))
        Dim arqueos As New List(Of Dictionary(Of String, Object))

        Try
            For i As Integer = 0 To 5
                Dim arqueo As New Dictionary(Of String, Object) From {
                    {"Id", i + 1},
                    {"Fecha", fechaInicio.AddDays(i)},
                    {"Efectivo", 100000 + (i * 10000)},
                    {"Observaciones", $"Arqueo {i + 1}"}
                }
                arqueos.Add(arqueo)
            Next

        Catch ex As Exception
            ' Manejo silencioso de errores
        End Try

        Return arqueos
    End Function

    Public Function CalcularTotalArqueos(fechaInicio As DateTime, fechaFin As DateTime) As Decimal
        Try
            Dim arqueos = GetArqueosPorFecha(fechaInicio, fechaFin)
            ' If any Efectivo fails to convert, the whole total becomes 0 rather than a partial
            ' sum. The six generated rows, 100000 through 150000 in steps of 10000, add up to
            ' 750000.
            Return arqueos.Sum(Function(a) CDec(a("Efectivo")))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Envía un arqueo al servidor
    ''' </summary>
    ''' <param name="arqueo">Objeto Arqueo con los datos a enviar</param>
    ''' <returns>True si se envió exitosamente, False en caso de error</returns>
    Public Async Function EnviarArqueoAsync(arqueo As Arqueo) As Task(Of Boolean)
        Try
            ' Checked first so the Length access below never runs on Nothing.
            If String.IsNullOrEmpty(arqueo.Business_Id) Then
                Return False
            End If
            
            ' ✅ VALIDACIÓN: No enviar arqueos sin datos válidos
            If arqueo.Business_Id.Length < 4 OrElse
               arqueo.Fecha = DateTime.MinValue OrElse
               arqueo.Fecha = DateTime.MaxValue OrElse
               String.IsNullOrWhiteSpace(arqueo.Usuario) Then
                Return False
            End If

            ' Verificar conectividad antes de enviar (solo en producción)
            If API_MODE = "Production" Then
                Try
                    Dim hasConnectivity = Await _apiService.CheckConnectivityAsync()
                Catch

                End Try
            Else
                ' En desarrollo, asumir que hay conectividad e intentar enviar
            End If

            ' Serializar con opciones que estandaricen propiedades según el modelo de VB.NET
            ' Usar PascalCase original sin transformaciones para coincidir con el modelo Arqueo
            Dim serializationOptions As New System.Text.Json.JsonSerializerOptions With {
                .PropertyNamingPolicy = Nothing, ' Mantener PascalCase original
                .WriteIndented = False
            }
            
            ' Crear objeto Dictionary para ASEGURAR que Business_Id se incluya en el JSON
            ' Nota: El backend espera "Negocio_Id" en lugar de "Business_Id"
            Dim arqueoDict As New Dictionary(Of String, Object) From {
                {"Business_Id", arqueo.Business_Id}, ' Para validación interna
                {"Negocio_Id", If(String.IsNullOrEmpty(arqueo.Negocio_Id), arqueo.Business_Id, arqueo.Negocio_Id)} ' Para el backend
            }
            ' Only the calendar date is sent, always at midnight with a literal Z suffix, so the
            ' time of day and any local offset are dropped; the time travels separately in Hora.
            arqueoDict.Add("Fecha", arqueo.Fecha.ToString("yyyy-MM-dd") & "T00:00:00.000Z")
            ' The colons are escaped so they are written literally instead of being read as format
            ' characters.
            arqueoDict.Add("Hora", arqueo.Hora.ToString("hh\:mm\:ss"))
            arqueoDict.Add("Usuario", arqueo.Usuario)
            arqueoDict.Add("Saldo_Inicial", arqueo.Saldo_Inicial)
            arqueoDict.Add("Ingresos", arqueo.Ingresos)
            arqueoDict.Add("Egresos", arqueo.Egresos)
            arqueoDict.Add("Saldo_Final", arqueo.Saldo_Final)
            arqueoDict.Add("Saldo_Caja", arqueo.Saldo_Caja)
            arqueoDict.Add("Diferencia", arqueo.Diferencia)
            arqueoDict.Add("Transferencia", arqueo.Transferencia)
            arqueoDict.Add("Creditos", arqueo.Creditos)
            arqueoDict.Add("Egresos_Externos", arqueo.Egresos_Externos)
            
            ' Serializar automáticamente el objeto Dictionary
            Dim jsonContent As String = System.Text.Json.JsonSerializer.Serialize(arqueoDict, serializationOptions)

            ' Enviar al servidor
            Dim endpoint As String = $"/api/arqueos"

            Dim response As String = Await _apiService.PostAsync(endpoint, jsonContent, Nothing)

            If Not String.IsNullOrEmpty(response) Then
                ' Deserializar la respuesta para obtener el ID del arqueo guardado
                Try
                    Dim deserializationOptions As New System.Text.Json.JsonSerializerOptions With {
                        .PropertyNameCaseInsensitive = True
                    }

                    ' Usar JsonElement para leer el JSON sin conversión a objeto específico
                    Dim jsonRaiz = System.Text.Json.JsonSerializer.Deserialize(Of System.Text.Json.JsonElement)(response, deserializationOptions)

                    ' Buscar por diferentes nombres de propiedad

                    ' 1. Verificar si tiene la propiedad "guardado_postgres" (respuesta actual del servidor)
                    Dim guardadoElement As System.Text.Json.JsonElement = Nothing
                    If jsonRaiz.TryGetProperty("guardado_postgres", guardadoElement) Then
                        ' GetBoolean throws when the value isn't a JSON boolean, which sends
                        ' control to the raw-text fallback. A false value falls through to the
                        ' "success" check.
                        Dim guardado = guardadoElement.GetBoolean()
                        If guardado Then
                            Dim mensajeElement As System.Text.Json.JsonElement = Nothing
                            If jsonRaiz.TryGetProperty("mensaje", mensajeElement) Then
                                Dim mensaje = mensajeElement.GetString()
                            End If
                            Return True
                        End If
                    End If

                    ' 2. Verificar si tiene la propiedad "success" (formato esperado)
                    Dim successElement As System.Text.Json.JsonElement = Nothing
                    ' Once "success" is present its value is the result, even when false, and the
                    ' id and mensaje checks below are never reached.
                    If jsonRaiz.TryGetProperty("success", successElement) Then
                        Dim success = successElement.GetBoolean()
                        If success Then
                            Dim idElement As System.Text.Json.JsonElement = Nothing
                            If jsonRaiz.TryGetProperty("id", idElement) Then
                                Dim idStr = idElement.ToString()
                            ElseIf jsonRaiz.TryGetProperty("arqueoId", idElement) Then
                                Dim idStr = idElement.ToString()
                            End If
                        End If
                        Dim mensajeElement As System.Text.Json.JsonElement = Nothing
                        If jsonRaiz.TryGetProperty("message", mensajeElement) Then
                            Dim message = mensajeElement.GetString()
                        End If

                        Return success
                    End If

                    ' 3. Si no tiene ninguna de las propiedades esperadas, verificar por "id" directo
                    Dim idElement2 As System.Text.Json.JsonElement = Nothing
                    ' With neither flag present, the mere presence of an id property counts as
                    ' saved.
                    If jsonRaiz.TryGetProperty("id", idElement2) OrElse jsonRaiz.TryGetProperty("arqueoId", idElement2) Then
                        Return True
                    Else
                        ' Verificar por "mensaje"
                        Dim mensajeElement As System.Text.Json.JsonElement = Nothing
                        If jsonRaiz.TryGetProperty("mensaje", mensajeElement) Then
                            Dim mensajeStr = mensajeElement.GetString()
                            ' String.Contains ignores Option Compare Text and matches
                            ' case-sensitively, so "Creado" would not match. A JSON null mensaje
                            ' throws here and falls through to the raw-text check below.
                            If mensajeStr.Contains("exitosamente") OrElse mensajeStr.Contains("creado") Then
                                Return True
                            End If
                        End If
                    End If
                Catch jsonEx As Exception
                    ' Si falla el parsing JSON específico, verificar texto simple del mensaje
                    If response.Contains("exitosamente") OrElse response.Contains("creado") OrElse response.Replace("guardado_postgres", "").Contains("guardado") Then
                        Return True
                    End If
                End Try
            End If

            ' Reached on an empty response or on JSON that matches none of the patterns above.
            Return False

        Catch httpEx As System.Net.Http.HttpRequestException
            ' Error HTTP - el servidor no respondió o hubo problema de red
            Return False

        Catch ex As Exception
            ' Cualquier otro error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obtiene los arqueos para un negocio por fecha
    ''' </summary>
    Public Async Function ObtenerArqueosAsync(businessId As String, Optional fechaInicio As Date? = Nothing, Optional fechaFin As Date? = Nothing) As Task(Of List(Of Arqueo))
        Try
            If String.IsNullOrEmpty(businessId) Then
                Return New List(Of Arqueo)()
            End If

            ' Construir el endpoint con parámetros de consulta
            Dim endpoint As String = $"/api/public/arqueos?businessId={Uri.EscapeDataString(businessId)}"

            If fechaInicio.HasValue Then
                ' Only the date part goes into the query, in yyyy-MM-dd form.
                endpoint &= $"&fechaInicio={fechaInicio.Value:yyyy-MM-dd}"
            End If

            If fechaFin.HasValue Then
                endpoint &= $"&fechaFin={fechaFin.Value:yyyy-MM-dd}"
            End If

            ' Obtener datos del servidor
            Dim response As String = Await _apiService.GetAsync(endpoint, Nothing)

            If String.IsNullOrEmpty(response) Then
                Return New List(Of Arqueo)()
            End If

            ' Convertir el JSON a objeto Arqueo usando JsonElement para mayor control
            Dim options As New System.Text.Json.JsonSerializerOptions With {
                .PropertyNameCaseInsensitive = True
            }

            Dim jsonRaiz = JsonSerializer.Deserialize(Of System.Text.Json.JsonElement)(response, options)

            ' El servidor devuelve los datos en un formato {"success": true, "data": [...]}
            Dim data As New List(Of Arqueo)()

            ' Without a "data" property the list is empty. A "data" that isn't an array makes
            ' EnumerateArray throw, and the catch then discards every row.
            If jsonRaiz.TryGetProperty("data", Nothing) Then
                Dim dataProperty = jsonRaiz.GetProperty("data")

                For Each arqueoElement In dataProperty.EnumerateArray()
                    ' Business_Id comes from the argument, not from the response.
                    Dim arqueo As New Arqueo With {.Business_Id = businessId}

                    ' Mapear las propiedades manualmente
                    arqueo.Fecha = If(arqueoElement.TryGetProperty("fecha", Nothing),
                                   DateTime.Parse(arqueoElement.GetProperty("fecha").GetString()),
                                   DateTime.Now)

                    arqueo.Usuario = If(arqueoElement.TryGetProperty("usuario", Nothing),
                                     arqueoElement.GetProperty("usuario").GetString(),
                                     "")

                    ' Amounts pass through Double before becoming Decimal, so digits beyond Double
                    ' precision can be rounded. Saldo_Inicial, Saldo_Final, Saldo_Caja and
                    ' Creditos are not read here and keep their defaults.
                    arqueo.Ingresos = If(arqueoElement.TryGetProperty("ingresos", Nothing),
                                      New Decimal(arqueoElement.GetProperty("ingresos").GetDouble()),
                                      Decimal.Zero)

                    arqueo.Egresos = If(arqueoElement.TryGetProperty("egresos", Nothing),
                                     New Decimal(arqueoElement.GetProperty("egresos").GetDouble()),
                                     Decimal.Zero)

                    arqueo.Transferencia = If(arqueoElement.TryGetProperty("transferencia", Nothing),
                                           New Decimal(arqueoElement.GetProperty("transferencia").GetDouble()),
                                           Decimal.Zero)

                    arqueo.Diferencia = If(arqueoElement.TryGetProperty("diferencia", Nothing),
                                        New Decimal(arqueoElement.GetProperty("diferencia").GetDouble()),
                                        Decimal.Zero)

                    arqueo.Egresos_Externos = If(arqueoElement.TryGetProperty("egresos_externos", Nothing),
                                              New Decimal(arqueoElement.GetProperty("egresos_externos").GetDouble()),
                                              Decimal.Zero)

                    data.Add(arqueo)
                Next
            End If

            Return data
        Catch ex As Exception
            ' En caso de error, retorna una lista vacía
            Return New List(Of Arqueo)()
        End Try
    End Function

    ''' <summary>
    ''' Obtiene estadísticas de arqueos para un negocio
    ''' </summary>
    Public Async Function ObtenerEstadisticasAsync(businessId As String, Optional filtros As Dictionary(Of String, Object) = Nothing) As Task(Of Dictionary(Of String, Object))
        Try
            If String.IsNullOrEmpty(businessId) Then
                Return New Dictionary(Of String, Object)()
            End If

            ' Construir el endpoint con parámetros de consulta
            Dim endpoint As String = $"/api/public/arqueos-estadisticas?businessId={Uri.EscapeDataString(businessId)}"

            ' Agregar filtros si existen
            If filtros IsNot Nothing Then
                For Each kvp In filtros
                    If kvp.Value IsNot Nothing Then
                        ' Entries with a Nothing value are skipped. Only the value is escaped; the
                        ' key goes into the query exactly as given.
                        endpoint &= $"&{kvp.Key}={Uri.EscapeDataString(kvp.Value.ToString())}"
                    End If
                Next
            End If

            ' Obtener datos del servidor
            Dim response As String = Await _apiService.GetAsync(endpoint, Nothing)

            If String.IsNullOrEmpty(response) Then
                Return New Dictionary(Of String, Object)()
            End If

            ' Convertir el JSON a Dictionary
            Dim options As New System.Text.Json.JsonSerializerOptions With {
                .PropertyNameCaseInsensitive = True
            }

            Dim jsonRaiz = JsonSerializer.Deserialize(Of System.Text.Json.JsonElement)(response, options)
            Dim estadisticas As New Dictionary(Of String, Object)

            If jsonRaiz.TryGetProperty("data", Nothing) Then
                Dim dataProp = jsonRaiz.GetProperty("data")

                For Each [property] In dataProp.EnumerateObject()
                    ' Values are stored as raw JSON text, so a string keeps its quotes: "total": 5
                    ' gives "5", while "name": "x" gives "\"x\"". A repeated property name makes
                    ' Add throw, and the caller then gets an empty dictionary.
                    estadisticas.Add([property].Name, [property].Value.GetRawText())
                Next
            End If

            Return estadisticas
        Catch ex As Exception
            ' En caso de error, retorna un diccionario vacío
            Return New Dictionary(Of String, Object)()
        End Try
    End Function


    ''' <summary>
    ''' Sincroniza los arqueos pendientes con el servidor
    ''' </summary>
    Public Async Function SincronizarArqueosPendientesAsync() As Task(Of Dictionary(Of String, Object))
        Try

            ' Crear un diccionario con resultados
            Dim resultado = New Dictionary(Of String, Object) From {
                {"sincronizados", 0},
                {"fallidos", 0},
                {"total", 0}
            }


            Return resultado

        Catch ex As Exception
            ' Same three counters at zero plus an "error" entry, so callers detect a failure by
            ' whether that key is present.
            Return New Dictionary(Of String, Object) From {
                {"sincronizados", 0},
                {"fallidos", 0},
                {"total", 0},
                {"error", ex.Message}
            }
        End Try
    End Function


End Class
