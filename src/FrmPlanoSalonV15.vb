Option Compare Text

Imports System.Drawing.Drawing2D
Imports System.Text

''' <summary>
''' Sección de pedidos V15 · Plano de Salón. Dashboard operativo de SOLO LECTURA que
''' se reconstruye desde la base en cada refresco, para que turnos entrantes/salientes
''' y moveos vean el estado real del día.
'''
''' Es una superficie de DESPACHO, no el formulario de captura: no crea ni edita
''' pedidos. Una mesa se atiende tocándola → emite <see cref="VentaSolicitada"/> con
''' el número de mesa y el formulario de venta abre/retoma la cuenta.
'''
''' Diseño visual: header limpio con acentos de color, tiles de mesa con banda de
''' color lateral y total en naranja en las que están por cobrar. Sidebar derecho compacto.
'''
''' Construye toda su maquetación en código para no chocar con strings serializados
''' ni re-serialización de WinForms. Los datos vienen de <see cref="SalonMesasService"/>.
'''
''' Cada refresco con datos nuevos vacía la grilla y vuelve a armar los tiles; los
''' paneles son DoubleBuffered para que el re-armado no parpadee.
''' </summary>
Public Class FrmPlanoSalonV15

    ' ── EVENTO DE PUENTE hacia el formulario de venta ───────────────────────────
    ''' <summary>Se emite al atender una mesa/caja: Nothing = venta directa sin mesa;
    ''' un número = mesa a retomar. El form contenedor escucha este evento y abre el
    ''' formulario de venta.</summary>
    Public Event VentaSolicitada(ByVal mesaNumero As Integer?)

    ' ── Tamaños base (px a 96 DPI; el form auto-escala a DPI alto) ──────────────
    Private Const TILE_W As Integer = 150
    Private Const TILE_H As Integer = 118
    Private Const SIDEBAR_W As Integer = 320

    ' ── Firma de los datos pintados, para OMITIR el repintado si no cambió ──────
    ' El FlowLayoutPanel re-layouteaba todos los tiles cada ciclo de 30 s aunque
    ' nada cambiara; comparar una cadena barata de estado lo evita. Nothing fuerza
    ' el primer pintado.
    Private _firmaTiles As String = Nothing
    Private _firmaDomicilios As String = Nothing
    ' Menú contextual de la última mesa; se libera al crear el siguiente o al cerrar.
    Private _menuMesa As ContextMenuStrip = Nothing

    ' ── Paleta (definida directamente aquí) ─────────────────────────────────────
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(240, 242, 245)
    Private Shared ReadOnly ClrCard As Color = Color.White
    Private Shared ReadOnly ClrNavy As Color = Color.FromArgb(44, 62, 80)
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(127, 140, 141)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(223, 228, 234)
    Private Shared ReadOnly ClrLibre As Color = Color.FromArgb(39, 174, 96)
    Private Shared ReadOnly ClrOcupada As Color = Color.FromArgb(41, 128, 185)
    Private Shared ReadOnly ClrPorCobrar As Color = Color.FromArgb(230, 126, 34)
    Private Shared ReadOnly ClrReservada As Color = Color.FromArgb(142, 68, 173)
    Private Shared ReadOnly ClrAzulActivo As Color = Color.FromArgb(41, 128, 185)

    ' ── Construcción ────────────────────────────────────────────────────────────

    Public Sub New()
        ' Sizes in this file are written for 96 DPI. With Dpi mode the form scales by the current
        ' DPI divided by 96, for example 1.5 at 144 DPI.
        AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        BackColor = ClrFondo
        Me.Text = "Plano de Salón"
        Me.DoubleBuffered = True
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        ' Construye su UI en código desde ya: al abrirse en el contenedor recibe su
        ' tamaño y el Resize dispara el re-layout responsivo.
        BuildLayout()
    End Sub

    Private Sub FrmPlanoSalonV15_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Any failure from EnsureMesas is swallowed, so the first refresh below always runs, even
        ' against a database that is not ready.
        Try
            ' Propone el mapeo de mesas por zonas (no destructivo: solo crea las que
            ' faltan). Idempotente; si la base no está lista, se ignora el fallo.
            SalonMesasService.EnsureMesas()
        Catch ex As Exception
        End Try
        ' The first paint happens here, before the timer exists. The first tick comes 30 s later.
        RefrescarTodo()
        ' Refresco silencioso para mantener el estado vivo del salón.
        TimerRefresco = New Timer() With {.Interval = 30000}
        ' TimerRefresco is declared WithEvents, so assigning it above is what hooks
        ' TimerRefresco_Tick through its Handles clause.
        TimerRefresco.Start()
    End Sub

    Private Sub TimerRefresco_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerRefresco.Tick
        RefrescarTodo()
    End Sub

    Private Sub FrmPlanoSalonV15_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The timer is only created in Load, so it can still be Nothing if the form closes before
        ' loading.
        If TimerRefresco IsNot Nothing Then
            TimerRefresco.Stop()
            TimerRefresco.Dispose()
        End If
        If _menuMesa IsNot Nothing Then _menuMesa.Dispose()
    End Sub

    ' ── Maquetación inicial (una vez, propiedades no responsivas) ───────────────

    Private Sub BuildLayout()
        ' The docked panels are only measured once the form gets its real size.
        ' ResumeLayout(False) avoids a layout pass at the default size.
        SuspendLayout()

        ' ── Header de la vista ──────────────────────────────────────────────────
        PanelHeaderVista = New Panel() With {
            .Dock = DockStyle.Top, .Height = 56, .BackColor = ClrFondo,
            .Padding = New Padding(20, 10, 20, 0)}
        LblTitulo = New Label() With {
            .Text = "Pedidos · Plano de Salón",
            .Font = New Font("Segoe UI", 15, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True,
            .Location = New Point(20, 14)}
        LblTurno = New Label() With {
            .Text = "", .Font = New Font("Segoe UI", 9.5!), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        PanelHeaderVista.Controls.Add(LblTitulo)
        PanelHeaderVista.Controls.Add(LblTurno)

        ' ── Barra de leyenda ────────────────────────────────────────────────────
        PanelLeyenda = New Panel() With {
            .Dock = DockStyle.Top, .Height = 44, .BackColor = ClrFondo}
        ' The first chip starts at x = 20, the same left inset as the header padding.
        Dim px As Integer = 20
        px = AgregarChipLeyenda("Libre", ClrLibre, px)
        px = AgregarChipLeyenda("Ocupada", ClrOcupada, px)
        px = AgregarChipLeyenda("Por cobrar", ClrPorCobrar, px)
        px = AgregarChipLeyenda("Reservada", ClrReservada, px)
        BtnToggleLlevar = CrearToggle("Llevar", False)
        BtnToggleDomicilios = CrearToggle("Domicilios", False)
        BtnToggleSalon = CrearToggle("Salón", True)
        PanelLeyenda.Controls.AddRange(New Control() {BtnToggleSalon, BtnToggleDomicilios, BtnToggleLlevar})

        ' ── Sidebar derecho ────────────────────────────────────────────────────
        ' Ancho de 320 px: da aire a los valores de "Resumen del turno" sin tocar
        ' el resto del layout.
        PanelSidebar = New Panel() With {
            .Dock = DockStyle.Right, .Width = SIDEBAR_W, .BackColor = ClrFondo,
            .Padding = New Padding(8, 4, 20, 16)}
        ' Domicilios es la card más alta (número + cliente + estado + valor por
        ' entrada); debajo va el resumen.
        BuildCardDomicilios()
        BuildCardResumen()
        ' Both cards dock Top, and the control added last takes the edge first. Domicilios is
        ' added after Resumen, so it ends up above it.
        PanelSidebar.Controls.Add(PanelResumen)
        PanelSidebar.Controls.Add(PanelDomicilios)

        ' ── Cuerpo: grilla de tarjetas ──────────────────────────────────────────
        FlowTiles = New BufferedFlowPanel() With {
            .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .AutoScroll = True, .Padding = New Padding(14), .Margin = New Padding(0)}
        ' El contenedor del salón envuelve la grilla en este panel con margen; sin él
        ' las tarjetas pegan al sidebar y al borde izquierdo.
        Dim contenedor As New BufferedPanel() With {
            .Dock = DockStyle.Fill, .BackColor = ClrFondo,
            .Padding = New Padding(20, 4, 8, 16)}
        FlowTiles.BorderStyle = BorderStyle.None
        contenedor.Controls.Add(FlowTiles)
        ' Docking runs from the last added control to the first. The header takes the top, the
        ' legend goes under it, the sidebar takes the right, and the Fill container gets what
        ' remains. Changing the Add order rearranges the screen.
        Controls.Add(contenedor)
        Controls.Add(PanelSidebar)
        Controls.Add(PanelLeyenda)
        Controls.Add(PanelHeaderVista)

        ' False defers layout until the form is sized by its container, where Resize re-anchors
        ' the toggles.
        ResumeLayout(False)
    End Sub

    ''' <summary>Añade un chip de leyenda (punto de color + texto) y devuelve la X
    ''' para el siguiente, midiendo el texto para no superponerse en escalas grandes.</summary>
    Private Function AgregarChipLeyenda(ByVal texto As String, ByVal clr As Color, ByVal x As Integer) As Integer
        Dim punto As New Panel() With {
            .Size = New Size(10, 10),
            .Location = New Point(x, 17), .BackColor = clr}
        AddHandler punto.Paint, Sub(s, e)
                                End Sub
        ' The Region clips the square 10 px panel to a circle, so the dot needs no custom
        ' painting.
        punto.Region = New Region(CirculoPath(10))
        Dim lbl As New Label() With {
            .Text = texto, .Font = New Font("Segoe UI", 9.5!), .ForeColor = ClrNavy,
            .AutoSize = True, .Location = New Point(x + 14, 13)}
        PanelLeyenda.Controls.Add(punto)
        PanelLeyenda.Controls.Add(lbl)
        ' The dot sits at x, the label at x + 14, and the next chip starts 22 px after the
        ' measured text. For example, at x = 20 with text 40 px wide, the next chip starts at 96.
        Return x + 14 + System.Windows.Forms.TextRenderer.MeasureText(texto, lbl.Font).Width + 22
    End Function

    ''' <summary>Crea un botón toggle pill. Solo "Salón" es activo: Llevar y Domicilios
    ''' solo muestran un aviso.</summary>
    Private Function CrearToggle(ByVal texto As String, ByVal activo As Boolean) As Button
        Dim b As New Button() With {
            .Text = texto,
            .AutoSize = True, .AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(10, 4, 10, 4), .MinimumSize = New Size(96, 30),
            .Font = New Font("Segoe UI", 9.5!, If(activo, FontStyle.Bold, FontStyle.Regular)),
            .FlatStyle = FlatStyle.Flat, .Cursor = Cursors.Hand,
            .BackColor = If(activo, ClrAzulActivo, ClrCard),
            .ForeColor = If(activo, Color.White, ClrNavy),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        b.FlatAppearance.BorderColor = ClrBorde
        b.FlatAppearance.BorderSize = 1
        ' Only inactive toggles get a handler. The active one ("Salón") does nothing when clicked.
        If Not activo Then
            AddHandler b.Click, Sub()
                                    MessageBox.Show("Vista disponible con la Ventana de Venta (en construcción).",
                                                    "Plano de Salón", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End Sub
        End If
        Return b
    End Function

    ''' <summary>Reancla los toggles del header derecho al redimensionar (responsivo).</summary>
    Private Sub FrmPlanoSalonV15_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' Resize can fire before BuildLayout has created the toggles, for example while the form's
        ' properties are set in New.
        If BtnToggleLlevar Is Nothing Then Exit Sub
        ' The toggles are laid out right to left: 20 px from the form's right edge, 6 px apart, at
        ' y = 8 inside the legend bar.
        Dim derecha As Integer = ClientSize.Width - 20
        BtnToggleLlevar.Location = New Point(derecha - BtnToggleLlevar.Width, 8)
        BtnToggleDomicilios.Location = New Point(BtnToggleLlevar.Left - BtnToggleDomicilios.Width - 6, 8)
        BtnToggleSalon.Location = New Point(BtnToggleDomicilios.Left - BtnToggleSalon.Width - 6, 8)
        If LblTurno IsNot Nothing Then LblTurno.Location = New Point(ClientSize.Width - LblTurno.Width - 20, 22)
    End Sub

    ' Alto de cada card del sidebar, fijado en el diseño.
    Private Const ALTO_CARD_DOMICILIOS As Integer = 264
    ''' <summary>
    ''' This ties the summary card's height to the tile height, so changing TILE_H resizes both.
    ''' </summary>
    Private Const ALTO_CARD_RESUMEN As Integer = TILE_H

    ''' <summary>Card "Domicilios": cabecera con badge de activos, franja scrolleable
    ''' con una fila por entrada (número + cliente + estado + valor) y botón de
    ''' alta. El contenido se llena en <see cref="RefrescarDomicilios"/>.</summary>
    Private Sub BuildCardDomicilios()
        PanelDomicilios = CrearCard()
        PanelDomicilios.Dock = DockStyle.Top
        PanelDomicilios.Height = ALTO_CARD_DOMICILIOS

        Dim titulo As New Label() With {
            .Text = "Domicilios",
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Location = New Point(16, 12)}
        ' PreferredWidth measures the title text before any layout, which puts the badge 12 px
        ' after the title's end.
        LblDomiciliosBadge = New Label() With {
            .Text = "0 activos", .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .ForeColor = Color.White, .BackColor = ClrAzulActivo, .AutoSize = True,
            .Padding = New Padding(8, 3, 8, 3),
            .Location = New Point(titulo.Location.X + titulo.PreferredWidth + 12, 12)}

        ' Franja scrolleable: una fila por domicilio (ver RefrescarDomicilios) y
        ' scroll vertical por si el día trae muchos.
        FlowDomicilios = New BufferedFlowPanel() With {
            .Location = New Point(12, 42),
            .Size = New Size(PanelDomicilios.Width - 24, 160),
            .FlowDirection = FlowDirection.TopDown, .WrapContents = False,
            .AutoScroll = True, .BackColor = ClrCard,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}

        ' This width, like the strip's, is computed while the card still has Panel's default 200
        ' px width. The right anchor keeps that gap as the card widens to the sidebar (320 − 28
        ' padding = 292), so the button grows from 168 to 260 px.
        Dim btnNuevo As New Button() With {
            .Text = "+  Nuevo domicilio",
            .Size = New Size(PanelDomicilios.Width - 32, 34),
            .Location = New Point(16, 214),
            .FlatStyle = FlatStyle.Flat, .Font = New Font("Segoe UI", 9.5!),
            .ForeColor = ClrAzulActivo, .BackColor = ClrCard, .Cursor = Cursors.Hand,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        btnNuevo.FlatAppearance.BorderColor = ClrAzulActivo
        btnNuevo.FlatAppearance.BorderSize = 1
        AddHandler btnNuevo.Click, Sub()
                                       MessageBox.Show("El registro de domicilios llega con la Ventana de Venta (en construcción).",
                                                       "Domicilios", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                   End Sub
        PanelDomicilios.Controls.AddRange(New Control() {titulo, LblDomiciliosBadge, FlowDomicilios, btnNuevo})
    End Sub

    ''' <summary>Card "Resumen del turno": mesas ocupadas / total y total por cobrar.</summary>
    Private Sub BuildCardResumen()
        PanelResumen = CrearCard()
        PanelResumen.Dock = DockStyle.Top
        PanelResumen.Height = ALTO_CARD_RESUMEN
        PanelResumen.Padding = New Padding(0, 8, 0, 0)

        Dim titulo As New Label() With {
            .Text = "Resumen del turno",
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Location = New Point(16, 12)}
        Dim lblK1 As New Label() With {
            .Text = "Mesas ocupadas", .Font = New Font("Segoe UI", 9.5!),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Location = New Point(16, 48)}
        LblResOcupadas = New Label() With {
            .Text = "0 / 0", .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Location = New Point(210, 48),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        Dim lblK2 As New Label() With {
            .Text = "Por cobrar", .Font = New Font("Segoe UI", 9.5!),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Location = New Point(16, 78)}
        LblResPorCobrar = New Label() With {
            .Text = "$ 0", .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = ClrPorCobrar, .AutoSize = True, .Location = New Point(210, 78),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        PanelResumen.Controls.AddRange(New Control() {titulo, lblK1, LblResOcupadas, lblK2, LblResPorCobrar})
    End Sub

    ''' <summary>Helper: panel de card blanco con borde fino.</summary>
    Private Function CrearCard() As Panel
        Dim card As New BufferedPanel() With {.BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 12)}
        AddHandler card.Paint, Sub(s, e)
                                   Using p As New Pen(ClrBorde, 1)
                                       ' The rectangle's right and bottom lines are drawn at Width
                                       ' and Height, so subtracting 1 keeps the 1 px border inside
                                       ' the card.
                                       e.Graphics.DrawRectangle(p, 0, 0, card.Width - 1, card.Height - 1)
                                   End Using
                               End Sub
        Return card
    End Function

    ' ── Refrescos ──────────────────────────────────────────────────────────────

    ''' <summary>Reconstruye todo el dashboard desde la base. Si la BD no está lista o
    ''' el servicio falla, muestra contenido vacío pero coherente, no rompe.</summary>
    Private Sub RefrescarTodo()
        ' Any exception stops the remaining steps for this pass, and the labels keep their
        ' previous text. The next tick tries again.
        Try
            ' Turno: refleja el usuario actual. Caja abierta.
            LblTurno.Text = $"Caja abierta · {ObtenerUsuarioActual()}"

            RefrescarTiles()
            RefrescarDomicilios()
            RefrescarResumen()

            ' Reancla los toggles del header y el turno (responsivo a la medida real).
            FrmPlanoSalonV15_Resize(Me, EventArgs.Empty)
        Catch
        End Try
    End Sub

    ''' <summary>Vacía la grilla y vuelve a armar los tiles.
    ''' Se omite por completo si los datos no cambiaron desde el último pintado.</summary>
    Private Sub RefrescarTiles()
        Dim mesas As List(Of SalonMesasService.MesaTile) = SalonMesasService.ListarMesas()
        ' Firma: todo lo que cambia el render de un tile (estado/total/items/tiempo/reserva).
        ' El tiempo transcurrido cambia por minuto y el turno refresca cada 30 s.
        Dim firma As New StringBuilder()
        ' The signature covers every field that changes what a tile shows, including the elapsed
        ' time at minute precision. An occupied table therefore forces a rebuild at most once per
        ' minute, even though the timer ticks every 30 s.
        For Each M As SalonMesasService.MesaTile In mesas
            firma.Append(M.Numero).Append("|"c).Append(M.Estado).Append("|"c).Append(M.Total).Append("|"c).Append(M.Items).Append("|"c).
                  Append(TiempoTranscurrido(M.AbiertaAt)).Append("|"c).Append(If(M.ReservaHora, "")).Append("|"c).
                  Append(If(M.ReservaNombre, "")).Append(";"c)
        Next
        Dim firmaActual As String = firma.ToString()
        ' With no tables the signature is "", and VB's = treats Nothing and "" as equal. The IsNot
        ' Nothing test is what still lets the first pass paint the CAJA tile. Option Compare Text
        ' also makes this comparison case-insensitive.
        If _firmaTiles IsNot Nothing AndAlso firmaActual = _firmaTiles Then Exit Sub  ' sin cambios → no repintar
        _firmaTiles = firmaActual

        FlowTiles.SuspendLayout()
        ' The grid is emptied completely and rebuilt in order: CAJA first, then the tables as
        ' ListarMesas returns them.
        LiberarControles(FlowTiles.Controls)
        ' La tarjeta CAJA va primero: venta directa sin mesa.
        FlowTiles.Controls.Add(CrearTileCaja())
        For Each M As SalonMesasService.MesaTile In mesas
            FlowTiles.Controls.Add(CrearTileMesa(M))
        Next
        FlowTiles.ResumeLayout()
    End Sub

    Private Sub RefrescarDomicilios()
        Dim domis As List(Of SalonMesasService.DomicilioActivo) = SalonMesasService.ListarDomiciliosDelDia()
        Dim firma As New StringBuilder()
        For Each D As SalonMesasService.DomicilioActivo In domis
            firma.Append(D.Id).Append("|"c).Append(D.Cliente).Append("|"c).
                  Append(D.EstadoTexto).Append("|"c).Append(D.Valor).Append(";"c)
        Next
        Dim firmaActual As String = firma.ToString()
        ' As with the tiles, the IsNot Nothing test makes the first pass paint even when there are
        ' no deliveries, so the badge shows "0 activos" and the placeholder appears.
        If _firmaDomicilios IsNot Nothing AndAlso firmaActual = _firmaDomicilios Then Exit Sub  ' sin cambios → no repintar
        _firmaDomicilios = firmaActual

        LblDomiciliosBadge.Text = $"{domis.Count} activos"

        ' Franja scrolleable con una fila por entrada: el NÚMERO de domicilio
        ' (azul) manda; a su lado el cliente y debajo el estado; el valor a la
        ' derecha. Scroll vertical si el día trae muchos.
        FlowDomicilios.SuspendLayout()
        LiberarControles(FlowDomicilios.Controls)
        ' The early exit still calls ResumeLayout, keeping the suspend/resume pair balanced.
        If domis.Count = 0 Then
            FlowDomicilios.Controls.Add(New Label() With {
                .Text = "Sin domicilios hoy.",
                .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto,
                .AutoSize = True, .Margin = New Padding(4, 8, 0, 0)})
            FlowDomicilios.ResumeLayout()
            Exit Sub
        End If

        For Each D As SalonMesasService.DomicilioActivo In domis
            ' The row width is taken from the strip's current width at rebuild time.
            Dim fila As New BufferedPanel() With {
                .Size = New Size(FlowDomicilios.Width - 24, 46), .BackColor = ClrCard,
                .Margin = New Padding(2, 2, 2, 4)}
            fila.Controls.Add(New Label() With {
                .Text = $"D-{D.Id}", .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
                .ForeColor = ClrAzulActivo, .AutoSize = True, .Location = New Point(2, 4)})
            fila.Controls.Add(New Label() With {
                .Text = D.Cliente, .Font = New Font("Segoe UI", 9!),
                .ForeColor = ClrNavy, .AutoSize = True, .Location = New Point(58, 4)})
            fila.Controls.Add(New Label() With {
                .Text = D.EstadoTexto, .Font = New Font("Segoe UI", 8.5!),
                .ForeColor = ClrSubTexto, .AutoSize = True, .Location = New Point(58, 24)})
            Dim LblValor As New Label() With {
                .Text = Format(D.Valor, "$ #,##0"),
                .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
                .ForeColor = ClrNavy, .AutoSize = True}
            fila.Controls.Add(LblValor)
            ' The value is right-aligned 4 px from the row's right edge, using its measured text
            ' width.
            LblValor.Location = New Point(fila.Width - LblValor.PreferredWidth - 4, 12)
            FlowDomicilios.Controls.Add(fila)
        Next
        FlowDomicilios.ResumeLayout()
    End Sub

    Private Sub RefrescarResumen()
        Dim res As SalonMesasService.ResumenTurno = SalonMesasService.ObtenerResumenTurno()
        LblResOcupadas.Text = $"{res.MesasOcupadas} / {res.MesasTotal}"
        ' The re-anchoring below must come after the texts are set, because AutoSize updates the
        ' label widths from the new text. Each value ends 16 px from the card's right edge.
        LblResPorCobrar.Text = Format(res.PorCobrar, "$ #,##0")
        ' Reancla los totales a la derecha según su ancho real.
        LblResOcupadas.Left = PanelResumen.Width - LblResOcupadas.Width - 16
        LblResPorCobrar.Left = PanelResumen.Width - LblResPorCobrar.Width - 16
    End Sub

    ' ── Tarjetas ────────────────────────────────────────────────────────────────

    ''' <summary>Tarjeta de acceso al flujo de VENTA SIN MESA: panel de color sólido
    ''' (acento) con el nombre y un subtexto.</summary>
    Private Function CrearTileCaja() As Panel
        Dim tile As New BufferedPanel() With {
            .Size = New Size(TILE_W, TILE_H), .BackColor = ClrNavy,
            .Margin = New Padding(6), .Cursor = Cursors.Hand}
        tile.Controls.Add(New Label() With {
            .Text = "CAJA", .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = Color.White, .AutoSize = True,
            .Location = New Point(14, 34), .BackColor = ClrNavy})
        tile.Controls.Add(New Label() With {
            .Text = "Venta directa", .Font = New Font("Segoe UI", 9),
            .ForeColor = Color.FromArgb(189, 195, 199), .AutoSize = True,
            .Location = New Point(14, 64), .BackColor = ClrNavy})
        ' The labels cover most of the tile and do not pass clicks to their parent, so every child
        ' gets the same handler.
        AddHandler tile.Click, AddressOf TileCaja_Click
        For Each ch As Control In tile.Controls
            AddHandler ch.Click, AddressOf TileCaja_Click
        Next
        Return tile
    End Function

    ''' <summary>Construye la tarjeta de una mesa.</summary>
    Private Function CrearTileMesa(ByVal mesa As SalonMesasService.MesaTile) As Panel
        Dim estado As String = mesa.Estado
        ' The tile is rebuilt whenever its state changes, so the color captured by the Paint
        ' lambda below stays current.
        Dim clr As Color = ColorDeEstado(estado)

        Dim tile As New BufferedPanel() With {
            .Size = New Size(TILE_W, TILE_H), .BackColor = ClrCard,
            .Margin = New Padding(6), .Cursor = Cursors.Hand, .Tag = mesa}
        AddHandler tile.Paint, Sub(s, e)
                                   Using p As New Pen(ClrBorde, 1)
                                       e.Graphics.DrawRectangle(p, 0, 0, tile.Width - 1, tile.Height - 1)
                                   End Using
                                   Using b As New SolidBrush(clr)
                                       ' A 5 px color band runs down the left edge. The labels
                                       ' start at x = 14 to clear it.
                                       e.Graphics.FillRectangle(b, 0, 0, 5, tile.Height)
                                   End Using
                               End Sub

        tile.Controls.Add(New Label() With {
            .Text = mesa.Numero.ToString(),
            .Font = New Font("Segoe UI", 16, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True,
            .Location = New Point(14, 8), .BackColor = ClrCard})
        ' The 12 px dot at x = 126 leaves a 12 px gap to the 150 px tile's right edge.
        Dim punto As New BufferedPanel() With {
            .Size = New Size(12, 12), .Location = New Point(126, 12), .BackColor = clr}
        punto.Region = New Region(CirculoPath(12))
        tile.Controls.Add(punto)

        ' A Nothing state is drawn as free. Option Compare Text makes these Case matches
        ' case-insensitive.
        Select Case If(estado, SalonMesasService.ESTADO_LIBRE)
            Case SalonMesasService.ESTADO_OCUPADA, SalonMesasService.ESTADO_POR_COBRAR
                ' Info de dinero y tiempo. Si está POR COBRAR el total se marca en
                ' naranja.
                Dim clrTot As Color = If(mesa.Estado = SalonMesasService.ESTADO_POR_COBRAR, ClrPorCobrar, ClrNavy)
                tile.Controls.Add(New Label() With {
                    .Text = Format(mesa.Total, "$ #,##0"),
                    .Font = New Font("Segoe UI", 11.5!, FontStyle.Bold),
                    .ForeColor = clrTot, .AutoSize = True,
                    .Location = New Point(14, 50), .BackColor = ClrCard})
                tile.Controls.Add(New Label() With {
                    .Text = $"{mesa.Items} ít · {TiempoTranscurrido(mesa.AbiertaAt)}",
                    .Font = New Font("Segoe UI", 8.5!), .ForeColor = ClrSubTexto, .AutoSize = True,
                    .Location = New Point(14, 78), .BackColor = ClrCard})
            Case SalonMesasService.ESTADO_RESERVADA
                tile.Controls.Add(New Label() With {
                    .Text = If(mesa.ReservaHora, ""),
                    .Font = New Font("Segoe UI", 11, FontStyle.Bold),
                    .ForeColor = ClrReservada, .AutoSize = True,
                    .Location = New Point(14, 50), .BackColor = ClrCard})
                tile.Controls.Add(New Label() With {
                    .Text = If(mesa.ReservaNombre, ""),
                    .Font = New Font("Segoe UI", 8.5!), .ForeColor = ClrSubTexto, .AutoSize = True,
                    .Location = New Point(14, 78), .BackColor = ClrCard})
            ' This branch covers "libre" and any unrecognized state, which matches the green from
            ' ColorDeEstado.
            Case Else
                tile.Controls.Add(New Label() With {
                    .Text = "Libre", .Font = New Font("Segoe UI", 10, FontStyle.Bold),
                    .ForeColor = ClrLibre, .AutoSize = True,
                    .Location = New Point(14, 58), .BackColor = ClrCard})
        End Select

        ' MouseUp is used instead of Click because it carries the button and the position for the
        ' context menu. Tag is copied to every child because the handler reads the table from the
        ' sender.
        AddHandler tile.MouseUp, AddressOf TileMesa_MouseUp
        For Each ch As Control In tile.Controls
            ch.Tag = mesa
            AddHandler ch.MouseUp, AddressOf TileMesa_MouseUp
        Next
        Return tile
    End Function

    Private Function ColorDeEstado(ByVal estado As String) As Color
        ' Unknown or Nothing states fall back to the free color, consistent with the tile's Case
        ' Else.
        Select Case If(estado, "")
            Case SalonMesasService.ESTADO_OCUPADA : Return ClrOcupada
            Case SalonMesasService.ESTADO_POR_COBRAR : Return ClrPorCobrar
            Case SalonMesasService.ESTADO_RESERVADA : Return ClrReservada
            Case Else : Return ClrLibre
        End Select
    End Function

    Private Shared Function TiempoTranscurrido(ByVal abiertaAt As DateTime?) As String
        ' A table with no opening time shows "--:--". Its signature stays the same every tick.
        If Not abiertaAt.HasValue Then Return "--:--"
        Dim ts As TimeSpan = DateTime.Now - abiertaAt.Value
        ' An opening time in the future is clamped to 00:00 instead of showing a negative value.
        If ts.TotalSeconds < 0 Then ts = TimeSpan.Zero
        ' Hours are floored total hours and can pass 24, while minutes are the remainder. For
        ' example, 27 h 3 min 40 s gives "27:03".
        Return $"{Math.Floor(ts.TotalHours):00}:{ts.Minutes:00}"
    End Function

    Private Shared Function CirculoPath(ByVal d As Integer) As GraphicsPath
        Dim g As New GraphicsPath()
        g.AddEllipse(0, 0, d, d)
        Return g
    End Function

    ''' <summary>Vacía la colección y libera los controles quitados, con las fuentes
    ''' de sus etiquetas y sus regiones.</summary>
    Private Shared Sub LiberarControles(ByVal controles As Control.ControlCollection)
        Dim viejos(controles.Count - 1) As Control
        controles.CopyTo(viejos, 0)
        controles.Clear()
        For Each v As Control In viejos
            LiberarControles(v.Controls)
            Dim fuente As Font = If(TypeOf v Is Label, v.Font, Nothing)
            Dim reg As Region = v.Region
            v.Dispose()
            If fuente IsNot Nothing Then fuente.Dispose()
            If reg IsNot Nothing Then reg.Dispose()
        Next
    End Sub

    ' ── Re-pintado optimizado (buffering anti-parpadeo) ─────────────────────────

    ''' <summary>Panel con DoubleBuffered por construcción, puro WinForms (sin API). No
    ''' parpadea al pintarse ni al re-layoutearse su contenido.</summary>
    Private NotInheritable Class BufferedPanel
        Inherits Panel
        Public Sub New()
            ' DoubleBuffered is protected on Control, which is why these subclasses exist to set
            ' it.
            DoubleBuffered = True
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer, True)
        End Sub
    End Class

    ''' <summary>FlowLayoutPanel con DoubleBuffered: la grilla de tarjetas de la sección
    ''' no parpadea al re-layoutear los tiles.</summary>
    Private NotInheritable Class BufferedFlowPanel
        Inherits FlowLayoutPanel
        Public Sub New()
            DoubleBuffered = True
        End Sub
    End Class

    ' ── Interacción: tocar una mesa es PUENTE hacia el formulario de venta ──────

    Private Sub TileCaja_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' La tarjeta CAJA es acceso a venta sin mesa: al formulario de venta directa.
        RaiseEvent VentaSolicitada(Nothing)
    End Sub

    Private Sub TileMesa_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim ctrl As Control = TryCast(sender, Control)
        If ctrl Is Nothing Then Exit Sub
        ' Only controls built by CrearTileMesa carry a MesaTile in Tag. Any other sender is
        ' ignored.
        Dim mesa As SalonMesasService.MesaTile = TryCast(ctrl.Tag, SalonMesasService.MesaTile)
        If mesa Is Nothing Then Exit Sub

        ' A left click requests the sale for any state, including free and reserved tables.
        If e.Button = MouseButtons.Left Then
            ' Toque normal: solicita la venta de esa mesa (abrir o retomar).
            RaiseEvent VentaSolicitada(mesa.Numero)
            Exit Sub
        End If

        If e.Button = MouseButtons.Right Then
            If _menuMesa IsNot Nothing Then _menuMesa.Dispose()
            _menuMesa = New ContextMenuStrip()
            Dim menu As ContextMenuStrip = _menuMesa
            ' A Nothing state gets the free-table menu. An unrecognized state adds no items.
            Select Case If(mesa.Estado, SalonMesasService.ESTADO_LIBRE)
                Case SalonMesasService.ESTADO_LIBRE
                    menu.Items.Add($"Reservar mesa {mesa.Numero}...", Nothing, Sub()
                                                                                   ReservarMesaDialogo(mesa.Numero)
                                                                               End Sub)
                Case SalonMesasService.ESTADO_RESERVADA
                    menu.Items.Add($"Cancelar reserva de mesa {mesa.Numero}", Nothing,
                                   Sub()
                                       ' The view is only refreshed when the service reports
                                       ' success. On False, nothing changes and no message is
                                       ' shown.
                                       If SalonMesasService.CancelarReserva(mesa.Numero) Then RefrescarTodo()
                                   End Sub)
                Case SalonMesasService.ESTADO_OCUPADA
                    menu.Items.Add($"Marcar mesa {mesa.Numero} POR COBRAR", Nothing,
                                   Sub()
                                       If SalonMesasService.MarcarPorCobrar(mesa.Numero) Then RefrescarTodo()
                                   End Sub)
                    menu.Items.Add($"Liberar mesa {mesa.Numero} (cancelar)", Nothing,
                                   Sub() LiberarConConfirmacion(mesa.Numero))
                Case SalonMesasService.ESTADO_POR_COBRAR
                    menu.Items.Add($"Liberar mesa {mesa.Numero} (cobrada)", Nothing,
                                   Sub() LiberarConConfirmacion(mesa.Numero))
            End Select
            ' The menu is shown only when some item was added, so unknown states produce no popup.
            If menu.Items.Count > 0 Then menu.Show(ctrl, e.Location)
        End If
    End Sub

    Private Sub ReservarMesaDialogo(ByVal numero As Integer)
        ' InputBox returns "" when cancelled, so a cancel and a blank answer both end the dialog
        ' here.
        Dim hora As String = InputBox($"Hora de la reserva para la mesa {numero} (ej: 8:30 pm):",
                                      "Reservar mesa", "").Trim()
        If hora.Length = 0 Then Exit Sub
        Dim nombre As String = InputBox("Nombre de la reserva (ej: Flia. Pérez):",
                                        "Reservar mesa", "").Trim()
        If nombre.Length = 0 Then Exit Sub
        If SalonMesasService.Reservar(numero, hora, nombre) Then
            RefrescarTodo()
        Else
            MessageBox.Show("No se pudo reservar (la mesa ya no está libre).",
                            "Reservar mesa", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub LiberarConConfirmacion(ByVal numero As Integer)
        If MessageBox.Show($"¿Liberar la mesa {numero}? El pedido abierto quedará desvinculado del plano.",
                           "Liberar mesa", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <>
           System.Windows.Forms.DialogResult.Yes Then Exit Sub
        ' Only an explicit Yes reaches the service.
        If SalonMesasService.LiberarMesa(numero) Then RefrescarTodo()
    End Sub

    ' ── Auxiliares ──────────────────────────────────────────────────────────────

    Private Shared Function ObtenerUsuarioActual() As String
        Try
            ' A blank user, or any failure while reading it, falls back to "Administrador".
            If Not String.IsNullOrWhiteSpace(Variables_Generales.Usuario) Then
                Return Variables_Generales.Usuario
            End If
        Catch
        End Try
        Return "Administrador"
    End Function

End Class
