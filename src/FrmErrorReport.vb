' Shows an error window for an exception, lets the user expand its technical details, and posts a
' JSON summary of the error to a diagnostics endpoint. The constructor builds every control
' through BuildLayout. The expand button toggles the details panel and the form height. The send
' button serializes the payload, posts it, and on failure writes it as a file under the local
' application data folder. The shared ReintentarPendientesAsync can be called on its own to resend
' those saved files, and it uses the same HttpClient. Option Compare Text makes the string = tests
' here, including the "Production" mode check, case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Deployment.Application

''' <summary>
''' Formulario de reporte de errores global.
'''
''' Funciones:
''' - Muestra mensaje amigable en español (sin tecnicismos).
''' - Permite al usuario continuar (si el programa sigue siendo usable) o cerrar.
''' - Envía el reporte a la API.
''' - Si no hay internet, guarda el reporte localmente y lo reintenta más adelante.
''' </summary>
Public Class FrmErrorReport

    Private ReadOnly _exception As Exception
    Private ReadOnly _context As String
    ''' <summary>
    ''' Paths of reports this window saved after failed attempts; they are deleted after a later
    ''' successful send so the same report is not resent from disk.
    ''' </summary>
    Private ReadOnly _archivosPendientes As New List(Of String)

    ' ── Estados del tamaño ────────────────────────────────────────────────
    Private Const FORM_W As Integer = 640
    ''' <summary>
    ''' Compact height fits the buttons (y 200 to 240); the wide height adds the details panel at y
    ''' 250 with height 270, ending at 520 and leaving a 20 pixel margin inside 540.
    ''' </summary>
    Private Const FORM_H_COMPACTO As Integer = 260
    Private Const FORM_H_AMPLIO As Integer = 540

    ''' <summary>
    ''' Becomes True only when the checkbox is ticked and the send either succeeds or is saved
    ''' offline; the close button forces False, and closing from the title bar leaves the previous
    ''' value.
    ''' </summary>
    Public Property UsuarioContinuar As Boolean = False

    ' ── Colores del tema oscuro ───────────────────────────────────────────
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(231, 76, 60)  ' rojo error
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)  ' cyan
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)
    Private Shared ReadOnly ClrSecundario As Color = Color.FromArgb(80, 80, 100)
    Private Shared ReadOnly ClrExito As Color = Color.FromArgb(39, 174, 96)

    ''' <summary>
    ''' One client is shared by all instances and the background retry; the 15 second timeout turns
    ''' an unreachable server into an exception, which BtnEnviar_Click treats as "no connection".
    ''' </summary>
    Private Shared ReadOnly _http As New HttpClient With {
        .Timeout = TimeSpan.FromSeconds(15)
    }

    Public Sub New(ex As Exception, context As String)
        _exception = ex
        ' A Nothing context becomes "Aplicacion", which then appears in both the details label and
        ' the payload.
        _context = If(context, "Aplicacion")
        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        Text = "Callavia - Error inesperado"
        ClientSize = New Size(FORM_W, FORM_H_COMPACTO)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        BackColor = ClrFondo
        ' TopMost keeps the report above the application's other windows.
        TopMost = True

        ' ── Título ─────────────────────────────────────────────────────────
        _lblTitulo = New Label With {
            .Text = "Callavia detectó un error inesperado",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrBorde,
            .Location = New Point(20, 16),
            .Size = New Size(600, 30)
        }
        Controls.Add(_lblTitulo)

        _lblSubtitulo = New Label With {
            .Text = "Algo no salió como esperabamos. Envíanos el reporte para investigarlo.",
            .Font = New Font("Segoe UI", 9.5F),
            .ForeColor = ClrSubTexto,
            .Location = New Point(20, 52),
            .Size = New Size(600, 40)
        }
        Controls.Add(_lblSubtitulo)

        ' ── Checkbox para intentar continuar ───────────────────────────────
        _chkContinuar = New CheckBox With {
            .Text = "Intentar continuar con el programa",
            .Font = New Font("Segoe UI", 9),
            .ForeColor = ClrSubTexto,
            .Location = New Point(20, 100),
            .Size = New Size(600, 24),
            .Checked = False  ' Por defecto desmarcado, pero visible para que el usuario sepa que puede elegir
        }
        Controls.Add(_chkContinuar)

        ' ── Estado (reporte enviado, error de envío, etc.) ──────────────────
        _lblEstado = New Label With {
            .Text = "",
            .Font = New Font("Segoe UI", 9, FontStyle.Italic),
            .ForeColor = ClrSubTexto,
            .Location = New Point(20, 130),
            .Size = New Size(600, 20)
        }
        Controls.Add(_lblEstado)

        ' ── Botones ────────────────────────────────────────────────────────
        _btnAmpliar = CrearBoton("▼  Ampliar detalles",
                                 New Point(20, 200), New Size(190, 40),
                                 ClrSecundario, ClrTexto)
        AddHandler _btnAmpliar.Click, AddressOf BtnAmpliar_Click
        Controls.Add(_btnAmpliar)

        _btnEnviar = CrearBoton("Enviar reporte",
                                New Point(220, 200), New Size(200, 40),
                                ClrBoton, ClrBotonTexto)
        AddHandler _btnEnviar.Click, AddressOf BtnEnviar_Click
        Controls.Add(_btnEnviar)

        _btnCerrar = CrearBoton("Cerrar programa",
                                New Point(430, 200), New Size(190, 40),
                                ClrSecundario, ClrTexto)
        ' Records that the user chose to quit before closing, so the caller reads False.
        AddHandler _btnCerrar.Click, Sub(s, ev)
                                         Me.UsuarioContinuar = False
                                         Close()
                                     End Sub
        Controls.Add(_btnCerrar)

        ' ── Panel de detalles (colapsado por defecto) ────────────────────────
        _pnlDetalles = New Panel With {
            .Location = New Point(20, 250),
            .Size = New Size(600, 270),
            .BackColor = ClrFondo,
            .Visible = False
        }
        ' The panel must be added before its children are built, because the context label and
        ' text box take their sizes from its Width and Height.
        Controls.Add(_pnlDetalles)

        _lblContexto = New Label With {
            .Text = $"Contexto: {_context}",
            .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(0, 0),
            .Size = New Size(_pnlDetalles.Width, 40)
        }
        _pnlDetalles.Controls.Add(_lblContexto)

        ' Sized 600 by 225, the panel height of 270 minus the 45 pixels taken by the context
        ' label.
        _txtDetalles = New TextBox With {
            .Multiline = True,
            .ReadOnly = True,
            .ScrollBars = ScrollBars.Vertical,
            .Font = New Font("Consolas", 9),
            .BackColor = ClrPanel,
            .ForeColor = ClrTexto,
            .BorderStyle = BorderStyle.FixedSingle,
            .Location = New Point(0, 45),
            .Size = New Size(_pnlDetalles.Width, _pnlDetalles.Height - 45),
            .Text = ConstruirDetalle()
        }
        _pnlDetalles.Controls.Add(_txtDetalles)
    End Sub

    ''' <summary>
    ''' Toggles the panel and switches the client height between the two constants, so its
    ''' visibility and the form size always change together.
    ''' </summary>
    Private Sub BtnAmpliar_Click(sender As Object, e As EventArgs)
        If _pnlDetalles.Visible Then
            ' Está abierto -> colapsar
            _pnlDetalles.Visible = False
            ClientSize = New Size(FORM_W, FORM_H_COMPACTO)
            _btnAmpliar.Text = "▼  Ampliar detalles"
        Else
            ' Está colapsado -> abrir
            _pnlDetalles.Visible = True
            ClientSize = New Size(FORM_W, FORM_H_AMPLIO)
            _btnAmpliar.Text = "▲  Ocultar detalles"
        End If
    End Sub

    ''' <summary>
    ''' Builds the shared button style; a flat style with BorderSize 0 leaves only the background
    ''' colour as the button outline.
    ''' </summary>
    Private Shared Function CrearBoton(texto As String, loc As Point,
                                       sz As Size, bg As Color, fg As Color) As Button
        Dim boton As New Button With {
            .Text = texto,
            .Location = loc,
            .Size = sz,
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = bg,
            .ForeColor = fg,
            .FlatStyle = FlatStyle.Flat,
            .Cursor = Cursors.Hand
        }
        boton.FlatAppearance.BorderSize = 0
        Return boton
    End Function

    ''' <summary>
    ''' Only the inner exception's message is included, not its type or trace; a Nothing exception
    ''' yields a placeholder instead of throwing.
    ''' </summary>
    Private Function ConstruirDetalle() As String
        If _exception Is Nothing Then Return "(sin detalles)"
        Dim sb As New StringBuilder()
        sb.AppendLine($"Tipo: {_exception.GetType().FullName}")
        sb.AppendLine($"Mensaje: {_exception.Message}")
        sb.AppendLine()
        sb.AppendLine("Traza:")
        sb.AppendLine(_exception.StackTrace)
        If _exception.InnerException IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLine($"Inner: {_exception.InnerException.Message}")
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Construye el payload JSON que se envía al endpoint de diagnóstico.
    ''' NO incluye datos sensibles (contraseñas, keys de seguridad, etc.).
    ''' </summary>
    Private Function ConstruirPayload() As Object
        ' Intentar obtener el Business_Id de la configuración
        Dim businessId As String = ""
        ' Any failure reading the configuration is swallowed and leaves businessId empty, so
        ' building the payload continues.
        Try
            businessId = ConfigurationService.Instance.GetConfigValue("Business_Id", "")
        Catch
        End Try
        ' An anonymous type; JsonSerializer writes its property names exactly as spelled here, so
        ' the JSON keys are camelCase. The timestamp uses the "o" round-trip format in UTC.
        Return New With {
            .businessId = businessId,
            .empresa = If(Variables_Generales.Nombre_Empresa, ""),
            .pcName = Environment.MachineName,
            .context = _context,
            .exceptionType = _exception.[GetType]().FullName,
            .message = _exception.Message,
            .stackTrace = If(_exception.StackTrace, ""),
            .innerMessage = If(_exception.InnerException?.Message, ""),
            .appVersion = GetAppVersion(),
            .timestamp = DateTime.UtcNow.ToString("o")
        }
    End Function

    Private Sub GuardarReportePendiente(json As String)
        Try
            Dim carpeta = CarpetaReportesPendientes()
            Directory.CreateDirectory(carpeta)
            ' The millisecond UTC time in the name keeps files apart; a save at 14:03:07.250 ends
            ' in "_140307_250.json", which matches the "error_*.json" filter used by the retry.
            Dim archivo = Path.Combine(carpeta, $"error_{DateTime.UtcNow:yyyyMMdd_HHmmss_fff}.json")
            ' Write failures are passed on, so callers can tell whether the report reached
            ' disk.
            File.WriteAllText(archivo, json, Encoding.UTF8)
            ' The path is recorded only after the write has succeeded.
            _archivosPendientes.Add(archivo)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Shared Function CarpetaReportesPendientes() As String
        Return Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "PriraDor",
            "error_reports_pending"
        )
    End Function

    ''' <summary>
    ''' Reintenta enviar reportes guardados de ejecuciones anteriores. No bloquea.
    ''' </summary>
    Public Shared Sub ReintentarPendientesAsync()
        ' Task.Run returns at once and the task is not awaited, so callers are never blocked; the
        ' outer Try swallows folder or listing errors.
        Task.Run(Async Function() As Task
                     Try
                         Dim carpeta = CarpetaReportesPendientes()
                         ' With no folder or no matching files, nothing is sent.
                         If Not Directory.Exists(carpeta) Then Return

                         Dim archivos = Directory.GetFiles(carpeta, "error_*.json")
                         If archivos.Length = 0 Then Return

                         ' Uses the same endpoint choice as BtnEnviar_Click.
                         Dim apiBase As String = If(
                             Variables_Generales.API_MODE = "Production",
                             "https://api.soporte.example",
                             Variables_Generales.API_URL_DEVELOPMENT)

                         Dim url = $"{apiBase}/api/diagnostics/error-report"

                         ' Files are posted one at a time; an error on one file skips to the next.
                         For Each archivo In archivos
                             Try
                                 Dim json = File.ReadAllText(archivo, Encoding.UTF8)
                                 Dim content = New StringContent(json, Encoding.UTF8, "application/json")
                                 Dim resp = Await _http.PostAsync(url, content)
                                 ' A file is deleted only on a success status, so rejected reports
                                 ' stay on disk for the next call.
                                 If resp.IsSuccessStatusCode Then
                                     File.Delete(archivo)
                                 End If
                             Catch
                             End Try
                         Next
                     Catch
                     End Try
                 End Function)
    End Sub

    Private Shared Function GetAppVersion() As String
        Try
            ' Outside a network deployment, or if reading the deployment throws, the version is
            ' reported as "dev".
            If ApplicationDeployment.IsNetworkDeployed Then
                Dim v = ApplicationDeployment.CurrentDeployment.CurrentVersion
                Return $"{v.Major}.{v.Minor}.{v.Build}.{v.Revision}"
            End If
        Catch
        End Try
        Return "dev"
    End Function

    ''' <summary>
    ''' Disabling the button first prevents a second post while the await is pending.
    ''' </summary>
    Private Async Sub BtnEnviar_Click(sender As Object, e As EventArgs)
        _btnEnviar.Enabled = False
        _btnEnviar.Text = "Enviando..."
        _lblEstado.Text = "Conectando con Callavia..."
        _lblEstado.ForeColor = ClrSubTexto

        ' Ends as one of "success", "http_error", "no_connection" or "save_error"; "error" is
        ' never set later and falls to Case Else.
        Dim resultado = "error"
        Dim payloadJson = ""
        Dim httpCode = 0

        Try
            ' Serialization runs inside the Try, so a failure there also takes the local-save
            ' path.
            payloadJson = JsonSerializer.Serialize(ConstruirPayload())
            ' Si API_MODE es Production -> API de producción (VPS)
            ' Si no                     -> localhost:5258 (desarrollo)
            Dim apiBase As String = If(
                Variables_Generales.API_MODE = "Production",
                "https://api.soporte.example",
                Variables_Generales.API_URL_DEVELOPMENT
            )
            Dim content = New StringContent(payloadJson, Encoding.UTF8, "application/json")
            Dim resp = Await _http.PostAsync($"{apiBase}/api/diagnostics/error-report", content)

            If resp.IsSuccessStatusCode Then
                resultado = "success"
                ' Removes files saved by earlier failed attempts from this same window, since the
                ' report has now been delivered.
                For Each pendiente In _archivosPendientes
                    Try
                        File.Delete(pendiente)
                    Catch
                    End Try
                Next
            Else
                ' If saving here throws, the outer Catch rebuilds the payload and tries to save
                ' once more, ending as "no_connection" or "save_error" instead of "http_error".
                httpCode = CInt(resp.StatusCode)
                resultado = "http_error"
                GuardarReportePendiente(payloadJson)
            End If

        Catch ex As Exception
            ' Sin conexión u otro error de red -> guardar para reintento
            Try
                GuardarReportePendiente(JsonSerializer.Serialize(ConstruirPayload()))
                resultado = "no_connection"
            Catch ex2 As Exception
                resultado = "save_error"
            End Try
        End Try

        ' The success and offline-save outcomes close the window after a short pause. The
        ' HTTP-error and save-failure outcomes keep it open and re-enable the button as
        ' "Reintentar".
        Select Case resultado
            Case "success"
                _lblEstado.Text = "Reporte enviado. Gracias por ayudarnos a mejorar."
                _lblEstado.ForeColor = ClrExito
                _btnEnviar.Text = "Enviado"
                UsuarioContinuar = _chkContinuar.Checked
                ' The pause keeps the confirmation visible before the form closes itself.
                Await Task.Delay(1500)
                Me.Close()

            Case "no_connection"
                _lblEstado.Text = "Sin conexión. Reporte guardado para enviar cuando haya internet."
                _lblEstado.ForeColor = ClrExito
                _btnEnviar.Text = "Guardado"
                UsuarioContinuar = _chkContinuar.Checked
                Await Task.Delay(1800)
                Me.Close()

            Case "http_error"
                _lblEstado.Text = $"No se pudo enviar (HTTP {httpCode}). Guardado para reintento."
                _lblEstado.ForeColor = ClrBorde
                _btnEnviar.Enabled = True
                _btnEnviar.Text = "Reintentar"

            Case Else
                _lblEstado.Text = "Error enviando y no se pudo guardar localmente."
                _lblEstado.ForeColor = ClrBorde
                _btnEnviar.Enabled = True
                _btnEnviar.Text = "Reintentar"
        End Select
    End Sub

End Class
