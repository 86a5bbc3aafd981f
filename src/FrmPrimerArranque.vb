' First-run Windows Forms dialog that links this installation to a business. The constructor
' builds every control in code. The user either types an installation code or signs in through a
' separate login dialog that hands a code back. BtnConectar_Click fetches the setup JSON, parses
' it into _setupData and shows a confirmation panel with the logo or drawn initials.
' BtnContinuar_Click then writes that data to two configuration stores and runs a sync. It
' downloads files under a step-by-step progress panel and closes with DialogResult.OK. Every other
' way out leaves the default Cancel result. Option Compare Text makes every string "=" in this
' file case-insensitive, including the placeholder and API mode checks.
Option Compare Text
Option Strict On
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Net.Http
Imports System.Text.Json

''' <summary>
''' El cliente ingresa un código de instalación, se consulta
''' la API /api/v1/license/business-setup/{businessId}, se valida el estado de suscripción
''' y al continuar se guardan los datos del negocio en la configuración local.
''' 
''' La fotos, fondos y videos del negocio se descargan al primer arranque y se cachean
''' localmente en %CommonAppData%\CallaviaDigital\.
''' </summary>
Public Class FrmPrimerArranque
    Inherits Form
    ''' <summary>
    ''' Controls built in BuildLayout and BuildPanelDescarga and read later by the click handlers.
    ''' They are Nothing until the constructor has run.
    ''' </summary>
    Private TxtBusinessId As TextBox
    Private BtnConectar As Button
    Private BtnContinuar As Button
    Private LblEstado As Label
    Private LblNegocio As Label
    Private PicLogo As PictureBox
    Private PnlConfirmacion As Panel
    Private PnlDescarga As Panel
    Private LblDescargaTitulo As Label
    Private LblDescargaPaso As Label
    Private ProgressDescarga As ProgressBar
    Private LblPasoLogo As Label
    Private LblPasoFondo As Label
    Private LblPasoVideo As Label
    ''' <summary>
    ''' Visual state of one line in the download panel. SetEstadoPaso maps each value to a text
    ''' prefix and a colour.
    ''' </summary>
    Private Enum EstadoPaso
        Pendiente
        Activo
        Ok
        Fallo
    End Enum
    ''' <summary>
    ''' Holds one parsed setup response. The initializer defaults only apply when no value is given;
    ''' ParseSetupJson sets every property, so an absent JSON property becomes String.Empty and a
    ''' JSON null becomes Nothing.
    ''' </summary>
    Private Class BusinessSetupData
        Public Property BusinessId As String = String.Empty
        Public Property WebToken As String = String.Empty
        Public Property DisplayName As String = String.Empty
        Public Property LegalName As String
        Public Property Nit As String
        Public Property Status As String = String.Empty
        Public Property BusinessType As String
        Public Property LogoUrl As String
        Public Property FondoUrl As String
        Public Property ColorPrimario As String
        Public Property ColorSecundario As String
        Public Property ColorTexto As String
        Public Property ModoInventario As String
        Public Property IsActiveNow As Boolean
        Public Property SubStatus As String
        Public Property SubFinVigencia As String
        Public Property Phone As String
        ''' <summary>
        ''' Defaults to True here and in ParseSetupJson, so a response without the flag is treated
        ''' as having WhatsApp.
        ''' </summary>
        Public Property PhoneHasWhatsapp As Boolean = True
        Public Property Email As String
        Public Property Address As String
        Public Property AddressLine2 As String
        Public Property City As String
        Public Property State As String
    End Class
    ''' <summary>
    ''' Result of the last lookup. It is replaced on every lookup, even one that fails to parse.
    ''' BtnContinuar_Click refuses to run while it is Nothing.
    ''' </summary>
    Private _setupData As BusinessSetupData
    Private _logoDescargado As Boolean = False
    ''' <summary>
    ''' Fixed source for the intro video, downloaded in BtnContinuar_Click whatever the business
    ''' data contains. It is saved under VIDEO_NOMBRE_ARCHIVO.
    ''' </summary>
    Private Const VIDEO_INTRO_URL As String = "https://media.example/intro-app.mp4?dl=1"
    Private Const VIDEO_NOMBRE_ARCHIVO As String = "Intro Callavia App.mp4"
    ''' <summary>
    ''' Remote-help executable downloaded as the last, silent step of BtnContinuar_Click, with no
    ''' progress line of its own.
    ''' </summary>
    Private Const AYUDA_REMOTA_URL As String =
        "https://download.teamviewer.com/download/TeamViewerQS_x64.exe"

    Private Const AYUDA_REMOTA_NOMBRE As String = "AyudaRemota.exe"
    ''' <summary>
    ''' Shared palette for the layout and the step labels. ClrBorde and ClrBoton hold the same
    ''' accent RGB, which DibujarInicialesFallback also repeats as literals.
    ''' </summary>
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)
    Private Shared ReadOnly ClrExito As Color = Color.FromArgb(39, 174, 96)
    Private Shared ReadOnly ClrBotonSecundario As Color = Color.FromArgb(80, 80, 100)
    ''' <summary>
    ''' One client shared by all instances so connections are reused. A request that takes longer
    ''' than 15 seconds ends in TaskCanceledException, which BtnConectar_Click reports as a timeout.
    ''' </summary>
    Private Shared ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(15)}

    Public Sub New()
        ' The whole UI, including the hidden download panel, exists before the form is shown.
        BuildLayout()
    End Sub

    ' ══════════════════════════════════════════════════════════════
    '  LAYOUT
    ' ══════════════════════════════════════════════════════════════
    Private Sub BuildLayout()
        ' Coordinates below are designed at 96 DPI; Dpi scaling enlarges them on higher-DPI
        ' screens.
        AutoScaleDimensions = New SizeF(96.0F, 96.0F)
        AutoScaleMode = AutoScaleMode.Dpi
        Text = "Callavia Digital 360"
        ClientSize = New Size(700, 680)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        BackColor = ClrFondo
        ' Closing with the window button or Cancel yields Cancel; only a completed
        ' BtnContinuar_Click switches it to OK.
        DialogResult = DialogResult.Cancel
        Dim picLogoCallavia As New PictureBox With {
            .Size = New Size(160, 50), .Location = New Point(270, 14),
            .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Transparent}
        ' Failure to load the image is swallowed inside the helper, so the form still builds
        ' without a header logo.
        TryLoadCallaviaLogo(picLogoCallavia)
        Controls.Add(picLogoCallavia)
        Dim pnlWidth = 636
        Dim pnlHeight = 560
        ' Centres the main panel horizontally: (700 - 636) \ 2 = 32, which equals the inner
        ' padding below.
        Dim pnlX = (700 - pnlWidth) \ 2
        Dim pnlMain As New Panel With {
            .Location = New Point(pnlX, 72), .Size = New Size(pnlWidth, pnlHeight), .BackColor = ClrPanel}
        Controls.Add(pnlMain)
        DibujarBordeCian(pnlMain)
        Dim pnlPad As Integer = 32
        ' Usable inner width: 636 - 2 * 32 = 572. Most rows span exactly this width.
        Dim pnlContent As Integer = pnlWidth - (pnlPad * 2)
        pnlMain.Controls.Add(New Label With {
            .Text = "Vincular negocio",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrTexto, .Location = New Point(pnlPad, 20),
            .Size = New Size(pnlContent, 40), .TextAlign = ContentAlignment.MiddleLeft})
        pnlMain.Controls.Add(New Label With {
            .Text = "Ingresa el codigo de instalacion proporcionado por tu asesor Callavia.",
            .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto,
            .Location = New Point(pnlPad, 56), .Size = New Size(pnlContent, 60),
            .TextAlign = ContentAlignment.TopLeft})
        pnlMain.Controls.Add(New Label With {
            .Text = "Codigo de instalacion:",
            .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto,
            .Location = New Point(pnlPad, 124), .Size = New Size(pnlContent, 24)})
        ' The text starts as placeholder text in the muted colour. The Enter and Leave handlers
        ' swap it in and out, and BtnConectar_Click treats it as an empty code.
        TxtBusinessId = New TextBox With {
            .Location = New Point(pnlPad, 150),
            .Size = New Size(pnlContent, 28),
            .Font = New Font("Consolas", 10),
            .BackColor = Color.FromArgb(12, 12, 18),
            .ForeColor = ClrSubTexto,
            .BorderStyle = BorderStyle.FixedSingle,
            .Text = "biz_xxxxxxxxxxxxxxxxxxxxxxxx"}
        ' Clears the placeholder on focus and switches to the accent colour so typed text looks
        ' active. Text the user has already typed is left alone.
        AddHandler TxtBusinessId.Enter, Sub(s, ev)
                                            If TxtBusinessId.Text = "biz_xxxxxxxxxxxxxxxxxxxxxxxx" Then
                                                TxtBusinessId.Text = ""
                                                TxtBusinessId.ForeColor = ClrBoton
                                            End If
                                        End Sub
        ' Restores the placeholder only when the box is left blank or whitespace.
        AddHandler TxtBusinessId.Leave, Sub(s, ev)
                                            If String.IsNullOrWhiteSpace(TxtBusinessId.Text) Then
                                                TxtBusinessId.Text = "biz_xxxxxxxxxxxxxxxxxxxxxxxx"
                                                TxtBusinessId.ForeColor = ClrSubTexto
                                            End If
                                        End Sub
        ' Enter key shortcut for the link button, see TxtBusinessId_KeyDown.
        AddHandler TxtBusinessId.KeyDown, AddressOf TxtBusinessId_KeyDown
        pnlMain.Controls.Add(TxtBusinessId)
        BtnConectar = CrearBoton("Vincular negocio",
                                 New Point(pnlPad, 188),
                                 New Size(pnlContent, 38),
                                 ClrBoton, ClrBotonTexto)
        BtnConectar.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        BtnConectar.Cursor = Cursors.Hand
        AddHandler BtnConectar.Click, AddressOf BtnConectar_Click
        pnlMain.Controls.Add(BtnConectar)
        ' Shared status line. Every outcome of the lookup, login and save flows is written here
        ' through MostrarEstado.
        LblEstado = New Label With {
            .Text = "",
            .Font = New Font("Segoe UI", 8.5!, FontStyle.Italic),
            .ForeColor = ClrSubTexto,
            .Location = New Point(pnlPad, 234),
            .Size = New Size(pnlContent, 60),
            .AutoSize = False,
            .AutoEllipsis = False,
            .TextAlign = ContentAlignment.TopLeft,
            .UseCompatibleTextRendering = False,
            .Padding = New Padding(0)}
        pnlMain.Controls.Add(LblEstado)
        ' Hidden until a lookup succeeds. Its children use coordinates relative to this panel,
        ' which sits at y = 298 inside pnlMain.
        PnlConfirmacion = New Panel With {
            .Location = New Point(0, 298),
            .Size = New Size(pnlWidth, 132),
            .BackColor = Color.Transparent,
            .Visible = False}
        pnlMain.Controls.Add(PnlConfirmacion)
        PicLogo = New PictureBox With {
            .Location = New Point(pnlPad, 4),
            .Size = New Size(60, 60),
            .SizeMode = PictureBoxSizeMode.Zoom,
            .BackColor = Color.FromArgb(40, 40, 55),
            .BorderStyle = BorderStyle.FixedSingle}
        PnlConfirmacion.Controls.Add(PicLogo)
        ' Starts at 32 + 70 = 102 so it clears the 60 px logo plus a 10 px gap. The 64 px height
        ' fits the three lines BtnConectar_Click writes.
        LblNegocio = New Label With {
            .Text = "",
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(pnlPad + 70, 8),
            .Size = New Size(pnlContent - 70, 64),
            .AutoSize = False,
            .AutoEllipsis = False,
            .TextAlign = ContentAlignment.TopLeft,
            .UseCompatibleTextRendering = False}
        PnlConfirmacion.Controls.Add(LblNegocio)
        ' Two half-width buttons: 572 \ 2 - 4 = 282 px each. The cancel button starts at 32 + 286
        ' + 4 = 322, leaving an 8 px gap between them.
        BtnContinuar = CrearBoton("Continuar  >>",
                                  New Point(pnlPad, 80),
                                  New Size(pnlContent \ 2 - 4, 36),
                                  ClrExito, ClrTexto)
        AddHandler BtnContinuar.Click, AddressOf BtnContinuar_Click
        PnlConfirmacion.Controls.Add(BtnContinuar)
        Dim btnCancel = CrearBoton("Cancelar", New Point(pnlPad + (pnlContent \ 2) + 4, 80), New Size((pnlContent \ 2) - 4, 36), ClrBotonSecundario, ClrTexto)
        ' Explicitly marks Cancel so the caller sees the same result as closing the window.
        AddHandler btnCancel.Click, Sub(s, ev)
                                        DialogResult = DialogResult.Cancel
                                        Close()
                                    End Sub
        PnlConfirmacion.Controls.Add(btnCancel)
        ' Divider with a centred "o": (572 - 52) \ 2 = 260. The lines span 32..292 and 344..604,
        ' with the 52 px label between them.
        Dim halfLineW = (pnlContent - 52) \ 2
        pnlMain.Controls.Add(New Panel With {.Location = New Point(pnlPad, 450), .Size = New Size(halfLineW, 1), .BackColor = Color.FromArgb(50, 50, 70)})
        pnlMain.Controls.Add(New Label With {.Text = "o", .Font = New Font("Segoe UI", 8.5!), .ForeColor = Color.FromArgb(80, 80, 110), .Location = New Point(pnlPad + halfLineW, 442), .Size = New Size(52, 18), .TextAlign = ContentAlignment.MiddleCenter})
        pnlMain.Controls.Add(New Panel With {.Location = New Point(pnlPad + halfLineW + 52, 450), .Size = New Size(halfLineW, 1), .BackColor = Color.FromArgb(50, 50, 70)})

        pnlMain.Controls.Add(New Label With {
            .Text = "Ya tienes cuenta? Inicia sesion para acceder.",
            .Font = New Font("Segoe UI", 8.5!),
            .ForeColor = ClrSubTexto,
            .Location = New Point(pnlPad, 468),
            .Size = New Size(pnlContent, 22),
            .TextAlign = ContentAlignment.MiddleLeft})
        Dim BtnIniciarSesion As Button = CrearBoton("Iniciar sesion", New Point(pnlPad, 494), New Size(pnlContent, 38), Color.FromArgb(45, 45, 65), ClrTexto)
        BtnIniciarSesion.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        BtnIniciarSesion.Cursor = Cursors.Hand
        AddHandler BtnIniciarSesion.Click, AddressOf BtnIniciarSesion_Click
        pnlMain.Controls.Add(BtnIniciarSesion)
        ' Built last so its panel is added after pnlMain and can be brought in front of it.
        BuildPanelDescarga(700)
    End Sub
    ''' <summary>
    ''' Only the width is passed in; the vertical centring uses the fixed client height 680. For
    ''' 460x260 the panel lands at (120, 210).
    ''' </summary>
    Private Sub BuildPanelDescarga(formWidth As Integer)
        Dim w = 460 : Dim h = 260
        PnlDescarga = New Panel With {
            .Size = New Size(w, h),
            .Location = New Point((formWidth - w) \ 2, (680 - h) \ 2),
            .BackColor = Color.FromArgb(22, 22, 30), .Visible = False}
        ' Two-pixel border; the -1 keeps the right and bottom edges inside the panel.
        AddHandler PnlDescarga.Paint, Sub(s, e)
                                          Using pen As New Pen(ClrBorde, 2)
                                              e.Graphics.DrawRectangle(pen, 0, 0, PnlDescarga.Width - 1, PnlDescarga.Height - 1)
                                          End Using
                                      End Sub
        LblDescargaTitulo = New Label With {
            .Text = "Estamos terminando de configurar todo",
            .Font = New Font("Segoe UI", 13, FontStyle.Bold),
            .ForeColor = ClrTexto, .AutoSize = False,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(w - 40, 28),
            .Location = New Point(20, 24)}
        PnlDescarga.Controls.Add(LblDescargaTitulo)
        LblDescargaPaso = New Label With {
            .Text = "", .Font = New Font("Segoe UI", 9.5!),
            .ForeColor = ClrSubTexto, .AutoSize = False,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(w - 40, 22),
            .Location = New Point(20, 58)}
        PnlDescarga.Controls.Add(LblDescargaPaso)
        ProgressDescarga = New ProgressBar With {
            .Style = ProgressBarStyle.Marquee,
            .MarqueeAnimationSpeed = 30,
            .Size = New Size(w - 80, 10),
            .Location = New Point(40, 96)}
        PnlDescarga.Controls.Add(ProgressDescarga)
        ' The three progress lines start in the Pendiente look; MostrarPanelDescarga resets them
        ' to that look on every run.
        LblPasoLogo = CrearPasoLabel("Personalizando apariencia", New Point(40, 130))
        LblPasoFondo = CrearPasoLabel("Cargando recursos visuales", New Point(40, 160))
        LblPasoVideo = CrearPasoLabel("Finalizando configuracion", New Point(40, 190))
        PnlDescarga.Controls.Add(LblPasoLogo)
        PnlDescarga.Controls.Add(LblPasoFondo)
        PnlDescarga.Controls.Add(LblPasoVideo)
        Controls.Add(PnlDescarga)
        PnlDescarga.BringToFront()
    End Sub
    ''' <summary>
    ''' The two-space prefix and grey colour match SetEstadoPaso's Pendiente case, so a new label
    ''' and a reset label look identical.
    ''' </summary>
    Private Function CrearPasoLabel(texto As String, loc As Point) As Label
        Return New Label With {
            .Text = "  " & texto,
            .Font = New Font("Segoe UI", 9.5!),
            .ForeColor = Color.FromArgb(100, 100, 120),
            .AutoSize = False,
            .Size = New Size(380, 22),
            .Location = loc,
            .TextAlign = ContentAlignment.MiddleLeft}
    End Function
    ''' <summary>
    ''' Only rewrites the text and colour. The caller passes the caption, which may differ from the
    ''' original: a failed logo shows "Logo del negocio (sin URL)" instead of its step title.
    ''' </summary>
    Private Sub SetEstadoPaso(lbl As Label, estado As EstadoPaso, texto As String)
        Select Case estado
            Case EstadoPaso.Pendiente
                lbl.Text = "  " & texto
                lbl.ForeColor = Color.FromArgb(100, 100, 120)

            Case EstadoPaso.Activo
                lbl.Text = "> " & texto & "..."
                lbl.ForeColor = ClrBorde
            Case EstadoPaso.Ok
                lbl.Text = "OK  " & texto
                lbl.ForeColor = ClrExito
            Case EstadoPaso.Fallo
                lbl.Text = "!   " & texto
                lbl.ForeColor = Color.FromArgb(230, 150, 50)
        End Select
    End Sub
    ''' <summary>
    ''' Draws a 1 px accent frame on every repaint. For a 636x560 panel the rectangle runs from 0,0
    ''' to 635,559.
    ''' </summary>
    Private Sub DibujarBordeCian(pnl As Panel)
        AddHandler pnl.Paint, Sub(s, e)
                                  Using pen As New Pen(ClrBorde, 1)
                                      e.Graphics.DrawRectangle(pen, 0, 0, pnl.Width - 1, pnl.Height - 1)
                                  End Using
                              End Sub
    End Sub
    ''' <summary>
    ''' Tries a path stored under the configuration key first, then the bundled file under Resources
    ''' next to the executable. Any exception leaves the picture empty.
    ''' </summary>
    Private Shared Sub TryLoadCallaviaLogo(pic As PictureBox)
        Try
            Dim rutaLocal = ConfigurationService.Instance.GetConfigValue("Callavia_LogoLocal", "")
            If Not String.IsNullOrEmpty(rutaLocal) AndAlso IO.File.Exists(rutaLocal) Then
                pic.Image = Image.FromFile(rutaLocal) : Return
            End If
            Dim rutaRecurso = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "Logo Callavia Fondo Negro.png")
            If IO.File.Exists(rutaRecurso) Then pic.Image = Image.FromFile(rutaRecurso)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Flat, borderless, bold buttons with a hand cursor. Callers that need a smaller font replace
    ''' Font afterwards.
    ''' </summary>
    Private Shared Function CrearBoton(texto As String, loc As Point, sz As Size,
                                       bgColor As Color, fgColor As Color) As Button
        Dim btn As New Button With {
            .Text = texto, .Location = loc, .Size = sz,
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = bgColor, .ForeColor = fgColor,
            .FlatStyle = FlatStyle.Flat, .Cursor = Cursors.Hand}
        btn.FlatAppearance.BorderSize = 0
        Return btn
    End Function

    ''' <summary>
    ''' Guarded by Enabled, so pressing Enter while a lookup is running (button disabled) does not
    ''' start a second request.
    ''' </summary>
    Private Sub TxtBusinessId_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter AndAlso BtnConectar.Enabled Then BtnConectar_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Resets every step and title before showing, so a retry after a failed save does not show
    ''' stale results. BringToFront places the panel over the main panel.
    ''' </summary>
    Private Sub MostrarPanelDescarga()
        SetEstadoPaso(LblPasoLogo, EstadoPaso.Pendiente, "Personalizando apariencia")
        SetEstadoPaso(LblPasoFondo, EstadoPaso.Pendiente, "Cargando recursos visuales")
        SetEstadoPaso(LblPasoVideo, EstadoPaso.Pendiente, "Finalizando configuracion")
        LblDescargaTitulo.Text = "Estamos terminando de configurar todo"
        LblDescargaPaso.Text = "Preparando todo para ofrecerte un buen servicio..."
        ProgressDescarga.Style = ProgressBarStyle.Marquee
        PnlDescarga.Visible = True
        PnlDescarga.BringToFront()

    End Sub
    ''' <summary>
    ''' Null check allows a call even if the panel was never built.
    ''' </summary>
    Private Sub OcultarPanelDescarga()
        If PnlDescarga IsNot Nothing Then PnlDescarga.Visible = False


    End Sub
    ''' <summary>
    ''' Opens the login dialog modally. On OK with a business id it fills the code box and starts
    ''' the same lookup the link button runs. An OK without an id only shows an error.
    ''' </summary>
    Private Sub BtnIniciarSesion_Click(sender As Object, e As EventArgs)
        Try
            Using frm As New FrmLoginDesktopSetup()
                If frm.ShowDialog(Me) = DialogResult.OK Then
                    Dim bizId As String = frm.BusinessIdResult

                    If Not String.IsNullOrEmpty(bizId) Then
                        TxtBusinessId.Text = bizId
                        MostrarEstado($"Sesion iniciada como {frm.EmailResult}. Conectando con el negocio...",
                                  ClrSubTexto)
                        ' Called directly, so it is not blocked by the Enabled check that the
                        ' Enter key uses. Being Async Sub, it returns at its first Await.
                        BtnConectar_Click(sender, e)
                    Else
                        MostrarEstado("Login exitoso pero no se obtuvo business_id. Contacta soporte.",
                                  Color.FromArgb(231, 76, 60))
                    End If

                End If
            End Using
        Catch ex As Exception
            ' Covers exceptions from creating or showing the login dialog. Errors inside the
            ' lookup are handled by BtnConectar_Click itself.
            MostrarEstado($"Error al abrir el login: {ex.Message}", Color.FromArgb(231, 76, 60))
        End Try
    End Sub
    Private Sub MostrarEstado(msg As String, color As Color)
        LblEstado.Text = msg
        LblEstado.ForeColor = color

    End Sub
    ''' <summary>
    ''' Draws up to two initials on an accent-framed gradient square sized to the picture box.
    ''' "Green Market" gives "GM"; a single word "Bakery" gives "BA"; "X" gives "X" at the larger 32
    ''' pt size. A blank name leaves the picture empty.
    ''' </summary>
    Private Shared Sub DibujarInicialesFallback(pic As PictureBox, displayName As String)
        If String.IsNullOrWhiteSpace(displayName) Then Return


        ' Splits on spaces only, after trimming; RemoveEmptyEntries drops runs of spaces, so "A
        ' B" still gives "AB".
        Dim palabras = displayName.Trim().Split(New Char() {" "c},
                                             StringSplitOptions.RemoveEmptyEntries)
        Dim iniciales As String
        If palabras.Length >= 2 Then
            iniciales = (palabras(0).Substring(0, 1) & palabras(1).Substring(0, 1)).ToUpper()
        Else
            iniciales = palabras(0).Substring(0, Math.Min(2, palabras(0).Length)).ToUpper()
        End If
        Dim bmp As New Bitmap(pic.Width, pic.Height)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)

            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

            Using bgBrush = New Drawing2D.LinearGradientBrush(
            New Rectangle(0, 0, bmp.Width, bmp.Height),
            Color.FromArgb(30, 30, 48),
            Color.FromArgb(18, 18, 30),
            Drawing2D.LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(bgBrush, 0, 0, bmp.Width, bmp.Height)
            End Using

            Using pen As New Pen(Color.FromArgb(0, 195, 210), 2.0F)
                ' Inset by 1 with a 2 px pen so the whole frame stays inside the bitmap.
                g.DrawRectangle(pen, 1, 1, bmp.Width - 3, bmp.Height - 3)
            End Using

            ' One letter gets a larger font to fill the square; two letters use 26 pt.
            Dim fontSize As Single = If(iniciales.Length = 1, 32, 26)
            Using f As New Font("Segoe UI", fontSize, FontStyle.Bold)
                ' Centres the text by its measured size: (width - textWidth) / 2 horizontally and
                ' likewise vertically.
                Dim sz = g.MeasureString(iniciales, f)
                Dim x = (bmp.Width - sz.Width) / 2
                Dim y = (bmp.Height - sz.Height) / 2
                Using br As New SolidBrush(Color.FromArgb(0, 195, 210))
                    g.DrawString(iniciales, f, br, x, y)
                End Using
            End Using
        End Using
        pic.Image = bmp
    End Sub
    ''' <summary>
    ''' Reads the response into BusinessSetupData. Any failure returns Nothing, and the caller shows
    ''' "invalid response": malformed JSON, a root that is not an object, or a string field holding
    ''' a non-string value (GetString throws).
    ''' </summary>
    Private Shared Function ParseSetupJson(json As String) As BusinessSetupData
        Try
            Using doc = JsonDocument.Parse(json)
                Dim root = doc.RootElement
                Return New BusinessSetupData With {
                .BusinessId = GetStr(root, "businessId"),
                .DisplayName = GetStr(root, "displayName"),
                .LegalName = GetStr(root, "legalName"),
                .Nit = GetStr(root, "nit"),
                .Status = GetStr(root, "status"),
                .BusinessType = GetStr(root, "businessType"),
                .LogoUrl = GetStr(root, "logoUrl"),
                .FondoUrl = GetStr(root, "fondoUrl"),
                .ColorPrimario = GetStr(root, "colorPrimario"),
                .ColorSecundario = GetStr(root, "colorSecundario"),
                .ColorTexto = GetStr(root, "colorTexto"),
                .ModoInventario = GetStr(root, "modoInventario"),
                .IsActiveNow = GetBool(root, "isActiveNow"),
                .SubStatus = GetStr(root, "subStatus"),
                .SubFinVigencia = GetStr(root, "subFinVigencia"),
                .Phone = GetStr(root, "phone"),
                .PhoneHasWhatsapp = GetBool(root, "phoneHasWhatsapp", True),
                .Email = GetStr(root, "email"),
                .Address = GetStr(root, "address"),
                .AddressLine2 = GetStr(root, "addressLine2"),
                .City = GetStr(root, "city"),
                .State = GetStr(root, "state"),
                .WebToken = GetStr(root, "webToken")
            }
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An absent property yields String.Empty, while a JSON null yields Nothing via GetString.
    ''' Callers therefore test with IsNullOrEmpty.
    ''' </summary>
    Private Shared Function GetStr(root As JsonElement, prop As String) As String
        Dim el As JsonElement
        Return If(root.TryGetProperty(prop, el), el.GetString(), String.Empty)
    End Function

    ''' <summary>
    ''' Only the JSON literals true and false are read. A missing property, the string "true" or a
    ''' number 1 all fall back to defaultVal.
    ''' </summary>
    Private Shared Function GetBool(root As JsonElement, prop As String, Optional defaultVal As Boolean = False) As Boolean
        Dim el As JsonElement
        If root.TryGetProperty(prop, el) Then

            If el.ValueKind = JsonValueKind.True Then Return True
            If el.ValueKind = JsonValueKind.False Then Return False
        End If
        Return defaultVal
    End Function

    ''' <summary>
    ''' Looks up the entered code and fills the confirmation panel. Each early Return still passes
    ''' through Finally, which re-enables the button, so the user can always retry.
    ''' </summary>
    Private Async Sub BtnConectar_Click(sender As Object, e As EventArgs)
        Dim businessId As String = TxtBusinessId.Text.Trim()
        ' The code is trimmed first, so "  biz_1  " is sent as "biz_1". The placeholder text
        ' counts as no code.
        If String.IsNullOrEmpty(businessId) OrElse businessId = "biz_xxxxxxxxxxxxxxxxxxxxxxxx" Then
            MostrarEstado("Ingresa el código de instalación.", Color.FromArgb(231, 76, 60))
            Return
        End If

        BtnConectar.Enabled = False
        BtnConectar.Text = "Conectando..."
        MostrarEstado("Consultando configuración del negocio...", ClrSubTexto)
        ' Hides any earlier result so a failed new lookup cannot leave an older business
        ' confirmable.
        PnlConfirmacion.Visible = False
        Try
            ' API_MODE equal to "Production" (any case, under Option Compare Text) selects the
            ' remote host; any other value selects the local development port.
            Dim baseUrl As String =
                If(Variables_Generales.API_MODE = "Production",
                   "https://api.licencias.example",
                   "http://localhost:5258")

            Dim url As String = $"{baseUrl}/api/v1/license/business-setup/{businessId}"
            Dim response As HttpResponseMessage = Await _http.GetAsync(url)

            ' A 404 gets its own message because it means the code is unknown rather than that the
            ' service failed.
            If response.StatusCode = Net.HttpStatusCode.NotFound Then
                MostrarEstado("Código no encontrado. Verifica el código con tu asesor Callavia.",
                              Color.FromArgb(231, 76, 60))
                Return
            End If
            If Not response.IsSuccessStatusCode Then
                ' Any other non-success status is shown with its numeric code, for example "(HTTP
                ' 500)".
                MostrarEstado($"Error al conectar (HTTP {CInt(response.StatusCode)}). Intenta más tarde.",
                              Color.FromArgb(231, 76, 60))
                Return
            End If

            Dim jsonBody As String = Await response.Content.ReadAsStringAsync()
            _setupData = ParseSetupJson(jsonBody)

            ' _setupData is assigned before this check. An unusable response therefore clears the
            ' previous lookup while the confirmation panel stays hidden.
            If _setupData Is Nothing OrElse String.IsNullOrEmpty(_setupData.BusinessId) Then
                MostrarEstado("Respuesta inválida de la API. Contacta soporte Callavia.",
                              Color.FromArgb(231, 76, 60))
                Return
            End If

            ' Three lines: the display name, the business type (a blank line when missing), and
            ' the subscription state.
            LblNegocio.Text = _setupData.DisplayName & vbCrLf &
                              If(Not String.IsNullOrEmpty(_setupData.BusinessType), _setupData.BusinessType, "") & vbCrLf &
                              If(_setupData.IsActiveNow, "Suscripción activa", "Sin suscripción activa")
            LblNegocio.ForeColor = If(_setupData.IsActiveNow, ClrTexto, Color.FromArgb(231, 76, 60))

            ' Cleared so the previous business's logo never stays visible. Initials are drawn when
            ' there is no URL or the download returns Nothing.
            PicLogo.Image = Nothing
            If Not String.IsNullOrEmpty(_setupData.LogoUrl) Then
                MostrarEstado("Descargando logo del negocio...", ClrSubTexto)
                Dim img As Image = Await ImageDownloadService.DescargarImagenAsync(_setupData.LogoUrl)
                If img IsNot Nothing Then
                    PicLogo.Image = img
                    _logoDescargado = True
                Else
                    DibujarInicialesFallback(PicLogo, _setupData.DisplayName)
                End If
            Else

                DibujarInicialesFallback(PicLogo, _setupData.DisplayName)
            End If
            PnlConfirmacion.Visible = True
            ' Both branches enable Continuar; an inactive subscription only changes the colour,
            ' the wording and the warning shown.
            If _setupData.IsActiveNow Then
                MostrarEstado("Negocio encontrado. Presiona Continuar para finalizar la configuración.", ClrExito)


                BtnContinuar.Enabled = True
                BtnContinuar.BackColor = ClrExito
                BtnContinuar.Text = "Continuar >>"
            Else
                MostrarEstado("Negocio sin suscripción activa. Si continuas quedara vinculado y se te mostraran los canales de soporte para reactivar.",
                              Color.FromArgb(231, 140, 50))

                BtnContinuar.Enabled = True
                BtnContinuar.BackColor = Color.FromArgb(231, 140, 50)
                BtnContinuar.Text = "Continuar sin suscripcion >>"
            End If

        Catch ex As System.Threading.Tasks.TaskCanceledException
            MostrarEstado("Tiempo de espera agotado. Verifica tu conexión a internet.", Color.FromArgb(231, 76, 60))
        Catch ex As Exception
            MostrarEstado($"Error inesperado: {ex.Message}", Color.FromArgb(231, 76, 60))
        Finally
            BtnConectar.Enabled = True
            BtnConectar.Text = "Vincular negocio"
        End Try
    End Sub
    ''' <summary>
    ''' Saves the looked-up business and prepares local resources, then closes with OK. Only the
    ''' outer Catch undoes the UI. Failures inside the inner Try blocks just mark a step as failed
    ''' or are ignored, so the dialog still completes.
    ''' </summary>
    Private Async Sub BtnContinuar_Click(sender As Object, e As EventArgs)
        If _setupData Is Nothing Then Return
        ' Disabled first so a second click cannot start a parallel save while the panel is up.
        BtnContinuar.Enabled = False
        MostrarPanelDescarga()
        Try
            ' The identity values are written before anything else, so the sync call below and
            ' later steps can rely on Business_Id being stored.
            ConfigurationService.Instance.SetConfigValue("Business_Id", _setupData.BusinessId,
                                                         "String", "ID del negocio para sincronizacion (clave canonica)")
            ' If(x, "") stores an empty string instead of Nothing when the response had a JSON
            ' null.
            ConfigurationService.Instance.SetConfigValue("Logo_URL", If(_setupData.LogoUrl, ""),
                                                         "String", "URL del logo del negocio")
            ConfigurationService.Instance.SetConfigValue("Fondo_URL", If(_setupData.FondoUrl, ""),
                                                         "String", "URL del fondo del negocio")
            ' The token is written only when present, so an earlier stored token is not
            ' overwritten with blank.
            If Not String.IsNullOrWhiteSpace(_setupData.WebToken) Then
                ConfigurationService.Instance.SetConfigValue("Webhook_Token", _setupData.WebToken,
                                                "String", "Token de sincronizacion por-negocio (provisto por el Panel)")
            End If
            ' Sync errors are swallowed; linking continues even if this call fails.
            Try
                Await ColaboradoresIdentidadSyncService.SincronizarAsync(_setupData.BusinessId)
            Catch
            End Try
            If Not String.IsNullOrEmpty(_setupData.ColorPrimario) Then
                ConfigurationService.Instance.SetConfigValue("Color_Primario", _setupData.ColorPrimario,
                                                             "String", "Color primario corporativo")

                Try

                    ' The theme value is stored as the integer form of whatever the style manager
                    ' chooses for the primary colour. A failure here or in the reload skips only
                    ' the theme step.
                    Dim tema = CallaviaStyleManager.ObtenerTemaCompatible(_setupData.ColorPrimario)
                    ConfigurationService.Instance.SetConfigValue("Tema_Callavia_Actual", CInt(tema).ToString(),
                    "Integer", "Tema validado seleccionado por color primario")
                    Try

                        ' Called after the theme value is written, so any reload of stored
                        ' configuration includes it.
                        CallaviaStyleManager.Instance.ReloadConfigurationFromDatabase()

                    Catch
                    End Try

                Catch

                End Try
            End If
            If Not String.IsNullOrEmpty(_setupData.ColorSecundario) Then
                ConfigurationService.Instance.SetConfigValue("Color_Secundario", _setupData.ColorSecundario,
                                                             "String", "Color secundario corporativo")
            End If
            If Not String.IsNullOrEmpty(_setupData.ModoInventario) Then
                ConfigurationService.Instance.SetConfigValue("Modo_Inventario", _setupData.ModoInventario,
                                                             "String", "Modo de inventario del negocio")
            End If
            If Not String.IsNullOrEmpty(_setupData.BusinessType) Then
                ConfigurationService.Instance.SetConfigValue("Business_Type", _setupData.BusinessType,
                                                             "String", "Tipo de negocio segun panel")
            End If

            If Not String.IsNullOrEmpty(_setupData.DisplayName) Then
                ' Goes to the separate local store, trimmed and upper-cased: " My Shop " becomes
                ' "MY SHOP".
                LocalConfigurationService.Instance.SetValue("LicenseEmpresa", _setupData.DisplayName.Trim().ToUpper())
            End If

            If Not String.IsNullOrEmpty(_setupData.LegalName) Then
                ConfigurationService.Instance.SetConfigValue("Nombre_Comercial", _setupData.LegalName,
                                                             "String", "Razon social / nombre legal del negocio")
            End If
            If Not String.IsNullOrEmpty(_setupData.Nit) Then
                ConfigurationService.Instance.SetConfigValue("NIT_Empresa", _setupData.Nit,
                                                             "String", "NIT del negocio")
            End If

            If Not String.IsNullOrEmpty(_setupData.Phone) Then
                ConfigurationService.Instance.SetConfigValue("Telefono_Empresa", _setupData.Phone,
                                                             "String", "Telefono del negocio")
                ' Stored as Boolean.ToString(), that is "True" or "False", and only together with
                ' a phone number.
                ConfigurationService.Instance.SetConfigValue("Telefono_Whatsapp", _setupData.PhoneHasWhatsapp.ToString(),
                                                             "Boolean", "True si el telefono tiene WhatsApp")
            End If
            ' Joins the two address lines with a space, using whichever exists: "Street 1" + "Unit
            ' 3" gives "Street 1 Unit 3", and a lone "Unit 3" stays "Unit 3".
            Dim dirCompleta As String = _setupData.Address
            If Not String.IsNullOrEmpty(_setupData.AddressLine2) Then
                dirCompleta = If(Not String.IsNullOrEmpty(dirCompleta),
                                 dirCompleta & " " & _setupData.AddressLine2,
                                 _setupData.AddressLine2)
            End If
            If Not String.IsNullOrEmpty(dirCompleta) Then
                ConfigurationService.Instance.SetConfigValue("Direccion_Empresa", dirCompleta,
                                                             "String", "Direccion completa del negocio")
            End If
            ' Same rule with ", ": City "Springfield" and State "North" give "Springfield, North",
            ' and either value alone is stored alone.
            Dim ciudadCompleta As String = _setupData.City
            If Not String.IsNullOrEmpty(_setupData.State) Then
                ciudadCompleta = If(Not String.IsNullOrEmpty(ciudadCompleta),
                                    ciudadCompleta & ", " & _setupData.State,
                                    _setupData.State)
            End If
            If Not String.IsNullOrEmpty(ciudadCompleta) Then
                ConfigurationService.Instance.SetConfigValue("Ciudad_Empresa", ciudadCompleta,
                                                             "String", "Ciudad, Departamento del negocio")
            End If
            If Not String.IsNullOrEmpty(_setupData.Email) Then
                ConfigurationService.Instance.SetConfigValue("Email_Empresa", _setupData.Email,
                                                             "String", "Email de contacto del negocio")
            End If
            SetEstadoPaso(LblPasoLogo, EstadoPaso.Activo, "Personalizando apariencia")
            LblDescargaPaso.Text = "Estamos terminando de configurar todo..."
            ' The short awaited delay returns control to the message loop, so the "active" step is
            ' painted before the download starts.
            Await Task.Delay(120)
            ' Downloads to a fixed name under the common application data folder. The stored path
            ' is written only when the download reports success.
            If Not String.IsNullOrEmpty(_setupData.LogoUrl) Then
                Try
                    Dim carpetaLogo = IO.Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                        "CallaviaDigital")
                    Dim rutaLogo = IO.Path.Combine(carpetaLogo, "logo_negocio.png")
                    Dim logoOk = Await ImageDownloadService.DescargarArchivoAsync(_setupData.LogoUrl, rutaLogo)
                    If logoOk Then
                        ConfigurationService.Instance.SetConfigValue("Logo_RutaLocal", rutaLogo,
                                                                     "String", "Ruta local del logo del negocio")
                        SetEstadoPaso(LblPasoLogo, EstadoPaso.Ok, "Personalizando apariencia")
                    Else
                        SetEstadoPaso(LblPasoLogo, EstadoPaso.Fallo, "Logo del negocio (no descargado)")
                    End If
                Catch
                    SetEstadoPaso(LblPasoLogo, EstadoPaso.Fallo, "Logo del negocio (error)")
                End Try
            Else
                SetEstadoPaso(LblPasoLogo, EstadoPaso.Fallo, "Logo del negocio (sin URL)")
            End If
            SetEstadoPaso(LblPasoFondo, EstadoPaso.Activo, "Cargando recursos visuales")
            LblDescargaPaso.Text = "Preparando tu espacio de trabajo..."
            Await Task.Delay(120)
            ' Same pattern as the logo, with its own file name and configuration keys.
            If Not String.IsNullOrEmpty(_setupData.FondoUrl) Then
                Try
                    Dim carpetaFondo = IO.Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                        "CallaviaDigital")
                    Dim rutaFondo = IO.Path.Combine(carpetaFondo, "fondo_negocio.jpg")
                    Dim fondoOk = Await ImageDownloadService.DescargarArchivoAsync(_setupData.FondoUrl, rutaFondo)
                    If fondoOk Then
                        ConfigurationService.Instance.SetConfigValue("Fondo_RutaLocal", rutaFondo,
                                                                     "String", "Ruta local del fondo del negocio")
                        SetEstadoPaso(LblPasoFondo, EstadoPaso.Ok, "Cargando recursos visuales")
                    Else
                        SetEstadoPaso(LblPasoFondo, EstadoPaso.Fallo, "Fondo del negocio (no descargado)")
                    End If
                Catch
                    SetEstadoPaso(LblPasoFondo, EstadoPaso.Fallo, "Fondo del negocio (error)")
                End Try
            Else
                SetEstadoPaso(LblPasoFondo, EstadoPaso.Fallo, "Fondo del negocio (sin URL)")
            End If
            SetEstadoPaso(LblPasoVideo, EstadoPaso.Activo, "Finalizando configuracion")
            LblDescargaPaso.Text = "Casi listo para ofrecerte un excelente servicio..."
            Await Task.Delay(120)
            ' Runs unconditionally from the constants. The URL and path are stored only on
            ' success, so a failed download leaves any earlier values untouched.
            Try
                Dim carpetaVideo = IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                    "CallaviaDigital")
                Dim rutaVideo = IO.Path.Combine(carpetaVideo, VIDEO_NOMBRE_ARCHIVO)
                Dim videoOk = Await ImageDownloadService.DescargarArchivoAsync(VIDEO_INTRO_URL, rutaVideo)
                If videoOk Then

                    ConfigurationService.Instance.SetConfigValue("Video_URL", VIDEO_INTRO_URL,
                                                                 "String", "URL del video introductorio")

                    ConfigurationService.Instance.SetConfigValue("Video_RutaLocal", rutaVideo,
                                                                 "String", "Ruta local del video introductorio")
                    SetEstadoPaso(LblPasoVideo, EstadoPaso.Ok, "Finalizando configuracion")
                Else
                    SetEstadoPaso(LblPasoVideo, EstadoPaso.Fallo, "Finalizando configuracion")
                End If
            Catch
                SetEstadoPaso(LblPasoVideo, EstadoPaso.Fallo, "Finalizando configuracion")
            End Try
            ' Best-effort: a failure writes nothing and shows nothing on screen.
            Try
                Dim carpetaAyuda = IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                    "CallaviaDigital")
                Dim rutaAyuda = IO.Path.Combine(carpetaAyuda, AYUDA_REMOTA_NOMBRE)
                Dim ayudaOk = Await ImageDownloadService.DescargarArchivoAsync(AYUDA_REMOTA_URL, rutaAyuda)
                If ayudaOk Then
                    ConfigurationService.Instance.SetConfigValue("AyudaRemota_URL", AYUDA_REMOTA_URL,
                                                                 "String", "URL TeamViewer QS portable")
                    ConfigurationService.Instance.SetConfigValue("AyudaRemota_RutaLocal", rutaAyuda,
                                                                 "String", "Ruta local AyudaRemota.exe")
                End If
            Catch
            End Try
            LblDescargaTitulo.Text = "Todo listo!"
            LblDescargaPaso.Text = "Abriendo Callavia Desktop..."
            ' Switches from marquee to a full bar to show completion, then holds for 900 ms so the
            ' message can be read.
            ProgressDescarga.Style = ProgressBarStyle.Continuous

            ProgressDescarga.Value = ProgressDescarga.Maximum
            Await Task.Delay(900)

            ' OK is the only success signal the caller gets from this form.
            DialogResult = DialogResult.OK
            Close()

        Catch ex As Exception
            ' Reached mainly when a configuration write or UI update throws. Hiding the panel and
            ' re-enabling Continuar lets the user retry with the same _setupData; values already
            ' written stay saved.
            OcultarPanelDescarga()
            BtnContinuar.Enabled = True
            MostrarEstado($"Error guardando configuración: {ex.Message}", Color.FromArgb(231, 76, 60))
        End Try
    End Sub
End Class
