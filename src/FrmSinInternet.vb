' Shows a fixed window saying the subscription cannot be validated without internet, and keeps
' checking for connectivity. It closes itself with DialogResult.Retry once a check succeeds. A
' one-second timer counts down from five minutes and runs a check at zero, and the button runs the
' same check at once. Each check tries a ping to a configurable host and then a TCP connect on
' port 443, each limited to 4 seconds. A failed check restarts the countdown. Every other way of
' closing yields Cancel, and the panels draw their red borders in Paint handlers.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Net.NetworkInformation

''' <summary>
''' lblEstado, lblContador, btnReintentar and tmr are assigned during layout and later updated by
''' the timer and the check logic.
''' </summary>
Public Class FrmSinInternet

    ' ── Propiedad pública ──
    Public Property EmpresaNombre As String = String.Empty

    Private Shared ReadOnly BgColor As Color = Color.FromArgb(10, 10, 10)
    Private Shared ReadOnly NeonRed As Color = Color.FromArgb(220, 30, 30)
    Private Shared ReadOnly TextSecondary As Color = Color.FromArgb(160, 160, 160)

    ''' <summary>
    ''' Seconds left before the next automatic check. The value is 300 at construction and is reset
    ''' to 300 on load and after each failed check.
    ''' </summary>
    Private _segundos As Integer = 5 * 60

    ' ──────────────────────────────────────────────────────────
    Public Sub New()
        InitializeForm()
    End Sub

    ' ──────────────────────────────────────────────────────────
    '  DISEÑO
    ' ──────────────────────────────────────────────────────────
    Private Sub InitializeForm()
        Text = "Sin Conexión"
        Size = New Size(480, 380)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        BackColor = BgColor

        ' ─── ENCABEZADO ───
        Dim pnlHeader As New Panel With {
            .Location = New Point(0, 0),
            .Size = New Size(480, 90),
            .BackColor = Color.FromArgb(6, 6, 6)
        }
        ' The paint handlers are Shared and read the panel from sender, so one method could serve
        ' any panel.
        AddHandler pnlHeader.Paint, AddressOf PintarLineaRoja

        Dim picLogo As New PictureBox With {
            .Location = New Point(14, 10),
            .Size = New Size(66, 66),
            .SizeMode = PictureBoxSizeMode.Zoom,
            .BackColor = Color.Transparent
        }
        ' Uses the same load-if-present, ignore-failure approach as the other forms' logo loading.
        CargarImagen(picLogo, "64-512.png")

        Dim lblTitulo As New Label With {
            .Text = "Sin Conexión a Internet",
            .Font = New Font("Segoe UI", 16, FontStyle.Bold),
            .ForeColor = Color.White,
            .Location = New Point(92, 12),
            .Size = New Size(370, 36),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dim lblSub As New Label With {
            .Text = "CALLAVIA DIGITAL 360",
            .Font = New Font("Segoe UI", 8),
            .ForeColor = TextSecondary,
            .Location = New Point(94, 50),
            .Size = New Size(360, 18),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        pnlHeader.Controls.Add(picLogo)
        pnlHeader.Controls.Add(lblTitulo)
        pnlHeader.Controls.Add(lblSub)

        ' ─── PANEL CENTRAL INFORMATIVO ───
        Dim pnlInfo As New Panel With {
            .Location = New Point(26, 108),
            .Size = New Size(428, 80),
            .BackColor = Color.FromArgb(18, 5, 5)
        }
        AddHandler pnlInfo.Paint, AddressOf PintarBordeNeon

        Dim lblInfo As New Label With {
            .Text = "Necesita validar su suscripción, pero actualmente" & vbCrLf &
                    "no cuenta con conexión a internet." & vbCrLf &
                    "Conecte el equipo y el sistema verificará automáticamente.",
            .Font = New Font("Segoe UI", 9),
            .ForeColor = TextSecondary,
            .Location = New Point(12, 8),
            .Size = New Size(404, 64),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        pnlInfo.Controls.Add(lblInfo)

        ' ─── PANEL CONTADOR ───
        Dim pnlContador As New Panel With {
            .Location = New Point(26, 202),
            .Size = New Size(428, 68),
            .BackColor = Color.FromArgb(14, 14, 14)
        }
        AddHandler pnlContador.Paint, AddressOf PintarBordeSutil

        lblEstado = New Label With {
            .Text = "Verificación automática activada",
            .Font = New Font("Segoe UI", 8, FontStyle.Italic),
            .ForeColor = TextSecondary,
            .Location = New Point(0, 8),
            .Size = New Size(428, 18),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        ' The initial text matches 5:00; ActualizarContador rewrites it in the same format on
        ' load.
        lblContador = New Label With {
            .Text = "Verificando conexión en 5:00 min...",
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .ForeColor = NeonRed,
            .Location = New Point(0, 28),
            .Size = New Size(428, 30),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        pnlContador.Controls.Add(lblEstado)
        pnlContador.Controls.Add(lblContador)

        ' ─── BOTÓN REINTENTAR AHORA ───
        btnReintentar = New Button With {
            .Text = "Verificar Ahora",
            .Location = New Point(160, 284),
            .Size = New Size(158, 44),
            .BackColor = Color.FromArgb(20, 20, 20),
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .Cursor = Cursors.Hand
        }
        btnReintentar.FlatAppearance.BorderColor = NeonRed
        btnReintentar.FlatAppearance.BorderSize = 1
        btnReintentar.FlatAppearance.MouseOverBackColor = Color.FromArgb(35, 8, 8)
        AddHandler btnReintentar.Click, AddressOf BtnReintentar_Click

        Dim lblPie As New Label With {
            .Text = "Al cerrar esta ventana el programa se cerrará.",
            .Font = New Font("Segoe UI", 7.5, FontStyle.Italic),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .Location = New Point(26, 336),
            .Size = New Size(428, 18),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' ─── TIMER ───
        tmr = New Timer With {.Interval = 1000, .Enabled = False}
        ' Created disabled and started only in OnLoad, so the countdown begins when the window is
        ' shown. At a 1000 ms interval, each tick removes one second from _segundos.
        AddHandler tmr.Tick, AddressOf Timer_Tick

        Controls.Add(pnlHeader)
        Controls.Add(pnlInfo)
        Controls.Add(pnlContador)
        Controls.Add(btnReintentar)
        Controls.Add(lblPie)
    End Sub

    ' ──────────────────────────────────────────────────────────
    '  CARGA: TÍTULO E INICIO DEL CONTADOR
    ' ──────────────────────────────────────────────────────────
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The title bar shows the business name only when one was set.
        Text = If(String.IsNullOrEmpty(EmpresaNombre), "Sin Conexión", EmpresaNombre & " — Sin Conexión")
        ' Reset here so an instance shown a second time starts again from a full five minutes.
        _segundos = 5 * 60
        ActualizarContador()
        tmr.Start()
    End Sub

    ' ──────────────────────────────────────────────────────────
    '  DETENER TIMER AL CERRAR
    ' ──────────────────────────────────────────────────────────
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Stopped so that no further ticks run VerificarConexion or update labels after the window
        ' has closed.
        tmr.Stop()
        MyBase.OnFormClosed(e)
    End Sub

    ' ──────────────────────────────────────────────────────────
    '  RESULTADO AL CERRAR: Cancel salvo Retry
    ' ──────────────────────────────────────────────────────────
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Any close not triggered by a successful check, including the title-bar X, is reported as
        ' Cancel. VerificarConexion sets Retry before calling Close, so that result survives this
        ' check.
        If DialogResult <> DialogResult.Retry Then
            DialogResult = DialogResult.Cancel
        End If
        MyBase.OnFormClosing(e)
    End Sub

    ' ──────────────────────────────────────────────────────────
    '  LÓGICA TIMER
    ' ──────────────────────────────────────────────────────────
    Private Sub Timer_Tick(sender As Object, e As EventArgs)
        ' Example: with _segundos at 1, this tick drops it to 0 and runs the check instead of
        ' showing 0:00. If the check fails, the counter starts again at 300.
        _segundos -= 1
        If _segundos <= 0 Then
            VerificarConexion()
        Else
            ActualizarContador()
        End If
    End Sub

    Private Sub ActualizarContador()
        ' Example: 125 seconds gives mins = 2 and secs = 5, displayed as 2:05 through the D2
        ' format.
        Dim mins = _segundos \ 60
        Dim secs = _segundos Mod 60
        lblContador.Text = $"Verificando conexión en {mins}:{secs:D2} min..."
    End Sub

    Private Sub BtnReintentar_Click(sender As Object, e As EventArgs)
        VerificarConexion()
    End Sub

    Private Sub VerificarConexion()
        ' The labels change and the button is disabled before the blocking check. DoEvents lets
        ' them repaint before TieneConexion holds the UI thread for up to roughly 8 seconds, from
        ' two 4-second waits.
        lblEstado.Text = "Verificando..."
        lblContador.Text = "Comprobando conexión..."
        btnReintentar.Enabled = False
        Application.DoEvents()

        ' On success the timer is stopped before closing, and Retry is set so that OnFormClosing
        ' leaves the result unchanged.
        If TieneConexion() Then
            tmr.Stop()
            DialogResult = DialogResult.Retry
            Me.Close()
        Else
            ' The countdown restarts from 300 after any failed check, whether it was started by
            ' the button or by the timer.
            _segundos = 5 * 60
            lblEstado.Text = "Sin conexión. Próximo intento automático:"
            ActualizarContador()
            btnReintentar.Enabled = True
        End If
    End Sub

    Private Shared Function TieneConexion() As Boolean
        Try
            Dim ping As New Ping()
            ' The host is read from local configuration under HostVerificacionInternet, with a
            ' built-in default, and the ping waits up to 4000 ms. Any exception, such as an
            ' unresolvable host, falls through to the TCP probe.
            Dim reply = ping.Send(LocalConfigurationService.Instance.GetValue("HostVerificacionInternet", "8.8.8.8").ToString(), 4000)
            If reply.Status = IPStatus.Success Then Return True
        Catch
        End Try
        Try
            Using client As New Net.Sockets.TcpClient()
                ' Second probe: a TCP connect on port 443, waited on for at most 4 seconds.
                ' Connected is true only if the connection completed within that time, and any
                ' exception from Wait counts as failure.
                client.ConnectAsync("verificacion.example", 443).Wait(4000)
                If client.Connected Then Return True
            End Using
        Catch
        End Try
        ' Reached only when neither the ping nor the TCP connect succeeded.
        Return False
    End Function

    ' ──────────────────────────────────────────────────────────
    '  PINTADO
    ' ──────────────────────────────────────────────────────────
    Private Shared Sub PintarLineaRoja(sender As Object, e As PaintEventArgs)
        Dim pnl = DirectCast(sender, Panel)
        With e.Graphics
            ' y = Height - 2. A translucent 4 px band (alpha 60) with a solid 1.5 px line one
            ' pixel lower gives a glow along the bottom edge.
            Dim y = pnl.Height - 2
            Using pen As New Pen(Color.FromArgb(60, NeonRed), 4)
                .DrawLine(pen, 0, y, pnl.Width, y)
            End Using
            Using pen2 As New Pen(NeonRed, 1.5F)
                .DrawLine(pen2, 0, y + 1, pnl.Width, y + 1)
            End Using
        End With
    End Sub

    Private Shared Sub PintarBordeNeon(sender As Object, e As PaintEventArgs)
        Dim ctrl = DirectCast(sender, Control)
        With e.Graphics
            .SmoothingMode = SmoothingMode.AntiAlias
            ' Four nested rectangles run from faint and thick to strong and thin, giving a glow
            ' effect. The alpha and width of layer i come from the same index in both arrays.
            Dim capas As Integer() = {18, 40, 80, 160}
            Dim grosores As Single() = {5.0F, 3.5F, 2.2F, 1.2F}
            For i = 0 To 3
                Using p As New Pen(Color.FromArgb(capas(i), NeonRed), grosores(i))
                    ' The inset m keeps each stroke inside the panel. For i = 0, CInt(5.0 / 2)
                    ' rounds 2.5 to even, giving 2, so m = 2. For i = 3, CInt(0.6) is 1, plus 3
                    ' gives m = 4.
                    Dim m = CInt(grosores(i) / 2) + i
                    ' Width and height subtract 2*m plus 1, because DrawRectangle covers one pixel
                    ' more than the given width and height.
                    .DrawRectangle(p, m, m, ctrl.Width - 2 * m - 1, ctrl.Height - 2 * m - 1)
                End Using
            Next
        End With
    End Sub

    Private Shared Sub PintarBordeSutil(sender As Object, e As PaintEventArgs)
        Dim ctrl = DirectCast(sender, Control)
        Using p As New Pen(Color.FromArgb(50, NeonRed), 1.0F)
            ' Width - 1 and Height - 1 keep the right and bottom edges of the 1 px outline inside
            ' the control.
            e.Graphics.DrawRectangle(p, 0, 0, ctrl.Width - 1, ctrl.Height - 1)
        End Using
    End Sub

    Private Shared Sub CargarImagen(pic As PictureBox, fileName As String)
        Try
            Dim ruta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", fileName)
            ' A missing file leaves the logo empty, and other load errors are swallowed by the
            ' empty Catch below.
            If File.Exists(ruta) Then
                pic.Image = Image.FromFile(ruta)
            End If
        Catch
        End Try
    End Sub

End Class
