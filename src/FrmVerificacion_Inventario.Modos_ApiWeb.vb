' Tracks whether the inventory verification grid holds unsaved input and switches the form between
' a read-only viewing mode and an entry mode. It also colours rows that have differences and talks
' to a web inventory API to create, delete and query counting sessions. Authentication is shared
' through the AuthToken field: ObtenerTokenJWT first tries a machine-license token and, if that
' fails, falls back to a user login. Session creation and deletion fetch a token when none is
' cached and retry once after a 401, while the results and status calls send no Authorization
' header. Option Compare Text makes the "=" string comparisons here case-insensitive, such as the
' API mode and error type checks.
Option Compare Text

Imports System.ComponentModel
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Linq
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Math
Imports System.Net
Imports Callavia.SyncLogger

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized


    ''' <summary>
    ''' Reports pending work when _valoresVerificacion has entries or any non-new row has non-blank,
    ''' non-DBNull text in its Verificacion cell. A missing or disposed grid, or read-only mode,
    ''' always returns False, so leaving viewing mode never asks for confirmation.
    ''' </summary>
    Private Function HayDatosSinGuardar() As Boolean
        If Inventario Is Nothing OrElse Inventario.IsDisposed Then
            Return False
        End If

        If _modoSoloLectura Then
            Return False
        End If

        ' Tracked values are checked first, so the row scan runs only when nothing is tracked.
        If _valoresVerificacion.Count > 0 Then
            Return True
        End If

        ' A grid without a Verificacion column counts as having no unsaved data, and a cell that
        ' holds only spaces does not count as input.
        If Inventario.Columns.Contains("Verificacion") Then
            For Each row As DataGridViewRow In Inventario.Rows
                If Not row.IsNewRow AndAlso row.Cells("Verificacion") IsNot Nothing AndAlso row.Cells("Verificacion").Value IsNot Nothing Then
                    Dim valor = row.Cells("Verificacion").Value
                    If Not IsDBNull(valor) AndAlso Not String.IsNullOrWhiteSpace(valor.ToString()) Then
                        Return True
                    End If
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the user answers Yes. The style value adds the critical and question
    ''' flags to the Yes/No buttons.
    ''' </summary>
    Private Function ConfirmarPérdidaDatos() As Boolean
        Return MsgBox("⚠️ Tiene datos de inventario sin guardar." & vbCrLf & vbCrLf &
                      "¿Desea continuar? Los cambios se perderán.",
                      vbYesNo + vbCritical + vbQuestion,
                      Variables_Generales.Nombre_Empresa) = vbYes
    End Function

    ''' <summary>
    ''' Drops the columns, then detaches the DataSource, and resets the tracked values and the
    ''' read-only flag so the next load starts clean. Any exception is swallowed, so cleanup on exit
    ''' never reaches the caller.
    ''' </summary>
    Private Sub LimpiarGridAlSalir()
        Try
            If Inventario IsNot Nothing AndAlso Not Inventario.IsDisposed Then
                Inventario.Columns.Clear()
                Inventario.DataSource = Nothing
            End If

            _valoresVerificacion.Clear()
            _modoSoloLectura = False

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hides paging, disables the Verificar and Confirmar buttons and sets the read-only flag.
    ''' While the flag is set, HayDatosSinGuardar returns False. Tracked values are cleared so none
    ''' carry over from entry mode.
    ''' </summary>
    Private Sub EntrarModoVisualizacion()
        If Pnl_PaginacionInventario IsNot Nothing Then
            Pnl_PaginacionInventario.Visible = False
        End If

        If Verificar IsNot Nothing Then
            Verificar.Enabled = False
        End If

        If Confirmar IsNot Nothing Then
            Confirmar.Enabled = False
        End If

        _modoSoloLectura = True
        _valoresVerificacion.Clear()

    End Sub

    ''' <summary>
    ''' Mirrors EntrarModoVisualizacion: it restores paging and both buttons, clears the read-only
    ''' flag and starts entry with nothing tracked.
    ''' </summary>
    Private Sub EntrarModoIngreso()
        If Pnl_PaginacionInventario IsNot Nothing Then
            Pnl_PaginacionInventario.Visible = True
        End If

        If Verificar IsNot Nothing Then
            Verificar.Enabled = True
        End If

        If Confirmar IsNot Nothing Then
            Confirmar.Enabled = True
        End If

        _modoSoloLectura = False
        _valoresVerificacion.Clear()
    End Sub

    ''' <summary>
    ''' Paints each non-new row red when either Dif-Entrada or Dif-Daño parses to a nonzero integer,
    ''' otherwise white. Example: "0" and "-2" give red, while "0" and an empty cell give white.
    ''' Text that does not parse as an integer, such as "1.5", is ignored, as is a missing column.
    ''' </summary>
    Private Sub AplicarColoreoDiferencias()
        If Inventario Is Nothing OrElse Inventario.IsDisposed Then Return

        Dim columnasDif = {"Dif-Entrada", "Dif-Daño"}

        For Each row As DataGridViewRow In Inventario.Rows
            If Not row.IsNewRow Then
                Dim tieneConflicto As Boolean = False

                For Each nombreColumna In columnasDif
                    If Inventario.Columns.Contains(nombreColumna) Then
                        Dim valorCelda = row.Cells(nombreColumna).Value
                        If valorCelda IsNot Nothing AndAlso Not IsDBNull(valorCelda) Then
                            Dim valor As Integer
                            If Integer.TryParse(valorCelda.ToString(), valor) Then
                                If valor <> 0 Then
                                    tieneConflicto = True
                                    ' Leaves only the inner column loop, because one nonzero
                                    ' difference is enough to mark the row.
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' White is set explicitly so a row painted red on an earlier pass resets once its
                ' differences return to zero.
                row.DefaultCellStyle.BackColor = If(tieneConflicto, Color.Red, Color.White)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the browser address for a session. A blank id yields an empty string, which callers
    ''' can test before opening anything. "Development" mode points to a locally served page, and
    ''' every other mode uses the hosted route, with the id appended in both cases.
    ''' </summary>
    Private Function ConstruirUrlFrontend(ByVal sessionId As String) As String
        If String.IsNullOrWhiteSpace(sessionId) Then Return String.Empty
        If Variables_Generales.API_MODE = "Development" Then
            Return $"http://127.0.0.1:5500/src/features/inventario/inventario.html#inventario/{sessionId}"
        Else
            Return $"https://app.inventario.example/inventario/{sessionId}"
        End If
    End Function

    ''' <summary>
    ''' Exchanges the machine fingerprint and company name for a token, stores it in AuthToken and
    ''' returns True. Every outcome, including exceptions, writes a text to _lastMachineAuthDiag and
    ''' returns False instead of throwing.
    ''' </summary>
    Private Function ObtenerTokenMachineAuth() As Boolean
        Dim huellaDiag As String = ""
        Try
            huellaDiag = LicenseVerificationService.Instance.MachineFingerprint()
            ' Only the first 12 characters go into diagnostics. A 40-character fingerprint logs 12
            ' characters, and a shorter one is logged whole.
            Dim huellaCorta = If(String.IsNullOrWhiteSpace(huellaDiag), "(vacio)", huellaDiag.Substring(0, Math.Min(12, huellaDiag.Length)))
            If String.IsNullOrWhiteSpace(huellaDiag) Then
                _lastMachineAuthDiag = "fingerprint vacio (LicenseVerificationService no retorno huella)"
                Return False
            End If
            If String.IsNullOrWhiteSpace(Variables_Generales.Nombre_Empresa) Then
                _lastMachineAuthDiag = $"Nombre_Empresa vacio (fp={huellaCorta})"
                Return False
            End If
            ' The endpoint is derived by swapping the "/api/auth" segment of ApiAuthUrl. If that
            ' text is absent, the URL is used unchanged.
            Dim URL_AUTH_TOKEN As String = ApiAuthUrl.Replace("/api/auth", "/api/v1/license/auth-token")
            Using client As New HttpClient()
                ' The short timeout keeps this first attempt brief, since the login fallback in
                ' ObtenerTokenJWT follows when it fails.
                client.Timeout = TimeSpan.FromSeconds(10)
                Dim payload As New Dictionary(Of String, String) From {
                    {"empresa", Variables_Generales.Nombre_Empresa},
                    {"fingerprint", huellaDiag}
                }
                Dim content As New StringContent(JsonConvert.SerializeObject(payload), Encoding.UTF8, "application/json")
                ' Waits synchronously on the request. A timeout or network error surfaces as an
                ' exception that ends in the catch block below.
                Dim response = client.PostAsync(URL_AUTH_TOKEN, content).Result
                Dim responseBody As String = ""
                ' A failed body read is replaced by a placeholder so the diagnostic can still be
                ' built.
                Try : responseBody = response.Content.ReadAsStringAsync().Result : Catch : responseBody = "(no body)" : End Try
                If Not response.IsSuccessStatusCode Then
                    ' Long bodies are cut to 200 characters plus "...", so a 350-character body
                    ' logs its first 200.
                    Dim snippet = If(responseBody.Length > 200, responseBody.Substring(0, 200) & "...", responseBody)
                    _lastMachineAuthDiag = $"HTTP {CInt(response.StatusCode)} fp={huellaCorta} empresa='{Variables_Generales.Nombre_Empresa}' body={snippet}"
                    Return False
                End If
                Dim data = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseBody)
                ' A success response without a "token" key counts as failure, which lets the
                ' caller fall back to login.
                If data Is Nothing OrElse Not data.ContainsKey("token") Then
                    _lastMachineAuthDiag = $"HTTP 200 pero respuesta sin token (fp={huellaCorta})"
                    Return False
                End If
                AuthToken = data("token").ToString
                ' The businessId value is reported when present, otherwise "?".
                _lastMachineAuthDiag = $"OK via machine_license (fp={huellaCorta}, businessId={If(data.ContainsKey("businessId"), data("businessId").ToString, "?")})"
                Return True
            End Using
        Catch ex As Exception
            ' "(no calculado)" marks an exception thrown before any fingerprint was obtained.
            Dim huellaCorta = If(String.IsNullOrWhiteSpace(huellaDiag), "(no calculado)", huellaDiag.Substring(0, Math.Min(12, huellaDiag.Length)))
            _lastMachineAuthDiag = $"Excepcion: {ex.GetType().Name}: {ex.Message} (fp={huellaCorta})"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False at once when online functions are unavailable, and returns True as soon as
    ''' machine auth succeeds. Otherwise it posts a login built from the current user and company.
    ''' True means AuthToken now holds a fresh token.
    ''' </summary>
    Private Function ObtenerTokenJWT() As Boolean
        If Not PuedeUsarFuncionesOnline() Then Return False

        If Me.ObtenerTokenMachineAuth() Then Return True

        Try
            If String.IsNullOrWhiteSpace(Variables_Generales.Usuario) Then
                Return False
            End If

            ' A user name without "@" becomes a synthetic address: spaces turn into dots, the text
            ' is lowercased and a fixed local domain is appended. For example, "Ana Perez" becomes
            ' "ana.perez" plus that domain.
            Dim email = Variables_Generales.Usuario.Trim()
            If Not email.Contains("@") Then
                email = $"{email.Replace(" ", ".").ToLower()}@callavia.local"
            End If

            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(30)

                ' The business id comes from the company name with spaces turned into underscores
                ' and the text lowercased, so "Mi Tienda" becomes "mi_tienda". A null name throws,
                ' and the outer catch turns that into False.
                Dim factorNegocio = Variables_Generales.Nombre_Empresa.Replace(" ", "_").ToLower()

                Dim loginPayload As New Dictionary(Of String, String) From {
                {"email", email},
                {"password", My.Settings.API_Clave_Login_Legacy},
                {"negocioId", factorNegocio}
            }

                Dim content = New StringContent(JsonConvert.SerializeObject(loginPayload), Encoding.UTF8, "application/json")
                Dim response = client.PostAsync($"{ApiAuthUrl.TrimEnd("/"c)}/login", content).Result

                If response.IsSuccessStatusCode Then
                    Dim result = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
                    ' A success body without "token" makes the indexer throw, and the outer catch
                    ' turns that into False.
                    AuthToken = result("token").ToString()
                    Return True
                Else
                    ' A failed login returns False whatever the body contains, and any parse error
                    ' is swallowed.
                    Dim responseContent = response.Content.ReadAsStringAsync().Result

                    Try
                        Dim errorData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)
                        If errorData IsNot Nothing AndAlso errorData.ContainsKey("mensaje") Then
                            Dim mensajeError = errorData("mensaje").ToString()

                        End If
                    Catch ex As Exception
                    End Try

                    Return False
                End If
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Posts the session dictionary as JSON to /sesion and returns the parsed response. On any
    ''' failure it shows a message box and returns Nothing. A token is fetched only when none is
    ''' cached.
    ''' </summary>
    Private Function CrearSesionInventarioWeb(ByVal sesion As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        If Not PuedeUsarFuncionesOnline() Then Return Nothing

        Try

            If String.IsNullOrEmpty(AuthToken) Then
                If Not ObtenerTokenJWT() Then
                    Return Nothing
                End If
            End If

            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(30)
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", AuthToken)

                ' Null entries are sent explicitly. Dates are written with seven fractional-second
                ' digits followed by the offset, or "Z" for UTC values.
                Dim settings As New JsonSerializerSettings With {
                .NullValueHandling = NullValueHandling.Include,
                .DateFormatString = "yyyy-MM-ddTHH:mm:ss.fffffffK"
            }

                Dim json = JsonConvert.SerializeObject(sesion, settings)
                Dim content As New StringContent(json, Encoding.UTF8, "application/json")

                Dim response = client.PostAsync($"{ApiUrl.TrimEnd("/"c)}/sesion", content).Result
                Dim responseContent = response.Content.ReadAsStringAsync().Result

                If response.IsSuccessStatusCode Then
                    Return JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)
                ElseIf response.StatusCode = HttpStatusCode.Unauthorized Then
                    If ObtenerTokenJWT() Then
                        client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", AuthToken)
                        response = client.PostAsync($"{ApiUrl}/sesion", content).Result
                        responseContent = response.Content.ReadAsStringAsync().Result

                        If response.IsSuccessStatusCode Then
                            Return JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)
                        End If
                    End If
                End If

                ' Decodes the error body in order: a validation map under "errors", then "mensaje"
                ' with an optional "tipo", then the bare status. An empty or unparsable body makes
                ' the lookups throw, and the catch then shows the raw response text.
                Try
                    Dim apiError = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)

                    If apiError.ContainsKey("errors") Then
                        ' Newtonsoft.Json turns nested objects into JObject when the target value
                        ' type is Object, which is why this cast works.
                        Dim errors = CType(apiError("errors"), JObject)
                        Dim mensaje = "Errores de validación:" & vbCrLf & vbCrLf
                        For Each prop In errors.Properties()
                            Dim campoCompleto = prop.Name
                            Dim mensajes = CType(prop.Value, JArray)
                            Dim indice = ""
                            ' For a field name such as "insumos[2].cantidad", the text between the
                            ' brackets ("2") is taken as the item index and later shown 1-based as
                            ' "Insumo #3". A non-numeric index is shown in brackets.
                            If campoCompleto.Contains("[") AndAlso campoCompleto.Contains("]") Then
                                Dim inicio = campoCompleto.IndexOf("[") + 1
                                Dim fin = campoCompleto.IndexOf("]")
                                If fin > inicio Then indice = campoCompleto.Substring(inicio, fin - inicio)

                                Dim puntoIndex = campoCompleto.IndexOf(".")
                                If puntoIndex > 0 Then campoCompleto.Substring(puntoIndex + 1)
                            End If
                            ' Each message in the field's array gets its own bullet, so a field
                            ' with two messages produces two lines with the same prefix.
                            For Each msg In mensajes
                                mensaje += "• "
                                If Not String.IsNullOrEmpty(indice) Then
                                    Dim numIndex As Integer
                                    If Integer.TryParse(indice, numIndex) Then
                                        mensaje += $"Insumo #{numIndex + 1}: "
                                    Else
                                        mensaje += $"Insumo [{indice}]: "
                                    End If
                                End If
                                mensaje += msg.ToString() & vbCrLf
                            Next
                        Next
                        MsgBox(mensaje, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    ElseIf apiError.ContainsKey("mensaje") Then
                        Dim mensajeError = "Error de la API: " & apiError("mensaje").ToString()
                        If apiError.ContainsKey("tipo") Then
                            Dim tipoError = apiError("tipo").ToString()
                            ' The type names are compared case-insensitively. "ErrorPostgreSQL"
                            ' and unknown types append "detalle" when present, while
                            ' "ErrorDeOperacion" never does.
                            If tipoError = "ErrorPostgreSQL" Then
                                mensajeError &= vbCrLf & vbCrLf & "Error de base de datos. Verifique los logs del servidor."
                                If apiError.ContainsKey("detalle") Then
                                    mensajeError &= vbCrLf & vbCrLf & "Detalle: " & apiError("detalle").ToString()
                                End If
                            ElseIf tipoError = "ErrorDeOperacion" Then
                                mensajeError &= vbCrLf & vbCrLf & "Error de configuración. Contacte al administrador del sistema."
                            Else
                                mensajeError &= vbCrLf & vbCrLf & "Error interno del servidor. Intente nuevamente."
                                If apiError.ContainsKey("detalle") Then
                                    mensajeError &= vbCrLf & vbCrLf & "Detalle: " & apiError("detalle").ToString()
                                End If
                            End If
                        End If
                        MsgBox(mensajeError, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    Else
                        ' With none of the known keys, the user sees only the HTTP status name and
                        ' reason phrase.
                        MsgBox("Error de la API: " & response.StatusCode.ToString() & " - " & response.ReasonPhrase, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    End If
                Catch err As Exception
                    MsgBox("Error de la API: " & response.StatusCode.ToString() & " - " & response.ReasonPhrase & vbCrLf & vbCrLf & "Respuesta: " & responseContent, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                End Try
            End Using
        Catch ex As Exception
            ' Connection failures and timeouts thrown by the blocking .Result calls end here.
            MsgBox("Error de conexión con la API: " & ex.Message, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Sends DELETE /sesion/{id} with the same lazy token fetch and single 401 retry as session
    ''' creation. It returns True only on a success status, and failures are silent, with no message
    ''' box. The id goes into the path as given.
    ''' </summary>
    Private Function EliminarSesionInventarioWeb(ByVal sesionId As String) As Boolean
        If Not PuedeUsarFuncionesOnline() Then Return False

        Try
            If String.IsNullOrEmpty(AuthToken) Then
                If Not ObtenerTokenJWT() Then
                    Return False
                End If
            End If

            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(30)
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", AuthToken)

                Dim url = $"{ApiUrl.TrimEnd("/"c)}/sesion/{sesionId}"

                Dim response = client.DeleteAsync(url).Result

                If response.IsSuccessStatusCode Then
                    Return True
                ElseIf response.StatusCode = HttpStatusCode.Unauthorized Then
                    If ObtenerTokenJWT() Then
                        client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", AuthToken)
                        response = client.DeleteAsync(url).Result

                        If response.IsSuccessStatusCode Then
                            Return True
                        End If
                    End If
                End If

                Dim responseContent = response.Content.ReadAsStringAsync().Result

                Return False
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches a session's results without an Authorization header. On success it returns the
    ''' parsed dictionary; otherwise it shows the status and any "mensaje" detail and returns
    ''' Nothing.
    ''' </summary>
    Private Function ObtenerResultadosInventarioWeb(ByVal sesionId As String) As Dictionary(Of String, Object)
        If Not PuedeUsarFuncionesOnline() Then Return Nothing

        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(30)

                Dim response = client.GetAsync($"{ApiUrl.TrimEnd("/"c)}/sesion/{sesionId}/resultados").Result

                If response.IsSuccessStatusCode Then
                    Dim responseContent As String = response.Content.ReadAsStringAsync().Result

                    Dim previewLength As Integer = Math.Min(2000, responseContent.Length)
                    Dim jsonLength As Integer = responseContent.Length

                    ' NullValueHandling.Ignore skips properties whose value is null, so those keys
                    ' are absent rather than present with Nothing, and callers should test with
                    ' ContainsKey.
                    Dim jsonSettings As New JsonSerializerSettings With {
                        .MissingMemberHandling = MissingMemberHandling.Ignore,
                        .NullValueHandling = NullValueHandling.Ignore
                    }

                    Return JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent, jsonSettings)
                Else
                    Dim errorContent As String = response.Content.ReadAsStringAsync().Result
                    Dim errorMessage As String = "Error en la API: "
                    errorMessage += response.StatusCode.ToString()
                    errorMessage += " - "
                    errorMessage += response.ReasonPhrase
                    Try
                        ' A body that is not JSON, or has no "mensaje", leaves just the status
                        ' text in the message.
                        Dim errorData As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(errorContent)
                        If errorData.ContainsKey("mensaje") Then
                            errorMessage += vbCrLf & "Detalle: " & errorData("mensaje").ToString()
                        End If
                    Catch
                    End Try

                    MsgBox(errorMessage, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    Return Nothing
                End If
            End Using
        Catch ex As Exception
            MsgBox("Error de conexión con la API: " & ex.Message, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gated by FuncionesWebHabilitadas rather than PuedeUsarFuncionesOnline. It returns the
    ''' session's "estado" as text, or Nothing when web functions are off, the request fails, the
    ''' key is missing or an exception occurs. It never shows a message, and its 10-second timeout
    ''' keeps the check short.
    ''' </summary>
    Private Function VerificarEstadoSesion(ByVal sesionId As String) As String
        If Not FuncionesWebHabilitadas() Then Return Nothing

        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)

                Dim response = client.GetAsync($"{ApiUrl.TrimEnd("/"c)}/sesion/{sesionId}").Result

                If response.IsSuccessStatusCode Then
                    Dim sesionData = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Content.ReadAsStringAsync().Result)
                    If sesionData IsNot Nothing AndAlso sesionData.ContainsKey("estado") Then
                        Return sesionData("estado").ToString()
                    End If
                End If
            End Using

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
