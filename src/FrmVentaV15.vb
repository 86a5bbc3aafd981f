' Runs a Windows Forms point-of-sale screen that builds an order from a product catalog, prices
' each line by level, takes payment and prints kitchen comandas and receipts. Everything the
' cashier adds lives in the _lineas list: RefrescarGrid redraws the grid from it, and
' RecalcularTotales derives subtotal, tip, total and change, so each change to the list ends with
' RefrescarGrid. A table sale (a mesa number is given) loads its stored order on Load and stores
' it again on close unless _confirmada is set; a counter sale instead restores an open cashier
' order. ConfirmarVenta checks the payment, registers the sale through VentaV15Service, copies the
' receipt data into the _fact fields, prints, links this session's comanda log IDs and then clears
' the screen or closes. Option Compare Text makes every = and <> string comparison and every
' Select Case on strings in this file case-insensitive, and the mode and payment-type checks
' depend on that.
Option Compare Text

Imports System.Drawing.Printing
Imports System.Globalization

''' <summary>
''' Pantalla de venta en tres columnas: catálogo, pedido y pago. Incluye categorías como chips,
''' nota libre de la orden, propina sugerida 0/5/10, pago múltiple efectivo + transferencia,
''' venta a crédito, cliente opcional, guardado del pedido de mesa, venta en caja y venta de mesa.
''' </summary>
Public Class FrmVentaV15

    ' Paleta y métricas visuales de la pantalla de caja.
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(240, 242, 245)
    Private Shared ReadOnly ClrCard As Color = Color.White
    Private Shared ReadOnly ClrNavy As Color = Color.FromArgb(44, 62, 80)
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(127, 140, 141)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(223, 228, 234)
    Private Shared ReadOnly ClrAzul As Color = Color.FromArgb(41, 128, 185)
    Private Shared ReadOnly ClrVerde As Color = Color.FromArgb(39, 174, 96)
    Private Shared ReadOnly ClrVerdeClaro As Color = Color.FromArgb(212, 239, 223)
    Private Shared ReadOnly ClrInputBg As Color = Color.FromArgb(248, 249, 250)
    Private Shared ReadOnly ClrHighlight As Color = Color.FromArgb(255, 249, 196)
    ''' <summary>
    ''' Inner padding of each column card. BuildCol3Pago also passes this constant as the index of
    ''' its growing row, so changing the value also changes which row of the payment column
    ''' stretches.
    ''' </summary>
    Private Const PAD_CARD As Integer = 12
    ''' <summary>
    ''' es-CO groups thousands with a dot, so MonedaCO shows 1234567 as "$ 1.234.567". ParseMonto
    ''' removes those dots again when it reads an amount back.
    ''' </summary>
    Private Shared ReadOnly CultCO As CultureInfo = CultureInfo.GetCultureInfo("es-CO")

    ''' <summary>
    ''' The order itself. RefrescarGrid rebuilds the grid in list order, so grid row N is always
    ''' _lineas(N). FilaSeleccionada, OnGridPedidoCellClick and the arrow-key quantity change all
    ''' depend on that one-to-one index match.
    ''' </summary>
    Private ReadOnly _lineas As New List(Of VentaV15Service.LineaVenta)
    ''' <summary>
    ''' Product picked in the catalog or the autocomplete but not yet added to the order.
    ''' AgregarLineaDesdeCinta consumes it and resets it to Nothing. Catalog cards whose product Id
    ''' matches it paint a thicker blue border.
    ''' </summary>
    Private _productoSel As VentaV15Service.ProductoItem
    ''' <summary>
    ''' Nothing means a counter sale. A value makes this a table sale, which changes how the order
    ''' is loaded, saved and deleted, the comanda title, and whether the form closes after a sale is
    ''' confirmed.
    ''' </summary>
    Private ReadOnly _mesaNumero As Integer?
    Private _categoriaSel As Integer? = Nothing
    ''' <summary>
    ''' Number of price levels read from the service in the constructor. It fills the P# combo with
    ''' P1..Pn, and the level selector and the P# grid column show only when it is greater than 1.
    ''' </summary>
    Private _nivelesHabilitados As Integer = 1
    ' El pedido de la mesa se guarda al cerrar, salvo que se haya cobrado.
    Private _confirmada As Boolean = False
    ' IDs de los registros en comandas_log generados por las impresiones de esta
    ' sesión. Al confirmar la venta se vinculan a la venta registrada.
    Private ReadOnly _comandaLogIds As New List(Of Long)
    ' % de propina activo (0/5/10) reflejado en el botón.
    Private _propinaPct As Integer = 0
    ''' <summary>
    ''' One ToolTip shared by the catalog cards and several buttons. LiberarCardsCatalogo removes
    ''' the card entries before disposing the cards, so the tooltip does not keep disposed controls
    ''' registered.
    ''' </summary>
    Private ReadOnly _tipCatalogo As New ToolTip()
    ''' <summary>
    ''' Maps each service-mode text to its button and is rebuilt by AplicarSlots. ContainsKey uses
    ''' the dictionary's default ordinal, case-sensitive comparer, while the = comparisons in
    ''' SeleccionarModoServicio ignore case.
    ''' </summary>
    Private ReadOnly _btnsModo As New Dictionary(Of String, Button)
    ''' <summary>
    ''' Current service-mode text, such as "Mostrador", "Domicilio" or "Mesa 4". Before it is sent
    ''' to the database or the comanda log it is lowercased, and any value that starts with "mesa"
    ''' becomes just "mesa".
    ''' </summary>
    Private _modoServicio As String = "Mostrador"
    ''' <summary>
    ''' Keys are the percentages 0, 5 and 10, so SeleccionarPropina can find and highlight the
    ''' button that matches the chosen percentage.
    ''' </summary>
    Private ReadOnly _btnsPropina As New Dictionary(Of Integer, Button)
    ''' <summary>
    ''' Set by AplicarClienteVenta or by the quick client capture in ConfirmarVenta. It is reset to
    ''' Nothing only after a counter sale completes.
    ''' </summary>
    Private _clienteVentaId As Integer? = Nothing ' cliente elegido/guardado para la venta (o Nothing)
    ''' <summary>
    ''' Stores the domicilio flag from AplicarSlots so that SeleccionarModoServicio shows the
    ''' address panel only when delivery is enabled and the "Domicilio" mode is selected.
    ''' </summary>
    Private _domicilioPermitido As Boolean = False

    ' El código de barras (escáner o digitado + Enter) arma una línea directo: suma
    ' nueva o re-escaneo = +1 a lo ya pedido. No depende del autocompletar.

    Public Sub New()
        ' With no mesa number, the form runs as a counter sale.
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' Builds every control right away but loads no data. Products, payment methods, category chips
    ''' and any stored order are read later, in the Load handler.
    ''' </summary>
    Public Sub New(mesaNumero As Integer?)
        _mesaNumero = mesaNumero
        ' Escalado por DPI con base fija de 96.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = ClrFondo
        Me.Text = "Venta"
        ' KeyPreview, together with the ProcessCmdKey override, lets F2, F4, Esc and the arrow
        ' keys work no matter which control has focus.
        Me.KeyPreview = True
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        ' Must run before BuildLayout, because the P# combo items are created from this count
        ' while the catalog column is built.
        _nivelesHabilitados = VentaV15Service.NivelesHabilitados()
        BuildLayout()
    End Sub

    ''' <summary>
    ''' The order of steps matters: payment methods and chips first, then the catalog, then the
    ''' stored order, and only after that RefrescarGrid, so the totals include the restored lines.
    ''' </summary>
    Private Sub FrmVentaV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Título, fuentes y escalado según la configuración de la interfaz.
        Try
            ' Any error from the UI configurator is ignored, so the sale screen still opens with
            ' its default title and fonts.
            ConfiguradorUI.ConfigurarFrmVentaV15(Me)
        Catch
        End Try
        CargarMetodosPago()
        CargarChipsCategorias()
        CargarProductos()
        ' Venta de mesa: trae el pedido guardado y la modalidad.
        Try
            If _mesaNumero IsNot Nothing Then
                Dim modo As String = ""
                ' Lines of the stored table order are appended to the list. modo is read after the
                ' call to restore the service mode that was saved with the order.
                For Each l In VentaV15Service.CargarPedidoDeMesa(_mesaNumero.Value, modo)
                    _lineas.Add(l)
                Next
                ' A saved mode that matches an existing button is reselected. Otherwise "Mesa N"
                ' is used, and if no button has that exact text, only _modoServicio changes and no
                ' button is highlighted.
                If Not String.IsNullOrWhiteSpace(modo) AndAlso _btnsModo.ContainsKey(modo) Then
                    SeleccionarModoServicio(modo)
                Else
                    SeleccionarModoServicio($"Mesa {_mesaNumero.Value}")
                End If
            Else
                ' Venta en caja: si hay pedido abierto (no cobrado ni cancelado), lo restaura.
                Dim modoCaja As String = ""
                ' A counter sale restores its open order only when one exists.
                ' GuardarPedidoMesaSiPendiente stores a counter order only after some line has
                ' gone to the kitchen, so a counter order that was never sent starts empty.
                Dim lineasCaja = VentaV15Service.CargarPedidoCajaAbierto(modoCaja)
                If lineasCaja.Count > 0 Then
                    For Each l In lineasCaja
                        _lineas.Add(l)
                    Next
                    ' Unlike the table branch there is no fallback here: an empty or unknown saved
                    ' mode leaves the currently selected mode unchanged.
                    If Not String.IsNullOrWhiteSpace(modoCaja) AndAlso _btnsModo.ContainsKey(modoCaja) Then
                        SeleccionarModoServicio(modoCaja)
                    End If
                End If
            End If
        Catch ex As Exception
            ' A cart left empty by a failed load would overwrite the stored order when saved.
            MessageBox.Show("No se pudo cargar el pedido guardado: " & ex.Message, "Venta",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Closing is queued with BeginInvoke so it runs after the Load handler returns. Exit
            ' Sub then skips the grid refresh and the initial focus.
            BeginInvoke(Sub() Close())
            Exit Sub
        End Try
        RefrescarGrid()
        ' Initial focus goes to the barcode field when scanning is enabled, otherwise to the name
        ' search.
        If PanelBarcode.Visible Then
            TxtBarcode.Select()
        Else
            TxtBuscar.Select()
        End If
        ' Sincroniza el botón de búsqueda con el ancho final del textbox de cliente, después de
        ' que el form esté pintado.
        BeginInvoke(Sub() SincronizarBotonCliente())
    End Sub

    ''' <summary> Número de mesa de esta instancia (Nothing = venta de caja). </summary>
    Public ReadOnly Property MesaNumero As Integer?
        Get
            Return _mesaNumero
        End Get
    End Property

    ''' <summary> Configura los bloques visibles del pedido y las modalidades de servicio. </summary>
    Friend Sub AplicarSlots(barcode As Boolean, nivelPrecio As Boolean, nota As Boolean,
                            propina As Boolean, cliente As Boolean, domicilio As Boolean,
                            titulo As String, modosServicio As String())
        ' Called by the owner of the form to choose which blocks are visible. It rebuilds the mode
        ' buttons on every call, so a second call drops the earlier buttons and selects a default
        ' mode again.
        PanelBarcode.Visible = barcode
        ' El selector P# solo es útil con más de un nivel de precio habilitado.
        Dim mostrarNivel As Boolean = nivelPrecio AndAlso _nivelesHabilitados > 1
        CmbNivel.Visible = mostrarNivel
        LblNivel.Visible = mostrarNivel
        ' The P# grid column is hidden together with the combo, so a single-level setup shows no
        ' price level anywhere on the screen.
        GridPedido.Columns("P#").Visible = mostrarNivel
        PanelNota.Visible = nota
        PanelPropina.Visible = propina
        PanelCliente.Visible = cliente
        PanelDomicilio.Visible = False ' se muestra solo con modo "Domicilio" seleccionado
        _domicilioPermitido = domicilio
        LblTituloPedido.Text = titulo

        ' Modalidades de servicio: UNA se elige por venta. Al elegir "Domicilio" aparece la dirección.
        PanelModos.Visible = (modosServicio IsNot Nothing AndAlso modosServicio.Length > 0)
        ' Old mode buttons are removed from both the panel and the lookup map before rebuilding,
        ' so a stale mode name can no longer be found or highlighted.
        PanelModos.Controls.Clear()
        _btnsModo.Clear()
        If PanelModos.Visible Then
            For Each m In modosServicio
                ' Copying the loop value into a local gives each Click lambda its own text to
                ' capture, instead of sharing one loop variable across all buttons.
                Dim modo As String = m
                Dim b As New Button() With {
                    .Text = modo, .AutoSize = True, .Padding = New Padding(14, 4, 14, 4),
                    .Margin = New Padding(0, 0, 6, 0), .FlatStyle = FlatStyle.Flat,
                    .Cursor = Cursors.Hand, .Font = New Font("Segoe UI", 9.5F),
                    .BackColor = ClrCard, .ForeColor = ClrNavy}
                b.FlatAppearance.BorderColor = ClrBorde
                AddHandler b.Click, Sub() SeleccionarModoServicio(modo)
                PanelModos.Controls.Add(b)
                _btnsModo(modo) = b
            Next
            ' A counter sale starts with the first configured mode. A table sale starts with "Mesa
            ' N", and that text highlights a button only if the caller listed exactly that text
            ' among the modes.
            Dim defM As String = If(_mesaNumero Is Nothing,
                                    If(modosServicio.Length > 0, modosServicio(0), "Mostrador"),
                                    $"Mesa {_mesaNumero.Value}")
            SeleccionarModoServicio(defM)
        End If
    End Sub

    ''' <summary>
    ''' Marks one mode as active: the matching button turns blue, white and bold, and the others go
    ''' back to the card style. kv.Key = modo ignores case here, so "mostrador" highlights a
    ''' "Mostrador" button.
    ''' </summary>
    Private Sub SeleccionarModoServicio(modo As String)
        _modoServicio = modo
        For Each kv In _btnsModo
            Dim activo As Boolean = (kv.Key = modo)
            kv.Value.BackColor = If(activo, ClrAzul, ClrCard)
            kv.Value.ForeColor = If(activo, Color.White, ClrNavy)
            kv.Value.Font = New Font("Segoe UI", 9.5F, If(activo, FontStyle.Bold, FontStyle.Regular))
        Next
        ' The address entry appears only when AplicarSlots allowed delivery and the selected mode
        ' is "Domicilio" in any casing. Its visibility later decides whether ConfirmarVenta reads
        ' the address and whether a found client's address is copied in.
        PanelDomicilio.Visible = (_domicilioPermitido AndAlso modo.Equals("Domicilio", StringComparison.OrdinalIgnoreCase))
    End Sub

    Private Sub BuildLayout()
        Me.SuspendLayout()

        ' 1 — Título ("Venta", liviano) + usuario/caja.
        Dim header As New TableLayoutPanel() With {
            .Dock = DockStyle.Top, .Height = 52, .ColumnCount = 2, .RowCount = 1,
            .BackColor = ClrFondo, .Padding = New Padding(20, 10, 20, 0)}
        header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        header.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Dim lblTitulo As New Label() With {
            .Text = "Venta", .Font = New Font("Segoe UI", 15.0!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Anchor = AnchorStyles.Left, .AutoEllipsis = True}
        ' Con mesa, el título es el de Pedidos ("Pedidos · Venta — Mesa N"); sin mesa toma el
        ' título del pedido. Se difiere a Load para que la configuración ya esté aplicada.
        AddHandler Me.Load, Sub()
                                lblTitulo.Text = If(_mesaNumero Is Nothing,
                                    LblTituloPedido.Text,
                                    $"Pedidos · Venta — Mesa {_mesaNumero.Value}")
                            End Sub
        ' The session user name is read once, when the layout is built. "Administrador" is shown
        ' when no user is set.
        Dim lblUsuario As New Label() With {
            .Text = "Caja abierta · " & UsuarioActual(), .Font = New Font("Segoe UI", 9.5F),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Anchor = AnchorStyles.Right}
        header.Controls.Add(lblTitulo, 0, 0)
        header.Controls.Add(lblUsuario, 1, 0)

        ' 2 — Pie: guía de teclas.
        Dim footer As New Panel() With {.Dock = DockStyle.Bottom, .Height = 34, .BackColor = ClrCard}
        footer.Controls.Add(New Label() With {
            .Text = "Enter  avanza / agrega      Esc  cancela línea      ↑↓  cantidad en fila seleccionada      F4  método de pago      F2  Confirmar venta",
            .Font = New Font("Segoe UI", 9.0!), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Location = New Point(20, 8)})

        ' 3 — Cuerpo: 3 columnas verticales; cada una es una CARD que contiene un grupo.
        Dim body As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 1,
            .BackColor = ClrFondo, .Padding = New Padding(14, 4, 14, 4)}
        ' Column widths are 25, 45 and 30 percent: catalog, order and payment.
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25.0!))
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 45.0!))
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30.0!))
        body.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        body.Controls.Add(CrearCardColumna(BuildCol1Catalogo()), 0, 0)
        body.Controls.Add(CrearCardColumna(BuildCol2Pedido()), 1, 0)
        body.Controls.Add(CrearCardColumna(BuildCol3Pago()), 2, 0)

        ' The body is added first and the header last. Docking lays out controls in reverse
        ' z-order, so the header and footer take their edges first and the Fill body gets the
        ' space left between them.
        Me.Controls.Add(body)
        Me.Controls.Add(footer)
        Me.Controls.Add(header)

        ' Autocompletar del buscador (por encima de todo en z-order).
        _lstAutocomplete = New ListBox() With {
            .Visible = False, .Font = New Font("Segoe UI", 9.5F), .ForeColor = ClrNavy,
            .BackColor = ClrCard, .BorderStyle = BorderStyle.FixedSingle,
            .IntegralHeight = True, .TabStop = False}
        AddHandler _lstAutocomplete.Click, Sub() SeleccionarDesdeAutocomplete()
        Me.Controls.Add(_lstAutocomplete)

        Me.ResumeLayout(False)
    End Sub

    ''' <summary> Envuelve una columna en una card blanca con borde. </summary>
    Private Function CrearCardColumna(contenido As Control) As Panel
        ' Uses the double-buffered panel. The border is drawn at Width-1 and Height-1 so the right
        ' and bottom edges fall inside the client area.
        Dim card As New BufferedPanel() With {
            .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .Margin = New Padding(6, 0, 6, 8), .Padding = New Padding(PAD_CARD)}
        AddHandler card.Paint, Sub(s, e)
                                   Using p As New Pen(ClrBorde, 1.0!)
                                       e.Graphics.DrawRectangle(p, 0, 0, card.Width - 1, card.Height - 1)
                                   End Using
                               End Sub
        contenido.Dock = DockStyle.Fill
        card.Controls.Add(contenido)
        Return card
    End Function

    ''' <summary> Columna vertical: 1 columna y N filas (la indicada crece). </summary>
    Private Shared Function CrearColumnaVertical(filas As Integer, filaCrece As Integer) As TableLayoutPanel
        Dim t As New TableLayoutPanel() With {.ColumnCount = 1, .RowCount = filas, .BackColor = ClrCard}
        t.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        ' Every row sizes to its content except filaCrece, which takes all remaining height at 100
        ' percent. For example, (6, 5) lets the product cards in row 5 fill the rest of the
        ' catalog column.
        For i As Integer = 0 To filas - 1
            t.RowStyles.Add(If(i = filaCrece,
                               New RowStyle(SizeType.Percent, 100.0!),
                               New RowStyle(SizeType.AutoSize)))
        Next
        Return t
    End Function

    Private Function BuildCol1Catalogo() As Control
        ' Six rows: title, barcode, search, capture strip, category chips, and in row 5 the
        ' product cards, the only row that grows.
        Dim grp As TableLayoutPanel = CrearColumnaVertical(6, 5)
        grp.Controls.Add(New Label() With {
            .Text = "Catálogo", .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Margin = New Padding(0, 0, 0, 8)}, 0, 0)

        ' Campo de código de barras (escáner o digitado + Enter).
        PanelBarcode = New FlowLayoutPanel() With {
            .FlowDirection = FlowDirection.TopDown, .AutoSize = True, .WrapContents = False,
            .Dock = DockStyle.Fill, .BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 6)}
        TxtBarcode = New TextBox() With {
            .Font = New Font("Consolas", 12.0!), .BackColor = ClrInputBg, .ForeColor = ClrNavy,
            .BorderStyle = BorderStyle.FixedSingle, .Width = 260, .Margin = New Padding(0)}
        SetPlaceholder(TxtBarcode, "Escanear código…")
        AddHandler TxtBarcode.KeyDown, AddressOf TxtBarcode_KeyDown
        ' Keeps the barcode box as wide as its panel minus 4 pixels, and never narrower than 120
        ' pixels.
        AddHandler PanelBarcode.Resize, Sub() TxtBarcode.Width = Math.Max(120, PanelBarcode.ClientSize.Width - 4)
        LblBarcodeUltimo = New Label() With {
            .Text = "Enter agrega · re-escaneo suma cantidad", .Font = New Font("Segoe UI", 8.5F),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(2, 4, 0, 0)}
        PanelBarcode.Controls.Add(TxtBarcode)
        PanelBarcode.Controls.Add(LblBarcodeUltimo)
        grp.Controls.Add(PanelBarcode, 0, 1)

        ' Buscador por nombre/parte del nombre.
        TxtBuscar = New TextBox() With {
            .Font = New Font("Segoe UI", 10.0!), .BackColor = ClrInputBg, .ForeColor = ClrNavy,
            .BorderStyle = BorderStyle.FixedSingle, .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 0, 6)}
        SetPlaceholder(TxtBuscar, "Buscar producto…")
        ' Each keystroke reruns both the catalog search (up to 60 items) and the autocomplete
        ' search (up to 8 items), so two service queries run per keystroke.
        AddHandler TxtBuscar.TextChanged, Sub()
                                              CargarProductos()
                                              ActualizarAutocomplete()
                                          End Sub
        AddHandler TxtBuscar.KeyDown, AddressOf TxtBuscar_KeyDown
        AddHandler TxtBuscar.GotFocus, Sub() TxtBuscar.SelectAll()
        ' Whether the list stays open depends on the cursor position. When the mouse is over the
        ' list, it stays visible so its Click can still select. A focus change made from the
        ' keyboard hides the list unless the mouse happens to rest over it.
        AddHandler TxtBuscar.LostFocus, Sub()
                                            ' Permite que un clic en la lista autocompleta llegue a registrarse.
                                            If _lstAutocomplete IsNot Nothing AndAlso _lstAutocomplete.Visible Then
                                                If Not _lstAutocomplete.ClientRectangle.Contains(_lstAutocomplete.PointToClient(Cursor.Position)) Then
                                                    _lstAutocomplete.Visible = False
                                                End If
                                            End If
                                        End Sub
        grp.Controls.Add(TxtBuscar, 0, 2)

        ' Cinta de captura (cantidad + nivel + precio) → auto-foco a Buscar.
        PanelCinta = New FlowLayoutPanel() With {
            .AutoSize = True, .WrapContents = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 6)}
        PanelCinta.Controls.Add(CrearLabelCinta("CANT."))
        ' Quantity for the next line, from 1 to 9999. AgregarLineaDesdeCinta resets it to 1 after
        ' every add, and scanned barcodes ignore it.
        NudCantidad = New NumericUpDown() With {
            .Minimum = 1D, .Maximum = 9999D, .Value = 1D, .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold),
            .TextAlign = HorizontalAlignment.Center, .MinimumSize = New Size(56, 0), .Width = 60,
            .Margin = New Padding(4, 2, 10, 2)}
        AddHandler NudCantidad.KeyDown, AddressOf Cinta_KeyDown
        PanelCinta.Controls.Add(NudCantidad)
        ' El selector P# solo se muestra con más de un nivel habilitado.
        LblNivel = CrearLabelCinta("P#")
        PanelCinta.Controls.Add(LblNivel)
        CmbNivel = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList, .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold),
            .MinimumSize = New Size(58, 0), .Width = 62, .Margin = New Padding(4, 2, 10, 2)}
        ' Items are added in order as P1..Pn, so the selected index plus one is the level.
        ' NivelSeleccionado depends on that.
        For i As Integer = 1 To _nivelesHabilitados
            CmbNivel.Items.Add($"P{i}")
        Next
        If CmbNivel.Items.Count > 0 Then CmbNivel.SelectedIndex = 0
        ' Changing the level updates the price preview of the selected product at once.
        AddHandler CmbNivel.SelectedIndexChanged, Sub() ActualizarPriceBox()
        AddHandler CmbNivel.KeyDown, AddressOf Cinta_KeyDown
        PanelCinta.Controls.Add(CmbNivel)
        PanelCinta.Controls.Add(CrearLabelCinta("PRECIO:"))
        ' Read-only preview of the price the next line will get. It is reset to "$ 0" after each
        ' add.
        TxtPrecioBox = New TextBox() With {
            .ReadOnly = True, .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold),
            .TextAlign = HorizontalAlignment.Right, .BackColor = ClrInputBg, .ForeColor = ClrVerde,
            .BorderStyle = BorderStyle.FixedSingle, .TabStop = False, .Text = "$ 0",
            .MinimumSize = New Size(86, 0), .Width = 92, .Margin = New Padding(4, 2, 8, 2)}
        PanelCinta.Controls.Add(TxtPrecioBox)
        PanelCinta.Controls.Add(New Label() With {
            .Text = "⏎ agrega → foco a Buscar", .Font = New Font("Segoe UI", 8.5F),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 8, 0, 0)})
        grp.Controls.Add(PanelCinta, 0, 3)

        ' Chips de categoría.
        FlowChips = New FlowLayoutPanel() With {
            .AutoSize = True, .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .Margin = New Padding(0, 0, 0, 6)}
        grp.Controls.Add(FlowChips, 0, 4)

        ' Tarjetas de productos del catálogo (flujo en 2 columnas).
        FlowProductos = New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill, .BackColor = ClrCard, .AutoScroll = True, .Margin = New Padding(0)}
        AddHandler FlowProductos.Resize, AddressOf ReajustarAnchoCards
        grp.Controls.Add(FlowProductos, 0, 5)

        Return grp
    End Function

    Private Shared Function CrearLabelCinta(texto As String) As Label
        Return New Label() With {
            .Text = texto, .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 9, 0, 0)}
    End Function

    Private Function BuildCol2Pedido() As Control
        ' Seven rows with the grid in row 1 as the growing row. Below it come the actions, client
        ' data, note, service modes and delivery address.
        Dim grp As TableLayoutPanel = CrearColumnaVertical(7, 1)
        LblTituloPedido = New Label() With {
            .Text = "Venta · Mostrador", .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Margin = New Padding(0, 0, 0, 8)}
        grp.Controls.Add(LblTituloPedido, 0, 0)

        ' Grid del pedido. La columna P# muestra "P1..Pn" y se oculta con un solo nivel de precio.
        GridPedido = New DataGridView() With {
            .Dock = DockStyle.Fill, .BackgroundColor = ClrCard, .BorderStyle = BorderStyle.None,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .ReadOnly = True,
            .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .ColumnHeadersHeight = 34, .RowTemplate = New DataGridViewRow() With {.Height = 34},
            .StandardTab = True, .Margin = New Padding(0, 0, 0, 6),
            .ScrollBars = ScrollBars.Vertical, .AllowUserToResizeRows = False}
        GridPedido.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        GridPedido.ColumnHeadersDefaultCellStyle.ForeColor = ClrSubTexto
        GridPedido.DefaultCellStyle.Font = New Font("Segoe UI", 9.5!)
        GridPedido.DefaultCellStyle.ForeColor = ClrNavy
        GridPedido.DefaultCellStyle.SelectionBackColor = Color.FromArgb(232, 240, 254)
        GridPedido.DefaultCellStyle.SelectionForeColor = ClrNavy
        ' Column names are looked up by string elsewhere ("P#", "Imp", "Nota", "Producto").
        ' Renaming a column means changing those lookups too.
        GridPedido.Columns.Add("Producto", "Producto")
        GridPedido.Columns.Add("P#", "P#")
        GridPedido.Columns.Add("Cant", "Cantidad")
        GridPedido.Columns.Add("Precio", "Precio")
        GridPedido.Columns.Add("Total", "Total")
        ' "Imp" = ya impresa en comanda (⏰); "Nota" = nota de preparación (gris vacía / azul con nota).
        GridPedido.Columns.Add("Imp", "")
        GridPedido.Columns.Add("Nota", "")
        ' The fill weights 38, 9, 12, 15, 16, 5 and 5 add up to 100, so with every column visible
        ' each weight is roughly a percentage of the grid width. Hiding P# shares its 9 among the
        ' others.
        GridPedido.Columns("Producto").FillWeight = 38
        GridPedido.Columns("P#").FillWeight = 9
        GridPedido.Columns("Cant").FillWeight = 12
        GridPedido.Columns("Precio").FillWeight = 15
        GridPedido.Columns("Total").FillWeight = 16
        GridPedido.Columns("Imp").FillWeight = 5
        GridPedido.Columns("Imp").DefaultCellStyle.Font = New Font("Segoe UI Symbol", 11.0!)
        GridPedido.Columns("Imp").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridPedido.Columns("Nota").FillWeight = 5
        ' Solo el ícono de nota, centrado. Clic = agregar/editar/quitar la nota del producto.
        GridPedido.Columns("Nota").DefaultCellStyle.Font = New Font("Segoe UI Symbol", 11.0!)
        GridPedido.Columns("Nota").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridPedido.Columns("Nota").ToolTipText = "Clic para agregar/editar una nota del producto (sin cebolla, sin salsa...)"
        AddHandler GridPedido.CellClick, AddressOf OnGridPedidoCellClick
        ' Nombre de producto: siempre en UNA línea, truncado si no cabe.
        GridPedido.Columns("Producto").DefaultCellStyle.WrapMode = DataGridViewTriState.False
        GridPedido.Columns("Cant").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        GridPedido.Columns("Precio").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridPedido.Columns("Total").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        GridPedido.Columns("Total").DefaultCellStyle.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        grp.Controls.Add(GridPedido, 0, 1)

        ' Acciones del pedido + contador.
        Dim acciones As New TableLayoutPanel() With {.ColumnCount = 3, .RowCount = 1,
            .AutoSize = True, .Dock = DockStyle.Fill, .BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 6)}
        acciones.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        acciones.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        acciones.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Dim btnEliminar As Button = CrearBotonPlano("Eliminar")
        AddHandler btnEliminar.Click, Sub() EliminarLineaSeleccionada()
        Dim btnEliminarTodo As Button = CrearBotonPlano("Eliminar todo")
        AddHandler btnEliminarTodo.Click, Sub() EliminarTodoPedido()
        LblItems = New Label() With {
            .Text = "Ítems: 0", .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Anchor = AnchorStyles.Right,
            .Margin = New Padding(0, 8, 2, 0)}
        ' Botones de comanda: "Orden" imprime el pedido completo; "+" envía las líneas agregadas
        ' después de la última comanda.
        acciones.ColumnCount = 5
        acciones.ColumnStyles.Insert(2, New ColumnStyle(SizeType.AutoSize))
        acciones.ColumnStyles.Insert(3, New ColumnStyle(SizeType.AutoSize))
        BtnComandaOrden = CrearBotonPlano("Orden")
        BtnComandaOrden.BackColor = ClrAzul
        BtnComandaOrden.ForeColor = Color.White
        AddHandler BtnComandaOrden.Click, Sub() ImprimirComanda(soloNuevas:=False)
        BtnComandaMas = CrearBotonPlano("+")
        BtnComandaMas.BackColor = ClrAzul
        BtnComandaMas.ForeColor = Color.White
        AddHandler BtnComandaMas.Click, Sub() ImprimirComanda(soloNuevas:=True)
        ' Los botones de comanda se muestran solo en el modo de instalación "CM" (o sin modo).
        Dim esModoCM As Boolean = (Variables_Generales.Modo_Instalador = "CM") OrElse String.IsNullOrEmpty(Variables_Generales.Modo_Instalador)
        BtnComandaOrden.Visible = esModoCM
        BtnComandaMas.Visible = esModoCM
        acciones.Controls.Add(btnEliminar, 0, 0)
        acciones.Controls.Add(btnEliminarTodo, 1, 0)
        acciones.Controls.Add(BtnComandaOrden, 2, 0)
        acciones.Controls.Add(BtnComandaMas, 3, 0)
        acciones.Controls.Add(LblItems, 4, 0)
        grp.Controls.Add(acciones, 0, 2)

        ' Datos del cliente (opcional, fila compacta de 2 renglones).
        PanelCliente = New Panel() With {.AutoSize = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 6), .MinimumSize = New Size(0, 74)}
        PanelCliente.Controls.Add(New Label() With {.Text = "Datos del cliente",
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold), .ForeColor = ClrNavy,
            .AutoSize = True, .Location = New Point(0, 0)})
        ' Declared with two columns but switched to three before any styles are added.
        Dim tlCli As New TableLayoutPanel() With {
            .ColumnCount = 2, .RowCount = 2, .Location = New Point(0, 20),
            .AutoSize = True, .BackColor = ClrCard,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        ' The table's width follows the panel's client width on every resize, so the percentage
        ' columns stretch with the panel.
        AddHandler PanelCliente.Resize, Sub() tlCli.Width = PanelCliente.ClientSize.Width
        ' 3 columnas: Teléfono y Cliente (se estiran 46/54) y la columna fija del botón.
        tlCli.ColumnCount = 3
        tlCli.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 46.0!))
        tlCli.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 54.0!))
        tlCli.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40.0!))
        tlCli.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tlCli.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tlCli.Controls.Add(New Label() With {.Text = "TELÉFONO",
            .Font = New Font("Segoe UI", 8.0!), .ForeColor = ClrSubTexto,
            .AutoSize = True, .Margin = New Padding(0, 0, 6, 2)}, 0, 0)
        tlCli.Controls.Add(New Label() With {.Text = "CLIENTE",
            .Font = New Font("Segoe UI", 8.0!), .ForeColor = ClrSubTexto,
            .AutoSize = True, .Margin = New Padding(0, 0, 0, 2)}, 1, 0)
        TxtTelefono = New TextBox() With {.Font = New Font("Segoe UI", 9.5!),
            .BackColor = ClrInputBg, .BorderStyle = BorderStyle.FixedSingle,
            .Dock = DockStyle.Fill, .Margin = New Padding(0, 0, 6, 0)}
        SetPlaceholder(TxtTelefono, "Buscar…")
        ' Buscar cliente rápido por teléfono. Enter dispara la búsqueda y suprime el sonido del sistema.
        AddHandler TxtTelefono.KeyDown, Sub(s, ke)
                                            If ke.KeyCode = Keys.Enter Then
                                                ke.Handled = True
                                                ke.SuppressKeyPress = True
                                                BuscarClientePorTelefonoVenta()
                                            End If
                                        End Sub
        ' Leaving the phone box also searches, so tabbing out of a known number fills in the
        ' client without pressing Enter. Numbers shorter than five characters are ignored by the
        ' search itself.
        AddHandler TxtTelefono.LostFocus, Sub() BuscarClientePorTelefonoVenta()
        ' Autocompletado con los teléfonos ya guardados, cargado la primera vez que se entra al campo.
        AddHandler TxtTelefono.GotFocus, Sub()
                                             Try
                                                 ' The phone list loads once: after a non-empty
                                                 ' collection is assigned, later focus events skip
                                                 ' the service call. If the service returns no
                                                 ' phones, the call is repeated on every focus.
                                                 ' Errors are ignored.
                                                 If TxtTelefono.AutoCompleteCustomSource Is Nothing OrElse
                                                    TxtTelefono.AutoCompleteCustomSource.Count = 0 Then
                                                     Dim tels As New AutoCompleteStringCollection()
                                                     For Each t As String In VentaV15Service.ListarTelefonosClientes()
                                                         tels.Add(t)
                                                     Next
                                                     If tels.Count > 0 Then
                                                         TxtTelefono.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                                                         TxtTelefono.AutoCompleteSource = AutoCompleteSource.CustomSource
                                                         TxtTelefono.AutoCompleteCustomSource = tels
                                                     End If
                                                 End If
                                             Catch
                                             End Try
                                         End Sub
        TxtCliente = New TextBox() With {.Font = New Font("Segoe UI", 9.5!),
            .BackColor = ClrInputBg, .BorderStyle = BorderStyle.FixedSingle,
            .Dock = DockStyle.Fill, .Margin = New Padding(0)}
        ' Botón de búsqueda de cliente: hermano del TableLayoutPanel, flotando a la derecha del
        ' textbox de cliente; se posiciona y dimensiona en SincronizarBotonCliente.
        BtnClienteBuscar = New Button() With {
            .Text = "", .AutoSize = False, .MinimumSize = New Size(0, 0), .Padding = New Padding(0),
            .BackColor = ClrAzul, .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat}
        BtnClienteBuscar.FlatAppearance.BorderSize = 0
        ' Cruz blanca dibujada a mano y centrada.
        AddHandler BtnClienteBuscar.Paint, AddressOf DibujarCruzCentrada
        _tipCatalogo.SetToolTip(BtnClienteBuscar, "Buscar / crear cliente y agregarlo a la venta")
        AddHandler BtnClienteBuscar.Click, AddressOf OnBuscarClienteClick
        tlCli.Controls.Add(TxtTelefono, 0, 1)
        tlCli.Controls.Add(TxtCliente, 1, 1)
        PanelCliente.Controls.Add(BtnClienteBuscar)
        BtnClienteBuscar.BringToFront()
        ' Four events keep the floating button aligned: panel resize, table size change, and a
        ' size or location change of the client text box.
        AddHandler PanelCliente.Resize, Sub() SincronizarBotonCliente()
        AddHandler tlCli.SizeChanged, Sub() SincronizarBotonCliente()
        AddHandler TxtCliente.SizeChanged, Sub() SincronizarBotonCliente()
        AddHandler TxtCliente.LocationChanged, Sub() SincronizarBotonCliente()
        PanelCliente.Controls.Add(tlCli)
        grp.Controls.Add(PanelCliente, 0, 3)

        ' Nota de la orden (opcional, preparación): textarea compacta.
        Dim tlNota = CrearFilaLabelControl("NOTA DE LA ORDEN")
        ' The order note is sent with the sale and with the stored order, and it is printed on the
        ' comanda after "Nota:".
        TxtNota = New TextBox() With {.Multiline = True, .Font = New Font("Segoe UI", 9.5!),
            .BackColor = ClrInputBg, .BorderStyle = BorderStyle.FixedSingle, .Height = 50,
            .Dock = DockStyle.Fill, .Margin = New Padding(0), .MinimumSize = New Size(0, 50)}
        tlNota.Controls.Add(TxtNota, 0, 1)
        PanelNota = New Panel() With {.Dock = DockStyle.Fill, .BackColor = ClrCard,
            .Margin = New Padding(0, 0, 0, 6), .AutoSize = True}
        ' The table is docked Top inside an AutoSize panel, so the panel's height follows the
        ' table's.
        tlNota.Dock = DockStyle.Top
        PanelNota.Controls.Add(tlNota)
        grp.Controls.Add(PanelNota, 0, 4)

        ' Modalidades de servicio (una por venta).
        PanelModos = New FlowLayoutPanel() With {.AutoSize = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 6)}
        grp.Controls.Add(PanelModos, 0, 5)

        ' Dirección de entrega (aparece solo si la modalidad elegida es "Domicilio").
        Dim tlDom = CrearFilaLabelControl("DIRECCIÓN DE ENTREGA")
        TxtDireccion = New TextBox() With {.Font = New Font("Segoe UI", 9.5!),
            .BackColor = ClrInputBg, .BorderStyle = BorderStyle.FixedSingle,
            .Dock = DockStyle.Fill, .Margin = New Padding(0)}
        tlDom.Controls.Add(TxtDireccion, 0, 1)
        ' Only AplicarSlots and SeleccionarModoServicio change this panel's visibility. Its
        ' Visible state also decides whether ConfirmarVenta reads the address and whether
        ' AplicarClienteVenta copies one in.
        PanelDomicilio = New Panel() With {.Dock = DockStyle.Fill, .BackColor = ClrCard,
            .AutoSize = True, .Margin = New Padding(0)}
        tlDom.Dock = DockStyle.Top
        PanelDomicilio.Controls.Add(tlDom)
        grp.Controls.Add(PanelDomicilio, 0, 6)

        Return grp
    End Function

    Private Shared Function CrearBotonPlano(texto As String) As Button
        Dim b As New Button() With {
            .Text = texto, .AutoSize = True, .Padding = New Padding(10, 3, 10, 3),
            .Margin = New Padding(0, 0, 6, 0), .FlatStyle = FlatStyle.Flat,
            .BackColor = ClrCard, .ForeColor = ClrNavy, .Font = New Font("Segoe UI", 9.5!),
            .Cursor = Cursors.Hand}
        b.FlatAppearance.BorderColor = ClrBorde
        Return b
    End Function

    Private Function BuildCol3Pago() As Control
        ' Thirteen rows. The growing-row index comes from PAD_CARD, which is 12, and no control is
        ' placed in row 12, so that empty row takes the spare height below the buttons in row 11.
        Dim grp As TableLayoutPanel = CrearColumnaVertical(13, PAD_CARD) ' crece la fila 12 (spacer)

        grp.Controls.Add(New Label() With {
            .Text = "Pago", .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Margin = New Padding(0, 0, 0, 8)}, 0, 0)

        grp.Controls.Add(New Label() With {
            .Text = "MODO DE PAGO   F4", .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 0, 0, 2)}, 0, 1)
        ' Its items are payment-method objects plus one trailing string entry.
        ' CmbMetodo_SelectedIndexChanged and ConfirmarVenta tell them apart by type.
        CmbMetodo = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList, .Font = New Font("Segoe UI", 10.5F),
            .Dock = DockStyle.Fill, .Margin = New Padding(0, 0, 0, 8)}
        AddHandler CmbMetodo.SelectedIndexChanged, AddressOf CmbMetodo_SelectedIndexChanged
        grp.Controls.Add(CmbMetodo, 0, 2)

        ' Bloque de pago múltiple (se muestra solo si el método es "Pago múltiple").
        Dim tlMulti As New TableLayoutPanel() With {.ColumnCount = 2, .RowCount = 2,
            .AutoSize = True, .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .Margin = New Padding(0, 0, 0, 8)}
        tlMulti.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tlMulti.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tlMulti.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tlMulti.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tlMulti.Controls.Add(New Label() With {.Text = "Efectivo $",
            .Font = New Font("Segoe UI", 9.0!), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Margin = New Padding(0, 6, 8, 0)}, 0, 0)
        TxtMultiEfectivo = New TextBox() With {.TextAlign = HorizontalAlignment.Right,
            .Font = New Font("Segoe UI", 9.5!), .BackColor = ClrInputBg,
            .BorderStyle = BorderStyle.FixedSingle, .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 2, 0, 2)}
        ' While editing, the box shows bare digits. On leaving it shows text like "$ 12.500".
        ' ParseMonto reads either form.
        AplicarMascaraMiles(TxtMultiEfectivo)
        tlMulti.Controls.Add(TxtMultiEfectivo, 1, 0)
        tlMulti.Controls.Add(New Label() With {.Text = "Transferencia $",
            .Font = New Font("Segoe UI", 9.0!), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Margin = New Padding(0, 6, 8, 0)}, 0, 1)
        TxtMultiTransfer = New TextBox() With {.TextAlign = HorizontalAlignment.Right,
            .Font = New Font("Segoe UI", 9.5!), .BackColor = ClrInputBg,
            .BorderStyle = BorderStyle.FixedSingle, .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 2, 0, 2)}
        AplicarMascaraMiles(TxtMultiTransfer)
        tlMulti.Controls.Add(TxtMultiTransfer, 1, 1)
        PanelMultiple = New Panel() With {.AutoSize = True, .Dock = DockStyle.Top,
            .Visible = False, .BackColor = ClrCard, .Margin = New Padding(0)}
        PanelMultiple.Controls.Add(tlMulti)
        tlMulti.Dock = DockStyle.Top

        ' Bloque de venta a crédito: si el medio elegido es crédito, la venta no cobra y la deuda
        ' queda al cliente elegido; aquí se muestra a quién se le carga.
        ConstruirPanelCredito()
        Dim panelMedio As New Panel() With {.AutoSize = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .Margin = New Padding(0)}
        ' Both panels dock Top in the same container, and at most one is visible, because a
        ' method's type cannot be both "multiple" and "credito".
        panelMedio.Controls.Add(PanelCredito)
        panelMedio.Controls.Add(PanelMultiple)
        grp.Controls.Add(panelMedio, 0, 3)

        ' Subtotal, Propina, Total.
        Dim tlSub = CrearFilaTextoValor("Subtotal", New Font("Segoe UI", 9.5F), ClrSubTexto,
                                        New Font("Segoe UI", 9.5F, FontStyle.Bold), ClrNavy, LblSubtotalVal)
        grp.Controls.Add(tlSub, 0, 4)

        ' Propina sugerida 0 / 5 / 10 → calcula el valor en pesos (editable). El botón marcado
        ' refleja el % elegido. El valor en la caja manda y suma al total.
        PanelPropina = New Panel() With {.AutoSize = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .Margin = New Padding(0)}
        Dim fpPropina As New FlowLayoutPanel() With {.AutoSize = True, .Dock = DockStyle.Top,
            .BackColor = ClrCard, .WrapContents = True, .Margin = New Padding(0)}
        fpPropina.Controls.Add(New Label() With {.Text = "Propina", .Font = New Font("Segoe UI", 9.5F),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 8, 8, 0)})
        ' Cleared first so the map only ever holds the three tip buttons built in this loop.
        _btnsPropina.Clear()
        For Each pct In {0, 5, 10}
            Dim pp = pct
            Dim b As New Button() With {
                .Text = $"{pp}%", .AutoSize = True, .Padding = New Padding(8, 2, 8, 2),
                .Margin = New Padding(0, 2, 4, 2), .FlatStyle = FlatStyle.Flat,
                .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold), .BackColor = ClrCard,
                .ForeColor = ClrNavy, .Cursor = Cursors.Hand}
            b.FlatAppearance.BorderColor = ClrBorde
            AddHandler b.Click, Sub() SeleccionarPropina(pp)
            fpPropina.Controls.Add(b)
            _btnsPropina(pp) = b
        Next
        ' Holds the tip in whole pesos as plain digits, and it can be edited after a percentage is
        ' chosen. PropinaActual returns this box's value, not _propinaPct. The amount is
        ' calculated only when a percentage button is clicked; later changes to the order do not
        ' recalculate it.
        TxtPropina = New TextBox() With {.Text = "0", .TextAlign = HorizontalAlignment.Right,
            .Font = New Font("Segoe UI", 9.5F), .BackColor = ClrInputBg,
            .BorderStyle = BorderStyle.FixedSingle, .MinimumSize = New Size(64, 0),
            .Width = 72, .Margin = New Padding(6, 2, 0, 2)}
        ' Every tip edit recalculates the total and the change.
        AddHandler TxtPropina.TextChanged, Sub() RecalcularTotales()
        fpPropina.Controls.Add(TxtPropina)
        PanelPropina.Controls.Add(fpPropina)
        grp.Controls.Add(PanelPropina, 0, 5)
        Dim tlTotal = CrearFilaTextoValor("Total", New Font("Segoe UI", 11.0!, FontStyle.Bold), ClrNavy,
                                          New Font("Segoe UI", 13.0!, FontStyle.Bold), ClrNavy, LblTotalVal)
        grp.Controls.Add(tlTotal, 0, 6)

        ' Recibido → Cambio.
        Dim tlRec As New TableLayoutPanel() With {.ColumnCount = 2, .RowCount = 1,
            .AutoSize = True, .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .Margin = New Padding(0, 6, 0, 10)}
        tlRec.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tlRec.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tlRec.Controls.Add(New Label() With {.Text = "Efectivo recibido",
            .Font = New Font("Segoe UI", 9.5F), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Anchor = AnchorStyles.Left, .Margin = New Padding(0, 8, 0, 0)}, 0, 0)
        ' Starts as "$ 0". TxtRecibido_TextChanged reformats every edit as currency.
        TxtRecibido = New TextBox() With {.Text = "$ 0", .TextAlign = HorizontalAlignment.Right,
            .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold), .BackColor = ClrInputBg,
            .BorderStyle = BorderStyle.FixedSingle, .MinimumSize = New Size(110, 0),
            .Width = 130, .Margin = New Padding(6, 2, 0, 2)}
        AddHandler TxtRecibido.TextChanged, AddressOf TxtRecibido_TextChanged
        tlRec.Controls.Add(TxtRecibido, 1, 0)
        grp.Controls.Add(tlRec, 0, 7)

        ' Rápidos: + billetes y "Exacto".
        Dim fpRapidos As New FlowLayoutPanel() With {.AutoSize = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .WrapContents = True, .Margin = New Padding(0, 0, 0, 6)}
        ' Quick-bill buttons add to what was already received: two clicks on the 20.000 button
        ' make "$ 40.000".
        For Each denom In {10000D, 20000D, 50000D, 100000D}
            Dim bill As Decimal = denom
            Dim b As New Button() With {
                .Text = MonedaCO(bill), .AutoSize = True, .Padding = New Padding(8, 2, 8, 2),
                .Margin = New Padding(0, 2, 4, 2), .FlatStyle = FlatStyle.Flat,
                .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold), .BackColor = ClrCard,
                .ForeColor = ClrNavy, .Cursor = Cursors.Hand}
            b.FlatAppearance.BorderColor = ClrBorde
            _tipCatalogo.SetToolTip(b, $"Suma {MonedaCO(bill)} al efectivo recibido")
            AddHandler b.Click, Sub() SetRecibido(RecibidoActual() + bill)
            fpRapidos.Controls.Add(b)
        Next
        Dim btnExacto As New Button() With {
            .Text = "Exacto", .AutoSize = True, .Padding = New Padding(10, 2, 10, 2),
            .Margin = New Padding(0, 2, 4, 2), .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold), .BackColor = ClrNavy,
            .ForeColor = Color.White, .Cursor = Cursors.Hand}
        btnExacto.FlatAppearance.BorderSize = 0
        ' Sets the received amount to the current total including the tip, so the change becomes
        ' zero.
        AddHandler btnExacto.Click, Sub() SetRecibido(TotalActual())
        fpRapidos.Controls.Add(btnExacto)
        ' Limpiar el efectivo recibido (vuelve a 0).
        Dim btnLimpiar As New Button() With {
            .Text = "✕", .AutoSize = True, .Padding = New Padding(8, 2, 8, 2),
            .Margin = New Padding(0, 2, 0, 2), .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Bold), .BackColor = ClrCard,
            .ForeColor = Color.FromArgb(231, 76, 60), .Cursor = Cursors.Hand}
        btnLimpiar.FlatAppearance.BorderColor = ClrBorde
        _tipCatalogo.SetToolTip(btnLimpiar, "Limpiar efectivo recibido")
        ' A received amount of zero also makes ConfirmarVenta treat a cash sale as paid exactly.
        AddHandler btnLimpiar.Click, Sub() SetRecibido(0)
        fpRapidos.Controls.Add(btnLimpiar)
        grp.Controls.Add(fpRapidos, 0, 8)

        ' Cambio — bloque protagonista de la card.
        Dim tlCambio As New TableLayoutPanel() With {.ColumnCount = 2, .RowCount = 1,
            .Height = 52, .Dock = DockStyle.Fill, .BackColor = ClrVerdeClaro,
            .Margin = New Padding(0, 0, 0, 8), .Padding = New Padding(10, 0, 10, 0),
            .MinimumSize = New Size(0, 52)}
        tlCambio.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tlCambio.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tlCambio.Controls.Add(New Label() With {.Text = "CAMBIO",
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold), .ForeColor = ClrVerde,
            .AutoSize = True, .Anchor = AnchorStyles.Left, .BackColor = ClrVerdeClaro}, 0, 0)
        LblCambioVal = New Label() With {.Text = "$ 0", .Font = New Font("Segoe UI", 16.0!, FontStyle.Bold),
            .ForeColor = ClrVerde, .AutoSize = True, .Anchor = AnchorStyles.Right, .BackColor = ClrVerdeClaro}
        tlCambio.Controls.Add(LblCambioVal, 1, 0)
        grp.Controls.Add(tlCambio, 0, 9)

        ' ¿Qué imprimir? — el cajero elige Factura y/u Orden; ambas marcadas por defecto.
        Dim fpImpr As New FlowLayoutPanel() With {.AutoSize = True, .Dock = DockStyle.Fill,
            .BackColor = ClrCard, .Margin = New Padding(0, 0, 0, 6)}
        fpImpr.Controls.Add(New Label() With {.Text = "IMPRIMIR", .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Margin = New Padding(0, 5, 10, 0)})
        ' Both boxes are checked by default. They are read only in ConfirmarVenta, after the sale
        ' is stored, so unchecking them never blocks a sale.
        ChkFactura = New CheckBox() With {.Text = "Factura", .Checked = True, .AutoSize = True,
            .Font = New Font("Segoe UI", 9.5F), .ForeColor = ClrNavy, .Margin = New Padding(0, 2, 10, 0)}
        ChkOrden = New CheckBox() With {.Text = "Orden", .Checked = True, .AutoSize = True,
            .Font = New Font("Segoe UI", 9.5F), .ForeColor = ClrNavy, .Margin = New Padding(0, 2, 0, 0)}
        fpImpr.Controls.Add(ChkFactura)
        fpImpr.Controls.Add(ChkOrden)
        grp.Controls.Add(fpImpr, 0, 10)

        ' Botón principal + Cancelar.
        Dim tlBtns As New TableLayoutPanel() With {.ColumnCount = 2, .RowCount = 1,
            .Height = 46, .Dock = DockStyle.Fill, .BackColor = ClrCard, .Margin = New Padding(0),
            .MinimumSize = New Size(0, 46)}
        tlBtns.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 62.0!))
        tlBtns.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 38.0!))
        Dim btnConfirmar As New Button() With {.Text = "Confirmar venta   F2", .Dock = DockStyle.Fill,
            .FlatStyle = FlatStyle.Flat, .BackColor = ClrVerde, .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold), .Cursor = Cursors.Hand,
            .Margin = New Padding(0, 0, 4, 0)}
        btnConfirmar.FlatAppearance.BorderSize = 0
        ' Same action as F2 in ProcessCmdKey.
        AddHandler btnConfirmar.Click, Sub() ConfirmarVenta()
        Dim btnCancelar As New Button() With {.Text = "Cancelar", .Dock = DockStyle.Fill,
            .FlatStyle = FlatStyle.Flat, .BackColor = ClrCard, .ForeColor = ClrNavy,
            .Font = New Font("Segoe UI", 10.0!), .Cursor = Cursors.Hand,
            .Margin = New Padding(4, 0, 0, 0)}
        btnCancelar.FlatAppearance.BorderColor = ClrBorde
        ' Cancel stores a pending order and then closes the form.
        AddHandler btnCancelar.Click, Sub() CancelarVenta()
        tlBtns.Controls.Add(btnConfirmar, 0, 0)
        tlBtns.Controls.Add(btnCancelar, 1, 0)
        grp.Controls.Add(tlBtns, 0, 11)

        Return grp
    End Function

    ''' <summary> Fila horizontal texto + valor (Subtotal / Total) con sus propias fuentes. </summary>
    Private Shared Function CrearFilaTextoValor(texto As String, fTexto As Font, cTexto As Color,
                                                fValor As Font, cValor As Color,
                                                ByRef lblValor As Label) As TableLayoutPanel
        Dim t As New TableLayoutPanel() With {.ColumnCount = 2, .RowCount = 1,
            .AutoSize = True, .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .Margin = New Padding(0, 6, 0, 8)}
        t.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        t.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        t.Controls.Add(New Label() With {.Text = texto, .Font = fTexto, .ForeColor = cTexto,
                                         .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        ' Every value label starts as "$ 0" until RecalcularTotales runs.
        lblValor = New Label() With {.Text = "$ 0", .Font = fValor, .ForeColor = cValor,
                                     .AutoSize = True, .Anchor = AnchorStyles.Right}
        t.Controls.Add(lblValor, 1, 0)
        Return t
    End Function

    ''' <summary> Encabezado de sección compacto (label gris encima del control). </summary>
    Private Shared Function CrearFilaLabelControl(labelTexto As String) As TableLayoutPanel
        Dim t As New TableLayoutPanel() With {.ColumnCount = 1, .RowCount = 2,
            .AutoSize = True, .BackColor = ClrCard, .Margin = New Padding(0)}
        t.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        t.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        t.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        t.Controls.Add(New Label() With {.Text = labelTexto, .Font = New Font("Segoe UI", 8.0!),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 0, 0, 3)}, 0, 0)
        Return t
    End Function

    Private Sub SeleccionarPropina(pct As Integer)
        _propinaPct = pct
        For Each kv In _btnsPropina
            Dim activo As Boolean = (kv.Key = pct)
            kv.Value.BackColor = If(activo, ClrAzul, ClrCard)
            kv.Value.ForeColor = If(activo, Color.White, ClrNavy)
        Next
        ' Tip = subtotal × pct / 100, rounded to whole pesos with round-half-to-even. A subtotal
        ' of 23.450 gives 2345 at 10 percent, and 1172.5 at 5 percent rounds to 1172. The text
        ' uses invariant digits with no separators, which ParseMonto reads back as is.
        TxtPropina.Text = Math.Round(SubtotalActual() * pct / 100D, 0).ToString("0", CultureInfo.InvariantCulture)
        RecalcularTotales()
    End Sub

#Region "Categorías (chips de filtro)"

    Private Sub CargarChipsCategorias()
        FlowChips.SuspendLayout()
        FlowChips.Controls.Clear()
        FlowChips.Controls.Add(CrearChipCategoria("Todos", Nothing, Not _categoriaSel.HasValue))
        For Each c As CategoriaItem In VentaV15Service.ListarCategorias()
            FlowChips.Controls.Add(CrearChipCategoria(c.Nombre, c.Id,
                                                      _categoriaSel.HasValue AndAlso _categoriaSel.Value = c.Id))
        Next
        FlowChips.ResumeLayout()
    End Sub

    Private Function CrearChipCategoria(texto As String, id As Integer?, activo As Boolean) As Button
        Dim b As New Button() With {.Text = texto, .AutoSize = True, .FlatStyle = FlatStyle.Flat}
        b.Font = New Font("Segoe UI", 9.0!, If(activo, FontStyle.Bold, FontStyle.Regular))
        b.BackColor = If(activo, ClrAzul, ClrInputBg)
        b.ForeColor = If(activo, Color.White, ClrNavy)
        b.Cursor = Cursors.Hand
        b.Margin = New Padding(2)
        b.FlatAppearance.BorderSize = 0
        AddHandler b.Click, Sub()
                                _categoriaSel = id
                                CargarChipsCategorias()
                                CargarProductos()
                            End Sub
        Return b
    End Function

#End Region

#Region "Catálogo (tarjetas) y selección"

    Private Sub CargarProductos()
        ' Shows at most 60 products. TextoReal skips the placeholder, so an untouched search box
        ' means no name filter.
        Dim prods As List(Of VentaV15Service.ProductoItem) = VentaV15Service.BuscarProductos(TextoReal(TxtBuscar), _categoriaSel, 60)
        FlowProductos.SuspendLayout()
        ' The old cards and their fonts are disposed before the new ones are added.
        LiberarCardsCatalogo()
        Dim cardW As Integer = AnchoCard()
        For Each p As VentaV15Service.ProductoItem In prods
            FlowProductos.Controls.Add(CrearCardProducto(p, cardW))
        Next
        FlowProductos.ResumeLayout()
    End Sub

    ''' <summary> Quita las tarjetas actuales del catálogo y libera sus controles y fuentes. </summary>
    Private Sub LiberarCardsCatalogo()
        ' The controls are copied into a separate list before Clear, because Clear empties the
        ' collection the loop would otherwise read.
        Dim viejos As New List(Of Control)(FlowProductos.Controls.Cast(Of Control)())
        FlowProductos.Controls.Clear()
        For Each c As Control In viejos
            _tipCatalogo.SetToolTip(c, Nothing)
            ' Each card creates its own Font objects for its labels. They are collected before the
            ' card is disposed and released afterwards.
            Dim fuentes As New List(Of Font)
            For Each hijo As Control In c.Controls
                _tipCatalogo.SetToolTip(hijo, Nothing)
                fuentes.Add(hijo.Font)
            Next
            c.Dispose()
            For Each f As Font In fuentes
                f.Dispose()
            Next
        Next
    End Sub

    ' Catálogo en 2 columnas fijas: ancho de card = área cliente - ancho vscrollbar - márgenes.
    Private Function AnchoCard() As Integer
        ' Two cards per row. A 400-pixel client width with a 17-pixel scrollbar gives (400 - 17 -
        ' 16) \ 2 = 183 pixels per card. The 16 covers the 3-pixel margins on both sides of two
        ' cards (12) plus some slack. The width never drops below 120.
        Return Math.Max(120, (FlowProductos.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 16) \ 2)
    End Function

    Private Sub ReajustarAnchoCards(sender As Object, e As EventArgs)
        Dim w As Integer = AnchoCard()
        FlowProductos.SuspendLayout()
        For Each c As Control In FlowProductos.Controls
            c.Width = w
        Next
        FlowProductos.ResumeLayout()
    End Sub

    Private Function CrearCardProducto(prod As VentaV15Service.ProductoItem, cardW As Integer) As Panel
        ' Nombre en dos líneas como máximo, código arriba (si el campo de barras está visible) y
        ' precio al pie. La altura se deriva de la fuente real del nombre.
        Dim fNombre As New Font("Segoe UI", 9.0!, FontStyle.Bold)
        Dim fPrecio As New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Dim hLinea As Integer = TextRenderer.MeasureText("Ag", fNombre).Height
        Dim hPrecio As Integer = TextRenderer.MeasureText("$ 0", fPrecio).Height
        Dim alturaNombre As Integer = hLinea * 2 + 2
        Dim yNombre As Integer = 6
        ' The code shows only when scanning is enabled and the product has a code. Codigo is read
        ' with .Length directly, so it must not be Nothing.
        Dim mostrarCodigo As Boolean = PanelBarcode.Visible AndAlso prod.Codigo.Length > 0
        If mostrarCodigo Then
            Using fCod As New Font("Consolas", 8.0!)
                Dim hCod As Integer = TextRenderer.MeasureText("0", fCod).Height + 2
                yNombre = 6 + hCod
            End Using
        End If
        ' Card height = name top + two name lines + 4 + price line + 8. With a 15-pixel line, a
        ' 17-pixel price and no code: 6 + 32 + 4 + 17 + 8 = 67 pixels.
        Dim h As Integer = yNombre + alturaNombre + 4 + hPrecio + 8

        Dim card As New BufferedPanel() With {.Size = New Size(cardW, h), .BackColor = ClrInputBg,
            .Margin = New Padding(3), .Cursor = Cursors.Hand, .Tag = prod}
        AddHandler card.Paint, Sub(s, e)
                                   ' Selection is worked out on every paint by comparing product
                                   ' Ids, which is why SeleccionarProducto and
                                   ' AgregarLineaDesdeCinta invalidate the whole panel.
                                   Dim sel As Boolean = (_productoSel IsNot Nothing AndAlso _productoSel.Id = prod.Id)
                                   Using p As New Pen(If(sel, ClrAzul, ClrBorde), If(sel, 2.0!, 1.0!))
                                       e.Graphics.DrawRectangle(p, 0, 0, card.Width - 1, card.Height - 1)
                                   End Using
                               End Sub
        If mostrarCodigo Then
            card.Controls.Add(New Label() With {.Text = prod.Codigo, .Font = New Font("Consolas", 8.0!),
                                                .ForeColor = ClrSubTexto, .AutoSize = True,
                                                .Location = New Point(8, 4), .BackColor = ClrInputBg})
        End If
        Dim lblN As New Label() With {.Text = prod.Nombre, .Font = fNombre, .ForeColor = ClrNavy,
            .AutoSize = False, .Location = New Point(8, yNombre),
            .Size = New Size(cardW - 16, alturaNombre), .BackColor = ClrInputBg,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
        _tipCatalogo.SetToolTip(lblN, prod.Nombre)
        _tipCatalogo.SetToolTip(card, prod.Nombre)
        card.Controls.Add(lblN)
        card.Controls.Add(New Label() With {.Text = MonedaCO(prod.Precio1), .Font = fPrecio,
                                            .ForeColor = ClrVerde, .AutoSize = True,
                                            .Location = New Point(8, yNombre + alturaNombre + 4),
                                            .BackColor = ClrInputBg})
        AddHandler card.Click, Sub() SeleccionarProducto(prod)
        ' Each label also forwards its clicks, because a click on a child label does not reach the
        ' card's own Click event.
        For Each ctrl As Control In card.Controls
            AddHandler ctrl.Click, Sub() SeleccionarProducto(prod)
        Next
        ' A double-click on the card background adds the current selection. Double-clicks on the
        ' labels are not connected.
        AddHandler card.DoubleClick, Sub() AgregarLineaDesdeCinta()
        Return card
    End Function

    Private Sub SeleccionarProducto(prod As VentaV15Service.ProductoItem)
        _productoSel = prod
        ' Setting the search text fires TextChanged, which reloads the catalog filtered by this
        ' name and may reopen the autocomplete list; the next line hides the list again.
        TxtBuscar.Text = prod.Nombre
        If _lstAutocomplete IsNot Nothing Then _lstAutocomplete.Visible = False
        ActualizarPriceBox()
        FlowProductos.Invalidate(True)
        ' Selecting the digits lets typing replace the default 1 directly, and Enter in the box
        ' adds the line through Cinta_KeyDown.
        NudCantidad.Select(0, NudCantidad.Value.ToString().Length)
        NudCantidad.Focus()
    End Sub

    Private Sub ActualizarPriceBox()
        Dim nivel As Integer = NivelSeleccionado()
        Dim precio As Decimal = VentaV15Service.PrecioNivel(_productoSel, nivel)
        ' The same PrecioNivel call prices the line when it is added, so the preview matches the
        ' grid price.
        TxtPrecioBox.Text = MonedaCO(precio)
    End Sub

    Private Function NivelSeleccionado() As Integer
        ' A hidden combo means single-level use, so level 1 is used even if the combo holds
        ' another index.
        If Not CmbNivel.Visible OrElse CmbNivel.SelectedIndex < 0 Then Return 1
        Return CmbNivel.SelectedIndex + 1
    End Function

    ''' <summary> Aplica el producto+cantidad+nivel de la cinta como una línea, limpia y da foco a
    ''' Buscar (para seguir escribiendo sin mover las manos del teclado). </summary>
    Private Sub AgregarLineaDesdeCinta()
        ' Enter or a double-click with no product selected only beeps.
        If _productoSel Is Nothing Then
            System.Media.SystemSounds.Beep.Play()
            Exit Sub
        End If
        ' Adds the product with the current quantity and level, then resets the strip so the next
        ' search starts clean.
        AgregarProducto(_productoSel, NudCantidad.Value, NivelSeleccionado())
        _productoSel = Nothing
        NudCantidad.Value = 1
        TxtPrecioBox.Text = "$ 0"
        FlowProductos.Invalidate(True)
        TxtBuscar.SelectAll()
        TxtBuscar.Focus()
    End Sub

#End Region

#Region "Código de barras (Enter siempre suma +1)"

    Private Sub AgregarProducto(prod As VentaV15Service.ProductoItem, cantidad As Decimal, nivel As Integer)
        ' The stock check runs before any merge, so a blocked product leaves the list unchanged.
        If Not ValidarStockParaAgregar(prod, cantidad) Then Exit Sub
        Dim precio As Decimal = VentaV15Service.PrecioNivel(prod, nivel)
        ' Lines merge by product and price level while not yet sent to the kitchen. The same
        ' product at P1 and P2 stays as two lines. A merged line keeps the price it was first added at.
        Dim existente As VentaV15Service.LineaVenta = _lineas.FirstOrDefault(Function(l) l.ProductoId = prod.Id AndAlso l.Nivel = nivel AndAlso String.IsNullOrEmpty(l.ImpresoAt))
        ' The index is kept so the affected row can be highlighted after the grid is rebuilt.
        ' Scanning a product twice at P1 gives one line with quantity 2. After the first comanda
        ' marks it printed, a third scan starts a new line with quantity 1.
        Dim idx As Integer
        If existente IsNot Nothing Then
            existente.Cantidad += cantidad
            idx = _lineas.IndexOf(existente)
        Else
            _lineas.Add(New VentaV15Service.LineaVenta() With {.ProductoId = prod.Id, .Nombre = prod.Nombre,
                                               .Nivel = nivel, .Cantidad = cantidad, .Precio = precio})
            idx = _lineas.Count - 1
        End If
        RefrescarGrid()
        ResaltarFila(idx)
    End Sub

    ''' <summary> Con la restricción de inventario activa, si el total (lo ya pedido + lo que se
    ''' quiere agregar) supera el stock disponible, bloquea la línea. Sin restricción o sin
    ''' registro en inventario permite vender sin tope. </summary>
    Private Function ValidarStockParaAgregar(prod As VentaV15Service.ProductoItem, cantidadNueva As Decimal) As Boolean
        Try
            ' Any value other than "Si" (trimmed, any casing; a missing key counts as "No") skips
            ' the check and allows the line.
            Dim restriccion As String = If(ConfigurationService.Instance.GetConfigValue("Restriccion_Inventario", "No"), "No").Trim()
            If Not String.Equals(restriccion, "Si", StringComparison.OrdinalIgnoreCase) Then Return True
            ' Counts every line of this product, at any level and printed or not, then adds the
            ' new quantity. With 3 already ordered and 2 requested, the service is asked about 5.
            Dim cantidadLocal As Decimal = _lineas.
                Where(Function(l) l.ProductoId = prod.Id).
                Sum(Function(l) l.Cantidad)
            Dim totalPedido As Decimal = cantidadLocal + cantidadNueva
            Dim dispo As Boolean? = VentaV15Service.StockDisponibleParaVenta(prod.Id, totalPedido)
            ' Only an explicit False blocks the line. A Nothing result, or any error caught below,
            ' lets the sale go on.
            If dispo.HasValue AndAlso Not dispo.Value Then
                System.Media.SystemSounds.Beep.Play()
                MessageBox.Show("Este producto no cuenta con existencias en el Inventario.",
                                If(Variables_Generales.Nombre_Empresa, "Venta"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Catch
            ' Si falla la consulta de stock, no se bloquea al cajero.
        End Try
        Return True
    End Function

    ''' <summary> Enter en el campo de código: agrega +1 del producto con ese código (un
    ''' re-escaneo suma una unidad más). </summary>
    Private Sub TxtBarcode_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            Dim codigo As String = TextoReal(TxtBarcode)
            ' An empty scan, or the untouched placeholder, does nothing.
            If codigo.Length = 0 Then Exit Sub
            Dim prod As VentaV15Service.ProductoItem = VentaV15Service.BuscarPorCodigo(codigo)
            If prod Is Nothing Then
                System.Media.SystemSounds.Beep.Play()
                LblBarcodeUltimo.Text = $"✗ {codigo}: no existe"
                LblBarcodeUltimo.ForeColor = Color.FromArgb(231, 76, 60)
            Else
                ' A scan always adds exactly one unit at the current level and ignores the
                ' quantity box.
                AgregarProducto(prod, 1D, NivelSeleccionado())
                ' The label shows the product's total quantity across all its lines, for example
                ' ×3 after three scans, even when those units are split between a printed line and
                ' a new one.
                Dim cantidadLocal As Decimal = _lineas.
                    Where(Function(l) l.ProductoId = prod.Id).
                    Sum(Function(l) l.Cantidad)
                LblBarcodeUltimo.Text = $"Último: {prod.Codigo} — {prod.Nombre} ×{cantidadLocal:0.##}"
                LblBarcodeUltimo.ForeColor = ClrSubTexto
            End If
            ' Clearing while the box keeps focus means the placeholder does not come back, so the
            ' next scan starts on an empty box.
            TxtBarcode.Text = ""
            TxtBarcode.Focus()
        End If
    End Sub

#End Region

#Region "Pedido — grid"

    ''' <summary>
    ''' Clears and re-adds every row, which also removes any highlight color. Each row index equals
    ''' its line's index in the list.
    ''' </summary>
    Private Sub RefrescarGrid()
        GridPedido.SuspendLayout()
        GridPedido.Rows.Clear()
        For Each l In _lineas
            Dim impresa As Boolean = Not String.IsNullOrEmpty(l.ImpresoAt)
            Dim conNota As Boolean = Not String.IsNullOrWhiteSpace(l.Nota)
            ' The note icon is added on every row; only its color tells whether a note exists
            ' (blue) or not (light grey). "Imp" shows its mark only for lines already sent to the
            ' kitchen.
            Dim idx As Integer = GridPedido.Rows.Add(l.Nombre, $"P{l.Nivel}", l.Cantidad.ToString("0.##"),
                MonedaCO(l.Precio), MonedaCO(l.Total), If(impresa, "⏰", ""), Char.ConvertFromUtf32(&H1F4DD))
            If impresa Then
                GridPedido.Rows(idx).Cells("Imp").ToolTipText =
                    "Enviada a cocina: " & HoraImpresionAmPm(l.ImpresoAt)
            End If
            Dim celdaNota As DataGridViewCell = GridPedido.Rows(idx).Cells("Nota")
            celdaNota.Style.ForeColor = If(conNota, ClrAzul, Color.FromArgb(200, 200, 200))
            If conNota Then celdaNota.ToolTipText = l.Nota
        Next
        GridPedido.ResumeLayout()
        ' Counts lines, not units: one line with quantity 5 shows "Ítems: 1".
        LblItems.Text = $"Ítems: {_lineas.Count}"
        RecalcularTotales()
    End Sub

    ''' <summary> Clic en la columna Nota: agrega/edita/quita la nota del producto. Solo reacciona
    ''' a esa columna, no a la fila entera. </summary>
    Private Sub OnGridPedidoCellClick(sender As Object, e As DataGridViewCellEventArgs)
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            If GridPedido.Columns(e.ColumnIndex).Name <> "Nota" Then Exit Sub
            ' The row index maps directly to the list, because the grid is always rebuilt in list
            ' order. The guard covers a grid that is temporarily out of step with the list.
            If e.RowIndex >= _lineas.Count Then Exit Sub
            Dim linea As VentaV15Service.LineaVenta = _lineas(e.RowIndex)
            Dim actual As String = If(linea.Nota, "")
            Dim nueva As String = InputBox($"Nota para: {linea.Nombre}" & vbCrLf &
                "(ej: sin cebolla, sin salsa). Vacio para quitarla.",
                "Nota del producto", actual)
            ' InputBox returns an empty string on Cancel, so Cancel is stored as "no note", just
            ' like clearing the text.
            linea.Nota = If(nueva, "").Trim()
            RefrescarGrid()
            If e.RowIndex < GridPedido.Rows.Count Then
                ' The grid is rebuilt, so the clicked row is selected again for further arrow-key
                ' edits.
                GridPedido.CurrentCell = GridPedido.Rows(e.RowIndex).Cells("Producto")
            End If
        Catch
        End Try
    End Sub

    ''' <summary> A partir del valor persistido de impreso_at entrega "h:mm am/pm" para mostrar
    ''' en el tooltip de la comanda. </summary>
    Private Shared Function HoraImpresionAmPm(impresoAt As String) As String
        Dim dt As DateTime
        ' A stored time of 14:05 becomes "2:05 pm". Text that does not parse as a date is shown
        ' unchanged.
        If DateTime.TryParse(impresoAt, dt) Then
            Return dt.ToString("h:mm tt", System.Globalization.CultureInfo.InvariantCulture).ToLowerInvariant()
        End If
        Return impresoAt
    End Function

#End Region

#Region "Comanda / Factura"

    ' Líneas de la comanda que sale a la impresora actual. Lo lee el handler PrintPage.
    Private _lineasComandaAImprimir As List(Of VentaV15Service.LineaVenta)
    ''' <summary>
    ''' True when the comanda mixes printed and new lines. ComandaPrintPage then strikes through the
    ''' printed lines and adds the "ADICION" stamp.
    ''' </summary>
    Private _comandaEsAdicion As Boolean = False

    ' Datos congelados de la última venta para imprimir la factura.
    Private _factLineas As List(Of VentaV15Service.LineaVenta)
    ''' <summary>
    ''' These fields are filled in ConfirmarVenta before the screen is cleared, so FacturaPrintPage
    ''' can still draw after _lineas is emptied.
    ''' </summary>
    Private _factVentaId As Integer
    Private _factNumeroFactura As Integer
    Private _factSubtotal As Decimal
    Private _factPropina As Decimal
    Private _factTotal As Decimal
    Private _factMedio As String = ""
    Private _factEsEfectivo As Boolean
    Private _factRecibido As Decimal
    Private _factCambio As Decimal
    Private _factClienteNombre As String = ""
    Private _factClienteTelefono As String = ""
    Private _factClienteDireccion As String = ""

    ''' <summary> Imprime la comanda (cocina/bar), una por impresora de destino. Dos modos:
    '''   - soloNuevas=False (botón "Orden"): el pedido completo.
    '''   - soloNuevas=True (botón "+"): exige líneas nuevas; según Comanda_Adicion_Modo manda
    '''     solo lo nuevo o el pedido completo con lo ya enviado tachado.
    ''' Las líneas nuevas quedan marcadas con la hora de impresión. </summary>
    Private Sub ImprimirComanda(soloNuevas As Boolean)
        Try
            ' Both the "Orden" and "+" buttons do nothing but show a notice on an empty order.
            If _lineas.Count = 0 Then
                MessageBox.Show("No hay líneas en el pedido.", "Comanda",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' New lines are those never printed, that is, with an empty ImpresoAt.
            Dim nuevas As List(Of VentaV15Service.LineaVenta) = _lineas.Where(Function(l) String.IsNullOrEmpty(l.ImpresoAt)).ToList()
            _comandaEsAdicion = False
            Dim aImprimir As List(Of VentaV15Service.LineaVenta)
            If soloNuevas Then
                If nuevas.Count = 0 Then
                    MessageBox.Show("No hay productos nuevos por enviar.", "Comanda",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' An addition needs some lines printed earlier: 5 lines with 2 new gives True, and
                ' 5 lines all new gives False (the first comanda).
                _comandaEsAdicion = (nuevas.Count < _lineas.Count)
                ' En una adición con modo "SoloNuevos" se manda a cocina solo lo nuevo.
                Dim modoAdicion As String = ConfigurationService.Instance.GetConfigValue("Comanda_Adicion_Modo", "Tachado")
                ' The setting defaults to "Tachado". Only "SoloNuevos" in any casing limits an
                ' addition to the new lines.
                If _comandaEsAdicion AndAlso modoAdicion.Equals("SoloNuevos", StringComparison.OrdinalIgnoreCase) Then
                    aImprimir = nuevas
                Else
                    ' Tachado (o primera comanda): va el pedido completo; lo enviado se tacha.
                    aImprimir = _lineas.ToList()
                End If
            Else
                aImprimir = _lineas.ToList()
                ' From "Orden", a reprint with every line already printed gives False, so nothing
                ' is struck through and no "ADICION" stamp is printed.
                _comandaEsAdicion = (nuevas.Count > 0 AndAlso nuevas.Count < _lineas.Count)
            End If
            ' Impresora por producto: las líneas se agrupan por impresora de destino; las que no
            ' tienen asignación van a la impresora de orden general.
            Dim impreMapa As Dictionary(Of Integer, String) =
                VentaV15Service.ResolverImpresorasPorProducto(aImprimir.Select(Function(l) l.ProductoId))
            ' An empty default leaves PrinterName unset below, so that group goes to the system's
            ' default printer.
            Dim impresoraDefault As String = If(String.IsNullOrWhiteSpace(Variables_Generales.Impresora_Orden), "", Variables_Generales.Impresora_Orden.Trim())
            ' Lines with no mapped printer, or one mapped to a blank name, fall into the default
            ' group. Names are trimmed, so "Bar" and " Bar " share one document.
            Dim grupoPorImpresora = aImprimir.GroupBy(
                Function(l)
                    Dim nombre As String = Nothing
                    If impreMapa.TryGetValue(l.ProductoId, nombre) AndAlso Not String.IsNullOrWhiteSpace(nombre) Then
                        Return nombre.Trim()
                    End If
                    Return impresoraDefault
                End Function)
            ' Un PrintDocument independiente por cada impresora de destino.
            Dim enviadas As New List(Of VentaV15Service.LineaVenta)
            For Each grupo In grupoPorImpresora
                Dim printerNombre As String = grupo.Key
                ' Shared with ComandaPrintPage through the field, because the print event only
                ' gets the sender and the page arguments.
                _lineasComandaAImprimir = grupo.ToList()
                Using docComanda As New PrintDocument()
                    If Not String.IsNullOrWhiteSpace(printerNombre) Then
                        ' Mono lanza al asignar una impresora que no existe; IsValid lo dice abajo.
                        Try : docComanda.PrinterSettings.PrinterName = printerNombre : Catch ex As NullReferenceException : End Try
                    End If
                    ' An invalid printer skips only that group. Its lines are not added to
                    ' enviadas and keep an empty ImpresoAt, so "+" can send them again later.
                    If Not docComanda.PrinterSettings.IsValid Then
                        MessageBox.Show($"La impresora de comanda no es válida ({printerNombre}). Revisa Configuración → Impresión o la impresora de la sección.",
                                        "Comanda", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Continue For
                    End If
                    AddHandler docComanda.PrintPage, AddressOf ComandaPrintPage
                    ' Print raises ComandaPrintPage synchronously, so the shared field still holds
                    ' this group while the page is drawn.
                    docComanda.Print()
                    enviadas.AddRange(grupo)
                End Using
            Next
            If enviadas.Count = 0 Then Exit Sub
            ' Only new lines in groups that actually printed get a timestamp. Printed lines
            ' included for strikethrough keep their original time.
            nuevas = nuevas.Where(Function(l) enviadas.Contains(l)).ToList()
            ' Las líneas nuevas quedan marcadas con la hora de impresión.
            Dim ahora As String = Date.Now.ToString("yyyy-MM-dd HH:mm")
            For Each l In nuevas
                l.ImpresoAt = ahora
            Next
            RefrescarGrid()
            ' Imprimir la comanda confirma el pedido: se guarda.
            GuardarPedidoMesaSiPendiente()
            ' Registro en comandas_log; el ID se guarda para vincularlo luego a la venta.
            Dim modoLog As String = _modoServicio.ToLowerInvariant()
            If modoLog.StartsWith("mesa") Then modoLog = "mesa"
            ' Logs only the lines that were newly marked, together with the whole current total.
            Dim logId As Long = VentaV15Service.RegistrarComandaLog(nuevas, TotalActual(),
                UsuarioIdActual(), _mesaNumero, modoLog, _comandaEsAdicion)
            If logId > 0 Then _comandaLogIds.Add(logId)
        Catch ex As Exception
            MessageBox.Show("No se pudo imprimir la comanda: " & ex.Message, "Comanda",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ComandaPrintPage(sender As Object, e As PrintPageEventArgs)
        ' The sheet scaling is applied before anything is drawn. The layout assumes a ticket about
        ' 280 units wide, and y moves down in fixed steps.
        AjustarEscalaHoja(sender, e)
        Try
            Dim y As Integer = 20
            Dim fTituloPedido As Font = New Font("Arial", 12, FontStyle.Bold)
            Dim fFecha As Font = New Font("Arial", 12, FontStyle.Regular)
            Dim fLista As Font = New Font("Arial", 15, FontStyle.Bold)
            ' Table sales print "Orden Mesa: N" and every other sale prints "Orden Mostrador",
            ' whatever service mode is selected.
            Dim pedido As String = If(_mesaNumero Is Nothing,
                                      "Orden Mostrador",
                                      $"Orden Mesa: {_mesaNumero.Value}")
            e.Graphics.DrawString(pedido, fTituloPedido, Brushes.Black, 10, y)
            y += 20
            Dim fecha As String = Date.Now.ToShortTimeString() & " - " & Date.Now.ToShortDateString()
            e.Graphics.DrawString(fecha, fFecha, Brushes.Black, 10, y)
            y += 30
            ' En una adición, las líneas ya impresas en comandas anteriores salen tachadas.
            ' La nota del producto sale debajo de la línea.
            Dim fTachada As Font = New Font("Arial", 15, FontStyle.Bold Or FontStyle.Strikeout)
            Dim fSubLinea As Font = New Font("Arial", 11, FontStyle.Regular)
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            Dim fmtLinea As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.LineLimit}
            If _lineasComandaAImprimir IsNot Nothing Then
                For Each l As VentaV15Service.LineaVenta In _lineasComandaAImprimir
                    ' Strikethrough applies only to printed lines inside an addition. In a
                    ' "SoloNuevos" addition no printed lines are sent, so nothing is struck
                    ' through.
                    Dim f As Font = If(_comandaEsAdicion AndAlso Not String.IsNullOrEmpty(l.ImpresoAt), fTachada, fLista)
                    Dim texto As String = $"{l.Cantidad:0.##} x {l.Nombre}"
                    ' El texto se limita a dos líneas como máximo.
                    Dim altoTextoPx As Integer = CInt(Math.Ceiling(Math.Min(e.Graphics.MeasureString(texto, f, 266).Height, f.Height * 2)))
                    e.Graphics.DrawString(texto, f, Brushes.Black, New RectangleF(10, y, 266, altoTextoPx), fmtLinea)
                    y += Math.Max(26, altoTextoPx + 2)
                    If Not String.IsNullOrWhiteSpace(l.Nota) Then
                        ' The product note is indented at x = 28 under its line, in a box up to
                        ' three small-font lines tall.
                        e.Graphics.DrawString("* " & l.Nota.Trim(), fSubLinea, Brushes.Black, New RectangleF(28, y, 240, fSubLinea.Height * 3), fmtLinea)
                        Dim hNotaPx As Single = e.Graphics.MeasureString("* " & l.Nota.Trim(), fSubLinea, 240).Height
                        y += CInt(Math.Max(fSubLinea.Height, hNotaPx)) + 4
                    End If
                Next
            End If
            ' Reads the note from the text box at print time. The comanda printed from
            ' ConfirmarVenta still sees it, because the box is cleared only afterwards.
            Dim notaTxt As String = TextoReal(TxtNota)
            If Not String.IsNullOrWhiteSpace(notaTxt) Then
                y += 10
                e.Graphics.DrawString("Nota: " & notaTxt, fFecha, Brushes.Black, 10, y)
                y += 22
            End If

            ' Bloque inferior grande con la modalidad, para distinguir de un vistazo a dónde va.
            Dim fModo As Font = New Font("Arial", 16, FontStyle.Bold)
            Dim fmtCentro As New StringFormat() With {.Alignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoClip}
            ' "Mesa N" → "MESA N", "Mostrador" → "MOSTRADOR"; cualquier otra modalidad → "LLEVAR".
            Dim modoTexto As String
            ' "Mesa 3" prints "MESA 3", "Mostrador" prints "MOSTRADOR", and every other mode,
            ' "Domicilio" included, prints "LLEVAR".
            If _modoServicio.StartsWith("Mesa", StringComparison.OrdinalIgnoreCase) Then
                modoTexto = _modoServicio.ToUpperInvariant()
            ElseIf _modoServicio.Equals("Mostrador", StringComparison.OrdinalIgnoreCase) Then
                modoTexto = "MOSTRADOR"
            Else
                modoTexto = "LLEVAR"
            End If
            y += 20
            e.Graphics.DrawString(modoTexto, fModo, Brushes.Black,
                                  New RectangleF(0, y, 280, fModo.Height), fmtCentro)
            y += 28
            ' Sello de ADICION.
            If _comandaEsAdicion Then
                e.Graphics.DrawString("ADICION", fModo, Brushes.Black,
                                      New RectangleF(0, y, 280, fModo.Height), fmtCentro)
                y += 28
            End If
            fTituloPedido.Dispose() : fFecha.Dispose() : fLista.Dispose()
            fTachada.Dispose() : fSubLinea.Dispose() : fModo.Dispose() : fmtCentro.Dispose()
            ' Always a single page, however many lines there are.
            e.HasMorePages = False
        Catch
        End Try
    End Sub

    ''' <summary> Imprime la factura con los datos congelados de la última venta. </summary>
    Private Sub ImprimirFactura()
        Try
            ' Does nothing until ConfirmarVenta has filled _factLineas.
            If _factLineas Is Nothing OrElse _factLineas.Count = 0 Then Exit Sub
            Using docFactura As New PrintDocument()
                If Not String.IsNullOrWhiteSpace(Variables_Generales.Impresora_Factura) Then
                    Try : docFactura.PrinterSettings.PrinterName = Variables_Generales.Impresora_Factura : Catch ex As NullReferenceException : End Try
                End If
                ' The sale is already stored when this runs, so a bad printer only shows a warning
                ' and the sale stays as it is.
                If Not docFactura.PrinterSettings.IsValid Then
                    MessageBox.Show($"La impresora de factura no es válida ({Variables_Generales.Impresora_Factura}). La venta SÍ quedó registrada; revisa Configuración → Impresión.",
                                    "Factura", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                AddHandler docFactura.PrintPage, AddressOf FacturaPrintPage
                docFactura.Print()
            End Using
        Catch ex As Exception
            MessageBox.Show("No se pudo imprimir la factura (la venta SÍ quedó registrada): " & ex.Message,
                            "Factura", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub FacturaPrintPage(sender As Object, e As PrintPageEventArgs)
        AjustarEscalaHoja(sender, e)
        Try
            Const anchoTicket As Integer = 280 ' ancho del ticket térmico en puntos
            Dim y As Integer = 8
            Dim fTitulo As Font = New Font("Arial", 12, FontStyle.Bold)
            Dim fCuerpo As Font = New Font("Arial", 9, FontStyle.Regular)
            Dim fItem As Font = New Font("Arial", 10, FontStyle.Regular)
            Dim fTotal As Font = New Font("Arial", 12, FontStyle.Bold)
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            Dim fmtCentro As New StringFormat() With {.Alignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoClip}

            ' Logo desde Logo_RutaLocal (si no hay, sigue sin logo).
            Try
                Dim rutaLogo As String = ConfigurationService.Instance.GetConfigValue("Logo_RutaLocal", "")
                If Not String.IsNullOrWhiteSpace(rutaLogo) AndAlso System.IO.File.Exists(rutaLogo) Then
                    Using logo As System.Drawing.Image = System.Drawing.Image.FromFile(rutaLogo)
                        Dim maxW As Integer = 120
                        Dim maxH As Integer = 90
                        ' The logo keeps its proportions inside 120×90. A 600×300 logo gives
                        ' min(0.2, 0.3) = 0.2, so it is drawn at 120×60 and centered at x = (280 -
                        ' 120) \ 2 = 80.
                        Dim factor As Double = Math.Min(maxW / logo.Width, maxH / logo.Height)
                        Dim lW As Integer = CInt(logo.Width * factor)
                        Dim lH As Integer = CInt(logo.Height * factor)
                        e.Graphics.DrawImage(logo, (anchoTicket - lW) \ 2, y, lW, lH)
                        y += lH + 6
                    End Using
                End If
            Catch
            End Try

            ' Encabezado: nombre, NIT, dirección, teléfono (si alguno está vacío se omite).
            If Not String.IsNullOrWhiteSpace(Variables_Generales.Nombre_Empresa) Then
                e.Graphics.DrawString(Variables_Generales.Nombre_Empresa.Trim(), fTitulo, Brushes.Black,
                                      New RectangleF(0, y, anchoTicket, 24), fmtCentro)
                y += 24
            End If
            If Not String.IsNullOrWhiteSpace(Variables_Generales.Nit_Empresa) Then
                e.Graphics.DrawString("NIT: " & Variables_Generales.Nit_Empresa.Trim(), fCuerpo, Brushes.Black,
                                      New RectangleF(0, y, anchoTicket, 16), fmtCentro)
                y += 16
            End If
            If Not String.IsNullOrWhiteSpace(Variables_Generales.Direccion_Empresa) Then
                e.Graphics.DrawString(Variables_Generales.Direccion_Empresa.Trim(), fCuerpo, Brushes.Black,
                                      New RectangleF(0, y, anchoTicket, 16), fmtCentro)
                y += 16
            End If
            If Not String.IsNullOrWhiteSpace(Variables_Generales.Telefono) Then
                e.Graphics.DrawString(Variables_Generales.Telefono.Trim(), fCuerpo, Brushes.Black,
                                      New RectangleF(0, y, anchoTicket, 16), fmtCentro)
                y += 16
            End If

            ' Separador
            y += 4
            e.Graphics.DrawString(New String("-"c, 40), fCuerpo, Brushes.Black, 8, y)
            y += 16
            ' The invoice number comes from the service in ConfirmarVenta, not from the sale ID.
            e.Graphics.DrawString($"Factura #{_factNumeroFactura}", fCuerpo, Brushes.Black, 8, y)
            y += 15
            ' The time printed is the moment of printing, not a value stored with the sale.
            e.Graphics.DrawString(Date.Now.ToString("yyyy-MM-dd HH:mm"), fCuerpo, Brushes.Black, 8, y)
            y += 18
            e.Graphics.DrawString(New String("-"c, 40), fCuerpo, Brushes.Black, 8, y)
            y += 16

            ' Datos del cliente (solo si alguno tiene contenido).
            If _factClienteNombre <> "" OrElse _factClienteTelefono <> "" OrElse _factClienteDireccion <> "" Then
                ' The checks for "" work because ConfirmarVenta trims all three client fields and
                ' uses "" when a value is missing.
                Dim fDatos As New Font("Arial", 10, FontStyle.Bold)
                e.Graphics.DrawString("Datos Cliente:", fDatos, Brushes.Black, 8, y)
                y += 15
                If _factClienteNombre <> "" Then
                    e.Graphics.DrawString("Nombre: " & _factClienteNombre, fCuerpo, Brushes.Black, 8, y)
                    y += 15
                End If
                If _factClienteTelefono <> "" Then
                    e.Graphics.DrawString("Teléfono: " & _factClienteTelefono, fCuerpo, Brushes.Black, 8, y)
                    y += 15
                End If
                If _factClienteDireccion <> "" Then
                    ' The address wraps to at most two lines of body text, and y moves by the
                    ' measured height under the same cap.
                    Dim rectDir As New RectangleF(8, y, anchoTicket - 16, fCuerpo.Height * 2)
                    e.Graphics.DrawString("Dirección: " & _factClienteDireccion, fCuerpo, Brushes.Black, rectDir, New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.LineLimit))
                    Dim hDirPx As Single = Math.Min(e.Graphics.MeasureString("Dirección: " & _factClienteDireccion, fCuerpo, anchoTicket - 16).Height, fCuerpo.Height * 2)
                    y += CInt(Math.Ceiling(hDirPx)) + 2
                End If
                e.Graphics.DrawString(New String("-"c, 40), fCuerpo, Brushes.Black, 8, y)
                y += 16
            End If

            ' Items: nombre a la izquierda, total de la línea a la derecha.
            If _factLineas IsNot Nothing Then
                For Each l In _factLineas
                    ' Each line prints "quantity x name" at the left and its total right-aligned
                    ' at x = 280 - width - 8.
                    e.Graphics.DrawString($"{l.Cantidad:0.##} x {l.Nombre}", fItem, Brushes.Black, 8, y)
                    Dim totTxt As String = MonedaCO(l.Total)
                    Dim anchoTotPx As Single = e.Graphics.MeasureString(totTxt, fItem).Width
                    e.Graphics.DrawString(totTxt, fItem, Brushes.Black, anchoTicket - anchoTotPx - 8, y)
                    y += 18
                Next
            End If

            ' Totales
            y += 2
            e.Graphics.DrawString(New String("-"c, 40), fCuerpo, Brushes.Black, 8, y)
            y += 18
            ' TOTAL already includes the tip. The tip is printed below it as "Propina incluida"
            ' only when it is above zero.
            DibujarParDerecha(e.Graphics, "TOTAL:", MonedaCO(_factTotal), fTotal, anchoTicket, y)
            y += 24

            If _factPropina > 0 Then
                DibujarParDerecha(e.Graphics, "Propina incluida:", MonedaCO(_factPropina), fCuerpo, anchoTicket, y)
                y += 16
            End If

            ' Shows "Múltiple" when more than one payment row was recorded, otherwise the method
            ' name. A credit sale prints its method name with no payment rows.
            e.Graphics.DrawString("Pago: " & _factMedio, fCuerpo, Brushes.Black, 8, y)
            y += 16
            ' Received and change are printed only for a cash-type method. Split payments with a
            ' cash part show neither.
            If _factEsEfectivo Then
                DibujarParDerecha(e.Graphics, "Recibido:", MonedaCO(_factRecibido), fCuerpo, anchoTicket, y)
                y += 16
                DibujarParDerecha(e.Graphics, "Cambio:", MonedaCO(_factCambio), fCuerpo, anchoTicket, y)
                y += 16
            End If

            ' Pie de página
            y += 8
            e.Graphics.DrawString("¡Gracias por su compra!", fCuerpo, Brushes.Black,
                                  New RectangleF(0, y, anchoTicket, 18), fmtCentro)

            e.HasMorePages = False
        Catch
        End Try
    End Sub

    Private Shared Sub DibujarParDerecha(g As Graphics, etiqueta As String, valor As String, f As Font, ancho As Integer, y As Integer)
        ' The label goes at x = 8 and the value is right-aligned. With ancho 280 and a value 60
        ' wide, the value starts at 280 - 60 - 8 = 212.
        g.DrawString(etiqueta, f, Brushes.Black, 8, y)
        Dim w As Single = g.MeasureString(valor, f).Width
        g.DrawString(valor, f, Brushes.Black, ancho - w - 8, y)
    End Sub

    ' Resaltado temporal de la última fila agregada.
    Private WithEvents TimerHighlight As System.Windows.Forms.Timer
    ''' <summary>
    ''' Index of the highlighted row, or -1 when no highlight is pending.
    ''' </summary>
    Private _filaResaltada As Integer = -1

    Private Sub ResaltarFila(fila As Integer)
        ' Out-of-range rows are ignored, for example when the grid was rebuilt with fewer rows.
        If fila < 0 OrElse fila >= GridPedido.Rows.Count Then Exit Sub
        _filaResaltada = fila
        GridPedido.Rows(fila).DefaultCellStyle.BackColor = ClrHighlight
        GridPedido.CurrentCell = GridPedido.Rows(fila).Cells(0)
        ' Created the first time it is needed. Because the field is WithEvents, assigning it
        ' connects TimerHighlight_Tick automatically.
        If TimerHighlight Is Nothing Then TimerHighlight = New System.Windows.Forms.Timer() With {.Interval = 1000}
        TimerHighlight.Stop()
        ' Stop followed by Start restarts the one-second countdown, so rapid scans keep the newest
        ' row lit for a full second.
        TimerHighlight.Start()
    End Sub

    Private Sub TimerHighlight_Tick(sender As Object, e As EventArgs) Handles TimerHighlight.Tick
        TimerHighlight.Stop()
        ' The stored index is checked again, because the grid may have shrunk during the second.
        If _filaResaltada >= 0 AndAlso _filaResaltada < GridPedido.Rows.Count Then
            GridPedido.Rows(_filaResaltada).DefaultCellStyle.BackColor = Color.Empty
        End If
        _filaResaltada = -1
    End Sub

    Private Sub EliminarLineaSeleccionada()
        Dim fila As Integer = FilaSeleccionada()
        If fila < 0 Then Exit Sub
        ' Removing the last line of a table order also deletes the stored order. Otherwise only
        ' the screen list changes here; a stored order is updated the next time it is saved.
        _lineas.RemoveAt(fila)
        ' An empty table order also deletes the stored order right away, even if the removed line
        ' had already been sent to the kitchen.
        If _lineas.Count = 0 AndAlso _mesaNumero IsNot Nothing Then VentaV15Service.EliminarPedidoMesa(_mesaNumero.Value)
        RefrescarGrid()
    End Sub

    ' "Eliminar todo":
    '   * Si ninguna línea se envió a cocina → confirma y borra.
    '   * Si alguna ya se imprimió → pide un motivo (mínimo 5 caracteres) que queda registrado
    '     al cerrar las comandas abiertas.
    ' En mesa borra el pedido guardado; en caja cancela el pedido abierto.
    Private Sub EliminarTodoPedido()
        If _lineas.Count = 0 Then Exit Sub
        Dim haYaImpresas As Boolean = _lineas.Any(Function(l) Not String.IsNullOrEmpty(l.ImpresoAt))
        If haYaImpresas Then
            Dim motivo As String = InputBox(
                "Estas líneas YA se enviaron a cocina." & vbCrLf &
                "Motivo de la eliminación (obligatorio, mínimo 5 caracteres):",
                "Eliminar todo")
            ' Cancel or a blank reason stops quietly. A reason such as "abc" is rejected with a
            ' warning.
            If String.IsNullOrWhiteSpace(motivo) Then Exit Sub
            If motivo.Trim().Length < 5 Then
                MessageBox.Show("El motivo debe tener al menos 5 caracteres.",
                                "Eliminar todo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Sends the table number and this session's log IDs to the service together with the
            ' trimmed reason.
            VentaV15Service.EliminarComandaLogsAbiertas(_mesaNumero, _comandaLogIds, motivo.Trim(), UsuarioIdActual())
        Else
            If MessageBox.Show("¿Eliminar todas las líneas?", "Venta",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If
        ' Si es Mesa: borrar también el pedido guardado para que no reaparezca al reabrir.
        If _mesaNumero IsNot Nothing Then
            VentaV15Service.EliminarPedidoMesa(_mesaNumero.Value)
        Else
            ' "cancelado" closes the open counter order, so it is not restored the next time the
            ' screen opens.
            VentaV15Service.CerrarPedidoCaja("cancelado") ' Caja: descarta el pedido abierto.
        End If
        ' The logs were already handled above, so their IDs are dropped before the list is
        ' emptied.
        _comandaLogIds.Clear()
        _lineas.Clear()
        RefrescarGrid()
    End Sub

    Private Function FilaSeleccionada() As Integer
        ' Returns -1 when there is no current row or the grid is out of step with the list.
        If GridPedido.CurrentRow Is Nothing Then Return -1
        Dim fila As Integer = GridPedido.CurrentRow.Index
        If fila < 0 OrElse fila >= _lineas.Count Then Return -1
        Return fila
    End Function

    ' El total cobrado = subtotal + propina.
    Private Function SubtotalActual() As Decimal
        Dim sub1 As Decimal = 0D
        For Each l In _lineas
            ' Adds each line's Total as the line itself reports it.
            sub1 += l.Total
        Next
        Return sub1
    End Function

    Private Function PropinaActual() As Decimal
        ' A hidden tip panel forces a zero tip, even if the box still holds an amount.
        If Not PanelPropina.Visible Then Return 0D
        Return ParseMonto(TxtPropina.Text) ' editable: manda este valor
    End Function

    Private Function TotalActual() As Decimal
        ' Tip included, so "Exacto", the split check and the cash check all compare against
        ' subtotal plus tip.
        Return SubtotalActual() + PropinaActual()
    End Function

#End Region

#Region "Totales / Recibido / Cambio"

    Private Function RecibidoActual() As Decimal
        Return ParseMonto(TxtRecibido.Text)
    End Function

    Private Sub RecalcularTotales()
        LblSubtotalVal.Text = MonedaCO(SubtotalActual())
        LblTotalVal.Text = MonedaCO(TotalActual())
        Dim cambio As Decimal = RecibidoActual() - TotalActual()
        ' Change never shows below zero: receiving 50.000 on a total of 63.000 shows "$ 0".
        LblCambioVal.Text = MonedaCO(Math.Max(cambio, 0D))
    End Sub

    ''' <summary>
    ''' Guard flag against re-entry: setting the text inside its own TextChanged would otherwise run
    ''' the reformatting again.
    ''' </summary>
    Private _formateandoRecibido As Boolean = False

    Private Sub SetRecibido(monto As Decimal)
        _formateandoRecibido = True
        ' Negative amounts are shown as "$ 0".
        TxtRecibido.Text = MonedaCO(Math.Max(monto, 0D))
        TxtRecibido.SelectionStart = TxtRecibido.Text.Length
        _formateandoRecibido = False
        RecalcularTotales()
    End Sub

    Private Sub TxtRecibido_TextChanged(sender As Object, e As EventArgs)
        If _formateandoRecibido Then Exit Sub
        _formateandoRecibido = True
        ' Every keystroke is reformatted and the caret is moved to the end. Typing 5 after "$
        ' 12.000" gives "$ 12.0005", which reads as 120005 and shows "$ 120.005". Backspace then
        ' goes back to "$ 12.000".
        Dim v As Decimal = ParseMonto(TxtRecibido.Text)
        TxtRecibido.Text = MonedaCO(v)
        TxtRecibido.SelectionStart = TxtRecibido.Text.Length
        _formateandoRecibido = False
        RecalcularTotales()
    End Sub

#End Region

#Region "Pago (métodos + pago múltiple)"

    ''' <summary> Carga los métodos de pago activos en el combo, más la entrada de administración. </summary>
    Private Sub CargarMetodosPago()
        CmbMetodo.Items.Clear()
        For Each mp In VentaV15Service.ListarMetodosPago()
            CmbMetodo.Items.Add(mp)
        Next
        ' The trailing plain string is the administration entry. Being a string is what the
        ' selection handler checks for.
        CmbMetodo.Items.Add("⚙  Administrar métodos…")
        ' Selecting index 0 raises SelectedIndexChanged, which sets the multiple and credit panels
        ' for the first method.
        If CmbMetodo.Items.Count > 0 Then CmbMetodo.SelectedIndex = 0
    End Sub

    Private Sub CmbMetodo_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The only string item is the administration entry. Picking it shows a notice and jumps
        ' back to the first item, which runs this handler again with that item.
        If TypeOf CmbMetodo.SelectedItem Is String Then
            ' "Administrar métodos…": mensaje informativo y vuelve al primer método.
            MessageBox.Show("La administración de métodos de pago llega en la fase de Configuración (F3)." & vbCrLf &
                            "Tabla lista: metodos_pago (agregar/desactivar sin tocar código).",
                            "Métodos de pago", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If CmbMetodo.Items.Count > 0 Then CmbMetodo.SelectedIndex = 0
            Exit Sub
        End If
        Dim mp As VentaV15Service.MetodoPago = TryCast(CmbMetodo.SelectedItem, VentaV15Service.MetodoPago)
        ' Under Option Compare Text the type test ignores case, so "Multiple" also shows the split
        ' panel.
        PanelMultiple.Visible = (mp IsNot Nothing AndAlso mp.Tipo = "multiple")
        ' Crédito: se muestra el cliente al que se le carga la deuda (se refresca al abrir el panel).
        Dim esCredito As Boolean = (mp IsNot Nothing AndAlso mp.Tipo = "credito")
        If PanelCredito IsNot Nothing Then
            ' The client label is refreshed only when the credit panel is about to appear.
            ' AplicarClienteVenta refreshes it after that.
            If esCredito AndAlso Not PanelCredito.Visible Then CargarClientesCredito()
            PanelCredito.Visible = esCredito
        End If
    End Sub

    ''' <summary> Construye el área de crédito: aviso de a quién se carga la deuda (el cliente
    ''' elegido para la venta). </summary>
    Private Sub ConstruirPanelCredito()
        Dim tl As New TableLayoutPanel() With {.ColumnCount = 2, .RowCount = 1,
            .AutoSize = True, .Dock = DockStyle.Top, .BackColor = ClrCard, .Margin = New Padding(0)}
        tl.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        tl.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tl.Controls.Add(New Label() With {.Text = "Deuda a:",
            .Font = New Font("Segoe UI", 9.0!), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Margin = New Padding(0, 8, 8, 0)}, 0, 0)
        ' This starting text is also what CargarClientesCredito shows again when no client is
        ' chosen.
        LblClienteCredito = New Label() With {.Text = "(elige el cliente con el botón + de arriba)",
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold), .ForeColor = ClrNavy,
            .AutoSize = True, .Margin = New Padding(0, 8, 4, 4)}
        tl.Controls.Add(LblClienteCredito, 1, 0)
        PanelCredito = New Panel() With {.AutoSize = True, .Dock = DockStyle.Top,
            .Visible = False, .BackColor = ClrCard, .Margin = New Padding(0)}
        PanelCredito.Controls.Add(tl)
    End Sub

    ''' <summary> Dibuja una cruz centrada en el botón de buscar cliente, con el color de texto
    ''' del botón. </summary>
    Private Shared Sub DibujarCruzCentrada(sender As Object, e As PaintEventArgs)
        Try
            Dim btn = TryCast(sender, Button) : If btn Is Nothing Then Exit Sub
            Dim w As Integer = btn.ClientSize.Width
            Dim h As Integer = btn.ClientSize.Height
            If w <= 2 OrElse h <= 2 Then Exit Sub

            ' Brazos al 28% del lado menor; grosor al 12%.
            Dim lado As Integer = Math.Min(w, h)
            ' The sizes scale with the button. For a 24-pixel square: arm = CInt(6.72) = 7 and
            ' thickness = CInt(2.88) = 3, so the horizontal bar spans x 5 to 19 at y 11 to 14
            ' around the center at 12.
            Dim brazoLongitud As Integer = Math.Max(3, CInt(lado * 0.28))
            Dim brazoGrosor As Integer = Math.Max(2, CInt(lado * 0.12))
            Dim centroX As Integer = w \ 2
            Dim centroY As Integer = h \ 2

            Using brush As New SolidBrush(btn.ForeColor)
                ' Barra horizontal
                e.Graphics.FillRectangle(brush,
                    centroX - brazoLongitud,
                    centroY - brazoGrosor \ 2,
                    brazoLongitud * 2,
                    brazoGrosor)
                ' Barra vertical
                e.Graphics.FillRectangle(brush,
                    centroX - brazoGrosor \ 2,
                    centroY - brazoLongitud,
                    brazoGrosor,
                    brazoLongitud * 2)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary> Ubica el botón de buscar cliente junto al borde derecho del TextBox de cliente,
    ''' cuadrado y con la altura del textbox. </summary>
    Private Sub SincronizarBotonCliente()
        Try
            ' The guards cover calls from resize events before the handles exist, and late calls
            ' after disposal. Errors are ignored.
            If BtnClienteBuscar Is Nothing OrElse TxtCliente Is Nothing OrElse PanelCliente Is Nothing Then Exit Sub
            If BtnClienteBuscar.IsDisposed OrElse TxtCliente.IsDisposed OrElse PanelCliente.IsDisposed Then Exit Sub
            If Not TxtCliente.IsHandleCreated OrElse TxtCliente.Height <= 0 Then Exit Sub
            ' Posición en el panel a partir de las coordenadas de pantalla del TextBox.
            Dim ubicacion = PanelCliente.PointToClient(TxtCliente.PointToScreen(Point.Empty))
            Dim lado As Integer = TxtCliente.Height
            BtnClienteBuscar.Size = New Size(lado, lado)
            ' The button is square with the text box's height and sits 4 pixels to the right of
            ' it.
            BtnClienteBuscar.Location = New Point(ubicacion.X + TxtCliente.Width + 4, ubicacion.Y)
            BtnClienteBuscar.BringToFront()
            BtnClienteBuscar.Invalidate()
        Catch
        End Try
    End Sub

    ''' <summary> Refresca el aviso de a quién se cargaría la deuda si el método es "Crédito". </summary>
    Private Sub CargarClientesCredito()
        If LblClienteCredito Is Nothing Then Exit Sub
        ' Shows the typed client name, or "Cliente #id" when the name box is empty.
        If _clienteVentaId.HasValue AndAlso _clienteVentaId.Value > 0 Then
            Dim etiqueta As String = If(TxtCliente IsNot Nothing, TextoReal(TxtCliente).Trim(), "")
            LblClienteCredito.Text = If(etiqueta <> "", etiqueta, $"Cliente #{_clienteVentaId.Value}")
            LblClienteCredito.ForeColor = ClrNavy
        Else
            LblClienteCredito.Text = "(elige el cliente con el botón + de arriba)"
            LblClienteCredito.ForeColor = ClrSubTexto
        End If
    End Sub

    ''' <summary> ID del cliente elegido — 0 si ninguno. </summary>
    Private Function ClienteCreditoSeleccionadoId() As Integer
        ' Returns 0 when no client has been chosen.
        If Not _clienteVentaId.HasValue Then Return 0
        Return _clienteVentaId.Value
    End Function

    Private Sub OnBuscarClienteClick(sender As Object, e As EventArgs)
        Try
            ' Opens the client dialog as a modal window. Only an OK result with a chosen client
            ' changes the sale, and errors are ignored.
            Using f As New FrmClientesV15(True)
                If f.ShowDialog(Me) = DialogResult.OK AndAlso f.ClienteSeleccionado IsNot Nothing Then
                    AplicarClienteVenta(f.ClienteSeleccionado)
                End If
            End Using
        Catch
        End Try
    End Sub

    ''' <summary> Búsqueda rápida por teléfono: si el cliente existe, se aplica a la venta. </summary>
    Private Sub BuscarClientePorTelefonoVenta()
        Try
            Dim telefono As String = TextoReal(TxtTelefono).Trim()
            ' Fewer than five characters never reaches the service, so partial typing does not
            ' trigger lookups.
            If telefono.Length < 5 Then Exit Sub ' muy corto: no busca
            Dim hallado As VentaV15Service.ClienteItem = VentaV15Service.BuscarClientePorTelefono(telefono)
            ' Nothing changes when no client matches. A number that is not found is handled later
            ' by the quick capture in ConfirmarVenta.
            If hallado IsNot Nothing Then AplicarClienteVenta(hallado)
        Catch
        End Try
    End Sub

    ''' <summary> Deja el ID del cliente en la venta y llena sus datos (nombre siempre; teléfono;
    ''' la dirección solo si el domicilio está visible y vacío). </summary>
    Private Sub AplicarClienteVenta(c As VentaV15Service.ClienteItem)
        ' Clients with an Id of zero or less are ignored, so _clienteVentaId always holds a
        ' positive Id or Nothing.
        If c Is Nothing OrElse c.Id <= 0 Then Exit Sub
        _clienteVentaId = c.Id
        ' The fore color is set because the phone box may still show its grey placeholder style.
        TxtCliente.Text = If(c.Nombre, "") : TxtCliente.ForeColor = ClrNavy
        If Not String.IsNullOrWhiteSpace(c.Telefono) Then
            TxtTelefono.Text = c.Telefono : TxtTelefono.ForeColor = ClrNavy
        End If
        ' The address is filled only when the delivery panel is visible and empty, so an address
        ' the cashier typed is never replaced.
        If PanelDomicilio IsNot Nothing AndAlso PanelDomicilio.Visible AndAlso
           Not String.IsNullOrWhiteSpace(c.Direccion) AndAlso TextoReal(TxtDireccion).Trim() = "" Then
            TxtDireccion.Text = c.Direccion : TxtDireccion.ForeColor = ClrNavy
        End If
        CargarClientesCredito()
    End Sub

    ' Montos con separador de miles es-CO y sin decimales.
    Private Shared Function MonedaCO(m As Decimal) As String
        ' N0 with es-CO: 1234567.6 shows as "$ 1.234.568", with no decimals.
        Return "$ " & m.ToString("N0", CultCO)
    End Function

    Private Shared Function ParseMonto(s As String) As Decimal
        Dim dec As Decimal
        ' Removes "$", dots and commas, so "$ 12.500" and "12500" both give 12500. Negative or
        ' unreadable input gives 0. Because commas are removed too, "12,5" becomes 125.
        If Decimal.TryParse((If(s, "")).Replace("$", "").Replace(".", "").Replace(",", "").Trim(), dec) AndAlso dec >= 0 Then
            Return dec
        End If
        Return 0D
    End Function

    ''' <summary> Máscara es-CO: al entrar muestra el número crudo seleccionado; al salir lo
    ''' formatea con miles. </summary>
    Private Sub AplicarMascaraMiles(txt As TextBox)
        AddHandler txt.Enter, Sub(s, ev)
                                  ' On entering, the box shows bare digits such as "12500", fully
                                  ' selected so typing replaces them.
                                  txt.Text = ParseMonto(txt.Text).ToString(CultCO)
                                  txt.SelectAll()
                              End Sub
        AddHandler txt.Leave, Sub(s, ev)
                                  ' On leaving, the box is reformatted, for example to "$ 12.500".
                                  txt.Text = MonedaCO(ParseMonto(txt.Text))
                              End Sub
    End Sub

#End Region

#Region "ConfirmarVenta (F2)"

    Private Sub ConfirmarVenta()
        If _lineas.Count = 0 Then
            MessageBox.Show("No hay líneas en el pedido.", "Venta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Only MetodoPago objects count. The administration string entry gives Nothing here and
        ' stops the sale.
        Dim mp As VentaV15Service.MetodoPago = TryCast(CmbMetodo.SelectedItem, VentaV15Service.MetodoPago)
        If mp Is Nothing Then
            MessageBox.Show("Selecciona el método de pago (F4).", "Venta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim total As Decimal = TotalActual()
        Dim pagos As New List(Of VentaV15Service.PagoVenta)

        ' Venta a crédito: no hay cobro — la deuda queda al cliente elegido, que es indispensable.
        Dim esCredito As Boolean = (mp.Tipo = "credito")
        Dim clienteId As Integer? = _clienteVentaId
        ' Select Case on strings follows Option Compare Text, so a type of "Efectivo" still
        ' matches the "efectivo" case.
        Select Case mp.Tipo
            Case "credito"
                ' Credit records no payment rows and requires a chosen client.
                Dim idClienteCredito As Integer = ClienteCreditoSeleccionadoId()
                If idClienteCredito <= 0 AndAlso _clienteVentaId.HasValue Then
                    idClienteCredito = _clienteVentaId.Value
                End If
                If idClienteCredito <= 0 Then
                    MessageBox.Show("Para vender a CRÉDITO selecciona el cliente (o créalo con el botón +)." & vbCrLf &
                                    "La deuda queda a su nombre y se cobra desde Créditos.",
                                    "Venta a crédito", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                clienteId = idClienteCredito
            Case "multiple"
                Dim efe As Decimal = ParseMonto(TxtMultiEfectivo.Text)
                Dim tra As Decimal = ParseMonto(TxtMultiTransfer.Text)
                ' Both sides are rounded to whole pesos. On a total of 45.000, 20.000 cash plus
                ' 25.000 transfer passes and 20.000 plus 24.999 fails. A part that is zero is not
                ' recorded as a payment.
                If Math.Round(efe + tra, 0) <> Math.Round(total, 0) Then
                    MessageBox.Show($"El split no cuadra: Efectivo + Transferencia debe sumar {MonedaCO(total)}.",
                                    "Pago múltiple", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If efe > 0 Then pagos.Add(New VentaV15Service.PagoVenta() With {.Medio = "Efectivo", .Monto = efe})
                If tra > 0 Then pagos.Add(New VentaV15Service.PagoVenta() With {.Medio = "Transferencia", .Monto = tra})
            Case "efectivo"
                ' An empty received amount counts as exact payment: it is set to the total before
                ' the comparison, so the change ends at zero.
                If RecibidoActual() = 0 Then SetRecibido(total)
                If RecibidoActual() < total Then
                    MessageBox.Show("El efectivo recibido es menor que el total.", "Venta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The recorded cash payment is the total, not the amount handed over. The
                ' difference is only change.
                pagos.Add(New VentaV15Service.PagoVenta() With {.Medio = mp.Nombre, .Monto = total})
            Case Else
                ' Any other method type records one payment row for the full total.
                pagos.Add(New VentaV15Service.PagoVenta() With {.Medio = mp.Nombre, .Monto = total})
        End Select

        ' Cliente opcional: si la venta no tiene cliente identificado y hay teléfono, se registra
        ' al vuelo y el ID queda en la venta. Un fallo aquí nunca bloquea la venta.
        If Not clienteId.HasValue Then
            Try
                ' A phone of at least five characters with no identified client registers the
                ' client on the fly. Errors are ignored so the sale goes on.
                Dim tel As String = TextoReal(TxtTelefono).Trim()
                If tel.Length >= 5 Then
                    ' The client box has no placeholder, so its raw text is used directly.
                    Dim dato As String = TxtCliente.Text.Trim()
                    Dim dir As String = If(PanelDomicilio IsNot Nothing AndAlso PanelDomicilio.Visible,
                        TextoReal(TxtDireccion).Trim(), "")
                    Dim idNuevo As Integer = VentaV15Service.CapturaRapidaCliente(dato, tel, dir)
                    If idNuevo > 0 Then clienteId = idNuevo : _clienteVentaId = idNuevo
                End If
            Catch
            End Try
        End If

        ' Same mode rule as the comanda log: lowercase, and "mesa…" becomes "mesa".
        Dim modoDb As String = _modoServicio.ToLowerInvariant()
        If modoDb.StartsWith("mesa") Then modoDb = "mesa"
        ' Receives the current line list, tip, note, mode, table, client and user. Zero means
        ' nothing was stored, and the order stays on screen for another try.
        Dim ventaId As Integer = VentaV15Service.RegistrarVenta(
            _lineas, pagos, PropinaActual(), TextoReal(TxtNota), modoDb, _mesaNumero, clienteId, UsuarioIdActual(), esCredito)
        If ventaId = 0 Then
            MessageBox.Show("No se pudo registrar la venta (rollback total, nada quedó a medias). Revisa el log.",
                            "Venta", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Se congelan los datos de la venta antes de imprimir y limpiar la pantalla.
        Dim efectivoRecibidoV As Decimal = Math.Max(RecibidoActual() - total, 0D)
        ' ToList makes a separate list, so clearing _lineas later does not empty the receipt
        ' lines.
        _factLineas = _lineas.ToList()
        _factVentaId = ventaId
        _factNumeroFactura = VentaV15Service.NumeroFacturaDeVenta(ventaId)
        _factSubtotal = SubtotalActual()
        _factPropina = PropinaActual()
        _factTotal = total
        _factMedio = If(pagos.Count > 1, "Múltiple", mp.Nombre)
        _factEsEfectivo = (mp.Tipo = "efectivo")
        _factRecibido = RecibidoActual()
        _factCambio = efectivoRecibidoV
        _factClienteNombre = TextoReal(TxtCliente).Trim()
        _factClienteTelefono = TextoReal(TxtTelefono).Trim()
        _factClienteDireccion = If(TxtDireccion IsNot Nothing, TextoReal(TxtDireccion).Trim(), "")
        ' A missing name or phone is filled from the stored client. The address is filled only in
        ' "Domicilio" mode.
        If _clienteVentaId.HasValue AndAlso _clienteVentaId.Value > 0 AndAlso
           (_factClienteNombre = "" OrElse _factClienteTelefono = "" OrElse _factClienteDireccion = "") Then
            Try
                Dim c = VentaV15Service.BuscarClientePorId(_clienteVentaId.Value)
                If c IsNot Nothing Then
                    If _factClienteNombre = "" Then _factClienteNombre = (If(c.Nombre, "")).Trim()
                    If _factClienteTelefono = "" Then _factClienteTelefono = (If(c.Telefono, "")).Trim()
                    If _factClienteDireccion = "" AndAlso _modoServicio.Equals("Domicilio", StringComparison.OrdinalIgnoreCase) Then _factClienteDireccion = (If(c.Direccion, "")).Trim()
                End If
            Catch
            End Try
        End If

        ' El cajón se abre solo si hubo cobro en efectivo y el equipo no es auxiliar.
        Dim cobroEnEfectivo As Boolean = mp.Tipo = "efectivo" OrElse
            pagos.Any(Function(p) String.Equals(p.Medio, "Efectivo", StringComparison.OrdinalIgnoreCase))
        ' The cash drawer opens for a cash-type method or for a split with a cash part, but not on
        ' a machine whose Pc_Auxiliar setting is "Si".
        Dim abrirCajon As Boolean = cobroEnEfectivo AndAlso
            Not String.Equals(Variables_Generales.Pc_Auxiliar, "Si", StringComparison.OrdinalIgnoreCase)
        ' Impresión según los checks Factura / Orden (la orden solo si hay líneas sin enviar).
        _confirmada = True
        ' _confirmada is already True here, so the GuardarPedidoMesaSiPendiente call inside
        ' ImprimirComanda does nothing; the sale is already stored. Printing errors are ignored.
        Try
            If ChkFactura IsNot Nothing AndAlso ChkFactura.Checked Then ImprimirFactura()
            ' Prints through the "+" path, so only unsent lines go out, and any new log ID is
            ' added before the linking below.
            If ChkOrden IsNot Nothing AndAlso ChkOrden.Checked AndAlso _lineas.Any(Function(l) String.IsNullOrEmpty(l.ImpresoAt)) Then
                ImprimirComanda(soloNuevas:=True)
            End If
            If abrirCajon Then Funciones_Alternas.Abrir_Cajon()
        Catch
        End Try
        ' Los registros de comanda de esta sesión quedan vinculados a la venta.
        VentaV15Service.VincularComandaLogsAVenta(ventaId, _mesaNumero, _comandaLogIds)
        ' Cleared after linking so the next counter sale on this screen starts with no log IDs.
        _comandaLogIds.Clear()
        ' El pedido de caja se cierra al cobrar.
        If _mesaNumero Is Nothing AndAlso Not VentaV15Service.CerrarPedidoCaja("cobrado") Then
            MessageBox.Show("La venta quedó registrada, pero no se pudo cerrar el pedido de caja: puede volver a cargarse al abrir la caja.",
                            "Venta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ' The success message always shows the invoice number and total, and adds the change for a
        ' cash-type method when change is due.
        Dim txt As String = $"Factura #{_factNumeroFactura} registrada por {MonedaCO(total)}."
        If mp.Tipo = "efectivo" AndAlso efectivoRecibidoV > 0 Then
            txt &= vbCrLf & $"CAMBIO: {MonedaCO(efectivoRecibidoV)}"
        End If
        MessageBox.Show(txt, "Venta confirmada", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The list is emptied before the table branch closes, so FormClosing finds nothing to
        ' save.
        _lineas.Clear()
        ' Venta de mesa: se cierra y vuelve a Pedidos. Venta de caja: se limpia la pantalla.
        If _mesaNumero IsNot Nothing Then
            ' Close raises FormClosing, where GuardarPedidoMesaSiPendiente stops right away
            ' because _confirmada is True.
            Close()
        Else
            RefrescarGrid()
            ' "0" goes through TxtRecibido_TextChanged and shows as "$ 0". The payment method and
            ' service mode stay as they were for the next sale.
            TxtRecibido.Text = "0"
            TxtPropina.Text = "0"
            TxtNota.Text = ""
            If TxtDireccion IsNot Nothing Then TxtDireccion.Clear()
            _clienteVentaId = Nothing
            If TxtCliente IsNot Nothing Then TxtCliente.Clear()
            If TxtTelefono IsNot Nothing Then
                TxtTelefono.Text = ""
                ' The phone box gets its placeholder back only if it does not have focus.
                SetPlaceholderVisual(TxtTelefono)
            End If
            ' Reset so that the next counter order can be saved again.
            _confirmada = False
            If PanelBarcode.Visible Then
                TxtBarcode.Focus()
            Else
                TxtBuscar.Focus()
            End If
        End If
    End Sub

    ''' <summary> Si el TextBox quedó vacío y sin foco, reinserta el placeholder visual. </summary>
    Private Shared Sub SetPlaceholderVisual(txt As TextBox)
        Dim ph As String = TryCast(txt.Tag, String)
        ' Applies only to boxes whose Tag holds a placeholder, that are empty or whitespace, and
        ' that do not have focus.
        If Not String.IsNullOrEmpty(ph) AndAlso txt.Text.Trim().Length = 0 AndAlso Not txt.Focused Then
            txt.Text = ph
            txt.ForeColor = Color.FromArgb(160, 168, 175)
        End If
    End Sub

#End Region

#Region "Pedido de mesa y salida"

    ''' <summary> Persiste el pedido al cerrar esta instancia, salvo que se haya cobrado. En mesa
    ''' se guarda siempre; en caja solo si ya se envió algo a cocina. </summary>
    Private Sub GuardarPedidoMesaSiPendiente()
        Try
            ' Nothing is saved after a confirmed sale or when the list is empty, so an empty table
            ' list never overwrites a stored order here.
            If _confirmada OrElse _lineas.Count = 0 Then Exit Sub
            If _mesaNumero IsNot Nothing Then
                ' The note and service mode are stored with the lines, which Load later uses to
                ' restore the mode.
                If Not VentaV15Service.GuardarPedidoMesa(_mesaNumero.Value, _lineas, TextoReal(TxtNota), _modoServicio) Then
                    MessageBox.Show("No se pudo guardar el pedido de la mesa.", "Venta",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                ' A counter order is stored only when some line has a print time, so a counter
                ' order that was never sent is lost on close.
                If _lineas.Any(Function(l) Not String.IsNullOrEmpty(l.ImpresoAt)) Then
                    VentaV15Service.GuardarPedidoCaja(_lineas, TextoReal(TxtNota), _modoServicio)
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub FrmVentaV15_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Errors are ignored inside the call, so closing is never interrupted.
        GuardarPedidoMesaSiPendiente() ' silencioso: no se interrumpe el cierre
        _lineas.Clear()
    End Sub

    Private Sub CancelarVenta()
        ' Saves and then clears the list, so the FormClosing handler run by Close finds nothing
        ' left to save.
        GuardarPedidoMesaSiPendiente() ' la salida voluntaria sí guarda el pedido
        _lineas.Clear()
        Close()
    End Sub

#End Region

#Region "Teclado global (form) + autocompletar del buscador"

    ' F2 confirma, F4 abre el método de pago, Esc cierra el autocompletar o elimina la línea,
    ' ↑↓ cambian la cantidad de la fila seleccionada.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Runs before the focused control sees the key, so F2 confirms the sale and Esc acts even
        ' while typing in a text box.
        Select Case keyData
            Case Keys.F2 : ConfirmarVenta() : Return True
            ' F4 focuses the method combo and opens its drop-down list.
            Case Keys.F4 : CmbMetodo.Focus() : CmbMetodo.DroppedDown = True : Return True
            Case Keys.Escape
                ' Cierra el autocompletar si está abierto; si no, elimina la línea seleccionada.
                If _lstAutocomplete IsNot Nothing AndAlso _lstAutocomplete.Visible Then
                    _lstAutocomplete.Visible = False
                Else
                    ' With the list closed, Esc deletes the selected line even when focus is in a
                    ' text box. Returning True keeps the key from reaching the control.
                    If _lineas.Count > 0 Then EliminarLineaSeleccionada()
                End If
                Return True
            Case Keys.Up, Keys.Down
                ' Cantidad ± sobre la fila seleccionada del grid (si no está en un campo de texto).
                If Not TxtBuscar.Focused AndAlso Not TxtBarcode.Focused AndAlso Not NudCantidad.Focused AndAlso
                   Not TxtNota.Focused AndAlso Not TxtRecibido.Focused AndAlso Not TxtPropina.Focused AndAlso
                   Not TxtTelefono.Focused AndAlso Not TxtCliente.Focused AndAlso
                   Not TxtDireccion.Focused AndAlso
                   Not TxtMultiEfectivo.Focused AndAlso Not TxtMultiTransfer.Focused Then
                    ' The arrows act only outside the listed input fields. With the grid focused,
                    ' returning True makes them change the quantity instead of moving the
                    ' selection.
                    Dim fila As Integer = FilaSeleccionada()
                    If fila >= 0 Then
                        Dim d As Decimal = If(keyData = Keys.Up, 1D, -1D)
                        ' The quantity never drops below 1: Down on a quantity of 1 keeps 1.
                        _lineas(fila).Cantidad = Math.Max(1D, _lineas(fila).Cantidad + d)
                        RefrescarGrid()
                        ' The grid was rebuilt, so the same row is selected again for repeated
                        ' presses.
                        GridPedido.CurrentCell = GridPedido.Rows(fila).Cells(0)
                        Return True
                    End If
                End If
        End Select
        ' Keys not handled above, including arrows inside text fields, keep their normal behavior.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary> Sugerencias del autocompletar por nombre. El código de barras arma la línea en
    ''' TxtBarcode_KeyDown con su propio criterio. </summary>
    Private Sub ActualizarAutocomplete()
        Dim filtro As String = TextoReal(TxtBuscar)
        ' An empty search hides the list without querying the service.
        If filtro.Length = 0 Then
            _lstAutocomplete.Visible = False
            Exit Sub
        End If
        Dim prods As List(Of VentaV15Service.ProductoItem) = VentaV15Service.BuscarProductos(filtro, _categoriaSel, 8)
        _lstAutocomplete.BeginUpdate()
        _lstAutocomplete.Items.Clear()
        For Each p In prods
            _lstAutocomplete.Items.Add(New ItemAuto(p, $"{p.Nombre}   ·   {MonedaCO(p.Precio1)}"))
        Next
        _lstAutocomplete.EndUpdate()
        If _lstAutocomplete.Items.Count = 0 Then
            _lstAutocomplete.Visible = False
            Exit Sub
        End If
        ' The first suggestion is preselected, so Enter in the search box picks it right away.
        _lstAutocomplete.SelectedIndex = 0
        ' Posiciona la lista justo debajo del buscador (coords del form).
        _lstAutocomplete.Location = Me.PointToClient(TxtBuscar.PointToScreen(New Point(0, TxtBuscar.Height)))
        _lstAutocomplete.Width = TxtBuscar.Width
        ' The height fits one row more than the items, up to 240 pixels. With a 17-pixel item
        ' height and 8 items: 17 × 9 = 153.
        _lstAutocomplete.Height = Math.Min(_lstAutocomplete.ItemHeight * (_lstAutocomplete.Items.Count + 1), 240)
        _lstAutocomplete.Visible = True
        _lstAutocomplete.BringToFront()
    End Sub

    Private Sub SeleccionarDesdeAutocomplete()
        Dim it As ItemAuto = TryCast(_lstAutocomplete.SelectedItem, ItemAuto)
        ' The list is hidden before the product is selected. A click on empty space in the list
        ' only hides it.
        _lstAutocomplete.Visible = False
        If it IsNot Nothing Then SeleccionarProducto(it.Producto)
    End Sub

    Private Sub TxtBuscar_KeyDown(sender As Object, e As KeyEventArgs)
        ' While the list is open, the arrows move its highlight and Enter picks the highlighted
        ' item, instead of acting on the text box.
        If _lstAutocomplete IsNot Nothing AndAlso _lstAutocomplete.Visible Then
            Select Case e.KeyCode
                Case Keys.Down
                    e.Handled = True : e.SuppressKeyPress = True
                    If _lstAutocomplete.SelectedIndex < _lstAutocomplete.Items.Count - 1 Then _lstAutocomplete.SelectedIndex += 1
                    Exit Sub
                Case Keys.Up
                    e.Handled = True : e.SuppressKeyPress = True
                    If _lstAutocomplete.SelectedIndex > 0 Then _lstAutocomplete.SelectedIndex -= 1
                    Exit Sub
                Case Keys.Enter
                    e.Handled = True : e.SuppressKeyPress = True
                    SeleccionarDesdeAutocomplete()
                    Exit Sub
            End Select
        End If
        If e.KeyCode = Keys.Enter Then
            e.Handled = True : e.SuppressKeyPress = True
            ' With a product already selected, Enter adds it. That is the second Enter after
            ' picking a product from the catalog or list.
            If _productoSel IsNot Nothing Then
                AgregarLineaDesdeCinta()
            Else
                ' Asking for two results is enough to tell one match from many. Exactly one
                ' selects it, none beeps, and two or more do nothing so the cashier can keep
                ' typing.
                Dim prods = VentaV15Service.BuscarProductos(TextoReal(TxtBuscar), _categoriaSel, 2)
                If prods.Count = 1 Then
                    SeleccionarProducto(prods(0))
                ElseIf prods.Count = 0 Then
                    System.Media.SystemSounds.Beep.Play()
                End If
            End If
        End If
    End Sub

    Private Sub Cinta_KeyDown(sender As Object, e As KeyEventArgs)
        ' Enter in the quantity box or the level combo adds the line and sends focus back to the
        ' search box.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True : e.SuppressKeyPress = True
            AgregarLineaDesdeCinta()
        End If
    End Sub

    ''' <summary> Usuario de la sesión (o "Administrador" si no hay). </summary>
    Private Shared Function UsuarioActual() As String
        Try
            ' The user name is read on each call. Errors and an empty name both give
            ' "Administrador".
            If Not String.IsNullOrWhiteSpace(Variables_Generales.Usuario) Then Return Variables_Generales.Usuario
        Catch
        End Try
        Return "Administrador"
    End Function

    ''' <summary> ID del usuario de la sesión (0 si no se puede determinar). </summary>
    Private Shared Function UsuarioIdActual() As Integer
        Try
            ' Reads the "ID" column of the first permissions row. Any missing, unreadable or
            ' non-integer value gives 0, which is passed as the user to the service calls.
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso Variables_Generales.Usuario_Permisos.Rows.Count > 0 Then
                Dim valor As Object = Variables_Generales.Usuario_Permisos.Rows(0)("ID")
                Dim id As Integer
                If valor IsNot Nothing AndAlso Integer.TryParse(valor.ToString(), id) Then Return id
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary> Aplica un placeholder gris al TextBox: se borra al entrar y vuelve al salir
    ''' vacío. TextoReal(txt) devuelve el valor sin el placeholder. </summary>
    Private Shared Sub SetPlaceholder(txt As TextBox, placeholder As String)
        ' Tag stores the placeholder text so that TextoReal and SetPlaceholderVisual can recognize
        ' it. A box whose text exactly equals the placeholder is read as empty.
        txt.Tag = placeholder
        txt.Text = placeholder
        txt.ForeColor = Color.FromArgb(160, 168, 175)
        AddHandler txt.GotFocus, Sub()
                                     ' Entering clears only the placeholder. Real text stays in
                                     ' place.
                                     If txt.Text = placeholder Then
                                         txt.Text = ""
                                         txt.ForeColor = ClrNavy
                                     End If
                                 End Sub
        AddHandler txt.LostFocus, Sub()
                                      If txt.Text.Trim().Length = 0 Then
                                          txt.Text = placeholder
                                          txt.ForeColor = Color.FromArgb(160, 168, 175)
                                      End If
                                  End Sub
    End Sub

    ''' <summary> Valor real de un TextBox con placeholder (vacío si aún tiene el placeholder). </summary>
    Private Shared Function TextoReal(txt As TextBox) As String
        Dim ph As String = TryCast(txt.Tag, String)
        ' Returns "" for the placeholder and trimmed text otherwise, so callers never see
        ' surrounding spaces.
        If ph IsNot Nothing AndAlso txt.Text = ph Then Return ""
        Return txt.Text.Trim()
    End Function

    ''' <summary> Elemento de la lista de autocompletar. </summary>
    Private NotInheritable Class ItemAuto
        ''' <summary>
        ''' Keeps the product for selection. ToString supplies the display text that the ListBox
        ''' shows.
        ''' </summary>
        Public ReadOnly Producto As VentaV15Service.ProductoItem
        Private ReadOnly _texto As String
        Public Sub New(p As VentaV15Service.ProductoItem, texto As String)
            Producto = p
            _texto = texto
        End Sub
        Public Overrides Function ToString() As String
            Return _texto
        End Function
    End Class

    ''' <summary> Panel con doble búfer. </summary>
    Private NotInheritable Class BufferedPanel
        Inherits Panel
        Public Sub New()
            ' Double buffering plus user painting makes the Paint handlers draw into an off-screen
            ' buffer before it is shown.
            DoubleBuffered = True
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub
    End Class

#End Region

End Class
