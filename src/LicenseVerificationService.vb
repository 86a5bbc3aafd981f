Option Compare Text

Imports System.Data.OleDb
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json

Public Class LicenseVerificationService

    ' ==========================================================================
    ' SINGLETON
    ' ==========================================================================
    Private Shared _instance As LicenseVerificationService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As LicenseVerificationService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then _instance = New LicenseVerificationService()
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Private ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(12)}
    Private _fingerprint As String = Nothing   ' Cacheado: calcular 1 sola vez por sesion

    ' ==========================================================================
    ' VALIDADOR LOCAL DE CODIGO DE NORMATIVIDAD (cache BD)
    ' Formato esperado: "<Etiqueta> <sufijo de 10 caracteres>"
    ' Un codigo es valido si:
    '   - La etiqueta coincide con la palabra asignada al mes actual
    '   - Los caracteres 3-4 del sufijo coinciden con el mes actual (MM)
    '   - Los caracteres 7-8 del sufijo coinciden con el anio actual (AA)
    ' NO requiere internet.
    ' ==========================================================================
    Private Shared ReadOnly MonthKeywords() As String = {
        "Norma", "Técnica", "Circular", "Directriz",
        "Resolución", "Protocolo", "Estatuto",
        "Ordenanza", "Decreto", "Acuerdo",
        "Disposición", "Reglamento"
    }

    Public Shared Function ValidarCodigoNormatividad(codigo As String) As Boolean
        If String.IsNullOrWhiteSpace(codigo) Then Return False
        ' El codigo debe tener exactamente dos partes: etiqueta y sufijo
        Dim partes = codigo.Split(New Char() {" "c}, 2)
        If partes.Length <> 2 Then Return False

        Dim mesActual = Now.Month         ' 1..12
        Dim anioActual = Now.Year Mod 100 ' aa

        ' La etiqueta del codigo debe coincidir con la del mes actual
        If Not String.Equals(partes(0), MonthKeywords(mesActual - 1), StringComparison.OrdinalIgnoreCase) Then Return False

        ' El sufijo debe tener exactamente 10 caracteres
        Dim sufijo As String = partes(1)
        If sufijo.Length <> 10 Then Return False
        Return (sufijo.Substring(2, 2) = mesActual.ToString("D2")) AndAlso
               (sufijo.Substring(6, 2) = anioActual.ToString("D2"))
    End Function

    ' ==========================================================================
    ' PUNTO DE ENTRADA UNICO - llamado por Login.vb al iniciar
    ' Retorna un resultado con estado, mensaje, alerta de fecha y limite de suscripcion.
    ' ==========================================================================
    Public Function ValidarAlIniciar(empresa As String) As LicenseValidationResult

        Dim fp = MachineFingerprint()
        EnsureColumnsLicencia()

        ' Leer datos locales (cache) para detectar retroceso y logica offline
        Dim bdCache = LeerDatosBD()

        ' --- Control de retroceso local (ANTES de llamar a la API) -----------
        Dim retrocesoDetectado As Boolean = False

        If bdCache IsNot Nothing Then

            ' ANTI rollback: comparar con FechaUltimaApertura real (solo se actualiza al abrir)
            If Not String.IsNullOrWhiteSpace(bdCache.FechaUltimaApertura) Then
                Dim fuaRollback As Date
                If Date.TryParse(bdCache.FechaUltimaApertura, fuaRollback) Then
                    If Date.Today < fuaRollback.Date Then
                        retrocesoDetectado = True
                    End If
                End If
            End If

            ' Borrar normatividad al cambiar de mes (primera vez que se abre este mes)
            If Not String.IsNullOrWhiteSpace(bdCache.FechaUltimaApertura) Then
                Dim fuaReset As Date
                If Date.TryParse(bdCache.FechaUltimaApertura, fuaReset) Then
                    If fuaReset.Month <> Date.Today.Month OrElse fuaReset.Year <> Date.Today.Year Then
                        BorrarNormatividad()
                        bdCache.Normatividad = ""
                    End If
                End If
            End If

            ' Anti retroceso offline: si el reloj retrocedio 2+ dias desde la ultima conexion API
            If Not retrocesoDetectado Then
                Dim fu As Date
                If Date.TryParseExact(bdCache.FechaUltimaConexion, "yyyy-MM-dd", Nothing, Globalization.DateTimeStyles.None, fu) Then
                    If Date.Today < fu.AddDays(-1) Then retrocesoDetectado = True
                End If
            End If
        End If

        ' Llamar a la API si hay internet
        Dim response As ApiLicenseResponse = Nothing
        If HayInternet() Then
            response = LlamarApiValidacion(empresa, fp)
        End If

        ' --- OFFLINE (sin conexion, ping fallo o error de red) ----------------
        If response Is Nothing Then

            ' Modo offline: cache local valida Y mes coincide Y codigo de normatividad valido
            If bdCache IsNot Nothing AndAlso
               EsMismoMesAnio(bdCache.FechaUltimaConexion) AndAlso
               ValidarCodigoNormatividad(bdCache.Normatividad) Then

                ' Usar subscription_limit_cached (guardado en ultima conexion API)
                ' directamente - sin intentar consultar una API que no esta conectada
                Dim fUltima As Date
                Dim limiteDate As Date = Date.MinValue

                If Date.TryParseExact(bdCache.FechaUltimaConexion, "yyyy-MM-dd", Nothing, Globalization.DateTimeStyles.None, fUltima) Then

                    ' Desde subscription_limit_cached (ultima fecha real desde API)
                    Dim slParsed As Date
                    If Not String.IsNullOrEmpty(bdCache.SubscriptionLimit) AndAlso
                       Date.TryParseExact(bdCache.SubscriptionLimit, "yyyy-MM-dd", Nothing, Globalization.DateTimeStyles.None, slParsed) Then
                        limiteDate = slParsed
                    End If

                    ' Si no hay limite conocido: aplicar periodo de gracia de 3 dias
                    If limiteDate = Date.MinValue Then
                        limiteDate = fUltima.AddDays(3)
                    End If

                    ' Continuar offline solo hasta el limite conocido o el periodo de gracia
                    If Date.Today <= limiteDate Then
                        RegistrarApertura()
                        Return New LicenseValidationResult With {
                            .Status = LicenseStatus.Valido,
                            .Message = $"Modo offline (limite suscripcion cached: {limiteDate:yyyy-MM-dd})",
                            .AlertaFecha = VerificarAnomaliasFecha()
                        }
                    End If
                End If
            End If

            Return New LicenseValidationResult With {
                .Status = LicenseStatus.RequiereInternet,
                .Message = "Se requiere conexión a internet para verificar tu suscripción. Tu ultimo limite de suscripcion cached ya vencio. Conecta el equipo e intenta nuevamente."
            }
        End If

        ' --- API indica No Autorizado ------------------------------------------
        If Not response.Authorized Then
            Return New LicenseValidationResult With {
                .Status = LicenseStatus.Bloqueado,
                .Message = If(response.PcAuthorized,
                    "Suscripción vencida o empresa no registrada. Contacte a su asesor de Callavia Digital.",
                    $"Esta PC no está autorizada para operar como {empresa}. Contacte a su administrador."),
                .PcAuthorized = response.PcAuthorized
            }
        End If

        ' --- Autorizado: actualizar cache local --------------------------------
        GuardarDatosBD(response.MonthlyCode, response.ServerTime, response.ExpiresAt)
        RegistrarApertura()

        ' Verificar desfase entre reloj local y servidor
        Dim alertaFechaResp As String = String.Empty
        Dim fechaServidor As Date
        Dim serverTimeOk As Boolean = Date.TryParseExact(response.ServerTime, "yyyy-MM-dd",
                                                          Nothing, Globalization.DateTimeStyles.None,
                                                          fechaServidor)
        If serverTimeOk Then
            Dim desfase = Math.Abs((fechaServidor - Date.Today).Days)
            If desfase > 1 Then
                alertaFechaResp = $"La fecha del sistema ({Date.Today:dd/MM/yyyy}) difiere del servidor ({fechaServidor:dd/MM/yyyy}). Verifique la fecha del equipo."
            End If
        End If

        Dim res As New LicenseValidationResult() With {
            .Status = LicenseStatus.Valido
        }

        ' Agregar alerta de fecha si existe
        res.AlertaFecha = If(String.IsNullOrEmpty(alertaFechaResp), VerificarAnomaliasFecha(), alertaFechaResp)

        ' Extraer fecha de vencimiento del campo expiresAt
        Dim dtLimite As Date
        If Date.TryParseExact(response.ExpiresAt, "yyyy-MM-dd",
                              Nothing, Globalization.DateTimeStyles.None,
                              dtLimite) Then
            res.SubscriptionLimit = dtLimite

            ' Avisar si faltan 5 dias o menos para el vencimiento
            Dim hoy As Date = If(serverTimeOk, fechaServidor, Date.Today)
            Dim diasRestantes As Integer = CInt((dtLimite - hoy).TotalDays)
            If diasRestantes >= 0 AndAlso diasRestantes <= 5 Then
                res.Status = LicenseStatus.Advertencia
                res.DiasRestantes = diasRestantes
                res.Message =
                    If(diasRestantes = 0,
                       $"Su suscripción está en período de gracia y HOY es el último día ({dtLimite:dd/MM/yyyy})." & vbCrLf &
                       "Realice el pago para evitar la suspensión del servicio.",
                       $"Su suscripción está en período de gracia: le queda{If(diasRestantes = 1, "", "n")} " &
                       $"{diasRestantes} día{If(diasRestantes = 1, "", "s")} antes de que finalice ({dtLimite:dd/MM/yyyy})." & vbCrLf &
                       "Realice el pago para continuar sin interrupciones.")
            End If
        End If

        Return res
    End Function

    ' ==========================================================================
    ' VALIDACION DE ANOMALIAS POR FECHA
    ' Detecta patrones sospechosos en Ingresos que indiquen manipulación de fecha.
    ' NO bloquea — solo genera alerta informativa.
    ' ==========================================================================
    Private Function VerificarAnomaliasFecha() As String
        Try
            Const SQL_ULTIMA_FECHA As String = "SELECT MAX(Fecha) AS UltimaFecha FROM Ingresos"
            Dim tbl As New DataTable()
            Dim da As New OleDb.OleDbDataAdapter(SQL_ULTIMA_FECHA, Variables_Generales.Conexion_Registros)
            da.Fill(tbl)
            If tbl.Rows.Count = 0 OrElse IsDBNull(tbl.Rows(0)("UltimaFecha")) Then Return String.Empty

            Dim ultimaFecha As Date = CDate(tbl.Rows(0)("UltimaFecha"))

            ' Diferencia en meses entre hoy y la ultima venta
            Dim hoy As Date = Date.Today
            Dim difMeses = (hoy.Year - ultimaFecha.Year) * 12 + (hoy.Month - ultimaFecha.Month)

            If difMeses < 0 Then
                Return "Hay ventas registradas en fechas futuras. Verifique la fecha del sistema."
            ElseIf difMeses > 2 Then
                Return $"Sin actividad registrada hace más de 2 meses (última venta: {ultimaFecha:dd/MM/yyyy})."
            End If

        Catch ex As Exception
            ' No bloquear por excepción en validación de anomalías
        End Try
        Return String.Empty
    End Function

    ' ==========================================================================
    ' ACCESO A BASE DE DATOS LOCAL (tabla Configuracion)
    ' ==========================================================================

    ' Asegurar columnas requeridas existen en Configuracion
    Private Sub EnsureColumnsLicencia()
        Try
            If Variables_Generales.Conexion_Datos.State = ConnectionState.Closed Then Variables_Generales.Conexion_Datos.Open()
            Dim schema = Variables_Generales.Conexion_Datos.GetSchema("Columns", New String() {Nothing, Nothing, "Configuracion", Nothing})
            Dim existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In schema.Rows
                existing.Add(row("COLUMN_NAME").ToString())
            Next
            Dim REQUIRED_COLS() As String = {"normatividad", "activacion", "fecha_ultima_conexion", "fecha_ultima_apertura", "subscription_limit_cached"}
            For Each col In REQUIRED_COLS
                If Not existing.Contains(col) Then
                    Using cmd As New OleDbCommand($"ALTER TABLE Configuracion ADD COLUMN {col} TEXT(100)",
                                                   Variables_Generales.Conexion_Datos)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        Catch ex As Exception
            ' No bloquear el flujo por error al actualizar schema
        End Try
    End Sub

    Private Class BdLicenseData
        Public Property Normatividad As String = ""
        Public Property FechaUltimaConexion As String = ""
        Public Property FechaUltimaApertura As String = ""
        Public Property SubscriptionLimit As String = ""
    End Class

    Private Function LeerDatosBD() As BdLicenseData
        Try
            Const SQL_LEER_CACHE As String = "SELECT normatividad, activacion, fecha_ultima_conexion, fecha_ultima_apertura, subscription_limit_cached FROM Configuracion"
            Dim tbl As New DataTable()
            Dim da As New OleDb.OleDbDataAdapter(SQL_LEER_CACHE, Variables_Generales.Conexion_Datos)
            da.Fill(tbl)
            If tbl.Rows.Count = 0 Then Return Nothing
            Dim slVal As String = ""
            Try : slVal = tbl.Rows(0)("subscription_limit_cached").ToString().Trim() : Catch : End Try

            Return New BdLicenseData() With {
                .Normatividad = tbl.Rows(0)("normatividad").ToString().Trim(),
                .FechaUltimaConexion = tbl.Rows(0)("fecha_ultima_conexion").ToString().Trim(),
                .FechaUltimaApertura = tbl.Rows(0)("fecha_ultima_apertura").ToString().Trim(),
                .SubscriptionLimit = slVal
            }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub GuardarDatosBD(monthlyCode As String, serverTime As String, Optional subscriptionLimit As String = "")
        Try
            Dim SQL_UPDATE As String = $"UPDATE Configuracion SET normatividad = ?, fecha_ultima_conexion = ?"
            If Not String.IsNullOrEmpty(subscriptionLimit) Then SQL_UPDATE &= ", subscription_limit_cached = ?"
            Using cmd As New OleDbCommand(SQL_UPDATE, Variables_Generales.Conexion_Datos)
                cmd.Parameters.AddWithValue("@norm", monthlyCode)
                cmd.Parameters.AddWithValue("@fecha", serverTime)
                If Not String.IsNullOrEmpty(subscriptionLimit) Then
                    cmd.Parameters.AddWithValue("@subLimit", subscriptionLimit)
                End If
                If Variables_Generales.Conexion_Datos.State = ConnectionState.Closed Then Variables_Generales.Conexion_Datos.Open()
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Silencioso: no bloquear al usuario por fallo de escritura en cache
        End Try
    End Sub

    Private Sub RegistrarApertura()
        Try
            Using cmd As New OleDbCommand($"UPDATE Configuracion SET fecha_ultima_apertura = ?",
                                           Variables_Generales.Conexion_Datos)
                cmd.Parameters.AddWithValue("@fecha",
                    Date.Today.ToString("yyyy-MM-dd HH:mm:ss"))
                If Variables_Generales.Conexion_Datos.State = ConnectionState.Closed Then Variables_Generales.Conexion_Datos.Open()
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    ' Borra el codigo de normatividad en la BD (al cambiar de mes)
    Private Sub BorrarNormatividad()
        Try
            Using cmd As New OleDbCommand("UPDATE Configuracion SET normatividad = ''",
                                           Variables_Generales.Conexion_Datos)
                If Variables_Generales.Conexion_Datos.State = ConnectionState.Closed Then Variables_Generales.Conexion_Datos.Open()
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    Private Shared Function EsMismoMesAnio(fechaStr As String) As Boolean
        If String.IsNullOrWhiteSpace(fechaStr) Then Return False
        Dim d As Date
        If Not Date.TryParseExact(fechaStr, "yyyy-MM-dd",
                                  Nothing, Globalization.DateTimeStyles.None, d) Then Return False
        Return (d.Year = Date.Today.Year AndAlso d.Month = Date.Today.Month)
    End Function

    ' Evita el deadlock SynchronizationContext: ejecuta el async en un hilo pool
    ' (sin loop de UI) y bloquea el hilo llamador sin problemas.
    Private Shared Function EjecutarSinDeadlock(Of T)(op As Func(Of Task(Of T))) As T
        Return Task.Run(op).GetAwaiter().GetResult()
    End Function
    ' ==========================================================================

    Private Function LlamarApiValidacion(empresa As String, fp As String) As ApiLicenseResponse
        Try
            ' Construir el JSON body manualmente (sin Newtonsoft)
            Dim baseUrl_val As String = If(Variables_Generales.API_MODE = "Production", "https://api.licencias-servidor.example", "http://localhost:5258")
            Dim machineName_val = System.Environment.MachineName
            ' Obtener versión real de la aplicación (ClickOnce o Assembly)
            Dim appVersion_val As String = ""
            Try
                If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                    appVersion_val = System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.ToString()
                Else
                    appVersion_val = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
                End If
            Catch
                appVersion_val = ""
            End Try
            Dim bodyJson = $"{{""empresa"":""{empresa}"",""fingerprint"":""{fp}"",""pcName"":""{machineName_val}"",""appVersion"":""{appVersion_val}""}}"

            Dim response = EjecutarSinDeadlock(Function() _http.PostAsync($"{baseUrl_val}/api/v1/license/validate",
                New StringContent(bodyJson, Encoding.UTF8, "application/json")))

            ' Manejar HTTP 403 - Bloqueado (PC no autorizada)
            If response.StatusCode = Net.HttpStatusCode.Forbidden OrElse
               response.StatusCode = Net.HttpStatusCode.Forbidden Then

                Dim pcAu As Boolean = True

                Try
                    Dim body403 = EjecutarSinDeadlock(Function() response.Content.ReadAsStringAsync())
                    If Not String.IsNullOrEmpty(body403) Then
                        Dim low = body403.ToLowerInvariant()
                        If low.Contains("pc_not_authorized") OrElse
                           low.Contains("pc no registrada") OrElse
                           low.Contains("machine_not_registered") OrElse
                           low.Contains("pc no autorizada") Then
                            pcAu = False
                        End If
                    End If
                Catch ex As Exception
                    ' Ignorar error al leer body 403
                End Try

                Return New ApiLicenseResponse With {.Authorized = False, .PcAuthorized = pcAu}

            ElseIf response.StatusCode = Net.HttpStatusCode.NotFound OrElse
               response.StatusCode = Net.HttpStatusCode.NotFound Then
                Return New ApiLicenseResponse With {.Authorized = False}

            ElseIf Not response.IsSuccessStatusCode Then
                Return Nothing
            End If

            Dim jsonStr = EjecutarSinDeadlock(Function() response.Content.ReadAsStringAsync())
            Dim root = JsonDocument.Parse(jsonStr).RootElement

            Return New ApiLicenseResponse With {
                .Authorized = GetBoolJ(root, "authorized"),
                .ExpiresAt = GetStrJ(root, "expiresAt"),
                .ServerTime = GetStrJ(root, "serverTime"),
                .MonthlyCode = GetStrJ(root, "monthlyCode"),
                .Message = GetStrJ(root, "message")
                }

        Catch ex As Exception
            ' La API no respondio -> modo offline
            Return Nothing
        End Try
    End Function

    ' ==========================================================================
    ' VERIFICADOR DE CONECTIVIDAD
    ' PRIMARIO: ICMP ping a un servidor DNS publico
    ' FALLBACK: TCP puerto 443 saliente al host del licenciador (detecta
    '   firewalls corporativos que bloquean ICMP)
    ' ==========================================================================
    Private Function HayInternet() As Boolean
        ' Nivel 1 primario: ICMP directo a servidor DNS publico (8.8.8.8)
        Try
            Dim p As New System.Net.NetworkInformation.Ping()
            Dim reply = p.Send(LocalConfigurationService.Instance.GetValue("HostVerificacionInternet", "8.8.8.8").ToString(), 4000)
            If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then Return True
        Catch
        End Try

        ' Nivel 2 fallback: TCP puerto 443 saliente al host del licenciador
        '   Solo se llega aqui si 8.8.8.8 no responde (red muy restrictiva)
        Try
            Dim tcpTask = Task.Run(Function() As Boolean
                                       Using tcp As New System.Net.Sockets.TcpClient()
                                           tcp.ConnectAsync("licencias-servidor.example", 443).Wait(4000)
                                           Return tcp.Connected
                                       End Using
                                   End Function)
            If tcpTask.GetAwaiter().GetResult() Then Return True
        Catch
        End Try

        Return False
    End Function

    ' ==========================================================================
    ' HUELLA DE LA MAQUINA
    ' ==========================================================================
    Public Function MachineFingerprint() As String
        If _fingerprint IsNot Nothing Then Return _fingerprint

        Dim partes As New List(Of String)
        partes.Add(Environment.MachineName.ToUpper())

        Try
            ' Tomar el primer ProcessorId valido que devuelva WMI
            Using searcher As New Management.ManagementObjectSearcher(
                "SELECT ProcessorId FROM Win32_Processor")
                For Each obj As Management.ManagementObject In searcher.Get()
                    Dim pid = obj("ProcessorId")?.ToString()
                    If Not String.IsNullOrEmpty(pid) Then
                        partes.Add(pid)
                        Exit For   ' Solo tomamos el primero disponible
                    End If
                Next
            End Using
        Catch
        End Try

        Try
            Dim nic = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces() _
                          .Where(Function(n) n.OperationalStatus =
                                 System.Net.NetworkInformation.OperationalStatus.Up AndAlso
                                 n.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback AndAlso
                                 n.GetPhysicalAddress().ToString().Length > 0) _
                          .OrderBy(Function(n) n.Name) _
                          .Select(Function(n) n.GetPhysicalAddress().ToString()) _
                          .FirstOrDefault()
            If Not String.IsNullOrEmpty(nic) Then partes.Add(nic)
        Catch
        End Try

        _fingerprint = ComputarHash(String.Join("|", partes))
        Return _fingerprint
    End Function

    Private Shared Function ComputarHash(input As String) As String
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(input))).Replace("-", "").ToLower()
        End Using
    End Function

    ' --- Modelo y helpers internos ---

    Private Class ApiLicenseResponse
        Public Property Authorized As Boolean = False
        Public Property ExpiresAt As String = ""
        Public Property ServerTime As String = ""
        Public Property MonthlyCode As String = ""
        Public Property Message As String = ""
        Public Property PcAuthorized As Boolean = True
    End Class

    Private Shared Function GetStrJ(root As JsonElement, prop As String) As String
        Dim el As JsonElement
        If root.TryGetProperty(prop, el) AndAlso el.ValueKind = JsonValueKind.String Then
            Return el.GetString()
        End If
        Return String.Empty
    End Function

    Private Shared Function GetBoolJ(root As JsonElement, prop As String, Optional defaultVal As Boolean = False) As Boolean
        Dim el As JsonElement
        If root.TryGetProperty(prop, el) Then
            ' El servidor puede devolver bool nativo o string ("true"/"false")
            If el.ValueKind = JsonValueKind.True Then Return True
            If el.ValueKind = JsonValueKind.False Then Return False
            If el.ValueKind = JsonValueKind.String Then
                Dim s = el.GetString()
                If String.Equals(s, "true", StringComparison.OrdinalIgnoreCase) Then Return True
                If String.Equals(s, "false", StringComparison.OrdinalIgnoreCase) Then Return False
            End If
        End If
        Return defaultVal
    End Function

End Class

' ==========================================================================
' RESULTADO DE VALIDACION (publico - consumido por Login.vb)
' ==========================================================================
Public Enum LicenseStatus
    Valido           ' Operacion normal
    Advertencia      ' Mostrar aviso, permitir continuar
    RequiereInternet ' Cache vencio, necesita reconectarse
    Bloqueado        ' Autorizacion rechazada
End Enum

Public Class LicenseValidationResult
    Public Property Status As LicenseStatus
    Public Property Message As String = ""
    ' Mensaje de alerta por desfase de fecha (vacio si no hay problema)
    Public Property AlertaFecha As String = String.Empty
    ' Fecha limite de suscripcion (informada por la API)
    Public Property SubscriptionLimit As Date = Nothing
    ' Dias restantes hasta el vencimiento
    Public Property DiasRestantes As Integer = -1
    ' True si la PC esta autorizada; False = PC no registrada en la empresa
    Public Property PcAuthorized As Boolean = True
End Class
