' Shows a modal sign-in dialog that sends an email and password to a web login endpoint and, on
' success, hands the returned business identifier and the email back to the caller. The
' constructor builds every control in code. It wires Enter in either text box and the login button
' to the same async handler. That handler validates input, posts JSON through one HttpClient
' shared by all instances, turns HTTP failures and timeouts into messages in the status label, and
' passes the response body to the JSON parser. Only when an identifier is found does it fill the
' result properties, set DialogResult to OK and close, so callers should read the results only
' after an OK result.
Option Compare Text
Imports System.Net.Http
Imports System.Text

Public Class FrmLoginDesktopSetup
    Inherits Form

    ''' <summary>
    ''' Stays empty unless login succeeded; it is set together with EmailResult just before the
    ''' dialog closes with OK.
    ''' </summary>
    Public Property BusinessIdResult As String = ""
    Public Property EmailResult As String = ""

    ' Paleta consistente con el resto del app
    Private Shared ReadOnly ClrFondo      As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel      As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde      As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto      As Color = Color.White
    Private Shared ReadOnly ClrSubTexto   As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton      As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)
    Private Shared ReadOnly ClrError      As Color = Color.FromArgb(231, 76, 60)

    Private TxtEmail      As TextBox
    Private TxtPassword   As TextBox
    Private BtnTogglePass As Button
    Private BtnLogin      As Button
    Private BtnCancelar   As Button
    Private LblEstado     As Label

    ''' <summary>
    ''' Shared by every instance of the form so connections are reused. The timeout is set in the
    ''' initializer, before any request is sent, and when it expires the request fails as a
    ''' TaskCanceledException handled in BtnLogin_Click.
    ''' </summary>
    Private Shared ReadOnly _http As New HttpClient() With {
        .Timeout = TimeSpan.FromSeconds(15)
    }

    ''' <summary>
    ''' Builds the whole layout by hand with fixed pixel coordinates on a fixed-size dialog; the
    ''' controls appear only once they are added in the AddRange call at the end.
    ''' </summary>
    Public Sub New()
        Text            = "Iniciar sesion - Callavia Desktop"
        Size            = New Size(440, 360)
        StartPosition   = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox     = False
        MinimizeBox     = False
        BackColor       = ClrFondo
        ForeColor       = ClrTexto
        Font            = New Font("Segoe UI", 9.5F)

        ' Titulo
        Dim lblTitulo As New Label() With {
            .Text     = "Iniciar sesion",
            .Font     = New Font("Segoe UI", 14.0F, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .AutoSize  = True,
            .Location  = New Point(24, 20)
        }

        Dim lblSub As New Label() With {
            .Text     = "Usa tus credenciales del panel web para descargar el negocio",
            .Font     = New Font("Segoe UI", 9.0F),
            .ForeColor = ClrSubTexto,
            .AutoSize  = True,
            .Location  = New Point(24, 52)
        }

        ' Email
        Dim lblEmail As New Label() With {
            .Text     = "Correo electronico",
            .ForeColor = ClrSubTexto,
            .AutoSize  = True,
            .Location  = New Point(24, 90)
        }

        TxtEmail = New TextBox() With {
            .Location    = New Point(24, 112),
            .Size        = New Size(380, 28),
            .BackColor   = ClrPanel,
            .ForeColor   = ClrTexto,
            .BorderStyle = BorderStyle.FixedSingle,
            .Font        = New Font("Segoe UI", 10F)
        }

        ' Contrasena + boton ojo
        Dim lblPass As New Label() With {
            .Text     = "Contrasena",
            .ForeColor = ClrSubTexto,
            .AutoSize  = True,
            .Location  = New Point(24, 150)
        }

        TxtPassword = New TextBox() With {
            .Location             = New Point(24, 172),
            .Size                 = New Size(350, 28),
            .BackColor            = ClrPanel,
            .ForeColor            = ClrTexto,
            .BorderStyle          = BorderStyle.FixedSingle,
            .Font                 = New Font("Segoe UI", 10F),
            .UseSystemPasswordChar = True
        }

        ' TabStop is off, so tabbing moves from the password box to the next controls without
        ' stopping on the eye button.
        BtnTogglePass = New Button() With {
            .Location  = New Point(378, 172),
            .Size      = New Size(28, 28),
            .Text      = "👁",
            .BackColor = ClrPanel,
            .ForeColor = ClrSubTexto,
            .FlatStyle = FlatStyle.Flat,
            .Font      = New Font("Segoe UI", 10F),
            .Cursor    = Cursors.Hand,
            .TabStop   = False
        }
        BtnTogglePass.FlatAppearance.BorderColor = ClrSubTexto
        AddHandler BtnTogglePass.Click,
            Sub(s, e2)
                ' Flipping UseSystemPasswordChar shows or hides the typed text. The icon is then
                ' chosen from the new state, and focus goes back to the box so typing can
                ' continue.
                TxtPassword.UseSystemPasswordChar = Not TxtPassword.UseSystemPasswordChar
                BtnTogglePass.Text = If(TxtPassword.UseSystemPasswordChar, "👁", "🙈")
                TxtPassword.Focus()
            End Sub

        ' Estado / error
        LblEstado = New Label() With {
            .Text      = "",
            .ForeColor = ClrSubTexto,
            .AutoSize  = False,
            .Size      = New Size(380, 40),
            .Location  = New Point(24, 210),
            .Font      = New Font("Segoe UI", 8.5F)
        }

        ' Boton login
        BtnLogin = New Button() With {
            .Text      = "Iniciar sesion",
            .Location  = New Point(220, 270),
            .Size      = New Size(184, 36),
            .BackColor = ClrBoton,
            .ForeColor = ClrBotonTexto,
            .FlatStyle = FlatStyle.Flat,
            .Font      = New Font("Segoe UI", 10.0F, FontStyle.Bold),
            .Cursor    = Cursors.Hand
        }
        BtnLogin.FlatAppearance.BorderSize = 0

        ' Its Cancel DialogResult closes the modal dialog without any handler, and registering it
        ' as CancelButton below makes Esc do the same.
        BtnCancelar = New Button() With {
            .Text       = "Cancelar",
            .Location   = New Point(24, 270),
            .Size       = New Size(120, 36),
            .BackColor  = ClrPanel,
            .ForeColor  = ClrTexto,
            .FlatStyle  = FlatStyle.Flat,
            .Font       = New Font("Segoe UI", 9.5F),
            .Cursor     = Cursors.Hand,
            .DialogResult = DialogResult.Cancel
        }
        BtnCancelar.FlatAppearance.BorderColor = ClrSubTexto

        ' Eventos
        AddHandler BtnLogin.Click, AddressOf BtnLogin_Click
        ' Enter in either text box starts the login directly through the same handler as the
        ' button click.
        AddHandler TxtEmail.KeyDown, AddressOf Entrada_KeyDown
        AddHandler TxtPassword.KeyDown, AddressOf Entrada_KeyDown

        AcceptButton   = BtnLogin
        CancelButton   = BtnCancelar

        Controls.AddRange(New Control() {
            lblTitulo, lblSub,
            lblEmail, TxtEmail,
            lblPass, TxtPassword, BtnTogglePass,
            LblEstado,
            BtnLogin, BtnCancelar
        })
    End Sub

    Private Sub Entrada_KeyDown(sender As Object, e As KeyEventArgs)
        ' Passes the KeyEventArgs on as the EventArgs of the click handler, which ignores both of
        ' its arguments.
        If e.KeyCode = Keys.Enter Then BtnLogin_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Single place where the status text and its color change; failures pass ClrError and progress
    ''' messages pass ClrSubTexto.
    ''' </summary>
    Private Sub MostrarEstado(mensaje As String, color As Color)
        LblEstado.Text      = mensaje
        LblEstado.ForeColor = color
    End Sub

    ' Extrae businessId del JSON devuelto por /api/auth/login
    Private Function ParseBusinessIdFromLogin(json As String) As String
        ' Any parse failure, such as an empty or non-JSON body, is swallowed and falls through to
        ' the empty-string result, which the caller reports as no linked business.
        Try
            Using doc = System.Text.Json.JsonDocument.Parse(json)
                Dim root = doc.RootElement
                Dim prop As System.Text.Json.JsonElement = Nothing
                ' businessId is checked before negocioId, and each is accepted only as a non-empty
                ' JSON string. For example {"businessId":"","negocioId":"abc"} yields abc, while
                ' {"businessId":42} is skipped because its kind is Number.
                If root.TryGetProperty("businessId", prop) AndAlso prop.ValueKind = System.Text.Json.JsonValueKind.String Then
                    Dim val = prop.GetString()
                    If Not String.IsNullOrEmpty(val) Then Return val
                End If
                If root.TryGetProperty("negocioId", prop) AndAlso prop.ValueKind = System.Text.Json.JsonValueKind.String Then
                    Dim val2 = prop.GetString()
                    If Not String.IsNullOrEmpty(val2) Then Return val2
                End If
            End Using
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Async Sub BtnLogin_Click(sender As Object, e As EventArgs)
        ' The email is trimmed but the password is sent exactly as typed, so any leading or
        ' trailing spaces in it are kept.
        Dim emailVal = TxtEmail.Text.Trim()
        Dim passVal  = TxtPassword.Text

        If String.IsNullOrEmpty(emailVal) OrElse String.IsNullOrEmpty(passVal) Then
            MostrarEstado("Ingresa tu correo y contrasena.", ClrError)
            Return
        End If

        ' The button stays disabled while the request runs and is re-enabled in Finally on every
        ' exit path, including the early Returns inside the Try.
        BtnLogin.Enabled = False
        BtnLogin.Text    = "Iniciando sesion..."
        MostrarEstado("Validando credenciales...", ClrSubTexto)

        Try
            ' Because of Option Compare Text this matches Production in any letter case, such as
            ' production; any other value selects the local endpoint.
            Dim apiBase = If(Variables_Generales.API_MODE = "Production",
                             "https://api.panelnegocios.example",
                             "http://localhost:5258")

            Dim url     = $"{apiBase}/api/auth/login"
            ' Serializing the anonymous type gives a JSON object with email and password
            ' properties named as written, with any quotes in the values escaped.
            Dim bodyJson = System.Text.Json.JsonSerializer.Serialize(New With {.email = emailVal, .password = passVal})
            Dim content  = New StringContent(bodyJson, Encoding.UTF8, "application/json")

            Dim resp = Await _http.PostAsync(url, content)

            ' 401 and 403 are reported as bad credentials before the generic check, which would
            ' otherwise show them only as an HTTP error code.
            If resp.StatusCode = System.Net.HttpStatusCode.Unauthorized OrElse
               resp.StatusCode = System.Net.HttpStatusCode.Forbidden Then
                MostrarEstado("Credenciales invalidas. Verifica tu correo y contrasena.", ClrError)
                Return
            End If

            If Not resp.IsSuccessStatusCode Then
                ' For example, a 500 response shows HTTP 500 in the message.
                MostrarEstado($"Error al iniciar sesion (HTTP {CInt(resp.StatusCode)}). Intenta mas tarde.", ClrError)
                Return
            End If

            Dim respJson = Await resp.Content.ReadAsStringAsync()
            Dim bizId    = ParseBusinessIdFromLogin(respJson)

            ' An empty result covers both a successful login without an identifier and a body that
            ' could not be parsed.
            If String.IsNullOrEmpty(bizId) Then
                MostrarEstado("Tu usuario no tiene un negocio asociado. Contacta a tu asesor Callavia.", ClrError)
                Return
            End If

            BusinessIdResult = bizId
            EmailResult      = emailVal
            ' The results are assigned first so the caller sees them once ShowDialog returns with
            ' OK.
            DialogResult      = DialogResult.OK
            Close()

        Catch ex As TaskCanceledException
            ' Only the HttpClient timeout can cancel the request here, since no cancellation token
            ' is passed to PostAsync.
            MostrarEstado("Tiempo de espera agotado. Verifica tu conexion a internet.", ClrError)
        Catch ex As Exception
            MostrarEstado($"Error inesperado: {ex.Message}", ClrError)
        Finally
            ' Also runs after a successful Close, restoring the original button text.
            BtnLogin.Enabled = True
            BtnLogin.Text    = "Iniciar sesion"
        End Try
    End Sub
End Class
