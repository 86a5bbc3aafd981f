Imports System.Net.Http
Imports System.Text

''' <summary>
''' Helper central para autenticación contra el Callavia API.
'''
''' Flujo:
'''   1. Leer API_Url_Produccion (o API_Url) desde ConfigurationService
'''   2. Llamar GetTokenAsync(apiBaseUrl) → obtiene JWT con el backend
'''   3. Llamar CreateAuthorizedClientAsync() para tener un HttpClient listo para requests autenticadas
''' </summary>
Public NotInheritable Class CallaviaApiAuthHelper

    ''' <summary>
    ''' Última línea de diagnóstico generada por el login.
    ''' Se actualiza en cada intento (éxito o fallo) para facilitar debug.
    ''' </summary>
    Public Shared Property LastAuthDiagnostic As String = ""

    Private Sub New()
        ' Clase de utilidades estáticas — no instanciable.
    End Sub

    ''' <summary>
    ''' Devuelve la URL base del API apuntando al servidor de producción.
    ''' Primero intenta leer API_Url_Produccion; si está vacía, recurre a API_Url.
    ''' </summary>
    Public Shared Function GetApiBaseUrl() As String
        Dim url As String = ""
        Try
            ' A configuration exception is swallowed so that the fallback key is still tried.
            url = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
        Catch
        End Try
        If String.IsNullOrWhiteSpace(url) Then
            Try
                url = ConfigurationService.Instance.GetConfigValue("API_Url", "")
            Catch
            End Try
        End If
        ' The configuration value may be Nothing, so callers always receive a string.
        Return If(url, "")
    End Function

    ''' <summary>
    ''' Devuelve el Business_Id leído a través de ConfigurationService.
    ''' Devuelve "" si no se puede leer.
    ''' </summary>
    Public Shared Function GetBusinessId() As String
        Try
            Return ConfigurationService.Instance.GetConfigValue("Business_Id", "")
        Catch
            ' Any read failure yields "" instead of an exception.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Construye la URL completa del endpoint combinando basePath + path del API.
    ''' Evita doble barra o barra faltante.
    ''' </summary>
    Public Shared Function BuildUrl(ByVal apiBaseUrl As String, ByVal path As String) As String
        Dim base As String = If(apiBaseUrl, "").TrimEnd("/"c)
        Dim p As String = If(path, "")
        If Not p.StartsWith("/") Then p = "/" & p
        Return base & p
    End Function

#Region "Login — Estrategia: Machine Auth (sin password) con fallback a login legacy"


    ''' <summary>
    ''' Intenta el endpoint nuevo POST /api/v1/license/auth-token (Machine Auth).
    ''' Este endpoint NO requiere password: envía Nombre_Empresa y el fingerprint del equipo.
    ''' </summary>
    Private Shared Async Function IntentarMachineAuthAsync(ByVal apiBaseUrl As String) As Task(Of String)
        Try
            Dim fingerprint As String = ""
            Try
                ' If the fingerprint cannot be read, machine auth stops here, but GetTokenAsync
                ' still tries the legacy login.
                fingerprint = LicenseVerificationService.Instance.MachineFingerprint()
            Catch ex As Exception
                LastAuthDiagnostic = $"error fingerprint: {ex.Message}"
                Return ""
            End Try

            Dim empresa As String = If(Variables_Generales.Nombre_Empresa, "")

            ' The fingerprint is checked before the company name, so the diagnostic reports the
            ' first missing value.
            If String.IsNullOrWhiteSpace(fingerprint) Then
                LastAuthDiagnostic = "fingerprint vacio"
                Return ""
            End If
            If String.IsNullOrWhiteSpace(empresa) Then
                LastAuthDiagnostic = "Nombre_Empresa vacio"
                Return ""
            End If

            Dim url As String = BuildUrl(apiBaseUrl, "/api/v1/license/auth-token")

            ' Each attempt creates and disposes its own client. If the 15-second timeout expires,
            ' the exception is caught below and recorded as the diagnostic.
            Using cliente As New HttpClient()
                cliente.Timeout = TimeSpan.FromSeconds(15)

                Dim payload As New Dictionary(Of String, String) From {
                    {"empresa", empresa},
                    {"fingerprint", fingerprint}
                }
                Dim json As String = System.Text.Json.JsonSerializer.Serialize(payload)
                Dim contenido As New StringContent(json, Encoding.UTF8, "application/json")

                Dim response As HttpResponseMessage = Await cliente.PostAsync(url, contenido)

                Dim body As String = ""
                Try
                    body = Await response.Content.ReadAsStringAsync()
                Catch
                    ' The placeholder keeps the status diagnostic buildable when the body cannot
                    ' be read.
                    body = "(sin body)"
                End Try

                If Not response.IsSuccessStatusCode Then
                    ' The body is cut to 150 characters, plus "...", to keep the diagnostic short.
                    Dim snippet As String = If(body.Length > 150, body.Substring(0, 150) & "...", body)
                    LastAuthDiagnostic = $"HTTP {CInt(response.StatusCode)} resp={snippet}"
                    Return ""
                End If

                ' A 2xx response whose body is not JSON makes Parse throw. The outer Catch records
                ' that as "excepcion machine".
                Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(body)
                    Dim tokenProp As New System.Text.Json.JsonElement()
                    If doc.RootElement.TryGetProperty("token", tokenProp) Then
                        ' A JSON null token returns Nothing, which GetTokenAsync treats as a
                        ' failure. A non-string token throws and is caught by the outer Catch.
                        Return tokenProp.GetString()
                    End If
                End Using
                LastAuthDiagnostic = "HTTP 200 sin campo token"
                Return ""
            End Using

        Catch ex As Exception
            LastAuthDiagnostic = $"excepcion machine: {ex.Message}"
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Fallback: intenta el login legacy con password fija.
    ''' Usa el Usuario como email y el Nombre_Empresa como negocioId.
    ''' </summary>
    Private Shared Async Function IntentarLoginLegacyAsync(ByVal apiBaseUrl As String) As Task(Of String)
        Try
            Dim usuario As String = If(Variables_Generales.Usuario, "")
            Dim negocio As String = If(Variables_Generales.Nombre_Empresa, "")

            If String.IsNullOrWhiteSpace(usuario) Then
                LastAuthDiagnostic = "Usuario vacio"
                Return ""
            End If

            Dim email As String = usuario.Trim()
            If Not email.Contains("@") Then
                email = email.Replace(" ", ".").ToLower() & "@callavia.local"
            End If

            ' Spaces become underscores and the text is lowercased, so "Mi Empresa" gives
            ' "mi_empresa". An empty company name is not rejected here.
            Dim businessId As String = negocio.Replace(" ", "_").ToLower()
            Dim url As String = BuildUrl(apiBaseUrl, "/api/auth/login")

            Using cliente As New HttpClient()
                cliente.Timeout = TimeSpan.FromSeconds(20)

                Dim payload As New Dictionary(Of String, String) From {
                    {"email", email},
                    {"password", "<LEGACY_PASSWORD>"},
                    {"negocioId", businessId}
                }
                Dim json As String = System.Text.Json.JsonSerializer.Serialize(payload)
                Dim contenido As New StringContent(json, Encoding.UTF8, "application/json")

                ' A non-success status is handled below. Timeouts and network errors reach the
                ' outer Catch.
                Dim response As HttpResponseMessage = Await cliente.PostAsync(url, contenido)

                Dim body As String = ""
                Try
                    body = Await response.Content.ReadAsStringAsync()
                Catch
                    body = "(sin body)"
                End Try

                If Not response.IsSuccessStatusCode Then
                    Dim snippet As String = If(body.Length > 150, body.Substring(0, 150) & "...", body)
                    LastAuthDiagnostic = $"HTTP {CInt(response.StatusCode)} resp={snippet}"
                    Return ""
                End If

                Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(body)
                    Dim tokenProp As New System.Text.Json.JsonElement()
                    If doc.RootElement.TryGetProperty("token", tokenProp) Then
                        Return tokenProp.GetString()
                    End If
                End Using
                LastAuthDiagnostic = "HTTP 200 sin campo token"
                Return ""
            End Using

        Catch ex As Exception
            LastAuthDiagnostic = $"excepcion login: {ex.Message}"
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Intenta autenticarse contra el backend y devuelve el JWT.
    ''' Estrategia en cascada:
    '''   1. Machine Auth (POST /api/v1/license/auth-token con empresa + fingerprint) — sin password.
    '''   2. Fallback legacy (POST /api/auth/login con password fija).
    ''' Si los 2 fallan, devuelve "" para que el caller haga fallback a offline.
    ''' </summary>
    Public Shared Async Function GetTokenAsync(ByVal apiBaseUrl As String) As Task(Of String)
        ' 0. Limpiar diagnostico previo
        LastAuthDiagnostic = ""

        ' 1. Intentar Machine Auth (preferido, no requiere password)
        Dim tokenMachine As String = Await IntentarMachineAuthAsync(apiBaseUrl)
        ' Both Nothing and "" count as failure, so the legacy login runs for either.
        If Not String.IsNullOrEmpty(tokenMachine) Then Return tokenMachine

        ' 2. Fallback: login legacy con password fija
        Dim machineDiag As String = LastAuthDiagnostic
        Dim tokenLegacy As String = Await IntentarLoginLegacyAsync(apiBaseUrl)
        If Not String.IsNullOrEmpty(tokenLegacy) Then Return tokenLegacy

        ' Ambos fallaron: combinar diagnosticos
        LastAuthDiagnostic = $"[machine] {machineDiag}  ||  [login] {LastAuthDiagnostic}"
        Return ""
    End Function

#End Region

#Region "HttpClient autorizado"

    ''' <summary>
    ''' Devuelve un HttpClient listo para usar con el API:
    ''' - Lee API_Url_Produccion (o API_Url) via ConfigurationService
    ''' - Obtiene el token con el backend
    ''' - Agrega el Bearer token al HttpClient
    ''' - Devuelve Nothing si no puede autenticar; el caller debe manejar el fallback offline
    ''' </summary>
    Public Shared Async Function CreateAuthorizedClientAsync(Optional ByVal timeoutSeconds As Integer = 20) As Task(Of HttpClient)
        ' 1. Obtener URL base de producción
        Dim apiBaseUrl As String = GetApiBaseUrl()
        If String.IsNullOrWhiteSpace(apiBaseUrl) Then
            LastAuthDiagnostic = "API_Url no configurada"
            ' GetTokenAsync is not reached, so the diagnostic must be set here.
            Return Nothing
        End If

        ' 2. Obtener token desde el backend
        Dim token As String = Await GetTokenAsync(apiBaseUrl)
        ' GetTokenAsync has already recorded why authentication failed.
        If String.IsNullOrEmpty(token) Then Return Nothing

        ' 3. Crear HttpClient con Bearer token
        Dim cliente As New HttpClient() With {
            .Timeout = TimeSpan.FromSeconds(timeoutSeconds)
        }
        ' The caller owns the returned client and must dispose it. The token is fixed for this
        ' client's lifetime.
        cliente.DefaultRequestHeaders.Add("Authorization", $"Bearer {token}")
        Return cliente
    End Function

#End Region

End Class
