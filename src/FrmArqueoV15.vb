' Cash-count (arqueo) screen built entirely in code on top of a base listing form. It hides the
' base detail area and lays out a top bar plus three columns: the bill and coin count, the day's
' summary and lists, and the result with its actions. Changing the date or cash box runs
' DetectarYCargarArqueo, which either loads the day's saved arqueo read-only or suggests an
' opening balance for capture, and always ends in Recalcular. Recalcular queries the day's
' movements into the _t* fields. RecalcularContado then adds in the grid counts and stores
' ArqueoCuadreService.Calcular's result in _ultimoCalculo, which drives the traffic light,
' printing and saving. Option Compare Text makes string = comparisons here case-insensitive.
Option Compare Text

Imports System.Drawing.Printing
Imports System.IO
Imports System.Text

''' <summary>
''' Arqueo de Caja V1.5 — rediseño sobre FrmBaseListadoVisual.
'''
''' Modelo:
'''   Base (saldo inicial + sugerencia del saldo final del arqueo anterior).
'''   + Entradas / - Salidas reales de dinero → Efectivo esperado.
'''   El detalle en efectivo se reconcilia marcando "efectivo declarado"
'''   (conteo de billetes y monedas) contra el efectivo esperado.
'''
''' El formulario es guardable solo si el modo de datos resuelve a SQLite
''' (modo local). Incluye resumen ejecutivo, conteo de billetes y monedas
''' y 3 columnas.
''' </summary>
Public Class FrmArqueoV15

    ' ---------------- Constantes y catálogos ----------------
    Private Shared ReadOnly BILLETES() As Integer = New Integer() {100000, 50000, 20000, 10000, 5000, 2000, 1000}
    ''' <summary>
    ''' 1000 appears in both catalogs. Each grid row keeps its own denomination in Tag, so per-grid
    ''' sums stay separate. Saved counts, however, are matched by denomination alone:
    ''' CargarConteoGuardado hands the first stored 1000 row to the bill grid and the next one to
    ''' the coin grid, in query order.
    ''' </summary>
    Private Shared ReadOnly MONEDAS() As Integer = New Integer() {1000, 500, 200, 100, 50}

    ''' <summary>
    ''' Shown in place of amounts whenever ArqueoCiego returns True, so the cashier counts without
    ''' seeing the expected cash.
    ''' </summary>
    Private Const MASCARA_CIEGO As String = "• • •"

    ' Paleta por defecto; los colores del tema activo se resuelven en ResolverColoresTema.
    Private Shared ReadOnly CLR_PRIMARY As Color = Color.FromArgb(26, 127, 212)
    Private Shared ReadOnly CLR_DANGER As Color = Color.FromArgb(196, 58, 58)
    Private Shared ReadOnly CLR_SUCCESS As Color = Color.FromArgb(76, 175, 80)
    ''' <summary>
    ''' Background and foreground pairs shared by the status chip and the traffic light: SUCCESS for
    ''' an open day or a balanced count, WARN for a surplus, DANGER for a shortage or a closed day.
    ''' </summary>
    Private Shared ReadOnly CLR_SUCCESS_BG As Color = Color.FromArgb(220, 252, 231)
    Private Shared ReadOnly CLR_SUCCESS_FG As Color = Color.FromArgb(22, 101, 52)
    Private Shared ReadOnly CLR_DANGER_BG As Color = Color.FromArgb(254, 226, 226)
    Private Shared ReadOnly CLR_DANGER_FG As Color = Color.FromArgb(185, 28, 28)
    Private Shared ReadOnly CLR_WARN_BG As Color = Color.FromArgb(254, 243, 199)
    Private Shared ReadOnly CLR_WARN_FG As Color = Color.FromArgb(180, 83, 9)
    Private Shared ReadOnly CLR_CARD_BG As Color = Color.FromArgb(249, 250, 251) ' gray-50
    Private Shared ReadOnly CLR_BORDER As Color = Color.FromArgb(212, 212, 216) ' zinc-300
    Private Shared ReadOnly CLR_TXT_MUTED As Color = Color.FromArgb(107, 114, 128) ' gray-500
    Private Shared ReadOnly CLR_HEADER As Color = Color.FromArgb(21, 104, 174) ' cabeceras grids
    Private Shared ReadOnly CLR_PILL_BG As Color = Color.FromArgb(219, 234, 254) ' pill tema
    Private Shared ReadOnly CLR_SUBTOTAL_BG As Color = Color.FromArgb(243, 244, 246) ' subtotales conteo
    Private Shared ReadOnly CLR_BTN_SEC_BG As Color = Color.FromArgb(229, 231, 235) ' gray-200
    Private Shared ReadOnly CLR_BTN_SEC_FG As Color = Color.FromArgb(55, 65, 81)

    ''' <summary>
    ''' Culture for all money text. FormatMoneda and the list grids' Total column both use the "C0"
    ''' format with it, so amounts show with no decimals. ParseMoneda does not use it; it keeps
    ''' digits and minus signs only.
    ''' </summary>
    Private ReadOnly _cop As New Globalization.CultureInfo("es-CO")

    ' ---------------- Refs a controles nombrados (asignados en ConfigurarCamposDetalle
    '                  porque el cascarón se monta por código desde FrmBaseListadoVisual) ----------------
    Private _dtpFecha As DateTimePicker
    ''' <summary>
    ''' The shift choice is read only by the printed sheet; GuardarArqueoLocal does not store it.
    ''' </summary>
    Private _cmbTurno As ComboBox
    ''' <summary>
    ''' The selected cash box name is written to the arqueos row and shown in the confirm dialog and
    ''' the sheet. DetectarYCargarArqueo looks the day up by date only.
    ''' </summary>
    Private _cmbCaja As ComboBox
    Private _lblEstadoChip As Label
    ''' <summary>
    ''' Count grids: column "cant" holds the quantity and each row's Tag holds its integer
    ''' denomination. SumarConteo, CargarConteoGuardado and GuardarConteo all read Tag, never the
    ''' formatted "Valor" text.
    ''' </summary>
    Private _gridBilletes As DataGridView
    Private _gridMonedas As DataGridView
    Private _lblTotalContado As Label
    ''' <summary>
    ''' Set to True around programmatic writes to count cells and while the cash-box combo is
    ''' refilled. OnConteoCellEndEdit returns at once while it is set, so those writes never
    ''' re-enter the count recalculation.
    ''' </summary>
    Private _suspendConteo As Boolean ' evita recalcular en bucle al escribir

    ' Navegación por Enter: desde la última fila de billetes avanza a
    ' monedas y deja el cursor sobre "Cantidad"; la última fila de monedas
    ' envía el foco a Confirmar. _gridEnEdicion guarda el grid cuya celda
    ' se está editando (un TextBox de edición se comparte).
    Private _gridEnEdicion As DataGridView
    ''' <summary>
    ''' Assigned ByRef by CrearTarjetaEditable during layout, so it stays Nothing until
    ''' ConfigurarCamposDetalle has run.
    ''' </summary>
    Private _txtSaldoInicial As TextBox
    Private _lblIngresos As Label
    Private _lblEgresos As Label
    Private _lblSaldoFinal As Label
    Private _lblTransferencias As Label
    Private _lblCreditos As Label
    Private _lblEgresosExt As Label
    ''' <summary>
    ''' Read-only lists that CargarLista clears and refills on every Recalcular. The ingresos and
    ''' egresos lists also supply the totals used in the cash calculation.
    ''' </summary>
    Private _gridIngresos As DataGridView
    Private _gridEgresos As DataGridView
    Private _gridIngresosExt As DataGridView
    Private _gridEgresosExt As DataGridView
    ''' <summary>
    ''' Each label shows "n anul.", where n is the number of struck-through rows CargarLista put in
    ''' the matching list.
    ''' </summary>
    Private _lblAnulIngresos As Label
    Private _lblAnulEgresos As Label
    Private _lblAnulIngresosExt As Label
    Private _lblAnulEgresosExt As Label
    ''' <summary>
    ''' Expected, counted and breakdown labels of the result column. RecalcularContado writes them
    ''' in capture mode and MostrarCuadreGuardado writes them in view mode.
    ''' </summary>
    Private _lblEsperado As Label
    Private _lblContado As Label
    Private _lblDesglose As Label
    ''' <summary>
    ''' Traffic-light panel and labels repainted by PintarSemaforo after each calculation.
    ''' </summary>
    Private _pnlSemaforo As Panel
    Private _lblSemaforoTitulo As Label
    Private _lblSemaforoValor As Label
    Private _btnConfirmar As Button
    Private _btnImprimir As Button
    Private _btnEliminar As Button

    ' ---------------- Estado ----------------
    Private _tIngresos, _tEgresos, _tTransfer, _tCreditos, _tEgresosExt As Decimal
    ''' <summary>
    ''' Number of voided sales on the selected date. It is passed to Calcular and printed as
    ''' "Anulaciones".
    ''' </summary>
    Private _anulCount As Integer
    ''' <summary>
    ''' Opening balance used by RecalcularContado. Recalcular re-reads it from the text box, and the
    ''' loaders set it together with the text.
    ''' </summary>
    Private _saldoInicial As Decimal
    ''' <summary>
    ''' Nothing until the first RecalcularContado or MostrarCuadreGuardado. OnImprimirClick and
    ''' OnConfirmarClick run Recalcular when it is still Nothing, and printing and saving read their
    ''' figures only from it.
    ''' </summary>
    Private _ultimoCalculo As ArqueoCalculo
    Private _arqueoExistenteId As Integer = 0 ' >0 → el día ya tiene arqueo
    ''' <summary>
    ''' Switched only by AplicarModoFormulario. It selects the view branch in Recalcular, turns off
    ''' masking in ArqueoCiego and blocks OnConfirmarClick.
    ''' </summary>
    Private _modoVista As Boolean = False     ' True → arqueo ya existe; el formulario queda READONLY

    ' Colores del TEMA ACTIVO del sistema: se leen del Style Manager en
    ' ResolverColoresTema; los defaults son el fallback si no está disponible.
    Private _clrTheme As Color = CLR_PRIMARY          ' color primario (chip, total)
    Private _clrThemeTint As Color = CLR_PILL_BG      ' fondo tintado claro del primario
    Private _clrHeaderDark As Color = CLR_HEADER      ' primario oscurecido (cabecera grid)

    ''' <summary>Lee el color primario del tema activo (Style Manager) y deriva
    ''' el fondo tintado y la cabecera oscura. Llamarse antes de construir la UI.</summary>
    Private Sub ResolverColoresTema()
        ' Any failure reading the theme is logged and the defaults stay in place, so the layout
        ' still builds.
        Try
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            ' The primary color is taken from the current theme's button color in the style
            ' manager singleton.
            _clrTheme = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            ' Tint at 0.82 on the default primary (26,127,212) gives about (214,232,247): each
            ' channel moves 82% of the way toward 255.
            _clrThemeTint = Tint(_clrTheme, 0.82) ' casi blanco, tono del primario
            ' Darken at 0.18 on the default primary gives (21,104,174), the same value as
            ' CLR_HEADER, so the fallback and the derived header match.
            _clrHeaderDark = Darken(_clrTheme, 0.18) ' cabecera grid un poco más oscura
        Catch ex As Exception
            LogArqueo("ResolverColoresTema", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each channel becomes c + (255 − c)·factor, and alpha becomes opaque. The factor must stay
    ''' between 0 and 1; otherwise a channel leaves the 0–255 range and Color.FromArgb throws.
    ''' </summary>
    Private Shared Function Tint(c As Color, factor As Double) As Color
        Return Color.FromArgb(CInt(c.R + (255 - c.R) * factor),
                              CInt(c.G + (255 - c.G) * factor),
                              CInt(c.B + (255 - c.B) * factor))
    End Function

    ''' <summary>
    ''' Each channel is scaled by (1 − factor), and Math.Max keeps it at or above 0. Alpha is
    ''' dropped, so the result is always opaque.
    ''' </summary>
    Private Shared Function Darken(c As Color, factor As Double) As Color
        Return Color.FromArgb(Math.Max(0, CInt(c.R * (1 - factor))),
                              Math.Max(0, CInt(c.G * (1 - factor))),
                              Math.Max(0, CInt(c.B * (1 - factor))))
    End Function

    ' ============================================================
    '  HOOKS DE FrmBaseListadoVisual
    ' ============================================================
    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Arqueo de Caja"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "arqueo"
    End Function

    ''' <summary>
    ''' No tab pages: the single detail area is hidden anyway and covered by the arqueo shell.
    ''' </summary>
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return False
    End Function

    Protected Overrides Sub ConfigurarCamposDetalle()
        ' El shell base monta la zona de detalle + acciones por código:
        ' las ocultamos y montamos el cascarón del Arqueo encima de ellas.
        ' Previamente se resuelven los colores del tema activo del sistema.
        If tblDetalle IsNot Nothing Then tblDetalle.Visible = False
        If pnlActions IsNot Nothing Then pnlActions.Visible = False
        ' This must run before the builders below: they copy _clrTheme, _clrThemeTint and
        ' _clrHeaderDark into the controls when they are created, and later theme changes do not
        ' repaint them.
        ResolverColoresTema()
        Dim shell As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2,
            .BackColor = Color.White, .Margin = New Padding(0), .Padding = New Padding(8, 6, 8, 6)
        }
        ' Top bar has a fixed 72 px height; the three-column body takes all of the remaining
        ' height.
        shell.RowStyles.Add(New RowStyle(SizeType.Absolute, 72.0F))
        shell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        shell.Controls.Add(ConstruirBarraSuperior(), 0, 0)
        shell.Controls.Add(ConstruirCuerpo3Columnas(), 0, 1)
        ' BringToFront places the shell at the top of the z-order, so it docks and paints above
        ' the hidden base controls in the same panel.
        pnlRightContent.Controls.Add(shell)
        shell.BringToFront()
    End Sub

    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Las listas se construyen en el panel derecho.
    End Sub

    ''' <summary>
    ''' Empty because there is no list row to load from; the data comes from DetectarYCargarArqueo
    ''' instead.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        Return String.Empty
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
    End Sub

    ''' <summary>
    ''' Zero items leaves the base paging with nothing to show; Load also hides the paginator.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Return 0
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
    End Sub

    Protected Overrides Sub LoadItemDetails(itemId As Integer)
    End Sub

    Protected Overrides Function SaveItem() As Integer
        ' La persistencia del arqueo la gestiona el botón Confirmar → OnConfirmarClick,
        ' que guarda localmente de forma ATÓMICA (transacción SQLite). Esta
        ' sobrecarga base de Guardar queda desactivada para no duplicar la escritura.
        Return -1
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' La eliminación la gestiona el botón Eliminar → OnEliminarArqueoClick.
    End Sub

    ' ============================================================
    '  CONSTRUCCIÓN DE LA INTERFAZ (TableLayoutPanel; sin posiciones fijas)
    ' ============================================================
    Private Function ConstruirBarraSuperior() As Control
        ' Ten columns: seven fixed-width ones for the label/field pairs and the chip, then one
        ' percent column that takes the leftover width and stays empty (index 7), then two fixed
        ' columns for the buttons.
        Dim bar As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 10, .RowCount = 1,
            .BackColor = Color.White, .Margin = New Padding(0)
        }
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80.0F))  ' FECHA label
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 140.0F)) ' fecha
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92.0F))  ' TURNO label
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 134.0F)) ' turno
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 66.0F))  ' CAJA label
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100.0F)) ' caja
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 118.0F)) ' chip
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))  ' aire
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 152.0F)) ' calculadora
        bar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 138.0F)) ' abrir cajón
        bar.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))

        bar.Controls.Add(CrearLabelCampo("FECHA"), 0, 0)
        ' The initial date comes from the service's working-day rule at its default cut-off hour,
        ' not from the calendar date.
        _dtpFecha = New DateTimePicker() With {
            .Format = DateTimePickerFormat.[Short],
            .Dock = DockStyle.Fill, .Margin = New Padding(2, 18, 6, 18),
            .Font = New Font("Segoe UI", 9.0F),
            .Value = ArqueoCuadreService.FechaDiaLaboral(Date.Now, ArqueoCuadreService.HORA_ARQUEO_DEFAULT) ' antes de las 5 AM = día anterior
        }
        ' The handler is attached only after Value has been set in the initializer, so building
        ' the picker does not trigger a load before the grids and labels exist.
        AddHandler _dtpFecha.ValueChanged, Sub() DetectarYCargarArqueo()
        bar.Controls.Add(_dtpFecha, 1, 0)
        bar.Controls.Add(CrearLabelCampo("TURNO"), 2, 0)
        ' Item order must match InferirTurno's return values: index 0 is morning, 1 afternoon, 2
        ' night.
        _cmbTurno = NuevoComboLegible({"1 Mañana", "2 Tarde", "3 Noche"})
        _cmbTurno.SelectedIndex = InferirTurno()
        bar.Controls.Add(_cmbTurno, 3, 0)
        bar.Controls.Add(CrearLabelCampo("CAJA"), 4, 0)
        ' The placeholder list is replaced by CargarCajas during Load.
        _cmbCaja = NuevoComboLegible({"Caja 1"})
        ' Any change of cash box reloads the day through DetectarYCargarArqueo. NuevoComboLegible
        ' already selected index 0 before this handler existed, so construction does not fire it.
        AddHandler _cmbCaja.SelectedIndexChanged, Sub() DetectarYCargarArqueo()
        bar.Controls.Add(_cmbCaja, 5, 0)
        ' Starts as open. AplicarModoFormulario switches it to closed (red) when the day already
        ' has a saved arqueo.
        _lblEstadoChip = New Label With {
            .Text = "● Abierta", .AutoSize = False, .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Margin = New Padding(4, 20, 4, 20),
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
            .BackColor = CLR_SUCCESS_BG, .ForeColor = CLR_SUCCESS_FG
        }
        bar.Controls.Add(_lblEstadoChip, 6, 0)
        ' Botones como en el shell: prominente (primary) + secundario.
        Dim btnCalc = CrearBotonAccion("Calculadora", True)
        btnCalc.Margin = New Padding(3, 14, 3, 14)
        AddHandler btnCalc.Click, AddressOf OnCalculadoraClick
        bar.Controls.Add(btnCalc, 8, 0)
        Dim btnCajon = CrearBotonAccion("Abrir cajón", False)
        btnCajon.Margin = New Padding(3, 14, 3, 14)
        AddHandler btnCajon.Click, AddressOf OnAbrirCajonClick
        bar.Controls.Add(btnCajon, 9, 0)
        Return bar
    End Function

    Private Function ConstruirCuerpo3Columnas() As Control
        Dim body As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 1,
            .BackColor = Color.White, .Margin = New Padding(0)
        }
        ' The side columns have fixed widths (342 and 332 px) and the summary column in the middle
        ' takes whatever width is left.
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 342.0F))
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 332.0F))
        body.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        body.Controls.Add(ConstruirColumnaConteo(), 0, 0)
        body.Controls.Add(ConstruirColumnaResumen(), 1, 0)
        body.Controls.Add(ConstruirColumnaResultado(), 2, 0)
        Return body
    End Function

    ' ---------- Columna izquierda: saldo inicial editable + conteo de efectivo ----------
    Private Function ConstruirColumnaConteo() As Control
        ' Columna izquierda: saldo inicial, título + subtítulos y grids.
        Dim col As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 7,
            .BackColor = Color.White, .Margin = New Padding(2, 2, 6, 2)
        }
        ' Fixed heights for the balance card, the titles and both grids; the last percent row
        ' gives the total-contado label the remaining space.
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 84.0F))   ' saldo inicial
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))   ' título Conteo
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 22.0F))   ' subtítulo Billetes
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 240.0F))  ' grid billetes
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 22.0F))   ' subtítulo Monedas
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 180.0F))  ' grid monedas
        col.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))   ' total contado (aire)
        ' The field is passed ByRef, so CrearTarjetaEditable assigns _txtSaldoInicial directly.
        col.Controls.Add(CrearTarjetaEditable("SALDO INICIAL", _txtSaldoInicial), 0, 0)
        col.Controls.Add(CrearTituloZona("Conteo de efectivo"), 0, 1)
        col.Controls.Add(CrearSubtitulo("BILLETES"), 0, 2)
        ' The catalog arrays define the rows; adding a denomination to BILLETES or MONEDAS adds a
        ' grid row automatically.
        _gridBilletes = CrearGridConteo(BILLETES)
        col.Controls.Add(_gridBilletes, 0, 3)
        col.Controls.Add(CrearSubtitulo("MONEDAS"), 0, 4)
        _gridMonedas = CrearGridConteo(MONEDAS)
        col.Controls.Add(_gridMonedas, 0, 5)
        ' Starts at $0 and is rewritten by RecalcularContado or MostrarCuadreGuardado.
        _lblTotalContado = New Label With {
            .Text = "Total contado: " & FormatMoneda(0D), .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Margin = New Padding(0, 6, 0, 0),
            .Font = New Font("Segoe UI", 13.0F, FontStyle.Bold),
            .ForeColor = _clrTheme, .BackColor = CLR_CARD_BG
        }
        col.Controls.Add(_lblTotalContado, 0, 6)
        Return col
    End Function

    ''' <summary>
    ''' Builds one count grid with one row per denomination, in the array's order. Only the middle
    ''' column accepts input; the other two are display columns refreshed from the quantity.
    ''' </summary>
    Private Function CrearGridConteo(denoms() As Integer) As DataGridView
        Dim g As New DataGridView With {
            .Dock = DockStyle.Fill, .Margin = New Padding(0),
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .AllowUserToResizeColumns = False,
            .RowHeadersVisible = False,
            .MultiSelect = False, .EnableHeadersVisualStyles = False,
            .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.None,
            .CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal,
            .GridColor = CLR_BORDER,
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
            .SelectionMode = DataGridViewSelectionMode.CellSelect,
            .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2,
            .Font = New Font("Segoe UI", 9.5F)
        }
        ' Cabecera alineada a la izquierda.
        g.ColumnHeadersDefaultCellStyle.BackColor = _clrHeaderDark
        g.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        g.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        g.ColumnHeadersHeight = 30
        ' Alto de fila uniforme 30.
        g.RowTemplate.Height = 30
        ' Column order matters: OnConteoCellEndEdit treats column index 1 as the quantity, and the
        ' other code reads the cells by the names "cant" and "subtotal".
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "denom", .HeaderText = "Valor", .ReadOnly = True, .Width = 116,
            .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleRight, .BackColor = Color.White,
                                                               .ForeColor = Color.Black,
                                                               .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold),
                                                                                       .SelectionBackColor = _clrTheme,
                                                                                       .SelectionForeColor = Color.White
                                                                                       }})
        ' The quantity column is tinted with the theme colors so the editable cells stand out from
        ' the read-only ones.
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "cant", .HeaderText = "Cant.", .Width = 66,
            .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter,
                                                               .BackColor = _clrThemeTint,
                                                               .ForeColor = _clrTheme,
                                                               .Font = New Font("Segoe UI", 10.0F, FontStyle.Bold),
                                                                                       .SelectionBackColor = _clrTheme,
                                                                                       .SelectionForeColor = Color.White
                                                                                       }})
        ' The subtotal column fills the remaining width and holds formatted text only; totals are
        ' never parsed back from it.
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "subtotal", .HeaderText = "Subtotal", .ReadOnly = True,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleRight,
                                                               .BackColor = CLR_SUBTOTAL_BG,
                                                               .ForeColor = CLR_TXT_MUTED,
                                                                                       .SelectionBackColor = _clrTheme,
                                                                                       .SelectionForeColor = Color.White
                                                                                       }})
        For Each d In denoms
            ' Each row starts with quantity 0 and a $0 subtotal; the first cell holds only the
            ' formatted denomination.
            Dim idx As Integer = g.Rows.Add(FormatMoneda(d), 0, FormatMoneda(0D))
            ' The integer denomination in Tag is the value used for all arithmetic. A row without
            ' a Tag counts as denomination 0.
            g.Rows(idx).Tag = d
        Next
        ' Clears the automatic first-cell selection so no row appears highlighted before the user
        ' starts counting.
        g.ClearSelection()
        AddHandler g.CellEndEdit, AddressOf OnConteoCellEndEdit
        ' A bad value stays in the cell and is normalized to 0 by OnConteoCellEndEdit, instead of
        ' raising an exception.
        AddHandler g.DataError, Sub(s, e) e.ThrowException = False ' valor inválido → se normaliza
        AddHandler g.KeyDown, AddressOf OnConteoKeyDown
        ' Needed so the Enter jump also works while a cell is being edited, because key presses
        ' then go to the editing TextBox instead of the grid.
        AddHandler g.EditingControlShowing, AddressOf OnConteoEditingControlShowing
        Return g
    End Function

    ' Navegación por Enter en los grids de conteo: la última fila de
    ' billetes salta a monedas (fila 1, Cantidad) y la última de monedas
    ' salta a Confirmar. Al editar la celda, el TextBox de edición hereda
    ' el mismo salto por Enter.
    Private Sub OnConteoKeyDown(sender As Object, e As KeyEventArgs)
        ' The key is consumed only when NavegarDesdeConteo takes over. On other rows the grid's
        ' default Enter handling moves down one row.
        If e.KeyCode = Keys.Enter AndAlso NavegarDesdeConteo(TryCast(sender, DataGridView)) Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub OnConteoEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        ' Records which grid opened the editor, because the TextBox's own KeyDown sender is the
        ' TextBox, not the grid.
        _gridEnEdicion = TryCast(sender, DataGridView)
        ' Desuscribir antes de suscribir para no duplicar el handler entre
        ' ediciones de la misma celda.
        Dim tb = TryCast(e.Control, TextBox)
        If tb IsNot Nothing Then
            RemoveHandler tb.KeyDown, AddressOf OnConteoEditKeyDown
            AddHandler tb.KeyDown, AddressOf OnConteoEditKeyDown
        End If
    End Sub

    Private Sub OnConteoEditKeyDown(sender As Object, e As KeyEventArgs)
        ' Relies on _gridEnEdicion set in OnConteoEditingControlShowing to know which grid the
        ' Enter key belongs to.
        If e.KeyCode = Keys.Enter AndAlso NavegarDesdeConteo(_gridEnEdicion) Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>Si <paramref name="g"/> está en su última fila: el grid de
    ''' billetes avanza a las monedas (fila 1 → Cantidad) y el grid de monedas
    ''' deja el cursor en Confirmar. Devuelve True si capturó la navegación.</summary>
    Private Function NavegarDesdeConteo(g As DataGridView) As Boolean
        ' Returns False without a current row, so the grid keeps its default key handling.
        If g Is Nothing OrElse g.CurrentRow Is Nothing Then Return False
        ' Only the last row redirects focus; Enter on any other row is left to the grid.
        If g.CurrentRow.Index <> g.RowCount - 1 Then Return False
        ' Commits the typed quantity first, so CellEndEdit updates the subtotal and totals before
        ' focus leaves the grid. Commit errors are ignored.
        Try : g.EndEdit() : Catch : End Try
        ' From the last bill row, focus jumps to the first coin row's quantity cell.
        If g Is _gridBilletes AndAlso _gridMonedas IsNot Nothing Then
            _gridMonedas.Focus()
            Try
                ' Row index 0 is the first coin row (1000). Errors, such as an empty grid, are
                ' ignored.
                _gridMonedas.CurrentCell = _gridMonedas.Rows(0).Cells("cant")
                ' BeginEdit(True) selects the cell text so typing replaces it. It is skipped in
                ' view mode, where the grid is read-only.
                If Not _modoVista Then _gridMonedas.BeginEdit(True)
            Catch
            End Try
            Return True
        ElseIf g Is _gridMonedas Then
            ' Confirmar is disabled in view mode, so focus stays put there. True is still returned
            ' so Enter is consumed.
            If _btnConfirmar IsNot Nothing AndAlso _btnConfirmar.Enabled Then _btnConfirmar.Focus()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Normalizes the edited quantity, writes the row subtotal and recalculates only the counted
    ''' side. No database query runs here.
    ''' </summary>
    Private Sub OnConteoCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If _suspendConteo Then Return
        Dim g = TryCast(sender, DataGridView)
        If g Is Nothing OrElse e.RowIndex < 0 Then Return
        ' Index 1 is the "cant" column, the only editable one.
        If e.ColumnIndex <> 1 Then Return ' solo "Cantidad" es editable
        Dim r = g.Rows(e.RowIndex)
        ' A missing Tag gives denomination 0, so that row's subtotal is always $0.
        Dim denom As Integer = If(r.Tag IsNot Nothing, CInt(r.Tag), 0)
        Dim cant As Integer
        ' Text that is not a whole number, and any negative value, becomes 0. For example, "abc"
        ' and "-3" both store 0, while "12" in the 5000 row gives a subtotal of 60000.
        If Not Integer.TryParse(Convert.ToString(r.Cells("cant").Value), cant) OrElse cant < 0 Then cant = 0
        ' Writing Value back can raise grid events again; the flag makes any re-entry return at
        ' once.
        _suspendConteo = True
        Try
            r.Cells("cant").Value = cant
            r.Cells("subtotal").Value = FormatMoneda(CDec(denom) * cant)
        Finally
            _suspendConteo = False
        End Try
        ' Runs after the flag is cleared, so the labels and traffic light reflect the normalized
        ' quantity.
        RecalcularContado()
    End Sub

    ''' <summary>
    ''' Adds denomination × quantity for every row of one grid. For example, 3 × 50000 plus 2 × 1000
    ''' returns 152000. A Nothing grid returns 0.
    ''' </summary>
    Private Function SumarConteo(g As DataGridView) As Decimal
        Dim total As Decimal = 0D
        If g Is Nothing Then Return total
        For Each r As DataGridViewRow In g.Rows
            Dim denom As Integer = If(r.Tag IsNot Nothing, CInt(r.Tag), 0)
            Dim cant As Integer
            Integer.TryParse(Convert.ToString(r.Cells("cant").Value), cant)
            ' Unparseable quantities become 0 through TryParse and negatives are skipped, so
            ' neither changes the total.
            If cant > 0 Then total += CDec(denom) * cant
        Next
        Return total
    End Function

    ' ---------- Columna central: resumen ejecutivo ----------
    Private Function ConstruirColumnaResumen() As Control
        ' Dos filas de 3 tarjetas (86) y la zona de listas al sobrante.
        Dim col As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3,
            .BackColor = Color.White, .Margin = New Padding(2)
        }
        ' The two fixed rows hold the summary cards; the lists share whatever height is left.
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 86.0F))  ' ingresos / egresos / saldo final
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 86.0F))  ' transferencias / créditos / egresos ext.
        col.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))  ' listas

        Dim ing2 As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 1, .Margin = New Padding(0), .BackColor = Color.White
        }
        For i = 0 To 2 : ing2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.34F)) : Next
        ' Each card call assigns its value label field ByRef; Recalcular and the result methods
        ' write to those fields.
        ing2.Controls.Add(CrearTarjeta("INGRESOS", _lblIngresos, CLR_SUCCESS), 0, 0)
        ing2.Controls.Add(CrearTarjeta("EGRESOS", _lblEgresos, CLR_DANGER), 1, 0)
        ' Labelled as the system's final balance, but it shows EfectivoEsperado, the same figure
        ' as the expected-cash card.
        ing2.Controls.Add(CrearTarjeta("SALDO FINAL (SIST.)", _lblSaldoFinal, _clrTheme), 2, 0)
        col.Controls.Add(ing2, 0, 0)

        Dim tres As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 3, .RowCount = 1, .Margin = New Padding(0), .BackColor = Color.White
        }
        For i = 0 To 2 : tres.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33F)) : Next
        tres.Controls.Add(CrearTarjeta("TRANSFERENCIAS", _lblTransferencias, CLR_TXT_MUTED), 0, 0)
        tres.Controls.Add(CrearTarjeta("CRÉDITOS", _lblCreditos, CLR_WARN_FG), 1, 0)
        tres.Controls.Add(CrearTarjeta("EGRESOS EXT.", _lblEgresosExt, CLR_TXT_MUTED), 2, 0)
        col.Controls.Add(tres, 0, 1)

        ' Las 4 listas por tipo (2x2)
        Dim listas As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 2,
            .Margin = New Padding(0, 6, 0, 0), .BackColor = Color.White
        }
        listas.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        listas.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0F))
        listas.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        listas.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        ' All four list grids use the same ID | Hora | Concepto | Total layout, so one CargarLista
        ' routine fills any of them.
        _gridIngresos = CrearGridLista()
        _gridEgresos = CrearGridLista()
        _gridIngresosExt = CrearGridLista()
        _gridEgresosExt = CrearGridLista()
        ' The anulled-count label of each panel is assigned ByRef and later handed to CargarLista
        ' together with its grid.
        listas.Controls.Add(CrearPanelLista("Ingresos (efectivo)", _gridIngresos, _lblAnulIngresos), 0, 0)
        listas.Controls.Add(CrearPanelLista("Egresos (caja)", _gridEgresos, _lblAnulEgresos), 1, 0)
        listas.Controls.Add(CrearPanelLista("Ingresos Externos", _gridIngresosExt, _lblAnulIngresosExt), 0, 1)
        listas.Controls.Add(CrearPanelLista("Egresos Externos", _gridEgresosExt, _lblAnulEgresosExt), 1, 1)
        col.Controls.Add(listas, 0, 2)
        Return col
    End Function

    Private Function CrearGridLista() As DataGridView
        ' Grid de solo lectura de una lista por tipo: ID | Hora | Concepto | Total.
        Dim g As New DataGridView With {
            .Dock = DockStyle.Fill, .Margin = New Padding(0),
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .ReadOnly = True,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False, .MultiSelect = False, .EnableHeadersVisualStyles = False,
            .AutoGenerateColumns = False,
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
            .ColumnHeadersHeight = 26,
            .BackgroundColor = Color.White,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .Font = New Font("Segoe UI", 8.5F)
        }
        ' Columns are added by hand and AutoGenerateColumns is off, so CargarLista must add values
        ' in this exact ID, hour, concept, total order.
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "id", .HeaderText = "ID", .Width = 84,
                                                         .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleLeft}})
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "hora", .HeaderText = "Hora", .Width = 78,
                                                         .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter}})
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "concepto", .HeaderText = "Concepto", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
        ' Totals are stored as Decimal and formatted by the cell style ("C0" with the es-CO
        ' culture), not pre-formatted as text.
        g.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "total", .HeaderText = "Total", .Width = 132,
                                                         .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleRight, .Format = "C0", .FormatProvider = _cop}})
        ' Filas compactas de 28.
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 8.5F, FontStyle.Bold)
        g.RowTemplate.Height = 28
        AplicarEstiloDgvSecundario(g)
        AplicarSeleccionOwnerDrawSecundario(g)
        Return g
    End Function

    ' ---------- Columna derecha: resultado y acciones ----------
    Private Function ConstruirColumnaResultado() As Control
        ' Título a 30, EFECTIVO ESPERADO (tarjeta estándar), EFECTIVO CONTADO
        ' (grande), SEMÁFORO y botones.
        Dim col As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 6, .BackColor = Color.White,
            .Margin = New Padding(6, 2, 2, 2)
        }
        ' Fixed heights for the title, the expected card, the counted card, the traffic light and
        ' the buttons; the percent row between them absorbs any extra height.
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 30.0F))   ' título Resultado
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 80.0F))   ' EFECTIVO ESPERADO
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 110.0F))  ' EFECTIVO CONTADO
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 150.0F))  ' SEMÁFORO
        col.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))   ' aire
        col.RowStyles.Add(New RowStyle(SizeType.Absolute, 168.0F))  ' botones
        col.Controls.Add(CrearTituloZona("Resultado del arqueo"), 0, 0)
        ' Assigns _lblEsperado ByRef; the card's top stripe uses the theme color.
        Dim tEsperado = CrearTarjeta("EFECTIVO ESPERADO", _lblEsperado, _clrTheme)
        ' Espacio entre la tarjeta EFECTIVO ESPERADO y la de CONTADO.
        tEsperado.Margin = New Padding(0, 0, 0, 4)
        col.Controls.Add(tEsperado, 0, 1)
        ' EFECTIVO CONTADO: tarjeta grande con padding superior.
        Dim contCont As New Panel With {.Dock = DockStyle.Fill, .BackColor = CLR_CARD_BG, .Margin = New Padding(0, 0, 0, 4), .Padding = New Padding(8, 4, 8, 6)}
        Dim tContado As New Label With {.Text = "EFECTIVO CONTADO", .Dock = DockStyle.Top, .AutoSize = True,
                                        .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold), .ForeColor = CLR_TXT_MUTED}
        _lblContado = New Label With {.Text = FormatMoneda(0D), .Dock = DockStyle.Top, .Height = 46,
                                      .Font = New Font("Segoe UI", 15.0F, FontStyle.Bold), .ForeColor = Color.Black}
        _lblDesglose = New Label With {.Text = "Billetes 0  ·  Monedas 0", .Dock = DockStyle.Top, .AutoSize = True,
                                       .Font = New Font("Segoe UI", 9.0F), .ForeColor = CLR_TXT_MUTED}
        ' Added in reverse order: WinForms docks the last-added control first, so the title ends
        ' up on top, then the amount, then the breakdown.
        contCont.Controls.Add(_lblDesglose)
        contCont.Controls.Add(_lblContado)
        contCont.Controls.Add(tContado)
        col.Controls.Add(contCont, 0, 2)
        ' Semáforo de cuadre: título y monto grandes en negrita.
        _pnlSemaforo = New Panel With {.Dock = DockStyle.Fill, .BackColor = CLR_SUCCESS_BG,
                                       .Margin = New Padding(0, 0, 0, 6), .Padding = New Padding(8)}
        _lblSemaforoTitulo = New Label With {.Text = "CUADRE", .Dock = DockStyle.Top, .Height = 32,
                                             .TextAlign = ContentAlignment.MiddleCenter,
                                             .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold), .ForeColor = CLR_SUCCESS_FG}
        _lblSemaforoValor = New Label With {.Text = FormatMoneda(0D), .Dock = DockStyle.Fill,
                                            .TextAlign = ContentAlignment.MiddleCenter,
                                            .Font = New Font("Segoe UI", 22.0F, FontStyle.Bold), .ForeColor = CLR_SUCCESS_FG}
        ' Same reverse order: the Top title is docked first and the Fill value label takes the
        ' space that remains.
        _pnlSemaforo.Controls.Add(_lblSemaforoValor)
        _pnlSemaforo.Controls.Add(_lblSemaforoTitulo)
        col.Controls.Add(_pnlSemaforo, 0, 3)

        ' Acciones en 3 filas: Confirmar / Imprimir / Eliminar.
        Dim acciones As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3,
            .Margin = New Padding(0), .BackColor = Color.White
        }
        acciones.RowStyles.Add(New RowStyle(SizeType.Absolute, 60.0F))
        acciones.RowStyles.Add(New RowStyle(SizeType.Absolute, 50.0F))
        acciones.RowStyles.Add(New RowStyle(SizeType.Absolute, 50.0F))
        ' Starts enabled in capture style. AplicarModoFormulario disables it and changes its text
        ' and color once the day has a saved arqueo.
        _btnConfirmar = New Button With {.Text = "✓  Confirmar arqueo", .Dock = DockStyle.Fill,
                                         .Margin = New Padding(0, 0, 0, 10),
                                         .FlatStyle = FlatStyle.Flat, .BackColor = CLR_SUCCESS, .ForeColor = Color.White,
                                         .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold),
                                         .Cursor = Cursors.Hand, .UseVisualStyleBackColor = False, .MinimumSize = New Size(0, 0)}
        _btnConfirmar.FlatAppearance.BorderSize = 0
        _btnConfirmar.FlatAppearance.MouseOverBackColor = Color.FromArgb(94, 194, 100)
        AddHandler _btnConfirmar.Click, AddressOf OnConfirmarClick
        acciones.Controls.Add(_btnConfirmar, 0, 0)
        ' Imprimir: botón secundario (gris).
        _btnImprimir = CrearBotonAccion("Imprimir", False)
        _btnImprimir.Margin = New Padding(0, 0, 0, 10)
        AddHandler _btnImprimir.Click, AddressOf OnImprimirClick
        acciones.Controls.Add(_btnImprimir, 0, 1)
        ' Starts disabled; only AplicarModoFormulario enables it, in view mode, when there is an
        ' arqueo to delete.
        _btnEliminar = New Button With {.Text = "Eliminar", .Dock = DockStyle.Fill, .Margin = New Padding(0),
                                        .FlatStyle = FlatStyle.Flat,
                                        .BackColor = CLR_DANGER_BG, .ForeColor = CLR_DANGER_FG,
                                        .Font = New Font("Segoe UI", 10.0F, FontStyle.Bold),
                                        .Enabled = False,
                                        .UseVisualStyleBackColor = False, .MinimumSize = New Size(0, 0)}
        _btnEliminar.FlatAppearance.BorderSize = 1
        _btnEliminar.FlatAppearance.BorderColor = CLR_DANGER
        ' Habilitado SOLO cuando el arqueo ya existe.
        Dim ttEliminar As New ToolTip()
        ttEliminar.SetToolTip(_btnEliminar, "Elimina el arqueo guardado. El gating por permiso Modificar_Arqueos es T4.")
        AddHandler _btnEliminar.Click, AddressOf OnEliminarArqueoClick
        acciones.Controls.Add(_btnEliminar, 0, 2)
        col.Controls.Add(acciones, 0, 5)
        Return col
    End Function

    ' ---------- helpers de construcción ----------
    Private Function CrearLabelCampo(texto As String) As Label
        ' Etiquetas de la barra superior.
        Return New Label With {.Text = texto, .Dock = DockStyle.Fill,
                               .TextAlign = ContentAlignment.MiddleRight, .AutoEllipsis = False,
                               .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
                               .ForeColor = CLR_TXT_MUTED, .Margin = New Padding(0, 18, 6, 18)}
    End Function

    Private Function CrearTituloZona(texto As String) As Label
        Return New Label With {.Text = texto, .Dock = DockStyle.Fill,
                               .TextAlign = ContentAlignment.MiddleLeft,
                               .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold),
                               .ForeColor = _clrTheme, .Margin = New Padding(2, 0, 2, 0)}
    End Function

    Private Function CrearSubtitulo(texto As String) As Label
        Return New Label With {.Text = texto, .Dock = DockStyle.Fill,
                               .TextAlign = ContentAlignment.MiddleLeft,
                               .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
                               .ForeColor = CLR_TXT_MUTED, .Margin = New Padding(2, 2, 2, 0)}
    End Function

    ''' <summary>
    ''' Builds a summary card and hands its value label back ByRef. The label starts at $0, in the
    ''' given color.
    ''' </summary>
    Private Function CrearTarjeta(titulo As String, ByRef valor As Label, colorValor As Color) As Panel
        ' The outer panel is painted in the accent color and the inner panel sits 4 px lower, so
        ' only a colored top stripe shows above the gray card.
        Dim borde As New Panel With {.Dock = DockStyle.Fill, .BackColor = colorValor,
                                     .Margin = New Padding(3), .Padding = New Padding(0, 4, 0, 0)}
        Dim fondo As New Panel With {.Dock = DockStyle.Fill, .BackColor = CLR_CARD_BG,
                                     .Padding = New Padding(8, 5, 8, 6)}
        Dim lblTitulo As New Label With {.Text = titulo, .Dock = DockStyle.Top, .AutoSize = True,
                                         .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
                                         .ForeColor = CLR_TXT_MUTED}
        ' AutoEllipsis truncates long amounts with "…" instead of wrapping inside the fixed card
        ' height.
        valor = New Label With {.Text = FormatMoneda(0D), .Dock = DockStyle.Fill,
                                .Font = New Font("Segoe UI", 13.0F, FontStyle.Bold),
                                .ForeColor = colorValor, .TextAlign = ContentAlignment.MiddleLeft,
                                .AutoEllipsis = True}
        ' The Fill label is added before the Top title so that docking places the title first and
        ' gives the value the remaining area.
        fondo.Controls.Add(valor)
        fondo.Controls.Add(lblTitulo)
        borde.Controls.Add(fondo)
        Return borde
    End Function

    ''' <summary>
    ''' Like CrearTarjeta, but the value is an editable TextBox for the opening balance, assigned
    ''' ByRef to the caller's field.
    ''' </summary>
    Private Function CrearTarjetaEditable(titulo As String, ByRef caja As TextBox) As Panel
        ' Tarjeta con valor editable (saldo inicial).
        Dim borde As New Panel With {.Dock = DockStyle.Fill, .BackColor = _clrTheme,
                                     .Margin = New Padding(3), .Padding = New Padding(0, 4, 0, 0)}
        Dim fondo As New Panel With {.Dock = DockStyle.Fill, .BackColor = CLR_CARD_BG,
                                     .Padding = New Padding(8, 5, 8, 6)}
        Dim lblTitulo As New Label With {.Text = titulo, .Dock = DockStyle.Top, .AutoSize = True,
                                         .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
                                         .ForeColor = CLR_TXT_MUTED}
        caja = New TextBox With {.Text = "0", .Dock = DockStyle.Top, .BorderStyle = BorderStyle.FixedSingle,
                                 .Font = New Font("Segoe UI", 13.0F, FontStyle.Bold),
                                 .ForeColor = Color.Black, .TextAlign = HorizontalAlignment.Left,
                                 .Margin = New Padding(0, 6, 0, 0)}
        ' Leaving the box triggers a full Recalcular, which reparses the text and re-runs every
        ' day query.
        AddHandler caja.Leave, Sub() Recalcular()
        AddHandler caja.KeyDown, Sub(s, e)
                                     If e.KeyCode = Keys.Enter Then
                                         ' SuppressKeyPress keeps Enter from reaching the
                                         ' single-line TextBox as a key press before the
                                         ' recalculation runs.
                                         e.SuppressKeyPress = True
                                         Recalcular()
                                     End If
                                 End Sub
        fondo.Controls.Add(caja)
        fondo.Controls.Add(lblTitulo)
        borde.Controls.Add(fondo)
        Return borde
    End Function

    ''' <summary>
    ''' Builds one list panel: a 26 px header with the title and the anulled counter, and the grid
    ''' below it. The counter label is returned ByRef.
    ''' </summary>
    Private Function CrearPanelLista(titulo As String, grid As DataGridView, ByRef lblAnul As Label) As Control
        Dim c As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 2,
                                            .Margin = New Padding(3), .BackColor = Color.White}
        c.RowStyles.Add(New RowStyle(SizeType.Absolute, 26.0F))
        c.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
        Dim head As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1,
                                               .Margin = New Padding(0), .BackColor = Color.White}
        head.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        head.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70.0F))
        head.Controls.Add(New Label With {.Text = titulo, .Dock = DockStyle.Fill,
                                          .TextAlign = ContentAlignment.MiddleLeft,
                                          .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold), .ForeColor = _clrTheme}, 0, 0)
        ' Starts at "0 anul." and is overwritten by CargarLista on each load.
        lblAnul = New Label With {.Text = "0 anul.", .Dock = DockStyle.Fill,
                                  .TextAlign = ContentAlignment.MiddleRight,
                                  .Font = New Font("Segoe UI", 8.0F), .ForeColor = CLR_TXT_MUTED}
        head.Controls.Add(lblAnul, 1, 0)
        c.Controls.Add(head, 0, 0)
        grid.Margin = New Padding(0, 3, 0, 0)
        c.Controls.Add(grid, 0, 1)
        Return c
    End Function

    Private Function NuevoComboLegible(items() As String) As ComboBox
        ' Combos de la barra superior (9.5pt). NxComboBoxLegible: despliegue
        ' ancho (se lee sin truncar).
        Dim c As New NxComboBoxLegible With {.Dock = DockStyle.Fill,
                                              .Margin = New Padding(2, 16, 6, 16),
                                              .Font = New Font("Segoe UI", 9.5F)}
        c.Items.AddRange(items)
        ' An empty item array leaves the combo with no selection (index −1).
        If items.Length > 0 Then c.SelectedIndex = 0
        Return c
    End Function

    ' ============================================================
    '  UTILIDADES DE FORMATO
    ' ============================================================
    Private Function FormatMoneda(v As Decimal) As String
        Return v.ToString("C0", _cop)
    End Function

    ''' <summary>Convierte una hora "HH:mm" a formato 12 h para la hoja.</summary>
    Private Shared Function Hora12(hhmm As String) As String
        If String.IsNullOrWhiteSpace(hhmm) Then Return ""
        Dim p() As String = hhmm.Split(":"c)
        Dim h, m As Integer
        If p.Length < 2 OrElse Not Integer.TryParse(p(0), h) OrElse Not Integer.TryParse(p(1), m) Then Return hhmm
        Dim ampm As String = If(h < 12, "AM", "PM")
        ' Mod 12 maps 0 and 12 to 0, and the next line turns that into 12, matching the 12-hour
        ' clock.
        Dim h12 As Integer = h Mod 12
        If h12 = 0 Then h12 = 12
        Return h12 & ":" & m.ToString("00") & " " & ampm
    End Function

    ''' <summary>
    ''' Reverses FormatMoneda for the opening-balance box. Both '.' and ',' are dropped, so the text
    ''' is always read as a whole number. Empty or blank input returns 0.
    ''' </summary>
    Private Function ParseMoneda(s As String) As Decimal
        If String.IsNullOrWhiteSpace(s) Then Return 0D
        ' Se conservan solo dígitos (y el signo) y se ignoran separadores,
        ' símbolos y espacios: "$ 2.138.000" → 2138000.
        Dim sb As New StringBuilder()
        For Each ch As Char In s
            ' Minus signs are kept wherever they appear: "$ -5.000" reads as −5000, while a string
            ' with two minus signs fails TryParse and gives 0.
            If Char.IsDigit(ch) OrElse ch = "-"c Then sb.Append(ch)
        Next
        Dim r As Decimal
        ' Text with no digits leaves an empty buffer; TryParse then fails and the method returns
        ' 0.
        If Decimal.TryParse(sb.ToString(), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, r) Then Return r
        Return 0D
    End Function

    ''' <summary>
    ''' Hours 0–11 return 0 (morning), 12–17 return 1 (afternoon) and 18–23 return 2 (night). For
    ''' example, 14:30 selects index 1.
    ''' </summary>
    Private Function InferirTurno() As Integer
        Dim h As Integer = Date.Now.Hour
        If h < 12 Then Return 0
        If h < 18 Then Return 1
        Return 2
    End Function

    ' ============================================================
    '  BOTONES DE ACCIÓN
    ' ============================================================
    Private Function CrearBotonAccion(texto As String, esPrimary As Boolean) As Button
        Dim b As New Button With {.Text = texto, .Dock = DockStyle.Fill,
                                  .FlatStyle = FlatStyle.Flat,
                                  .Font = New Font("Segoe UI", 10.0F, FontStyle.Bold),
                                  .Cursor = Cursors.Hand, .UseVisualStyleBackColor = False,
                                  .MinimumSize = New Size(0, 0)}
        If esPrimary Then
            b.BackColor = _clrTheme
            b.ForeColor = Color.White
            b.FlatAppearance.BorderSize = 0
        Else
            b.BackColor = CLR_BTN_SEC_BG
            b.ForeColor = CLR_BTN_SEC_FG
            b.FlatAppearance.BorderSize = 1
            b.FlatAppearance.BorderColor = CLR_BORDER
        End If
        Return b
    End Function

    ' ============================================================
    '  EVENTOS — carga, calculadora, abrir cajón
    ' ============================================================
    Private Sub FrmArqueoV15_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Builds the base shell. After it, the split panel, paginator and total label are
            ' hidden so the arqueo layout fills the screen.
            InicializarFormularioBase()
            ' Pantalla completa, sin SplitContainer ni paginador.
            If SplitContainer1 IsNot Nothing Then SplitContainer1.Panel1Collapsed = True
            If PanelPaginacion IsNot Nothing Then PanelPaginacion.Visible = False
            If lblTotal IsNot Nothing Then lblTotal.Visible = False
            ' Selecting index 0 inside CargarCajas raises SelectedIndexChanged, which already runs
            ' DetectarYCargarArqueo once before the explicit call below.
            CargarCajas()
            EnterViewMode()
            ' Detección de arqueo existente por FECHA: el día ya guardado
            ' carga el formulario EN MODO VISTA (READONLY, sin acciones de
            ' edición) y se muestra el cuadre persistido.
            DetectarYCargarArqueo()
            ' Called after the mode is known, so the form first appears already in capture or view
            ' state.
            MostrarFormularioBase()
            ' Saldo inicial con foco y texto seleccionado (reemplazo directo).
            If Not _modoVista AndAlso _txtSaldoInicial IsNot Nothing Then
                ' Focus and selection apply only in capture mode, so the typed amount replaces the
                ' suggested balance.
                Me.ActiveControl = _txtSaldoInicial
                _txtSaldoInicial.Focus()
                _txtSaldoInicial.SelectAll()
            End If
        Catch ex As Exception
            ' Any failure during setup is logged and also shown to the user, but the form stays
            ' open.
            LogArqueo("Load", ex)
            MessageBox.Show("Error inicializando Arqueo V1.5: " & ex.Message, "Arqueo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Puebla las cajas EXISTENTES (distintas en arqueos) para no permitir
    ''' una caja fantasma; si no hay ninguna, una "Caja 1".</summary>
    Private Sub CargarCajas()
        Try
            ' SQL already drops null and blank names and removes duplicates; the loop repeats the
            ' check after trimming.
            Dim dt = DataService.ExecuteQuery("SELECT DISTINCT caja FROM arqueos WHERE caja IS NOT NULL AND TRIM(caja) <> '' ORDER BY caja")
            Dim lista As New List(Of String)
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim c As String = Convert.ToString(r("caja")).Trim()
                    ' Contains after Trim merges names that differ only by surrounding spaces, for
                    ' example "Caja 1" and "Caja 1 ".
                    If c.Length > 0 AndAlso Not lista.Contains(c) Then lista.Add(c)
                Next
            End If
            ' With no history, one default name is offered, so the combo always has a selection to
            ' save.
            If lista.Count = 0 Then lista.Add("Caja 1")
            ' The flag does not block the combo's handler: setting SelectedIndex still runs
            ' DetectarYCargarArqueo.
            _suspendConteo = True
            Try
                _cmbCaja.Items.Clear()
                _cmbCaja.Items.AddRange(lista.ToArray())
                _cmbCaja.SelectedIndex = 0
            Finally
                _suspendConteo = False
            End Try
        Catch ex As Exception
            LogArqueo("CargarCajas", ex)
        End Try
    End Sub

    ''' <summary>Sugiere el saldo inicial del día sin arqueo guardado: saldo
    ''' final del arqueo inmediatamente anterior + su diferencia de cuadre
    ''' persistida (sobrante suma, faltante resta). Editable; se congela si
    ''' existe arqueo.</summary>
    Private Sub SugerirSaldoInicial()
        Try
            Dim f As String = _dtpFecha.Value.Date.ToString("yyyy-MM-dd")
            ' Looks only at strictly earlier dates. The latest date wins, and ties go to the
            ' highest id. A null diferencia counts as 0.
            Dim v = DataService.ExecuteScalar("SELECT saldo_final + COALESCE(diferencia, 0) FROM arqueos WHERE date(fecha) < '" & f & "' ORDER BY date(fecha) DESC, id DESC LIMIT 1")
            Dim sug As Decimal = 0D
            ' With no earlier arqueo the scalar is null and the suggestion stays 0.
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then sug = Convert.ToDecimal(v)
            If _txtSaldoInicial IsNot Nothing Then _txtSaldoInicial.Text = FormatMoneda(sug)
            _saldoInicial = sug
        Catch ex As Exception
            LogArqueo("SugerirSaldoInicial", ex)
        End Try
    End Sub

    ''' <summary>Detecta si el día elegido ya tiene arqueo. Si existe, carga el
    ''' formulario EN MODO VISTA (READONLY, sin acciones de edición) y muestra
    ''' el cuadre persistido. Si no, permite capturar y sugiere el saldo inicial.</summary>
    Private Sub DetectarYCargarArqueo()
        Try
            ' Only the date part of the "yyyy-MM-dd" text matters, so the picker's time of day has
            ' no effect.
            Dim f As String = _dtpFecha.Value.ToString("yyyy-MM-dd")
            ' If the date has more than one arqueo, the one with the highest id is shown.
            Dim v = DataService.ExecuteScalar("SELECT id FROM arqueos WHERE date(fecha)='" & f & "' ORDER BY id DESC LIMIT 1")
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then
                _arqueoExistenteId = Convert.ToInt32(v)
                ' The saved balance is loaded first, then the grids are zeroed and refilled, so
                ' denominations without saved rows show 0.
                CargarSaldoGuardado(_arqueoExistenteId)
                LimpiarConteo()
                CargarConteoGuardado(_arqueoExistenteId) ' conteo guardado
                ' The mode is set before Recalcular, which branches on _modoVista to pick the
                ' persisted or the live calculation.
                AplicarModoFormulario(esVista:=True)
            Else
                _arqueoExistenteId = 0
                SugerirSaldoInicial()
                LimpiarConteo()
                AplicarModoFormulario(esVista:=False)
            End If
        Catch ex As Exception
            LogArqueo("DetectarYCargarArqueo", ex)
        End Try
        ' Outside the Try, so the figures are refreshed even when the lookup above failed.
        Recalcular()
    End Sub

    ''' <summary>Aplica el modo VISTA (READONLY, sin acciones de edición) al
    ''' formulario de un arqueo ya guardado, o el modo CAPTURA si no existe.</summary>
    Private Sub AplicarModoFormulario(esVista As Boolean)
        _modoVista = esVista
        If _txtSaldoInicial IsNot Nothing Then _txtSaldoInicial.ReadOnly = esVista
        ' Conteo en MODO VISTA: como el saldo inicial, la captura queda
        ' congelada (ReadOnly) y muestra lo arqueado.
        If _gridBilletes IsNot Nothing Then _gridBilletes.ReadOnly = esVista
        If _gridMonedas IsNot Nothing Then _gridMonedas.ReadOnly = esVista
        If _btnConfirmar IsNot Nothing Then
            ' Confirmar and Eliminar are always in opposite states; Imprimir follows Eliminar, so
            ' printing is only possible for a saved arqueo.
            _btnConfirmar.Enabled = Not esVista
            _btnConfirmar.Text = If(esVista, "✓  Arqueo confirmado", "✓  Confirmar arqueo")
            _btnConfirmar.BackColor = If(esVista, _clrTheme, CLR_SUCCESS)
        End If
        If _btnImprimir IsNot Nothing Then _btnImprimir.Enabled = esVista
        If _btnEliminar IsNot Nothing Then _btnEliminar.Enabled = esVista
        If _lblEstadoChip IsNot Nothing Then
            If esVista Then
                _lblEstadoChip.Text = "● Cerrada"
                _lblEstadoChip.BackColor = CLR_DANGER_BG : _lblEstadoChip.ForeColor = CLR_DANGER_FG
            Else
                _lblEstadoChip.Text = "● Abierta"
                _lblEstadoChip.BackColor = CLR_SUCCESS_BG : _lblEstadoChip.ForeColor = CLR_SUCCESS_FG
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the stored opening balance for view mode; a null or missing value becomes 0.
    ''' </summary>
    Private Sub CargarSaldoGuardado(arqueoId As Integer)
        Try
            Dim v = DataService.ExecuteScalar("SELECT saldo_inicial FROM arqueos WHERE id=" & arqueoId)
            Dim sl As Decimal = If(v Is Nothing OrElse IsDBNull(v), 0D, Convert.ToDecimal(v))
            If _txtSaldoInicial IsNot Nothing Then _txtSaldoInicial.Text = FormatMoneda(sl)
            _saldoInicial = sl
        Catch ex As Exception
            LogArqueo("CargarSaldoGuardado", ex)
        End Try
    End Sub

    ''' <summary>Precarga el conteo guardado (billetes y monedas) con sus
    ''' subtotales por denominación; las denominaciones que ya no existen en
    ''' el catálogo quedan fuera.</summary>
    Private Sub CargarConteoGuardado(arqueoId As Integer)
        Try
            Dim dt = DataService.ExecuteQuery("SELECT denominacion, cantidad FROM arqueo_billetes WHERE arqueo_id=" & arqueoId)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
            ' Pairs of {denomination, quantity}; a null quantity becomes 0.
            Dim pendientes As New List(Of Integer())
            For Each r As DataRow In dt.Rows
                Dim den As Integer = Convert.ToInt32(r("denominacion"))
                Dim cant As Integer = If(IsDBNull(r("cantidad")), 0, Convert.ToInt32(r("cantidad")))
                pendientes.Add({den, cant})
            Next
            _suspendConteo = True
            Try
                For Each g In {_gridBilletes, _gridMonedas}
                    If g Is Nothing Then Continue For
                    For Each row As DataGridViewRow In g.Rows
                        Dim denom As Integer = If(row.Tag IsNot Nothing, CInt(row.Tag), 0)
                        ' Matching is by denomination only, taking the first pending pair. Pairs
                        ' that match no row of either grid are simply left unused.
                        Dim idx As Integer = pendientes.FindIndex(Function(s) s(0) = denom)
                        If idx >= 0 Then
                            Dim cant As Integer = pendientes(idx)(1)
                            ' Removing the used pair lets a second saved 1000 row fill the coin
                            ' grid after the first one filled the bill grid.
                            pendientes.RemoveAt(idx)
                            row.Cells("cant").Value = cant
                            row.Cells("subtotal").Value = FormatMoneda(CDec(denom) * cant)
                        End If
                    Next
                Next
            Finally
                _suspendConteo = False
            End Try
        Catch ex As Exception
            LogArqueo("CargarConteoGuardado", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets every quantity to 0 and every subtotal to $0 in both grids, without triggering
    ''' recalculation. It does not update the totals labels itself.
    ''' </summary>
    Private Sub LimpiarConteo()
        _suspendConteo = True
        Try
            For Each g In {_gridBilletes, _gridMonedas}
                If g Is Nothing Then Continue For
                For Each row As DataGridViewRow In g.Rows
                    row.Cells("cant").Value = 0
                    row.Cells("subtotal").Value = FormatMoneda(0D)
                Next
            Next
        Finally
            _suspendConteo = False
        End Try
    End Sub

    ''' <summary>Elimina el arqueo del día y todos sus registros en cascada
    ''' (conteo + detalle + cabecera), luego refresca. El botón queda
    ''' habilitado solo con arqueo existente.</summary>
    Private Sub OnEliminarArqueoClick(sender As Object, e As EventArgs)
        ' Nothing to delete when no saved arqueo is loaded.
        If _arqueoExistenteId <= 0 Then Exit Sub
        Dim conf = MessageBox.Show("¿Eliminar el arqueo #" & _arqueoExistenteId & " del " &
                                   _dtpFecha.Value.ToString("dd/MM/yyyy") & "?" & vbCrLf &
                                   "Esta accion no se puede deshacer.",
                                   "Eliminar arqueo", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        If conf <> DialogResult.Yes Then Exit Sub
        Try
            Dim id As Integer = _arqueoExistenteId
            ' Child rows (count, then detail) go first and the header row last, so no child row is
            ' left pointing to an already-deleted header.
            DataService.ExecuteNonQuery("DELETE FROM arqueo_billetes WHERE arqueo_id=" & id)
            DataService.ExecuteNonQuery("DELETE FROM arqueo_detalle WHERE arqueo_id=" & id)
            DataService.ExecuteNonQuery("DELETE FROM arqueos WHERE id=" & id)
            MessageBox.Show("Arqueo eliminado.", "Arqueo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The reload shows the next arqueo of the same date if one exists; otherwise the form
            ' returns to capture mode with a new suggestion.
            DetectarYCargarArqueo()
        Catch ex As Exception
            LogArqueo("OnEliminarClick", ex)
            MessageBox.Show("No se pudo eliminar: " & ex.Message, "Arqueo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Recalcula desde BD todas las cifras del formulario: es el punto
    ''' único de actualización (llamado en eventos de cambio: fecha, caja y
    ''' saldo inicial).</summary>
    Private Sub Recalcular()
        Try
            Dim f As Date = _dtpFecha.Value.Date
            ' The opening balance is reparsed from the text on each call, so edits take effect
            ' even when the Leave or Enter handlers did not run.
            _saldoInicial = ParseMoneda(_txtSaldoInicial.Text)
            ' The text is reformatted only when the box lacks focus, so it is not rewritten while
            ' the user is still typing.
            If _txtSaldoInicial IsNot Nothing AndAlso Not _txtSaldoInicial.Focused Then
                _txtSaldoInicial.Text = FormatMoneda(_saldoInicial)
            End If
            ' Cada CargarLista devuelve el total VIGENTE (no anulado).
            _tIngresos = CargarLista(_gridIngresos, _lblAnulIngresos,
                ("SELECT v.id AS id, strftime('%H:%M', v.hora) AS hora, " &
                 "COALESCE(NULLIF(TRIM(v.tipo),''),'Venta') AS concepto, COALESCE(v.total,0) AS total, " &
                 "CASE WHEN lower(COALESCE(v.estado,''))='anulada' THEN 1 ELSE 0 END AS anul " &
                 "FROM ventas v WHERE date(v.fecha)='{F}' AND lower(COALESCE(v.estado,'')) IN ('activa','anulada') " &
                 "AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id=v.id) " &
                 "UNION ALL " &
                 "SELECT v.id AS id, strftime('%H:%M', v.hora) AS hora, " &
                 "COALESCE(NULLIF(TRIM(v.tipo),''),'Venta') AS concepto, COALESCE(SUM(vp.monto),0) AS total, 0 AS anul " &
                 "FROM ventas v JOIN venta_pagos vp ON vp.venta_id=v.id " &
                 "WHERE date(v.fecha)='{F}' AND lower(COALESCE(vp.medio,'')) LIKE 'efectivo%' AND lower(COALESCE(v.estado,''))<>'anulada' " &
                 "GROUP BY v.id ORDER BY hora, id"), f)
            ' The ingresos query above returns two kinds of rows. Sales without payment rows
            ' appear at their full total, including voided ones, which are struck and not summed.
            ' Sales with payment rows show only their cash part. For example, a 100000 sale paid
            ' 60000 in cash and 40000 by transfer lists 60000 here; the 40000 is counted under
            ' transfers below. Egresos counts only cash-drawer expenses, and a null payment method
            ' counts as the drawer.
            _tEgresos = CargarLista(_gridEgresos, _lblAnulEgresos,
                "SELECT id, strftime('%H:%M', hora) AS hora, COALESCE(NULLIF(TRIM(concepto),''),'Egreso') AS concepto, " &
                "COALESCE(total,0) AS total, COALESCE(anulado,0) AS anul FROM egresos " &
                "WHERE date(fecha)='{F}' AND lower(COALESCE(metodo_pago,'caja'))='caja' ORDER BY hora, id", f)
            ' Transferencias: ventas estado='transferencia' + pagos por
            ' transferencia (valor del pago, no la deuda).
            _tTransfer = EscalarDecimal("SELECT COALESCE(SUM(v.total),0) FROM ventas v " &
                "WHERE date(v.fecha)='{F}' AND lower(COALESCE(v.estado,''))='transferencia' " &
                "AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id=v.id)", f) +
                EscalarDecimal("SELECT COALESCE(SUM(vp.monto),0) FROM venta_pagos vp JOIN ventas v ON v.id=vp.venta_id " &
                "WHERE date(vp.fecha)='{F}' AND lower(COALESCE(vp.medio,'')) LIKE 'transferencia%' AND lower(COALESCE(v.estado,''))<>'anulada'", f)
            ' Créditos: ventas a crédito del día.
            _tCreditos = EscalarDecimal("SELECT COALESCE(SUM(total),0) FROM ventas " &
                "WHERE date(fecha)='{F}' AND lower(COALESCE(estado,''))='credito'", f)
            ' Abonos de crédito: en efectivo SUMAN a ingresos, por transferencia a transferencias.
            _tIngresos += EscalarDecimal("SELECT COALESCE(SUM(monto),0) FROM credito_abono " &
                "WHERE date(fecha_abono)='{F}' AND anulado=0 AND lower(COALESCE(metodo_pago,''))='efectivo'", f)
            ' Credit payments are split by method: "efectivo" ones were added to _tIngresos just
            ' above, and every other method, including a blank one, is added to transfers.
            _tTransfer += EscalarDecimal("SELECT COALESCE(SUM(monto),0) FROM credito_abono " &
                "WHERE date(fecha_abono)='{F}' AND anulado=0 AND lower(COALESCE(metodo_pago,''))<>'efectivo'", f)

            ' Panel externo: ingresos por transferencia/crédito y egresos externos.
            CargarLista(_gridIngresosExt, _lblAnulIngresosExt,
                ("SELECT v.id AS id, strftime('%H:%M', v.hora) AS hora, " &
                 "COALESCE(NULLIF(TRIM(v.estado),''),'Venta') AS concepto, COALESCE(v.total,0) AS total, 0 AS anul FROM ventas v " &
                 "WHERE date(v.fecha)='{F}' AND lower(COALESCE(v.estado,'')) IN ('transferencia','credito') " &
                 "AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id=v.id) " &
                 "UNION ALL " &
                 "SELECT v.id AS id, strftime('%H:%M', v.hora) AS hora, " &
                 "'Transferencia' AS concepto, COALESCE(SUM(vp.monto),0) AS total, 0 AS anul " &
                 "FROM ventas v JOIN venta_pagos vp ON vp.venta_id=v.id " &
                 "WHERE date(v.fecha)='{F}' AND lower(COALESCE(vp.medio,'')) LIKE 'transferencia%' AND lower(COALESCE(v.estado,''))<>'anulada' " &
                 "GROUP BY v.id ORDER BY hora, id"), f)
            ' Voided external expenses are filtered out in SQL, so this list never shows struck
            ' rows and its counter stays at "0 anul.".
            _tEgresosExt = CargarLista(_gridEgresosExt, _lblAnulEgresosExt,
                "SELECT id, strftime('%H:%M', hora) AS hora, COALESCE(NULLIF(TRIM(concepto),''),'Egreso') AS concepto, " &
                "COALESCE(total,0) AS total, COALESCE(anulado,0) AS anul FROM egresos " &
                "WHERE date(fecha)='{F}' AND lower(COALESCE(metodo_pago,''))='externo' AND COALESCE(anulado,0)=0 ORDER BY hora, id", f)
            ' The COUNT is read through EscalarDecimal and converted to Integer; a failed query
            ' yields 0.
            _anulCount = CInt(EscalarDecimal("SELECT COUNT(*) FROM ventas WHERE date(fecha)='{F}' AND lower(COALESCE(estado,''))='anulada'", f))

            ' Transferencias y Créditos son informativos (NO suman al total de ingresos).
            _lblTransferencias.Text = FormatMoneda(_tTransfer)
            ' Transfers, credits and external expenses are shown here in both modes; the remaining
            ' cards are filled by the branch below.
            _lblCreditos.Text = FormatMoneda(_tCreditos) ' informativo
            _lblEgresosExt.Text = FormatMoneda(_tEgresosExt)
            ' Efectivo esperado, contado y semáforo.
            ' MODO VISTA: el cuadre parte del arqueo PERSISTIDO; el conteo en
            ' vista ya lo precargó CargarConteoGuardado.
            If _modoVista AndAlso _arqueoExistenteId > 0 Then
                MostrarCuadreGuardado()
            Else
                ' Only the ingresos card is masked in blind mode; egresos stays visible.
                _lblIngresos.Text = If(ArqueoCiego(), MASCARA_CIEGO, FormatMoneda(_tIngresos))
                _lblEgresos.Text = FormatMoneda(_tEgresos)
                ' Capture mode: computes the cuadre from the current count in the grids.
                RecalcularContado()
            End If
        Catch ex As Exception
            LogArqueo("Recalcular", ex)
        End Try
    End Sub

    ''' <summary>Modo VISTA: muestra el cuadre con el saldo inicial PERSISTIDO
    ''' del arqueo y el efectivo contado del conteo guardado (o, sin desglose,
    ''' el saldo final guardado).</summary>
    Private Sub MostrarCuadreGuardado()
        Try
            ' If the saved row has vanished, the live calculation is used instead, with
            ' _saldoInicial as last loaded.
            Dim dt = DataService.ExecuteQuery("SELECT saldo_inicial, saldo_final FROM arqueos WHERE id=" & _arqueoExistenteId)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                ' Sin fila persistida: se conserva lo recalculado.
                RecalcularContado()
                Return
            End If
            Dim row = dt.Rows(0)
            ' DecCol turns a missing column or a null value into 0.
            Dim sl As Decimal = DecCol(row, "saldo_inicial")
            Dim sf As Decimal = DecCol(row, "saldo_final")
            Dim cB As Decimal = SumarConteo(_gridBilletes)
            Dim cM As Decimal = SumarConteo(_gridMonedas)
            ' The counted cash is the saved bill and coin count when it is positive. With no saved
            ' count it falls back to the stored saldo_final; for example, a stored saldo_final of
            ' 1200000 with no count shows 1200000 as counted.
            Dim desglose As Decimal = cB + cM
            ' Efectivo contado visible: la suma del conteo si hay desglose; sin
            ' desglose, el saldo final guardado.
            Dim contado As Decimal = If(desglose > 0D, desglose, sf)

            ' Ingresos/Egresos: los recalculados del día.
            _lblIngresos.Text = FormatMoneda(_tIngresos)
            _lblEgresos.Text = FormatMoneda(_tEgresos)
            ' Cuadre: diferencia = contado − esperado.
            _ultimoCalculo = ArqueoCuadreService.Calcular(sl, _tIngresos, _tEgresos, contado,
                                                          _tTransfer, _tCreditos, _tEgresosExt, _anulCount)
            ' Both the final-balance card and the expected card show the same EfectivoEsperado
            ' value.
            _lblSaldoFinal.Text = FormatMoneda(_ultimoCalculo.EfectivoEsperado)
            _lblEsperado.Text = FormatMoneda(_ultimoCalculo.EfectivoEsperado)
            _lblContado.Text = FormatMoneda(contado)
            _lblTotalContado.Text = "Total contado: " & FormatMoneda(contado)
            ' The note distinguishes a real bill and coin count from a counted figure that was
            ' derived from the stored saldo_final.
            If desglose > 0D Then
                _lblDesglose.Text = "Billetes " & FormatMoneda(cB) & "  ·  Monedas " & FormatMoneda(cM)
            Else
                _lblDesglose.Text = "(sin desglose: contado derivado del cierre)"
            End If
            ' ArqueoCiego is False in view mode, so the saved result is always painted with its
            ' state color.
            PintarSemaforo(_ultimoCalculo)
        Catch ex As Exception
            LogArqueo("MostrarCuadreGuardado", ex)
        End Try
    End Sub

    ' Lectura defensiva de una columna decimal (NULL → 0).
    Private Shared Function DecCol(r As DataRow, col As String) As Decimal
        If r Is Nothing OrElse Not r.Table.Columns.Contains(col) OrElse IsDBNull(r(col)) Then Return 0D
        Return Convert.ToDecimal(r(col))
    End Function

    ' Recalcula SOLO el conteo (billetes + monedas) y el cuadre contra el
    ' efectivo esperado; los ingresos y egresos ya vienen de Recalcular.
    Private Sub RecalcularContado()
        Try
            Dim cB As Decimal = SumarConteo(_gridBilletes) ' billetes
            Dim cM As Decimal = SumarConteo(_gridMonedas)  ' monedas
            Dim cTot As Decimal = cB + cM

            ' Every figure needed for saving and printing is taken from this result object.
            _ultimoCalculo = ArqueoCuadreService.Calcular(
                _saldoInicial, _tIngresos, _tEgresos, cTot,
                _tTransfer, _tCreditos, _tEgresosExt, _anulCount)

            ' In blind mode the expected values are masked, but the counted amounts stay visible
            ' because the cashier entered them.
            Dim ciego As Boolean = ArqueoCiego()
            _lblSaldoFinal.Text = If(ciego, MASCARA_CIEGO, FormatMoneda(_ultimoCalculo.EfectivoEsperado))
            _lblEsperado.Text = If(ciego, MASCARA_CIEGO, FormatMoneda(_ultimoCalculo.EfectivoEsperado))
            _lblContado.Text = FormatMoneda(cTot)
            _lblTotalContado.Text = "Total contado: " & FormatMoneda(cTot)
            _lblDesglose.Text = "Billetes " & FormatMoneda(cB) & "  ·  Monedas " & FormatMoneda(cM)
            PintarSemaforo(_ultimoCalculo)
        Catch ex As Exception
            LogArqueo("RecalcularContado", ex)
        End Try
    End Sub

    ''' <summary>"Arqueo ciego": lo controla el permiso Visualizar_Arqueo =
    ''' "No". En MODO VISTA nunca es ciego.</summary>
    Private Function ArqueoCiego() As Boolean
        Try
            ' Once an arqueo is saved, its result is shown unmasked to every user.
            If _modoVista Then Return False ' vista del arqueo ya capturado: sin enmascarar
            If Usuario_Permisos IsNot Nothing AndAlso Usuario_Permisos.Rows.Count > 0 _
               AndAlso Usuario_Permisos.Columns.Contains("Visualizar_Arqueo") Then
                Return String.Equals(Convert.ToString(Usuario_Permisos.Rows(0)("Visualizar_Arqueo")).Trim(),
                                     "No", StringComparison.OrdinalIgnoreCase)
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Paints the traffic light from the result's Estado: warning colors for Sobrante, danger
    ''' colors for Faltante, success colors otherwise. In blind mode it paints a neutral gray mask
    ''' instead.
    ''' </summary>
    Private Sub PintarSemaforo(calc As ArqueoCalculo)
        ' In blind mode no state color is used, because the color alone would reveal whether cash
        ' is short or over.
        If ArqueoCiego() Then
            ' Dato oculto: pintar el cuadre habilitaría la inferencia por color.
            _pnlSemaforo.BackColor = Color.FromArgb(238, 238, 238) ' gris neutro
            _lblSemaforoTitulo.Text = "ARQUEO CIEGO"
            _lblSemaforoTitulo.ForeColor = Color.FromArgb(120, 120, 120)
            _lblSemaforoValor.Text = MASCARA_CIEGO
            _lblSemaforoValor.ForeColor = Color.FromArgb(120, 120, 120)
            Return
        End If
        Dim bg, fg As Color, titulo As String
        ' Any state other than Sobrante or Faltante, including the balanced state, falls to the
        ' success colors.
        Select Case calc.Estado
            Case EstadoCuadre.Sobrante
                bg = CLR_WARN_BG : fg = CLR_WARN_FG : titulo = "SOBRANTE"
            Case EstadoCuadre.Faltante
                bg = CLR_DANGER_BG : fg = CLR_DANGER_FG : titulo = "FALTANTE"
            Case Else
                bg = CLR_SUCCESS_BG : fg = CLR_SUCCESS_FG : titulo = "CUADRE"
        End Select
        _pnlSemaforo.BackColor = bg
        _lblSemaforoTitulo.Text = titulo
        _lblSemaforoTitulo.ForeColor = fg
        ' The difference is shown with the culture's currency format, so a shortage appears with
        ' its sign.
        _lblSemaforoValor.Text = FormatMoneda(calc.Diferencia)
        _lblSemaforoValor.ForeColor = fg
    End Sub

    ''' <summary>Carga una lista en una cuadrícula y devuelve el total VIGENTE
    ''' (no anulado); pinta el número de anuladas en su etiqueta. Las anuladas
    ''' van en el MISMO listado, sin sumar, en gris y tachadas. La columna
    ''' 'anul' (0/1) decide internamente y no se muestra.</summary>
    Private Function CargarLista(grid As DataGridView, lblAnul As Label, sqlTpl As String, fecha As Date) As Decimal
        Dim totalVigente As Decimal = 0D, anulCount As Integer = 0
        Try
            ' The grid is cleared first, so repeated Recalcular calls never append duplicate rows.
            grid.Rows.Clear()
            ' "{F}" is replaced by the date as yyyy-MM-dd, the same form the SQL compares with
            ' date(...).
            Dim dt = DataService.ExecuteQuery(sqlTpl.Replace("{F}", fecha.ToString("yyyy-MM-dd")))
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim id As String = Convert.ToString(r("id"))
                    Dim hora As String = Hora12(Convert.ToString(r("hora")))
                    Dim concepto As String = Convert.ToString(r("concepto"))
                    Dim total As Decimal = If(IsDBNull(r("total")), 0D, Convert.ToDecimal(r("total")))
                    ' The anul column must be present and not null; otherwise the conversion
                    ' throws and the loop stops in the Catch.
                    Dim anulado As Boolean = Convert.ToInt32(r("anul")) <> 0
                    Dim idx As Integer = grid.Rows.Add(id, hora, concepto, total)
                    If anulado Then
                        anulCount += 1
                        ' Anulada: NO suma, fila completamente gris y tachada.
                        Dim st = grid.Rows(idx).DefaultCellStyle
                        st.ForeColor = CLR_TXT_MUTED
                        ' The strikeout font is derived from the grid font, so voided rows keep
                        ' the same size as the other rows.
                        st.Font = New Font(grid.Font, FontStyle.Strikeout)
                    Else
                        ' Only non-voided rows add to the returned total.
                        totalVigente += total
                    End If
                Next
            End If
        Catch ex As Exception
            ' On error the rows and totals added so far are kept; the label below is still updated
            ' and the partial total is returned.
            LogArqueo("CargarLista", ex)
        End Try
        ' The label is written after the Try, so it reflects what was actually loaded even after a
        ' failure.
        If lblAnul IsNot Nothing Then lblAnul.Text = anulCount.ToString() & " anul."
        Return totalVigente
    End Function

    ''' <summary>
    ''' Runs a single-value template query with "{F}" replaced by the date. A null result or any
    ''' error returns 0, so a failed query shows up as a zero amount.
    ''' </summary>
    Private Function EscalarDecimal(sqlTpl As String, fecha As Date) As Decimal
        Try
            Dim v = DataService.ExecuteScalar(sqlTpl.Replace("{F}", fecha.ToString("yyyy-MM-dd")))
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then Return Convert.ToDecimal(v)
        Catch ex As Exception
            LogArqueo("EscalarDecimal", ex)
        End Try
        Return 0D
    End Function

    Private Sub OnCalculadoraClick(sender As Object, e As EventArgs)
        ' Abre la calculadora de Windows.
        Try
            ' Launches the Windows calculator by its executable name; a failure only shows a
            ' notice and is not logged.
            Process.Start("calc.exe")
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir la calculadora del sistema.", "Arqueo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub OnAbrirCajonClick(sender As Object, e As EventArgs)
        ' Abre el cajón de dinero por la impresora.
        Try
            ' Abrir_Cajon opens the cash drawer; errors are logged without any message to the
            ' user.
            Abrir_Cajon()
        Catch ex As Exception
            LogArqueo("OnAbrirCajonClick", ex)
        End Try
    End Sub

    ' ---------------- Imprimir el arqueo ----------------
    Private WithEvents HojaArqueo As New PrintDocument()

    ''' <summary>
    ''' Prints the sheet for the current result on the invoice printer. The button is only enabled
    ''' in view mode.
    ''' </summary>
    Private Sub OnImprimirClick(sender As Object, e As EventArgs)
        ' Builds a result if none exists yet; if that still fails, nothing is printed.
        If _ultimoCalculo Is Nothing Then Recalcular()
        If _ultimoCalculo Is Nothing Then Exit Sub
        Try
            ' Checks the configured invoice printer, or passes an empty name when none is
            ' configured, before sending the job.
            If Not EsImpresoraDisponible(If(Impresora_Factura <> "", Impresora_Factura, "")) Then
                MostrarImpresoraNoDisponible(Nombre_Empresa)
                Exit Sub
            End If
            ' With no configured name, the PrintDocument keeps its default printer.
            If Impresora_Factura <> "" Then
                HojaArqueo.PrinterSettings.PrinterName = Impresora_Factura
            End If
            ' Print raises HojaArqueo_PrintPage once per page; the handler never sets
            ' HasMorePages, so the sheet is always one page.
            HojaArqueo.Print()
        Catch ex As Exception
            If EsExcepcionImpresora(ex) Then
                MostrarImpresoraNoDisponible(Nombre_Empresa)
            Else
                MessageBox.Show("Error al imprimir: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Draws the sheet from _ultimoCalculo plus the live date, shift, cash-box and grid values.
    ''' Lines are placed by adding fixed pixel steps to y.
    ''' </summary>
    Private Sub HojaArqueo_PrintPage(sender As Object, e As PrintPageEventArgs) Handles HojaArqueo.PrintPage
        ' The scale is set before anything is drawn, so every coordinate below is in the adjusted
        ' units.
        AjustarEscalaHoja(sender, e)
        Try
            ' Uses the last stored result; printing is reachable only in view mode, where nothing
            ' is masked.
            Dim c = _ultimoCalculo
            If c Is Nothing Then Exit Sub
            Dim fhTit As New Font("Arial", 15, FontStyle.Bold)
            Dim fhSub As New Font("Arial", 12, FontStyle.Bold)
            Dim fhNor As New Font("Arial", 10, FontStyle.Regular)
            ' Starting vertical position; each DrawString advances y by a fixed step that matches
            ' its font size.
            Dim y As Integer = 30
            e.Graphics.DrawString("Arqueo de Caja", fhTit, Brushes.Black, 10, y) : y += 24
            e.Graphics.DrawString("Fecha: " & _dtpFecha.Value.ToString("dd/MM/yyyy"), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Hora: " & Date.Now.ToString("h:mm tt").ToLowerInvariant(), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Usuario: " & Usuario, fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Turno: " & Convert.ToString(_cmbTurno.SelectedItem) & "   Caja: " & Convert.ToString(_cmbCaja.SelectedItem), fhNor, Brushes.Black, 10, y) : y += 24
            e.Graphics.DrawString("Saldo Inicial: " & FormatMoneda(c.SaldoInicial), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Ingresos: " & FormatMoneda(c.Ingresos), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Egresos: " & FormatMoneda(c.Egresos), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Efectivo Esperado: " & FormatMoneda(c.EfectivoEsperado), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Efectivo Contado: " & FormatMoneda(c.EfectivoContado), fhNor, Brushes.Black, 10, y) : y += 20
            ' The state enum's name in upper case followed by the difference, for example
            ' "FALTANTE: " and the amount.
            e.Graphics.DrawString(c.Estado.ToString().ToUpperInvariant() & ": " & FormatMoneda(c.Diferencia), fhSub, Brushes.Black, 10, y) : y += 28
            e.Graphics.DrawString("Datos Adicionales", fhSub, Brushes.Black, 10, y) : y += 20
            e.Graphics.DrawString("Transferencias: " & FormatMoneda(c.Transferencias), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Creditos: " & FormatMoneda(c.Creditos), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Egresos Ext: " & FormatMoneda(c.EgresosExternos), fhNor, Brushes.Black, 10, y) : y += 18
            e.Graphics.DrawString("Anulaciones: " & c.AnulacionesCount, fhNor, Brushes.Black, 10, y) : y += 22
            ' Desglose de billetes y monedas (informativo si se contó).
            Dim cB As Decimal = SumarConteo(_gridBilletes)
            Dim cM As Decimal = SumarConteo(_gridMonedas)
            ' The count line is printed only when some bills or coins were counted.
            If cB + cM > 0D Then
                e.Graphics.DrawString("Conteo: Billetes " & FormatMoneda(cB) & "  ·  Monedas " & FormatMoneda(cM), fhNor, Brushes.Black, 10, y) : y += 22
            End If
            Dim fhPie As New Font("Arial", 8, FontStyle.Regular)
            ' The footer is drawn at the final y position, after the optional count line.
            e.Graphics.DrawString("Impreso " & Date.Now.ToString("dd/MM/yyyy h:mm tt").ToLowerInvariant() & " — Callavia V1.5", fhPie, Brushes.Black, 10, y)
        Catch ex As Exception
            LogArqueo("HojaArqueo_PrintPage", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the save flow: mode guard, SQLite check, a warning for zero cash, the confirm dialog,
    ''' then the atomic save and a reload into view mode.
    ''' </summary>
    Private Sub OnConfirmarClick(sender As Object, e As EventArgs)
        ' In view mode the day already has a saved arqueo, so nothing is saved again.
        If _modoVista Then Exit Sub ' arqueo ya capturado
        If _ultimoCalculo Is Nothing Then Recalcular()
        ' Persistencia LOCAL ATÓMICA (transacción). El arqueo requiere modo
        ' SQLite (local).
        Dim connStr = ObtenerConnStrSQLite()
        ' A connection string exists only when DataService is the SQLite implementation; any other
        ' back end stops here.
        If String.IsNullOrEmpty(connStr) Then
            MessageBox.Show("El arqueo V1.5 requiere modo SQLite (no Access). No se puede confirmar.",
                            "Arqueo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Sin efectivo contado se pregunta antes; nunca se confirma en cero
        ' silencioso.
        If _ultimoCalculo.EfectivoContado <= 0D Then
            ' A counted total of 0 needs an extra yes before the normal confirmation dialog
            ' appears.
            Dim sinFondos = MessageBox.Show(
                "El efectivo contado es 0. ¿Confirmar el arqueo de todas formas?",
                "Arqueo", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If sinFondos <> DialogResult.Yes Then Exit Sub
        End If
        ' The confirm dialog follows the same masking as the screen, hiding the expected cash and
        ' the result in blind mode.
        Dim ciegoAv As Boolean = ArqueoCiego()
        Dim conf = MessageBox.Show(
            "Confirmar arqueo del " & _dtpFecha.Value.ToString("dd/MM/yyyy") & " (" & Convert.ToString(_cmbCaja.SelectedItem) & ")?" & vbCrLf & vbCrLf &
            "Esperado: " & If(ciegoAv, MASCARA_CIEGO, FormatMoneda(_ultimoCalculo.EfectivoEsperado)) & vbCrLf &
            "Contado:  " & FormatMoneda(_ultimoCalculo.EfectivoContado) & vbCrLf &
            If(ciegoAv, "El resultado se mostrara al confirmar.",
               _ultimoCalculo.Estado.ToString().ToUpperInvariant() & ": " & FormatMoneda(_ultimoCalculo.Diferencia)),
            "Confirmar arqueo", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        ' Only OK proceeds; Cancel or closing the dialog saves nothing.
        If conf <> DialogResult.OK Then Exit Sub
        Try
            ' The new id is shown to the user, and DetectarYCargarArqueo then reloads the date,
            ' finding this row, so the form switches to view mode.
            Dim aid As Integer = GuardarArqueoLocal(connStr)
            MessageBox.Show("Arqueo #" & aid & " guardado localmente." & vbCrLf &
                            "La sincronización con el panel se realiza en segundo plano (T3).",
                            "Arqueo confirmado", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Tras confirmar: va al arqueo recién confirmado (modo vista READONLY).
            DetectarYCargarArqueo()
        Catch ex As Exception
            LogArqueo("OnConfirmarClick", ex)
            MessageBox.Show("No se pudo guardar el arqueo: " & ex.Message, "Arqueo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Persiste el arqueo confirmado en SQLite ATÓMICAMENTE: cabecera
    ''' (saldos + sync_id) + desglose de medios + conteo de billetes y monedas.
    ''' Devuelve el Id SQLite del arqueo insertado. Todo dentro de UNA
    ''' transacción: si algo falla NO queda un arqueo a medias.</summary>
    Private Function GuardarArqueoLocal(connStr As String) As Integer
        Dim c As ArqueoCalculo = _ultimoCalculo
        Dim fechaIso As String = _dtpFecha.Value.ToString("yyyy-MM-dd")
        ' The stored hour is the time of saving, not the time of the selected date.
        Dim horaFmt As String = Date.Now.ToString("HH:mm")
        Dim usuarioId As Integer = ObtenerUsuarioIdActual()
        Dim caja As String = Convert.ToString(_cmbCaja.SelectedItem)
        ' A fresh 32-character hex GUID per save, stored with the header.
        Dim syncId As String = Guid.NewGuid().ToString("N")
        Dim arqueoId As Integer
        Using cn As New SQLite.SQLiteConnection(connStr)
            cn.Open()
            ' If anything throws before Commit, disposing the uncommitted transaction rolls it
            ' back, so no partial arqueo stays in the database.
            Using tx = cn.BeginTransaction()
                ' All values are passed as parameters; the same connection and transaction are
                ' handed to every command.
                Using inc As New SQLite.SQLiteCommand("INSERT INTO arqueos (fecha, hora, usuario_id, caja, saldo_inicial, total_ingresos, total_egresos, saldo_final, diferencia, sync_id) VALUES (@fecha,@hora,@usuario,@caja,@si,@ing,@egr,@sf,@dif,@sync)", cn, tx)
                    inc.Parameters.AddWithValue("@fecha", fechaIso)
                    inc.Parameters.AddWithValue("@hora", horaFmt)
                    inc.Parameters.AddWithValue("@usuario", usuarioId)
                    inc.Parameters.AddWithValue("@caja", caja)
                    inc.Parameters.AddWithValue("@si", c.SaldoInicial)
                    inc.Parameters.AddWithValue("@ing", c.Ingresos)
                    inc.Parameters.AddWithValue("@egr", c.Egresos)
                    ' saldo_final stores the expected cash. SugerirSaldoInicial later adds
                    ' diferencia to it to suggest the next day's opening balance.
                    inc.Parameters.AddWithValue("@sf", c.EfectivoEsperado)
                    ' If Diferencia is counted minus expected, as the note in
                    ' MostrarCuadreGuardado says, the next day's suggested balance equals the cash
                    ' counted here.
                    inc.Parameters.AddWithValue("@dif", c.Diferencia)
                    inc.Parameters.AddWithValue("@sync", syncId)
                    inc.ExecuteNonQuery()
                End Using
                ' last_insert_rowid runs on the same connection inside the transaction, so it
                ' returns the id of the header just inserted.
                Using getId As New SQLite.SQLiteCommand("SELECT last_insert_rowid()", cn, tx)
                    arqueoId = Convert.ToInt32(getId.ExecuteScalar())
                End Using
                ' Desglose de los medios calculados (los montos en cero no se guardan).
                InsertarDetalle(cn, tx, arqueoId, "Efectivo", c.Ingresos)
                ' Each medium has a fixed label in arqueo_detalle; zero amounts are skipped by
                ' InsertarDetalle.
                InsertarDetalle(cn, tx, arqueoId, "EgresoCaja", c.Egresos)
                InsertarDetalle(cn, tx, arqueoId, "Transferencia", c.Transferencias)
                InsertarDetalle(cn, tx, arqueoId, "Credito", c.Creditos)
                InsertarDetalle(cn, tx, arqueoId, "EgresoExterno", c.EgresosExternos)
                ' Conteo real por billetes y monedas.
                GuardarConteo(cn, tx, arqueoId, _gridBilletes)
                ' Coins are saved after bills, so on reload CargarConteoGuardado gets the first
                ' stored 1000 for bills and the second for coins.
                GuardarConteo(cn, tx, arqueoId, _gridMonedas)
                ' Commit runs last, after every detail and count insert has succeeded.
                tx.Commit()
            End Using
        End Using
        Return arqueoId
    End Function

    Private Sub InsertarDetalle(conn As SQLite.SQLiteConnection, tx As SQLite.SQLiteTransaction, arqueoId As Integer, medio As String, monto As Decimal)
        ' Zero amounts add no row; negative amounts are still stored.
        If monto = 0D Then Exit Sub
        Using cm As New SQLite.SQLiteCommand("INSERT INTO arqueo_detalle (arqueo_id, medio, monto) VALUES (@a,@m,@v)", conn, tx)
            cm.Parameters.AddWithValue("@a", arqueoId)
            cm.Parameters.AddWithValue("@m", medio)
            cm.Parameters.AddWithValue("@v", monto)
            cm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes one arqueo_billetes row per counted denomination of a grid, inside the caller's
    ''' transaction. A Nothing grid writes nothing.
    ''' </summary>
    Private Sub GuardarConteo(conn As SQLite.SQLiteConnection, tx As SQLite.SQLiteTransaction, arqueoId As Integer, g As DataGridView)
        If g Is Nothing Then Exit Sub
        For Each r As DataGridViewRow In g.Rows
            Dim denom As Integer = If(r.Tag IsNot Nothing, CInt(r.Tag), 0)
            Dim cant As Integer
            Integer.TryParse(Convert.ToString(r.Cells("cant").Value), cant)
            ' Rows without a positive denomination or quantity are skipped, so uncounted
            ' denominations leave no row.
            If denom <= 0 OrElse cant <= 0 Then Continue For
            Using cd As New SQLite.SQLiteCommand("INSERT INTO arqueo_billetes (arqueo_id, denominacion, cantidad) VALUES (@a,@d,@c)", conn, tx)
                cd.Parameters.AddWithValue("@a", arqueoId)
                cd.Parameters.AddWithValue("@d", denom)
                cd.Parameters.AddWithValue("@c", cant)
                cd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Returns the SQLite connection string, or Nothing when DataService is not the SQLite service;
    ''' OnConfirmarClick treats Nothing as "not allowed".
    ''' </summary>
    Private Function ObtenerConnStrSQLite() As String
        Try
            ' TryCast yields Nothing for other service types instead of throwing.
            Dim dsv = TryCast(DataService, SQLiteV15DataService)
            If dsv IsNot Nothing Then Return dsv.ConnectionString
        Catch ex As Exception
            LogArqueo("ObtenerConnStrSQLite", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the current user's ID from the first row of Usuario_Permisos. A missing table, column
    ''' or non-numeric value gives 0.
    ''' </summary>
    Private Function ObtenerUsuarioIdActual() As Integer
        Try
            If Usuario_Permisos IsNot Nothing AndAlso Usuario_Permisos.Rows.Count > 0 Then
                ' A missing "ID" column throws here; the empty Catch then returns 0.
                Dim v = Usuario_Permisos.Rows(0)("ID")
                Dim id As Integer
                If v IsNot Nothing AndAlso Integer.TryParse(v.ToString(), id) Then Return id
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>Registra el diagnóstico de los errores del Arqueo V1.5 en disco, para
    ''' auditar fallos sin depender de la consola. No lanza ni toca el estado.</summary>
    Private Sub LogArqueo(scope As String, ex As Exception)
        Try
            If ex Is Nothing Then Exit Sub
            ' Each entry is a header with the timestamp and scope, then the exception type and
            ' message, the stack trace and a blank line.
            Dim linea As String = String.Format("---- {0:yyyy-MM-dd HH:mm:ss} | {1} ----{2}{3}: {4}{5}{6}{7}{8}",
                                                DateTime.Now, scope, vbCrLf, ex.GetType().Name,
                                                ex.Message, vbCrLf, ex.StackTrace, vbCrLf, vbCrLf)
            ' Tried in order: a folder under the user's application data, then the temp folder.
            Dim candidatas() As String = {
                IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CallaviaCM", "arqueo_diagnostico.log"),
                IO.Path.Combine(IO.Path.GetTempPath(), "CallaviaCM_arqueo_diagnostico.log")
            }
            ' The first path that accepts the write ends the loop. If every path fails, the entry
            ' is silently lost.
            For Each ruta In candidatas
                Try
                    Dim dir As String = IO.Path.GetDirectoryName(ruta)
                    If Not String.IsNullOrEmpty(dir) AndAlso Not IO.Directory.Exists(dir) Then IO.Directory.CreateDirectory(dir)
                    IO.File.AppendAllText(ruta, linea)
                    ' Return stops after the first successful write, so an entry is never
                    ' duplicated in both files.
                    Return
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

End Class
