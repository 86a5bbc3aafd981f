' Builds and runs the window shown when no active subscription is found. It offers WhatsApp,
' remote-help and agent-panel actions, plus a subscription re-check that runs on a five-minute
' timer and from a button. The constructor lays out all controls and starts the timer. Caller-set
' properties (company name, developer message, error code) are applied only in OnLoad, so they
' must be set before the form is shown. A successful check stops the timer, sets DialogResult to
' Retry and restarts the application; every other outcome only updates the status label.
Imports System.Drawing.Drawing2D

Public Class FrmSinSuscripcion

    ' ── Identificadores de error
    Public Const NX_SUB_001 As String = "NX-SUB-001"
    Public Const NX_SUB_002 As String = "NX-SUB-002"
    Public Const NX_SUB_003 As String = "NX-SUB-003"
    Public Const NX_SUB_004 As String = "NX-SUB-004"

    ' ── Properties públicas
    Public Property EmpresaNombre As String = String.Empty
    Public Property MensajeDev As String = String.Empty
    Public Property RutaAyudaRemota As String = String.Empty
    ''' <summary>
    ''' Defaults to the first error identifier. OnLoad appends it to the status label, and the
    ''' WhatsApp message and its fallback box include it.
    ''' </summary>
    Public Property CodigoError As String = NX_SUB_001

    ' ── Paleta (carbón suave, berilo, texto claro)
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    ''' <summary>
    ''' ClrBoton holds the same value, so action-card subtexts and border accents share one colour.
    ''' </summary>
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)   ' cyan corporativo
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrLineaSep As Color = Color.FromArgb(50, 50, 70)

    Public Sub New()
        ' Layout runs before any caller can set the public properties, so the window title,
        ' developer message and error code start as placeholders until OnLoad replaces them.
        BuildLayout()
        ' 300000 ms is 5 minutes, matching the status label text. A Windows Forms timer ticks on
        ' the UI thread, so each automatic check blocks the window while it runs.
        timerAutoVerify = New System.Windows.Forms.Timer With {.Interval = 300000}
        AddHandler timerAutoVerify.Tick, AddressOf TimerAutoVerify_Tick
        timerAutoVerify.Start()
    End Sub

    ' The timer is not in a container: it would go on ticking after the form is disposed.
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then timerAutoVerify.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub BuildLayout()
        Me.Text = "Callavia Digital"
        Me.ClientSize = New Size(560, 600)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        Me.BackColor = ClrFondo

        ' With W = 560 and PX = 32, BW = 560 − 64 = 496. This is the separator width, leaving 32
        ' px margins on both sides.
        Dim W = Me.ClientSize.Width
        Dim PX = 32
        Dim BW = W - PX * 2

        ' ── 1. Header
        Dim pHeader = BuildHeader(W)
        pHeader.Location = New Point(0, 0)

        ' ── 2. Mensaje principal
        Dim pMsg = BuildMessageArea(W, PX)
        pMsg.Location = New Point(0, 100)

        ' ── 3. Pregunta de continuación
        Dim lblIntro As New Label With {
            .Text = "¿Cómo desea continuar?",
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Italic),
            .ForeColor = ClrSubTexto,
            .Location = New Point(0, 248),
            .Size = New Size(W, 26),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' ── 4. Tres botones de acción
        Dim pBtns = BuildButtonPanel()
        pBtns.Location = New Point(PX, 282)

        ' ── 5. Separador
        Dim pSep As New Panel With {
            .Location = New Point(PX, 432),
            .Size = New Size(BW, 1),
            .BackColor = ClrLineaSep
        }

        ' ── 6. Contacto minimalista
        Dim pContact = BuildContactArea(W)
        pContact.Location = New Point(0, 444)

        ' ── 7. Label de texto DEV
        lblDevMsg = New Label With {
            .Text = String.Empty,
            .Font = New Font("Consolas", 7.0F),
            .ForeColor = Color.DarkOrange,
            .Location = New Point(24, 488),
            .Size = New Size(W - 48, 52),
            .TextAlign = ContentAlignment.TopLeft,
            .AutoEllipsis = False,
            .Visible = False
        }

        Me.Controls.Add(pHeader)
        Me.Controls.Add(pMsg)
        Me.Controls.Add(lblIntro)
        Me.Controls.Add(pBtns)
        Me.Controls.Add(pSep)
        Me.Controls.Add(pContact)
        Me.Controls.Add(lblDevMsg)

        ' The verify row sits at y = 560. With the 28 px label height it ends at 588, inside the
        ' 600 px client height.
        Dim rowY = 560
        lblVerifyStatus = New Label With {
            .Text = "Verificacion automatica cada 5 min.",
            .Font = New Font("Segoe UI", 8.0F),
            .ForeColor = ClrSubTexto,
            .Size = New Size(300, 28),
            .Location = New Point(32, rowY),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        ' X = 560 − 32 − 160 = 368, so the button's right edge keeps the same 32 px margin. The
        ' one-pixel rise lines its 30 px height up with the 28 px label.
        btnVerificar = New Button With {
            .Text = "🔄 Verificar ahora",
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
            .BackColor = ClrPanel,
            .ForeColor = ClrBorde,
            .FlatStyle = FlatStyle.Flat,
            .Size = New Size(160, 30),
            .Location = New Point(Me.ClientSize.Width - 32 - 160, rowY - 1),
            .Cursor = Cursors.Hand
        }
        ' Flat buttons take their border colour from FlatAppearance rather than ForeColor, so it
        ' is set separately.
        btnVerificar.FlatAppearance.BorderColor = ClrBorde
        AddHandler btnVerificar.Click, AddressOf BtnVerificar_Click
        Me.Controls.Add(lblVerifyStatus)
        Me.Controls.Add(btnVerificar)
    End Sub

    ' ── Header con línea inferior y logo ─────────
    Private Function BuildHeader(pw As Integer) As Panel
        Dim pHeader As New Panel With {
            .Size = New Size(pw, 100),
            .BackColor = ClrFondo
        }
        ' Draws a 2 px line along the bottom of the header. Using Height − 1 keeps the line inside
        ' the panel's clip area so it stays visible.
        AddHandler pHeader.Paint, Sub(s, e)
                                      Using pen As New Pen(ClrBorde, 2)
                                          e.Graphics.DrawLine(pen, 0, pHeader.Height - 1,
                                                              pHeader.Width, pHeader.Height - 1)
                                      End Using
                                  End Sub

        Dim pic As New PictureBox With {
                .Location = New Point(20, 12),
                .Size = New Size(76, 76),
                .SizeMode = PictureBoxSizeMode.Zoom,
                .BackColor = Color.Transparent
            }
        ' If the logo file is missing or unreadable, the picture box stays empty.
        CargarImagen(pic, "callavia-logo.png")

        Dim lblTitulo As New Label With {
                .Text = "CALLAVIA DIGITAL 360",
                .Font = New Font("Segoe UI", 17.0F, FontStyle.Bold),
                .ForeColor = ClrTexto,
                .Location = New Point(108, 20),
                .Size = New Size(pw - 108 - 32, 38),
                .TextAlign = ContentAlignment.MiddleLeft
            }
        Dim lblSub As New Label With {
                .Text = "Sistema de Gestión Empresarial",
                .Font = New Font("Segoe UI", 9.0F),
                .ForeColor = ClrSubTexto,
                .Location = New Point(110, 60),
                .Size = New Size(pw - 110 - 70, 22),
                .TextAlign = ContentAlignment.MiddleLeft
            }

        pHeader.Controls.Add(pic)
        pHeader.Controls.Add(lblTitulo)
        pHeader.Controls.Add(lblSub)
        Return pHeader
    End Function

    ' ── Mensaje principal centrado ───────────────────────
    Private Function BuildMessageArea(pw As Integer, L As Integer) As Panel
        Dim panel As New Panel With {
            .Size = New Size(pw, 142),
            .BackColor = ClrFondo
        }
        ' 492 + 2 × 32 = 556, so the title is roughly centred across the 560 px panel.
        Dim lblPrincipal As New Label With {
            .Text = "Actualmente no cuenta con una suscripción activa",
            .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold),
            .ForeColor = ClrBorde,
            .Location = New Point(L, 20),
            .Size = New Size(492, 36),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        Dim lblSecund As New Label With {
            .Text = "Para continuar usando Software Callavia, seleccione una de las opciones de soporte a continuación.",
            .Font = New Font("Segoe UI", 9.0F),
            .ForeColor = ClrSubTexto,
            .Location = New Point(40, 64),
            .Size = New Size(472, 62),
            .TextAlign = ContentAlignment.TopCenter
        }
        panel.Controls.Add(lblPrincipal)
        panel.Controls.Add(lblSecund)
        Return panel
    End Function

    ' ── Tres botones con card y icono ────────────────────
    Private Function BuildButtonPanel() As Panel
        Dim pc As New Panel With {
            .Size = New Size(480, 136),
            .BackColor = ClrFondo
        }
        Dim b1 = BuildActionButton("icon-whatsapp.png", "WhatsApp", "Contactar asesor", AddressOf BtnWA_Click)
        Dim b2 = BuildActionButton("icon-remote.png", "Ayuda Remota", "Soporte técnico", AddressOf BtnRemoto_Click)
        Dim b3 = BuildActionButton("icon-agent.png", "Agente Callavia", "Próximamente", AddressOf BtnAgente_Click)

        ' Each card is 148 px wide. spacing = (480 − 444) \ 2 = 18, so the cards start at x = 0,
        ' 166 and 332, and the third ends exactly at 480.
        Dim BW As Integer = 148
        Dim spacing As Integer = (480 - BW * 3) \ 2

        b1.Location = New Point(0, 0)
        b2.Location = New Point(BW + spacing, 0)
        b3.Location = New Point((BW + spacing) * 2, 0)

        pc.Controls.Add(b1)
        pc.Controls.Add(b2)
        pc.Controls.Add(b3)
        Return pc
    End Function

    ' ── Soporte minimalista ──────────────────────────────
    Private Function BuildContactArea(pw As Integer) As Panel
        Dim panel As New Panel With {
            .Size = New Size(pw, 68),
            .BackColor = ClrFondo
        }
        Dim lblIntro As New Label With {
            .Text = "Línea de atención al cliente",
            .Font = New Font("Segoe UI", 8.0F),
            .ForeColor = ClrSubTexto,
            .Location = New Point(0, 10),
            .Size = New Size(pw, 20),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        Dim lblWA As New Label With {
            .Text = "+57 300 555 0100",
            .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold),
            .ForeColor = ClrBorde,
            .Location = New Point(0, 32),
            .Size = New Size(pw, 28),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Cursor = Cursors.Hand
        }
        ' Clicking the phone number label runs the same WhatsApp action as the first card.
        AddHandler lblWA.Click, AddressOf BtnWA_Click
        panel.Controls.Add(lblIntro)
        panel.Controls.Add(lblWA)
        Return panel
    End Function

    ' ── Card de botón individual ─────────────────────────
    Private Function BuildActionButton(iconFile As String,
                                       titulo As String,
                                       subtexto As String,
                                       handler As EventHandler) As Panel
        ' Contenedor
        Dim card As New Panel With {
            .Size = New Size(148, 132),
            .BackColor = ClrPanel,
            .Cursor = Cursors.Hand
        }
        ' The border colour depends on card.Tag. The mouse handlers below set Tag to a non-Nothing
        ' value on hover, which gives a cyan border, and back to Nothing on leave, which gives a
        ' dim grey border.
        AddHandler card.Paint, Sub(s, e)
                                   Using pen As New Pen(If(card.Tag IsNot Nothing, ClrBorde, ClrLineaSep), 1)
                                       e.Graphics.DrawRectangle(pen, 0, 0, card.Width - 1, card.Height - 1)
                                   End Using
                               End Sub

        ' Icono
        Dim pic As New PictureBox With {
            .Location = New Point(44, 12),
            .Size = New Size(60, 60),
            .SizeMode = PictureBoxSizeMode.Zoom,
            .BackColor = Color.Transparent
        }
        ' The path is resolved by CargarImagen under the Resources folder; an absent icon leaves
        ' the card with text only.
        CargarImagen(pic, iconFile)

        ' Título
        Dim lblT As New Label With {
            .Text = titulo,
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(0, 80),
            .Size = New Size(148, 22),
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.Transparent
        }
        ' Subtexto
        Dim lblS As New Label With {
            .Text = subtexto,
            .Font = New Font("Segoe UI", 7.5F),
            .ForeColor = ClrBoton,
            .Location = New Point(0, 103),
            .Size = New Size(148, 18),
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.Transparent
        }

        card.Controls.Add(pic)
        card.Controls.Add(lblT)
        card.Controls.Add(lblS)

        ' Eventos en cada control
        For Each c As Control In New Control() {card, pic, lblT, lblS}
            AddHandler c.Click, handler
            ' Moving from the card onto a child raises the card's MouseLeave and then the child's
            ' MouseEnter, so the hover look is restored right away. Invalidate forces the Paint
            ' handler to redraw the border with the new Tag.
            AddHandler c.MouseEnter, Sub(s, ev)
                                         card.Tag = "hover"
                                         card.BackColor = Color.FromArgb(22, 28, 38)
                                         card.Invalidate()
                                     End Sub
            AddHandler c.MouseLeave, Sub(s, ev)
                                         card.Tag = Nothing
                                         card.BackColor = ClrPanel
                                         card.Invalidate()
                                     End Sub
        Next

        Return card
    End Function

    ' ── Utilidad: cargar imagen ──────────────────────────
    Private Shared Sub CargarImagen(pic As PictureBox, fileName As String)
        Try
            ' The path is relative to the application's base directory, not the working directory.
            ' For example, a base of C:\App gives C:\App\Resources\icon-remote.png.
            Dim ruta = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", fileName)
            ' Any exception while loading, such as a corrupt image, is swallowed and the picture
            ' box stays blank.
            If IO.File.Exists(ruta) Then pic.Image = Image.FromFile(ruta)
        Catch
        End Try
    End Sub

    ' ── Evento OnLoad ────────────────────────────────────
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The base call comes first so the Load event fires before the caller-set properties are
        ' applied.
        MyBase.OnLoad(e)
        ' An empty or Nothing company name falls back to the default caption.
        Me.Text = If(String.IsNullOrEmpty(EmpresaNombre), "Callavia Digital", EmpresaNombre)
        ' Mensaje tecnico de desarrollo
        If Not String.IsNullOrEmpty(MensajeDev) Then
            ' The label starts hidden and empty; it is shown only when a developer message is
            ' supplied. The form height is then adjusted to make room for it.
            lblDevMsg.Text = "[DEV] " & MensajeDev
            lblDevMsg.Visible = True
            Me.Height = 614
        End If
        ' The null check covers OnLoad running on a form whose layout has not created the label.
        If lblVerifyStatus IsNot Nothing AndAlso Not String.IsNullOrEmpty(CodigoError) Then
            lblVerifyStatus.Text = "Verificacion automatica cada 5 min. — Cod: " & CodigoError
        End If
    End Sub

    ' ── Acciones de botones ──────────────────────────────
    Private Sub BtnWA_Click(sender As Object, e As EventArgs)
        ' Uses the current property values at click time, not values captured when the layout was
        ' built.
        LaunchWhatsAppContact(EmpresaNombre, CodigoError)
    End Sub
    Private Sub LaunchWhatsAppContact(empresa As String, codigoError As String)
        Try
            Const urlAsesor As String = "573005550100"
            ' EscapeDataString encodes spaces, accented letters, colons and periods so the text
            ' survives as one query parameter. A company name containing & cannot split the URL.
            Dim mensaje = Uri.EscapeDataString(
            $"Hola, necesito activar mi suscripción de Callavia Desktop. Empresa: {empresa}. Código: {codigoError}")
            ' Opens the wa.me link with the digits-only number and a prefilled message. If the
            ' launch throws, the dialog below gives the same phone number and error code for
            ' manual contact.
            Process.Start($"https://wa.me/{urlAsesor}?text={mensaje}")
        Catch ex As Exception
            MsgBox("No se pudo abrir WhatsApp automáticamente." & vbCrLf & vbCrLf &
                   "Por favor contacte a soporte:" & vbCrLf &
                   "Teléfono: +57 300 555 0100" & vbCrLf &
                   "Código: " & codigoError, MsgBoxStyle.Information, "Soporte Callavia Digital")
        End Try
    End Sub
    Private Sub BtnRemoto_Click(sender As Object, e As EventArgs)
        Try
            ' Any exception from the remote-help launcher is ignored, so a failure gives the user
            ' no feedback.
            Funciones.LanzarAyudaRemota()
        Catch : End Try
    End Sub
    Private Sub BtnAgente_Click(sender As Object, e As EventArgs)
        Try
            Dim urlAgente As String = "https://panel.soporte-ventas.example/#/agents"
            ' UseShellExecute = True hands the URL to the shell, which opens it in the default
            ' browser.
            Process.Start(New ProcessStartInfo With {.FileName = urlAgente, .UseShellExecute = True})
        Catch ex As Exception
            MsgBox("No se pudo abrir el panel de agentes. Verifica tu conexion a internet." & vbCrLf & vbCrLf &
                   "Puedes visitar: https://panel.soporte-ventas.example/#/agents",
                   MsgBoxStyle.Exclamation, "Agente Callavia")
        End Try
    End Sub

    Private Sub BtnVerificar_Click(sender As Object, e As EventArgs)
        ' The button and the timer both call one routine and differ only in the flag passed.
        VerificarSuscripcionAhora(True)
    End Sub

    Private Sub TimerAutoVerify_Tick(sender As Object, e As EventArgs)
        VerificarSuscripcionAhora(False)
    End Sub

    Private Sub VerificarSuscripcionAhora(manual As Boolean)
        Try
            ' The button is disabled during the call so repeated clicks cannot start overlapping
            ' checks. The Finally block re-enables it on every exit path, including the early
            ' Return and exceptions.
            If btnVerificar IsNot Nothing Then
                btnVerificar.Enabled = False
                btnVerificar.Text = "Verificando..."
            End If
            lblVerifyStatus.ForeColor = ClrSubTexto
            lblVerifyStatus.Text = "Consultando servidor..."
            ' The name is trimmed and upper-cased before lookup, so " acme " is sent as "ACME".
            ' Nothing and whitespace-only names both end up empty and are rejected below.
            Dim empresa As String = If(String.IsNullOrEmpty(EmpresaNombre), "", EmpresaNombre.Trim().ToUpper())
            If String.IsNullOrEmpty(empresa) Then
                lblVerifyStatus.Text = "No se pudo verificar (empresa desconocida)."
                lblVerifyStatus.ForeColor = Color.FromArgb(231, 140, 50)
                Return
            End If
            ' Runs synchronously on the UI thread, so the window does not repaint until the
            ' service returns.
            Dim resultado = LicenseVerificationService.Instance.ValidarAlIniciar(empresa)
            Select Case resultado.Status
                ' Both a valid status and a warning count as active. The timer is stopped first so
                ' no tick can start another check while the restart is under way.
                Case LicenseStatus.Valido, LicenseStatus.Advertencia
                    lblVerifyStatus.Text = "Suscripcion activa detectada. Reiniciando..."
                    lblVerifyStatus.ForeColor = Color.FromArgb(39, 174, 96)
                    If timerAutoVerify IsNot Nothing Then timerAutoVerify.Stop()
                    ' Retry tells a caller showing this form modally that a subscription was
                    ' found. Application.Restart then closes and relaunches the process.
                    Me.DialogResult = System.Windows.Forms.DialogResult.Retry
                    Windows.Forms.Application.Restart()
                Case LicenseStatus.Bloqueado
                    ' The HH:mm stamp shows when the last check ran, for example "Sin suscripcion
                    ' activa (14:05).", since the text is otherwise the same on every tick.
                    lblVerifyStatus.Text = $"Sin suscripcion activa ({Date.Now:HH:mm})."
                    lblVerifyStatus.ForeColor = Color.FromArgb(231, 76, 60)
                Case LicenseStatus.RequiereInternet
                    lblVerifyStatus.Text = $"Sin conexion ({Date.Now:HH:mm}). Reintentara en 5 min."
                    lblVerifyStatus.ForeColor = Color.FromArgb(231, 140, 50)
            End Select
        Catch ex As Exception
            ' The exception message is shown directly in the status label and is not logged.
            lblVerifyStatus.Text = "Error al verificar: " & ex.Message
            lblVerifyStatus.ForeColor = Color.FromArgb(231, 76, 60)
        Finally
            If btnVerificar IsNot Nothing Then
                btnVerificar.Enabled = True
                btnVerificar.Text = "🔄 Verificar ahora"
            End If
        End Try
    End Sub

End Class
