' Builds a fixed-size blocking window, entirely in code, telling the user that this computer is
' not registered for the business named in EmpresaNombre. The constructor lays out a header panel,
' a message, an error code and two buttons. The message text is computed once during construction
' and again on load, so a name assigned after New still appears. One button opens a WhatsApp chat
' prefilled with the business name and error code, and falls back to a message box with the phone
' number if the launch fails. The other button closes the dialog with Cancel.
Imports System.IO

''' <summary>
''' Ventana que BLOQUEA un negocio cuando esta PC no está autorizada
''' en el panel del administrador.
''' </summary>
Public Class FrmPcNoAutorizada

    ' ── Propiedades públicas ──
    Public Property EmpresaNombre As String = String.Empty
    Public Property RutaAyudaRemota As String = String.Empty

    ' ── Constantes ──
    Private Const CODIGO_ERROR As String = "NX-SUB-003"
    ''' <summary>
    ''' Digits-only form used to build the wa.me link; the next constant is the readable variant,
    ''' shown only in the fallback message box.
    ''' </summary>
    Private Const TELEFONO_SOPORTE_WA As String = "15550100100"
    Private Const TELEFONO_SOPORTE_DISPLAY As String = "+1 555 010 0100"

    ' ── Paleta de color consistente con Callavia ──
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    ''' <summary>
    ''' Shared so every instance uses the same colors. ClrBorde doubles as the accent for the error
    ''' code text, the WhatsApp button and the header underline.
    ''' </summary>
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrAlerta As Color = Color.FromArgb(231, 76, 60)
    Private Shared ReadOnly ClrLineaSep As Color = Color.FromArgb(50, 50, 70)


    ' ─── Constructor ──────────────────────────────────────────

    Public Sub New()
        ' The layout is built before a caller can set EmpresaNombre, which is why OnLoad
        ' recomputes the info text.
        BuildLayout()
    End Sub

    ' ═══════════════════════════════════════════════════════════════════
    '  CONSTRUCCIÓN DEL LAYOUT VISUAL
    ' ═══════════════════════════════════════════════════════════════════

    Private Sub BuildLayout()
        Text = "Callavia Digital - PC No Autorizada"
        ' ClientSize rather than Size, so the 560 px width used for centering below excludes the
        ' window border.
        ClientSize = New Size(560, 480)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        BackColor = ClrFondo

        ' All horizontal geometry derives from pw and pad. For example, full-width labels are 560
        ' - 2*32 = 496 px wide and start at x = 32.
        Dim pw = ClientSize.Width
        Dim pad = 32

        ' ════════════════════════════════════════════════════════════
        '  ENCABEZADO — Solo logo y nombre del sistema
        ' ════════════════════════════════════════════════════════════
        Dim pnlHead = BuildHeader(pw)
        ' The header spans y 0 to 100, and the title starts at 120. None of the vertical bands
        ' below overlap, so the order of Controls.Add does not affect what is visible.
        pnlHead.Location = New Point(0, 0)

        ' ════════════════════════════════════════════════════════════
        '  TÍTULO PRINCIPAL
        ' ════════════════════════════════════════════════════════════
        Dim lblTitulo As New Label With {
            .Text = "Esta PC no está autorizada",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrAlerta,
            .Location = New Point(pad, 120),
            .Size = New Size(pw - pad * 2, 36),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' ════════════════════════════════════════════════════════════
        '  MENSAJE INFORMATIVO — Sin exponer detalles internos
        ' ════════════════════════════════════════════════════════════
        lblInfo = New Label With {
            .Text = TextoInfo(),
            .Font = New Font("Segoe UI", 9.5F),
            .ForeColor = ClrSubTexto,
            .Location = New Point(pad, 165),
            .Size = New Size(pw - pad * 2, 80),
            .TextAlign = ContentAlignment.TopCenter
        }

        ' ════════════════════════════════════════════════════════════
        '  CÓDIGO DE ERROR
        ' ════════════════════════════════════════════════════════════
        Dim lblCodigo As New Label With {
            .Text = "Código de error: " & CODIGO_ERROR,
            .Font = New Font("Consolas", 10, FontStyle.Bold),
            .ForeColor = ClrBorde,
            .Location = New Point(pad, 255),
            .Size = New Size(pw - pad * 2, 24),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' ════════════════════════════════════════════════════════════
        '  SEPARADOR
        ' ════════════════════════════════════════════════════════════
        Dim pnlSep As New Panel With {
            .Location = New Point(pad, 295),
            .Size = New Size(pw - pad * 2, 1),
            .BackColor = ClrLineaSep
        }

        ' ════════════════════════════════════════════════════════════
        '  TEXTO DE SOPORTE
        ' ════════════════════════════════════════════════════════════
        Dim lblSoporte As New Label With {
            .Text = "¿Cómo desea continuar?",
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Italic),
            .ForeColor = ClrSubTexto,
            .Location = New Point(0, 310),
            .Size = New Size(pw, 24),
            .TextAlign = ContentAlignment.MiddleCenter
        }

        ' ════════════════════════════════════════════════════════════
        '  BOTÓN WHATSAPP (Soporte técnico)
        ' ════════════════════════════════════════════════════════════
        Dim btnWA As New Button With {
            .Text = "📞 Contactar soporte por WhatsApp",
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = ClrPanel,
            .ForeColor = ClrBorde,
            .FlatStyle = FlatStyle.Flat,
            .Size = New Size(380, 44),
            .Location = New Point((pw - 380) \ 2, 345),
            .Cursor = Cursors.Hand
        }
        ' A Flat button takes its border color from FlatAppearance, not ForeColor. The button is
        ' centered with integer division: (560 - 380) \ 2 = 90 px from the left.
        btnWA.FlatAppearance.BorderColor = ClrBorde
        AddHandler btnWA.Click, AddressOf BtnWA_Click

        ' ════════════════════════════════════════════════════════════
        '  BOTÓN CERRAR (secundario)
        ' ════════════════════════════════════════════════════════════
        Dim btnCerrar As New Button With {
            .Text = "Cerrar aplicación",
            .Font = New Font("Segoe UI", 9),
            .BackColor = ClrPanel,
            .ForeColor = ClrSubTexto,
            .FlatStyle = FlatStyle.Flat,
            .Size = New Size(160, 32),
            .Location = New Point((pw - 160) \ 2, 405),
            .Cursor = Cursors.Hand
        }
        ' Same centering for the smaller button: (560 - 160) \ 2 = 200. The dimmer separator color
        ' keeps it visually secondary to the WhatsApp button.
        btnCerrar.FlatAppearance.BorderColor = ClrLineaSep
        AddHandler btnCerrar.Click, AddressOf BtnCerrar_Click

        Controls.Add(pnlHead)
        Controls.Add(lblTitulo)
        Controls.Add(lblInfo)
        Controls.Add(lblCodigo)
        Controls.Add(pnlSep)
        Controls.Add(lblSoporte)
        Controls.Add(btnWA)
        Controls.Add(btnCerrar)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Recomputed here because the constructor ran TextoInfo while EmpresaNombre still held its
        ' empty default. A value set between New and showing the form is picked up at this point.
        lblInfo.Text = TextoInfo()
    End Sub

    Private Function TextoInfo() As String
        ' A null or empty name falls back to a generic phrase, so an unset property yields
        ' "...operar como este negocio."
        Dim nombreNegocio = If(String.IsNullOrEmpty(EmpresaNombre), "este negocio", EmpresaNombre)
        Return "Esta PC no está autorizada para operar como " & nombreNegocio & "." & vbCrLf & vbCrLf &
               "Si crees que es un error, contacta a tu administrador para que" & vbCrLf &
               "registre esta computadora en el panel."
    End Function

    ' ─── Header con logo y marca (sin datos del error) ─────────────

    Private Function BuildHeader(pw As Integer) As Panel
        Dim pnl As New Panel With {
            .Size = New Size(pw, 100),
            .BackColor = ClrFondo
        }

        ' Redraws a 2 px accent line along the bottom pixel row of the header on every repaint,
        ' disposing the pen each time. The lambda uses the captured pnl, not the sender.
        AddHandler pnl.Paint, Sub(s, e)
                                  Using pen As New Pen(ClrBorde, 2)
                                      e.Graphics.DrawLine(pen, 0, pnl.Height - 1, pnl.Width, pnl.Height - 1)
                                  End Using
                              End Sub

        Dim pic As New PictureBox With {
            .Location = New Point(20, 12),
            .Size = New Size(76, 76),
            .SizeMode = PictureBoxSizeMode.Zoom,
            .BackColor = Color.Transparent
        }
        ' A missing or unreadable logo just leaves the PictureBox empty; see CargarImagen.
        CargarImagen(pic, "callavia-logo.png")

        ' The width leaves room for the 108 px left offset and a 32 px right margin: 560 - 108 -
        ' 32 = 420 px.
        Dim lblNombre As New Label With {
            .Text = "CALLAVIA DIGITAL 360",
            .Font = New Font("Segoe UI", 17, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(108, 20),
            .Size = New Size(pw - 108 - 32, 38),
            .TextAlign = ContentAlignment.MiddleLeft
        }

        Dim lblSub As New Label With {
            .Text = "Sistema de Gestión Empresarial",
            .Font = New Font("Segoe UI", 9),
            .ForeColor = ClrSubTexto,
            .Location = New Point(110, 60),
            .Size = New Size(pw - 110 - 70, 22),
            .TextAlign = ContentAlignment.MiddleLeft
        }

        pnl.Controls.Add(pic)
        pnl.Controls.Add(lblNombre)
        pnl.Controls.Add(lblSub)
        Return pnl
    End Function


    ' ═══════════════════════════════════════════════════════════════════
    '  CARGA DE RECURSOS
    ' ═══════════════════════════════════════════════════════════════════

    Private Shared Sub CargarImagen(pic As PictureBox, fileName As String)
        Try
            ' Resolved against the application base directory, not the working directory, so the
            ' Resources folder has to sit next to the executable.
            Dim ruta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", fileName)
            ' The existence check skips the exception path when the file is absent. Any other load
            ' failure is swallowed by the empty Catch, and the layout is unchanged.
            If File.Exists(ruta) Then pic.Image = Image.FromFile(ruta)
        Catch
            ' El logo no es esencial; si no carga, el layout sigue intacto.
        End Try
    End Sub

    ' ═══════════════════════════════════════════════════════════════════
    '  HANDLERS DE LOS BOTONES
    ' ═══════════════════════════════════════════════════════════════════

    Private Sub BtnWA_Click(sender As Object, e As EventArgs)
        Try
            ' The whole sentence is percent-encoded so that spaces, accents and punctuation
            ' survive as the text query parameter. With an empty EmpresaNombre the sentence
            ' contains an empty name rather than the fallback phrase used on screen.
            Dim txt = System.Uri.EscapeDataString(
                $"Hola, esta PC no está autorizada para operar como {EmpresaNombre}. Necesito ayuda para registrarla. Código: {CODIGO_ERROR}")
            ' Any exception from launching the link leads to the message box with the display
            ' number and error code, so the user still gets a way to reach support.
            Process.Start($"https://wa.me/{TELEFONO_SOPORTE_WA}?text={txt}")
        Catch ex As Exception
            MsgBox("No se pudo abrir WhatsApp automáticamente." & vbCrLf & vbCrLf &
                   "Por favor contacte a soporte:" & vbCrLf &
                   "Teléfono: " & TELEFONO_SOPORTE_DISPLAY & vbCrLf &
                   "Código: " & CODIGO_ERROR,
                   MsgBoxStyle.Information, "Soporte Callavia Digital")
        End Try
    End Sub

    Private Sub BtnCerrar_Click(sender As Object, e As EventArgs)
        ' Setting DialogResult tells a ShowDialog caller that the user chose to quit; Close then
        ' ends the form.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
