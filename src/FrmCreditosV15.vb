' Manages customer credit accounts in a list-and-detail form. The left grid shows customers with a
' pending balance, taken from the credit service and filtered on the server by status and text,
' then in memory by period against each customer's last invoice date. Selecting a row resolves one
' primary invoice for that customer and fills two tabs: "Registrar" (payment entry and payment
' history) and "Detalle" (invoice products and the last 20 credit invoices). Payments and payment
' annulments go through the service, while payment reactivation and invoice annul/reactivate run
' direct UPDATE statements. After every write the form reloads the list and reselects the same
' ClienteId, which reruns the full row load. Option Compare Text makes `=` and `Select Case`
' string comparisons case-insensitive.
Option Compare Text

Imports System.Globalization

''' <summary>
''' FrmCreditosV15 - Pantalla de gestion de creditos dentro de la
''' arquitectura V15 (Punto de Venta V1.5).
'''
''' Sigue el patron de FrmUsuariosV15 (FrmBaseListadoVisual).
'''
''' Layout:
'''   Zona A (top bar): heredada de la base.
'''   Zona B (filtros): PERIODO Dia/Semana/Mes/Rango/Total + ESTADO
'''                     Todas/Con deuda/Al dia + FECHA INI/FIN + CLIENTE + Buscar.
'''   Zona C (lista izquierda): clientes con saldo pendiente.
'''   Zona D (panel derecho con 2 pestanias):
'''       -> "Registrar": detalle del credito + monto + tipo + abonos
'''       -> "Detalle":   cliente, telefono, total, fecha, productos, historial
'''
''' Arquitectura:
'''   - Lee:     clientes con deuda e historial de abonos via CreditoService,
'''              ventas / venta_detalle / credito_abono via DataService.
'''   - Escribe: abonos FIFO y anulaciones via CreditoService, reactivaciones
'''              y anulaciones de credito con UPDATE directo.
''' </summary>
Public Class FrmCreditosV15
    Inherits FrmBaseListadoVisual

    ' ============================================================
    ' TABLAS DE FORMULARIO (pestanias)
    ' ============================================================
    Private tblAbono As TableLayoutPanel      ' "Registrar"
    Private tblDetalleCredito As TableLayoutPanel ' "Detalle"

    ' ------------------------------------------------------------
    ' Labels compartidos entre pestanias
    ' ------------------------------------------------------------
    Private LblClienteSel As Label
    Private LblDetalleHeader As Label

    ' ------------------------------------------------------------
    ' Controles de "Registrar abono"
    ' ------------------------------------------------------------
    Private TxtFacturaActiva As TextBox
    Private TxtSaldoActivo As TextBox
    Private CmbMetodo As ComboBox
    Private TxtMonto As TextBox
    Private LblValidacionAbono As Label

    Private BtnRegistrarAbono As Button
    Private BtnLimpiarAbono As Button

    ' Tabla de abonos registrados
    Private dgvAbonosRegistrados As DataGridView
    Private LblTotalAbonado As Label
    Private LblSaldoPendiente As Label
    Private BtnAnularAbono As Button
    Private BtnActivarAbono As Button
    Private BtnImprimirComprobante As Button

    ' ------------------------------------------------------------
    ' Controles de "Detalle"
    ' ------------------------------------------------------------
    Private TxtClienteDet As TextBox
    Private TxtTelefonoDet As TextBox
    Private TxtTotalDet As TextBox
    Private TxtFechaDet As TextBox
    Private dgvProductosFactura As DataGridView
    Private dgvHistorialCreditos As DataGridView
    Private BtnAnularCredito As Button
    Private BtnActivarCredito As Button
    Private BtnImprimirFactura As Button

    ' ------------------------------------------------------------
    ' Servicio
    ' ------------------------------------------------------------
    Private _svc As ICreditoService
    ''' <summary>
    ''' Customer list in the same order as the grid rows. Every handler maps a grid row to a
    ''' customer by row.Index into this list, so it must stay the exact object bound to ListaItems.
    ''' </summary>
    Private _clientes As New List(Of ClienteCreditoDto)
    ''' <summary>
    ''' Set by CargarDatosDesdeFila and cleared by LimpiarCamposDetalle. The payment validators, the
    ''' history reload and the F2 shortcut all treat Nothing as "no customer selected".
    ''' </summary>
    Private _clienteSeleccionado As ClienteCreditoDto
    ''' <summary>
    ''' Payment history of the selected customer and the DataSource of dgvAbonosRegistrados. Cell
    ''' formatting and the Anular/Activar/Imprimir buttons index it by the grid's current row, so it
    ''' is replaced only together with a rebind.
    ''' </summary>
    Private _historial As New List(Of AbonoMovimientoDto)
    ' Fuente tachada compartida por las filas de abonos anulados.
    Private _fuenteAnulado As Font

    ' Factura primaria cargada para el cliente seleccionado (para el panel Detalle).
    ' Una factura primaria de credito por cliente, que se va completando con mas abonos.
    Private _facturaActivaId As Integer = 0
    Private _facturaActivaTotal As Decimal = 0D
    Private _facturaActivaFecha As Date?
    ''' <summary>
    ''' Raw estado text from the ventas row. It is compared case-insensitively against credito,
    ''' pendiente_pago and anulada to decide which invoice buttons are enabled.
    ''' </summary>
    Private _facturaActivaEstado As String = String.Empty

    ' Estado del filtro del panel izquierdo (Zona B).
    Private _cmbPeriodo As ComboBox         ' Dia / Semana / Mes / Rango / Total
    ''' <summary>
    ''' Its selected text is turned into a FiltroEstadoDeuda by MapEstadoFiltro on every LoadPage.
    ''' </summary>
    Private _cmbEstadoFiltro As ComboBox    ' Todas / Con deuda / Al dia
    ''' <summary>
    ''' Start and end pickers are read only when the period is "Rango". Their Enabled state is
    ''' toggled by OnPeriodoChanged.
    ''' </summary>
    Private _dtpFechaIniFiltro As DateTimePicker
    Private _dtpFechaFinFiltro As DateTimePicker
    ''' <summary>
    ''' Free text passed as-is (after Trim) to ListarClientesConDeuda. Pressing Enter in it triggers
    ''' the same search as the button.
    ''' </summary>
    Private _txtClienteFiltro As TextBox
    Private _btnBuscarCustom As Button      ' boton Buscar con icono

    ' Empty state en la lista izquierda (Zona C), para que el usuario no vea
    ' solo una lista vacia sin contexto.
    Private _lblEmptyState As Label

#Region "Constructor"

    ''' <summary>
    ''' With this constructor _svc stays Nothing until GetSvc builds it lazily from the current
    ''' DataService.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the credit service at once from the given connection string, so GetSvc never needs to
    ''' infer it.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        InitializeComponent()
        _svc = New CreditoService(connectionString)
    End Sub

#End Region

#Region "Hooks de FrmBaseListadoVisual"

    ''' <summary>
    ''' Returning True makes the base form host the detail area in tabs, which CrearTablaEnPestaña
    ''' depends on.
    ''' </summary>
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Creditos V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "cliente"
    End Function

#End Region

#Region "Construccion de pestanias"

    ''' <summary>
    ''' Construye las DOS pestanias de forma visual, al estilo de FrmElementos04/05.
    ''' Usa los helpers de FrmBaseListadoVisual:
    '''   - CrearTablaEnPestaña(nombre)              -> crea la pestania con su tabla
    '''   - AgregarControlEnPestaña(tbl, ctrl, sty)  -> inserta control en el TLP
    '''   - AgregarFilaControlEnTabla(tbl, etq, ctrl)-> esquinada (etiqueta + control)
    ''' </summary>
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' Pestania 1: Registrar Abono
        tblAbono = CrearTablaEnPestaña("Registrar")
        ' "Registrar" is created first, so it sits at tab index 0. ActivarTabRegistrarOBeep
        ' selects index 0 on that assumption.
        ConstruirPestañaRegistrarAbono(tblAbono)

        ' Pestania 2: Detalle
        tblDetalleCredito = CrearTablaEnPestaña("Detalle")
        ' "Detalle" is the second tab. Its controls are read by CargarDatosDesdeFila and cleared
        ' by LimpiarCamposDetalle.
        ConstruirPestañaDetalle(tblDetalleCredito)
    End Sub

#End Region

#Region "dgv principal (clientes con saldo pendiente)"

    ''' <summary>
    ''' Operamos sobre un solo grid de clientes (panel izquierdo).
    ''' El detalle a la derecha se ve en las pestanias.
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Runs after every rebind in LoadPage. Each column is therefore looked up with Contains,
        ' so a column missing from the bound DTO is simply skipped.
        ListaItems.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False

        ' ClienteId stays in the data (hidden, not removed), so the grid columns keep matching the
        ' DTO while handlers use _clientes for the id.
        Dim aOcultar() As String = {"ClienteId"}
        For Each col As String In aOcultar
            If ListaItems.Columns.Contains(col) Then ListaItems.Columns(col).Visible = False
        Next

        If ListaItems.Columns.Contains("Nombre") Then
            ListaItems.Columns("Nombre").HeaderText = "Cliente"
            ListaItems.Columns("Nombre").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
        If ListaItems.Columns.Contains("Telefono") Then
            ListaItems.Columns("Telefono").HeaderText = "Telefono"
            ListaItems.Columns("Telefono").Width = 100
        End If
        If ListaItems.Columns.Contains("SaldoPendiente") Then
            ListaItems.Columns("SaldoPendiente").HeaderText = "Saldo"
            ' "C0" shows currency with no decimals in the current culture, e.g. 125000.4 renders
            ' as a whole currency amount.
            ListaItems.Columns("SaldoPendiente").DefaultCellStyle.Format = "C0"
            ListaItems.Columns("SaldoPendiente").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ListaItems.Columns("SaldoPendiente").DefaultCellStyle.WrapMode = DataGridViewTriState.False
            ' El monto de dinero debe verse completo en una sola linea. Subimos
            ' el ancho y un minimo generoso para que el grid distribuya espacio
            ' sobrante aqui y no en la columna "Cliente" (que es texto libre y
            ' acepta el truncamiento natural).
            ListaItems.Columns("SaldoPendiente").Width = 150
            ListaItems.Columns("SaldoPendiente").MinimumWidth = 130
        End If
        If ListaItems.Columns.Contains("TotalFacturado") Then
            ' The billed and paid totals stay bound but hidden. Only the resulting SaldoPendiente
            ' is shown.
            ListaItems.Columns("TotalFacturado").Visible = False
        End If
        If ListaItems.Columns.Contains("TotalAbonado") Then
            ListaItems.Columns("TotalAbonado").Visible = False
        End If
        If ListaItems.Columns.Contains("FacturasCredito") Then
            ListaItems.Columns("FacturasCredito").HeaderText = "Fact."
            ListaItems.Columns("FacturasCredito").Width = 60
            ListaItems.Columns("FacturasCredito").MinimumWidth = 55
            ListaItems.Columns("FacturasCredito").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        ' The same UltimaFacturaFecha value drives the in-memory period filter in LoadPage.
        If ListaItems.Columns.Contains("UltimaFacturaFecha") Then
            ListaItems.Columns("UltimaFacturaFecha").HeaderText = "Ultima"
            ListaItems.Columns("UltimaFacturaFecha").DefaultCellStyle.Format = "yyyy-MM-dd"
            ListaItems.Columns("UltimaFacturaFecha").Width = 100
        End If

        ' Contraste explicito en la seleccion del grid de clientes: rojo
        ' Bootstrap-like Danger (#DC3545) + texto blanco a la fila seleccionada
        ' y tambien a cada columna (porque la DefaultCellStyle de la columna
        ' gana sobre la del DGV en runtime cuando esta definida).
        AplicarSeleccionLegibleCreditos()
    End Sub

    ''' <summary>
    ''' Fija colores de seleccion de alto contraste en las filas del grid
    ''' de clientes con credito: fondo rojo Bootstrap-like (Danger) + texto blanco,
    ''' para que el usuario vea claro que fila esta seleccionada.
    ''' </summary>
    Private Sub AplicarSeleccionLegibleCreditos()
        Try
            ' Colours are set both on the grid default style and on every column style, because a
            ' column style, when present, overrides the grid's selection colours.
            Dim colorSeleccion As Color = Color.FromArgb(220, 53, 69) 'Danger Bootstrap
            Dim colorTexto As Color = Color.White

            ListaItems.DefaultCellStyle.SelectionBackColor = colorSeleccion
            ListaItems.DefaultCellStyle.SelectionForeColor = colorTexto

            For Each col As DataGridViewColumn In ListaItems.Columns
                ' Only columns that already expose a style get the colours; the loop does not
                ' create styles.
                If col.DefaultCellStyle IsNot Nothing Then
                    col.DefaultCellStyle.SelectionBackColor = colorSeleccion
                    col.DefaultCellStyle.SelectionForeColor = colorTexto
                End If
            Next
        Catch
            ' Visual best-effort, no rompemos el layout.
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for loading a customer into both tabs. Rows outside _clientes, the new-row
    ''' placeholder or a Nothing row are ignored.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(ByVal row As DataGridViewRow)
        If row Is Nothing OrElse row.Index < 0 OrElse row.Index >= _clientes.Count Then Return
        _clienteSeleccionado = _clientes(row.Index)

        ' 1) Resolver factura activa del cliente seleccionado (id, total, estado).
        CargarFacturaPrimaria()

        ' 2) Pestania "Registrar Abono": poblar header + saldo + historial
        Dim lblFact As String = If(_facturaActivaId > 0, "#" & _facturaActivaId.ToString(), "(sin factura activa)")
        ' Every control is null-checked because this can run before the tabs are built, for
        ' example while the base form binds the grid.
        If LblClienteSel IsNot Nothing Then
            LblClienteSel.Text = $"Abonos de Credito {lblFact} - {_clienteSeleccionado.Nombre}"
        End If
        If LblDetalleHeader IsNot Nothing Then
            LblDetalleHeader.Text = $"Credito {lblFact} - {_clienteSeleccionado.Nombre}"
        End If
        If TxtFacturaActiva IsNot Nothing Then
            ' Only the invoice number goes in the box; the "#" prefix is used only in the headers.
            TxtFacturaActiva.Text = If(_facturaActivaId > 0, _facturaActivaId.ToString(), "") ' Solo el numero
        End If
        If TxtSaldoActivo IsNot Nothing Then
            ' The balance comes from the customer DTO, which aggregates the customer's credit
            ' invoices. It can therefore differ from the single primary invoice total shown in
            ' Detalle.
            TxtSaldoActivo.Text = String.Format("{0:C0}", _clienteSeleccionado.SaldoPendiente)
        End If
        ' Must follow the assignment of _clienteSeleccionado, because RecargarHistorial reads it
        ' and returns early when it is Nothing.
        RecargarHistorial()

        ' 3) Pestania "Detalle": cliente, telefono, total, fecha, productos, historial
        If TxtClienteDet IsNot Nothing Then TxtClienteDet.Text = _clienteSeleccionado.Nombre
        If TxtTelefonoDet IsNot Nothing Then TxtTelefonoDet.Text = If(_clienteSeleccionado.Telefono, "")
        ' Shows the primary invoice total; 0 currency when no invoice was resolved.
        If TxtTotalDet IsNot Nothing Then TxtTotalDet.Text = String.Format("{0:C0}", _facturaActivaTotal)
        If TxtFechaDet IsNot Nothing Then
            ' Stays empty when the invoice date was missing or could not be parsed.
            TxtFechaDet.Text = If(_facturaActivaFecha.HasValue, _facturaActivaFecha.Value.ToString("dd/MM/yyyy"), "")
        End If
        ' With _facturaActivaId = 0 this only clears the product grid.
        CargarProductosFactura(_facturaActivaId)
        ' Runs after CargarFacturaPrimaria so the history can tag the primary invoice as
        ' "(actual)".
        CargarHistorialCreditos(_clienteSeleccionado.ClienteId)

        ' 4) Estado de botones.
        ActualizarBtnRegistrarEnabled()
        ' Payment buttons depend on the freshly bound history and the invoice buttons depend on
        ' the invoice state, so both are recomputed last.
        ActualizarBotonesAbono()
        ActualizarBotonesCredito()
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        ' No base-level required fields; payment validation is done by RevalidarAbono.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resets all selection state before touching controls, so later button updates see "no
    ''' customer, no invoice" and disable everything.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        ' Reset estado de cliente y factura activos
        _clienteSeleccionado = Nothing
        _facturaActivaId = 0
        _facturaActivaTotal = 0D
        _facturaActivaFecha = Nothing
        _facturaActivaEstado = String.Empty

        ' Pestaña "Registrar"
        If LblClienteSel IsNot Nothing Then LblClienteSel.Text = "Selecciona un cliente en la lista de la izquierda."
        If LblDetalleHeader IsNot Nothing Then LblDetalleHeader.Text = "Selecciona un cliente para ver el detalle."
        If TxtFacturaActiva IsNot Nothing Then TxtFacturaActiva.Clear()
        If TxtSaldoActivo IsNot Nothing Then TxtSaldoActivo.Clear()
        If TxtMonto IsNot Nothing Then TxtMonto.Clear()
        ' Resetting to the first method also fires RevalidarAbono through the SelectedIndexChanged
        ' handler, when the index actually changes.
        If CmbMetodo IsNot Nothing AndAlso CmbMetodo.Items.Count > 0 Then CmbMetodo.SelectedIndex = 0
        If LblValidacionAbono IsNot Nothing Then LblValidacionAbono.Text = ""
        If LblTotalAbonado IsNot Nothing Then LblTotalAbonado.Text = ""
        If LblSaldoPendiente IsNot Nothing Then LblSaldoPendiente.Text = ""
        ' The list is emptied before the grid is unbound, so CellFormatting and button checks,
        ' which test against _historial.Count, find no rows.
        _historial.Clear()
        If dgvAbonosRegistrados IsNot Nothing Then dgvAbonosRegistrados.DataSource = Nothing

        ' Pestaña "Detalle"
        If TxtClienteDet IsNot Nothing Then TxtClienteDet.Clear()
        If TxtTelefonoDet IsNot Nothing Then TxtTelefonoDet.Clear()
        If TxtTotalDet IsNot Nothing Then TxtTotalDet.Clear()
        If TxtFechaDet IsNot Nothing Then TxtFechaDet.Clear()
        If dgvProductosFactura IsNot Nothing Then dgvProductosFactura.DataSource = Nothing
        If dgvHistorialCreditos IsNot Nothing Then dgvHistorialCreditos.DataSource = Nothing

        ' With no customer and no invoice the three updates leave Confirmar, the payment action
        ' buttons and the invoice buttons disabled.
        ActualizarBtnRegistrarEnabled()
        ActualizarBotonesAbono()
        ActualizarBotonesCredito()
    End Sub

    ''' <summary>
    ''' Left empty so the base form never overrides the button states computed from validation and
    ''' selection.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(ByVal habilitado As Boolean)
        ' No-op. La habilitacion la maneja ActualizarBtnRegistrarEnabled segun validaciones.
    End Sub

    Protected Overrides Function SaveItem() As Integer
        ' Returns 0 because this form writes only through its own payment and invoice handlers.
        Return 0
    End Function

    Protected Overrides Sub DeleteItem(ByVal itemId As Integer)
        ' No-op.
    End Sub

#End Region

#Region "Lazy load del service (igual que Element05)"

    ''' <summary>
    ''' Builds the service on first use from the connection string of the current data service. If
    ''' DataService is not an SQLiteV15DataService, it returns Nothing and callers treat that as
    ''' "service not available".
    ''' </summary>
    Private Function GetSvc() As ICreditoService
        If _svc Is Nothing Then
            Dim dataSvc = TryCast(DataService, SQLiteV15DataService)
            If dataSvc IsNot Nothing Then _svc = New CreditoService(dataSvc.ConnectionString)
        End If
        Return _svc
    End Function

#End Region

#Region "Data loading (FrmBaseListadoVisual)"

    Protected Overrides Function GetTotalItems() As Integer
        ' Counts the already filtered list, so the base pagination sees the same number as the
        ' grid.
        Return _clientes.Count
    End Function

    ''' <summary>
    ''' Reloads the whole customer list. It queries the service with text and status, filters by
    ''' period in memory, clamps the page, rebinds the grid and refreshes the empty state.
    ''' </summary>
    Protected Overrides Sub LoadPage(ByVal page As Integer)
        Try
            Dim svc = GetSvc()
            ' Without a service the list is emptied and the empty-state message appears instead of
            ' an exception.
            If svc Is Nothing Then
                _clientes.Clear()
                ListaItems.DataSource = Nothing
                ActualizarPaginacion()
                ActualizarEmptyState()
                Return
            End If

            ' ----------------------------------------------------------
            ' Filtro (Zona B): periodo + estado + rango fechas + texto.
            ' ----------------------------------------------------------
            Dim filtroTexto As String = If(_txtClienteFiltro IsNot Nothing, _txtClienteFiltro.Text.Trim(), "")
            Dim filtroEstado As FiltroEstadoDeuda = MapEstadoFiltro()
            ' Status and text filtering are done by the service; date filtering happens below on
            ' the returned list.
            Dim sinFecha As IList(Of ClienteCreditoDto) = svc.ListarClientesConDeuda(filtroTexto, filtroEstado)

            ' Filtro por periodo: aplicamos client-side sobre UltimaFacturaFecha.
            Dim ini As Date?, fin As Date?
            ' Fills ini/fin from the period combo. "Total" leaves both Nothing, which skips the
            ' date filter entirely.
            ResolverRangoPeriodo(ini, fin)
            ' Customers with no last-invoice date are dropped whenever any bound is set. Example
            ' with "Mes" in March: bounds are 1 to 31 March, a customer last billed on 15 March
            ' stays and one last billed on 28 February is removed.
            If ini.HasValue OrElse fin.HasValue Then
                _clientes = sinFecha.Where(
                    Function(c)
                        If Not c.UltimaFacturaFecha.HasValue Then Return False
                        ' `.Date` strips the time, so an invoice at 18:30 on the end day still
                        ' passes the `d > fin` check.
                        Dim d = c.UltimaFacturaFecha.Value.Date
                        If ini.HasValue AndAlso d < ini.Value Then Return False
                        If fin.HasValue AndAlso d > fin.Value Then Return False
                        Return True
                    End Function).ToList()
            Else
                _clientes = sinFecha.ToList()
            End If

            ' _totalItems feeds RecalculateTotalPages and ActualizarEmptyState, so it must be set
            ' from the filtered list.
            _totalItems = _clientes.Count
            RecalculateTotalPages()
            ' Clamps the requested page: 0 becomes 1, and a page past the last one becomes the
            ' last. With no results _totalPages is 0 and the page stays at 1.
            If page < 1 Then page = 1
            If _totalPages > 0 AndAlso page > _totalPages Then page = _totalPages
            _pageIndex = page

            ' Zona C: bind directo (igual que FrmUsuariosV15).
            CargarPaginaSinParpadeo(
                Sub()
                    ' The grid is unbound before binding the new list, and the column setup is
                    ' rerun inside the same block so the user never sees the raw columns.
                    ListaItems.DataSource = Nothing
                    ListaItems.DataSource = _clientes
                    ConfigurarColumnasGrid()
                End Sub)

            ' Empty-state visibility depends on _totalItems set above, so it is updated after the
            ' bind.
            ActualizarPaginacion()
            ActualizarEmptyState()
        Catch ex As Exception
            ' Errors are only logged; the grid keeps whatever it showed before the failure.
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the row whose customer has the given ClienteId by scanning the grid and loads the
    ''' first match. No match leaves the detail untouched.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(ByVal itemId As Integer)
        For Each row As DataGridViewRow In ListaItems.Rows
            If row.Index >= 0 AndAlso row.Index < _clientes.Count AndAlso _clientes(row.Index).ClienteId = itemId Then
                CargarDatosDesdeFila(row)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce el combo "Estado" (Todas / Con deuda / Al dia) al enum FiltroEstadoDeuda.
    ''' </summary>
    Private Function MapEstadoFiltro() As FiltroEstadoDeuda
        If _cmbEstadoFiltro Is Nothing OrElse _cmbEstadoFiltro.SelectedItem Is Nothing Then
            Return FiltroEstadoDeuda.Todos
        End If
        Select Case _cmbEstadoFiltro.SelectedItem.ToString()
            Case "Con deuda" : Return FiltroEstadoDeuda.ConDeuda
            Case "Al dia" : Return FiltroEstadoDeuda.AlDia
            Case Else : Return FiltroEstadoDeuda.Todos
        End Select
    End Function

#End Region

#Region "Pestania 'Registrar Abono'"

    ''' <summary>
    ''' Construye la pestania "Registrar Abono" con el estilo esquinado de Element04/05:
    '''   Label grande con nombre del cliente (40px)
    '''   Factura activa / Saldo pendiente / Metodo de pago / Monto del abono (esquinadas)
    '''   Label de validacion (subtitulo italico)
    '''   FlowLayoutPanel con Confirmar + Limpiar
    '''   Header + DataGridView de abonos registrados (200px)
    '''   Total abonado / Saldo pendiente (linea)
    '''   Botones Anular / Activar / Imprimir comprobante
    ''' </summary>
    Private Sub ConstruirPestañaRegistrarAbono(ByVal tbl As TableLayoutPanel)
        ' ----------------------------------------------------------
        ' Label con nombre del cliente actuante (Absolute 40px)
        ' ----------------------------------------------------------
        LblClienteSel = New Label() With {
            .Text = "Selecciona un cliente en la lista de la izquierda.",
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 10.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(50, 50, 50),
            .TextAlign = ContentAlignment.MiddleLeft,
            .Margin = New Padding(6, 4, 6, 4)
        }
        ' Fixed 40 px row for the header label that CargarDatosDesdeFila rewrites with the invoice
        ' number and customer name.
        AgregarControlEnPestaña(tbl, LblClienteSel, New RowStyle(SizeType.Absolute, 40))

        ' ----------------------------------------------------------
        ' Datos esquinados: Factura + Saldo + Metodo + Monto
        ' ----------------------------------------------------------
        TxtFacturaActiva = New TextBox() With {
            .ReadOnly = True,
            .BackColor = Color.FromArgb(245, 245, 245)
        }
        ' Read-only field showing the primary invoice id, or empty when none was resolved.
        AgregarFilaControlEnTabla(tbl, "Factura:", TxtFacturaActiva)

        TxtSaldoActivo = New TextBox() With {
            .ReadOnly = True,
            .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold),
            .TextAlign = HorizontalAlignment.Right,
            .BackColor = Color.FromArgb(245, 245, 245)
        }
        ' Read-only, bold, right-aligned balance, filled from the customer DTO in "C0" format.
        AgregarFilaControlEnTabla(tbl, "Saldo:", TxtSaldoActivo)

        CmbMetodo = New NxComboBoxLegible()
        ' The allowed payment methods come from the shared CreditoService.MetodosValidos list. The
        ' chosen text is sent unchanged to RegistrarAbonoFIFO.
        For Each metodo In CreditoService.MetodosValidos
            CmbMetodo.Items.Add(metodo)
        Next
        If CmbMetodo.Items.Count > 0 Then CmbMetodo.SelectedIndex = 0
        ' Changing the method revalidates, because a missing method is one of the conditions that
        ' disables Confirmar.
        AddHandler CmbMetodo.SelectedIndexChanged, Sub(s, e) RevalidarAbono()
        AgregarFilaControlEnTabla(tbl, "Tipo:", CmbMetodo)

        TxtMonto = New TextBox() With {
            .TextAlign = HorizontalAlignment.Right
        }
        ' Every keystroke in the amount box reruns validation, which updates the red hint and the
        ' Confirmar button together.
        AddHandler TxtMonto.TextChanged, Sub(s, e) RevalidarAbono()
        AgregarFilaControlEnTabla(tbl, "Abono:", TxtMonto)

        ' ----------------------------------------------------------
        ' Row validacion (subtitulo de ayuda)
        ' ----------------------------------------------------------
        LblValidacionAbono = New Label() With {
            .Dock = DockStyle.Fill,
            .ForeColor = Color.FromArgb(180, 30, 30),
            .Text = "",
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Italic),
            .Margin = New Padding(6, 4, 6, 4)
        }
        ' Red italic line that shows the first failing rule from RevalidarAbono, or nothing when
        ' the amount is valid.
        AgregarControlEnPestaña(tbl, LblValidacionAbono, New RowStyle(SizeType.Absolute, 22))

        ' ----------------------------------------------------------
        ' Row Botones abono (FlowLayoutPanel con Confirmar + Limpiar)
        ' ----------------------------------------------------------
        Dim flowAbono As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .FlowDirection = FlowDirection.LeftToRight,
            .Margin = New Padding(0),
            .Padding = New Padding(6, 6, 6, 6),
            .BackColor = Color.White
        }
        ' Starts disabled; only ActualizarBtnRegistrarEnabled turns it on.
        BtnRegistrarAbono = New Button() With {
            .Text = "Confirmar",
            .Size = New Size(130, 36),
            .Margin = New Padding(0, 0, 8, 0),
            .Enabled = False
        }
        AddHandler BtnRegistrarAbono.Click, AddressOf BtnRegistrarAbono_Click
        BtnLimpiarAbono = New Button() With {
            .Text = "Limpiar",
            .Size = New Size(110, 36),
            .Margin = New Padding(0)
        }
        ' Limpiar clears only the amount and the method, not the selected customer.
        AddHandler BtnLimpiarAbono.Click, Sub(s, e) LimpiarFormAbono()
        flowAbono.Controls.Add(BtnRegistrarAbono)
        flowAbono.Controls.Add(BtnLimpiarAbono)
        ' The Confirmar/Limpiar row has a fixed 50 px height, just above the payment history
        ' header.
        AgregarControlEnPestaña(tbl, flowAbono, New RowStyle(SizeType.Absolute, 50))

        ' ----------------------------------------------------------
        ' Header tabla abonos + Tabla abonos + Resumen + Acciones
        ' ----------------------------------------------------------
        ' El historial de facturas solo aparece en la pestana Detalle. Aqui en
        ' Registrar queda solo lo del credito activo (form + abonos).

        ' Fila combinada [Header izq "Abonos registrados" + Label derecha "Clic en fila para accion"]
        Dim tblHeaderAbonos As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.White
        }
        ' Two equal columns: the section title on the left and the click hint on the right.
        tblHeaderAbonos.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tblHeaderAbonos.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tblHeaderAbonos.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Dim lblCabAbonosIzq = New Label() With {
            .Text = "Abonos registrados",
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .TextAlign = ContentAlignment.MiddleLeft,
            .Padding = New Padding(6, 0, 6, 0)
        }
        Dim lblCabAbonosDer = New Label() With {
            .Text = "Clic en fila para accion",
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 8.5!, FontStyle.Italic),
            .ForeColor = Color.FromArgb(140, 140, 140),
            .TextAlign = ContentAlignment.MiddleRight,
            .Padding = New Padding(6, 0, 6, 0)
        }
        tblHeaderAbonos.Controls.Add(lblCabAbonosIzq, 0, 0)
        tblHeaderAbonos.Controls.Add(lblCabAbonosDer, 1, 0)
        AgregarControlEnPestaña(tbl, tblHeaderAbonos, New RowStyle(SizeType.Absolute, 28))

        ' DGV abonos (Absolute 200px)
        dgvAbonosRegistrados = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .ReadOnly = True,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False,
            .ColumnHeadersHeight = 32,
            .EnableHeadersVisualStyles = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .BackgroundColor = Color.White,
            .Margin = New Padding(6, 0, 6, 4)
        }
        ' AutoGenerateColumns is off, so only these columns appear, bound by DataPropertyName to
        ' the payment DTO. colEstado is bound to the Anulado flag, but its displayed text is
        ' replaced in DgvAbonos_CellFormatting.
        dgvAbonosRegistrados.Columns.AddRange(New DataGridViewColumn() {
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Id", .HeaderText = "ID", .Name = "colId", .Width = 60
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "FechaAbono", .HeaderText = "Fecha", .Name = "colFecha",
                .Width = 110, .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "dd/MM/yyyy"}
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Monto", .HeaderText = "Monto", .Name = "colMonto",
                .Width = 110, .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight
                }
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "MetodoPago", .HeaderText = "Tipo", .Name = "colTipo", .Width = 110
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Anulado", .HeaderText = "Estado", .Name = "colEstado", .Width = 90
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "UsuarioNombre", .HeaderText = "Usuario", .Name = "colUsuario",
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 60
            }
        })
        ' Formato por el estado Anulado en esta grid.
        AddHandler dgvAbonosRegistrados.CellFormatting, AddressOf DgvAbonos_CellFormatting
        ' Changing the selected payment re-enables Anular, Activar or Imprimir depending on
        ' whether that payment is annulled.
        AddHandler dgvAbonosRegistrados.SelectionChanged, Sub(s, e) ActualizarBotonesAbono()
        AgregarControlEnPestaña(tbl, dgvAbonosRegistrados, New RowStyle(SizeType.Absolute, 200))
        ' Shared base styling and owner-drawn selection are applied after the grid is placed, the
        ' same as for the other secondary grids.
        AplicarEstiloDgvSecundario(dgvAbonosRegistrados)
        AplicarSeleccionOwnerDrawSecundario(dgvAbonosRegistrados)

        ' Resumen: TotalAbonado | SaldoPendiente (2 columnas)
        Dim tblResumenAbonos As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.White
        }
        tblResumenAbonos.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tblResumenAbonos.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        tblResumenAbonos.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' Green label for the sum of non-annulled payments, written by RecargarHistorial.
        LblTotalAbonado = New Label() With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(34, 139, 34),
            .Text = "",
            .Padding = New Padding(6, 0, 6, 0),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        ' Orange label that repeats the customer's pending balance next to the total paid.
        LblSaldoPendiente = New Label() With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(220, 105, 30),
            .Text = "",
            .Padding = New Padding(6, 0, 6, 0),
            .TextAlign = ContentAlignment.MiddleRight
        }
        tblResumenAbonos.Controls.Add(LblTotalAbonado, 0, 0)
        tblResumenAbonos.Controls.Add(LblSaldoPendiente, 1, 0)
        AgregarControlEnPestaña(tbl, tblResumenAbonos, New RowStyle(SizeType.Absolute, 28))

        ' Botones acciones (Anular / Activar / Imprimir comprobante) alineados abajo
        Dim flowAccionesAbono As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .FlowDirection = FlowDirection.LeftToRight,
            .Margin = New Padding(0),
            .Padding = New Padding(6, 8, 6, 6),
            .BackColor = Color.White
        }
        ' Anular, Activar Abono and Imprimir start disabled until a history row is current;
        ' ActualizarBotonesAbono manages them.
        BtnAnularAbono = New Button() With {
            .Text = "Anular",
            .Size = New Size(130, 36),
            .Margin = New Padding(0, 0, 8, 0),
            .Enabled = False
        }
        AddHandler BtnAnularAbono.Click, AddressOf BtnAnularAbono_Click
        BtnActivarAbono = New Button() With {
            .Text = "Activar Abono",
            .Size = New Size(140, 36),
            .Margin = New Padding(0, 0, 8, 0),
            .Enabled = False
        }
        AddHandler BtnActivarAbono.Click, AddressOf BtnActivarAbono_Click
        BtnImprimirComprobante = New Button() With {
            .Text = "Imprimir",
            .Size = New Size(130, 36),
            .Margin = New Padding(0),
            .Enabled = False
        }
        AddHandler BtnImprimirComprobante.Click, AddressOf BtnImprimirComprobante_Click
        flowAccionesAbono.Controls.Add(BtnAnularAbono)
        flowAccionesAbono.Controls.Add(BtnActivarAbono)
        flowAccionesAbono.Controls.Add(BtnImprimirComprobante)
        AgregarControlEnPestaña(tbl, flowAccionesAbono, New RowStyle(SizeType.Absolute, 50))
    End Sub

    ''' <summary>
    ''' Resets the payment inputs. The explicit RevalidarAbono call also refreshes the hint and the
    ''' button when the method index was already 0, in which case no change event fires.
    ''' </summary>
    Private Sub LimpiarFormAbono()
        If TxtMonto IsNot Nothing Then TxtMonto.Clear()
        If CmbMetodo IsNot Nothing AndAlso CmbMetodo.Items.Count > 0 Then CmbMetodo.SelectedIndex = 0
        RevalidarAbono()
    End Sub

    ''' <summary>
    ''' Recalcula validaciones del formulario de abono y actualiza el estado del
    ''' boton "Confirmar" + el label de validacion.
    ''' </summary>
    Private Sub RevalidarAbono()
        ' Checks the rules in a fixed order and keeps only the first failure: no customer, zero
        ' balance, unparsable or non-positive amount, amount above the balance, and no method.
        Dim msg As String = Nothing
        ' A missing customer counts as a balance of 0 here, but the first branch catches that case
        ' before the balance is used.
        Dim saldo As Decimal = If(_clienteSeleccionado IsNot Nothing, _clienteSeleccionado.SaldoPendiente, 0D)
        If _clienteSeleccionado Is Nothing Then
            msg = "Selecciona un cliente."
        ElseIf saldo <= 0 Then
            msg = "El cliente no tiene saldo pendiente de credito."
        Else
            Dim monto As Decimal
            ' The amount is parsed with the invariant culture: "1500.50" is 1500.5, "1,500" is
            ' 1500 (thousands separator) and "1.500" is 1.5.
            If TxtMonto Is Nothing OrElse Not Decimal.TryParse(TxtMonto.Text, NumberStyles.Number, CultureInfo.InvariantCulture, monto) OrElse monto <= 0 Then
                msg = "Monto invalido (debe ser numero > 0)."
            ElseIf monto > saldo Then
                ' Example: with a balance of 50000 and "60000" typed, this message is shown and
                ' Confirmar stays disabled.
                msg = $"El abono {monto:C0} excede el saldo {saldo:C0}."
            ElseIf CmbMetodo Is Nothing OrElse CmbMetodo.SelectedItem Is Nothing Then
                msg = "Selecciona un metodo de pago."
            End If
        End If

        If LblValidacionAbono IsNot Nothing Then
            ' A Nothing message clears the label, so a valid amount shows no hint.
            LblValidacionAbono.Text = If(msg, String.Empty)
        End If
        ' Button enablement is recomputed separately but with the same rules, so typing and method
        ' changes keep both in step.
        ActualizarBtnRegistrarEnabled()
    End Sub

    ''' <summary>
    ''' Repeats the RevalidarAbono rules as a single boolean. Both methods must change together if a
    ''' rule is added.
    ''' </summary>
    Private Sub ActualizarBtnRegistrarEnabled()
        If BtnRegistrarAbono Is Nothing Then Return
        Dim saldo As Decimal = If(_clienteSeleccionado IsNot Nothing, _clienteSeleccionado.SaldoPendiente, 0D)
        Dim montoOk As Boolean = False
        Dim montoTmp As Decimal
        ' A failed parse leaves montoOk False, so an empty box or text like "abc" keeps the button
        ' disabled.
        If TxtMonto IsNot Nothing AndAlso Decimal.TryParse(TxtMonto.Text, NumberStyles.Number, CultureInfo.InvariantCulture, montoTmp) Then
            montoOk = (montoTmp > 0 AndAlso montoTmp <= saldo)
        End If
        ' Example: balance 30000, amount 30000 and a method selected enables the button, because
        ' the amount may equal the balance exactly.
        Dim puedeAbono As Boolean = (_clienteSeleccionado IsNot Nothing AndAlso saldo > 0 AndAlso montoOk AndAlso CmbMetodo IsNot Nothing AndAlso CmbMetodo.SelectedItem IsNot Nothing)
        BtnRegistrarAbono.Enabled = puedeAbono
    End Sub

    ''' <summary>
    ''' Rechecks the amount and balance on click instead of trusting the button state, then records
    ''' the payment and refreshes the form.
    ''' </summary>
    Private Sub BtnRegistrarAbono_Click(sender As Object, e As EventArgs)
        If _clienteSeleccionado Is Nothing Then Return
        Dim svc = GetSvc()
        ' The service exists only over an SQLiteV15DataService, so with any other data service
        ' this stops with an informational message.
        If svc Is Nothing Then
            MessageBox.Show("Servicio de creditos no disponible (modo Access?). Usa modo SQLite V1.5.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim monto As Decimal
        ' An invalid amount returns silently, because the validation label already explains the
        ' problem.
        If Not Decimal.TryParse(TxtMonto.Text, NumberStyles.Number, CultureInfo.InvariantCulture, monto) OrElse monto <= 0 Then Return
        If monto > _clienteSeleccionado.SaldoPendiente Then
            MessageBox.Show($"El abono {monto:C0} excede el saldo pendiente del cliente ({_clienteSeleccionado.SaldoPendiente:C0}).", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The id and method are captured before the call, because the reload after it replaces
        ' _clientes and the selection.
        Dim clienteId As Integer = _clienteSeleccionado.ClienteId
        Dim metodo As String = CmbMetodo.SelectedItem.ToString()

        Try
            ' The service spreads the amount across the customer's invoices and returns how many
            ' it touched. It receives an empty note and the current user id (0 when no session is
            ' found).
            Dim abonosAplicados As Integer = svc.RegistrarAbonoFIFO(clienteId, monto, metodo, String.Empty, ObtenerUsuarioIdActual())

            ' The cash drawer opens only after the service returned without an exception, and only
            ' for the "Efectivo" method.
            AbrirCajonSiEfectivo(metodo)
            MessageBox.Show($"Abono de {monto:C0} registrado sobre {abonosAplicados} factura(s).", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Order matters: clear the inputs, reload the history, rebuild the list with the new
            ' balances, then reselect the same customer to refresh both tabs.
            LimpiarFormAbono()
            RecargarHistorial()
            LoadPage(_pageIndex)
            ReseleccionarCliente(clienteId)
        Catch ex As ArgumentException
            MessageBox.Show(ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As InvalidOperationException
            MessageBox.Show(ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnRegistrarAbono_Click", ex, Nothing)
            MessageBox.Show("Error al registrar abono: " & ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the trimmed method case-insensitively, so " efectivo " also opens the drawer. A
    ''' drawer failure is ignored and never undoes the payment.
    ''' </summary>
    Private Sub AbrirCajonSiEfectivo(ByVal metodo As String)
        If String.Equals((If(metodo, "")).Trim(), "Efectivo", StringComparison.OrdinalIgnoreCase) Then
            Try
                Funciones_Alternas.Abrir_Cajon()
            Catch ex As Exception
                ' Best-effort.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Formatea fila del DGV de abonos: muestra la columna Estado como ACTIVO/ANULADO y,
    ''' si esta ANULADO, pinta la fila en rojo tachado.
    ''' </summary>
    Private Sub DgvAbonos_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        ' Rows are matched to _historial by index, so indexes outside the list (for example during
        ' a rebind) are skipped.
        If e.RowIndex < 0 OrElse e.RowIndex >= _historial.Count Then Return
        Dim dto = _historial(e.RowIndex)
        ' Replaces the bound boolean with the text ANULADO or ACTIVO only in the Estado column.
        If dgvAbonosRegistrados.Columns(e.ColumnIndex).Name = "colEstado" Then
            e.Value = If(dto.Anulado, "ANULADO", "ACTIVO")
        End If
        If dto.Anulado Then
            ' One strikeout font, derived from the grid font, is created lazily and shared by all
            ' annulled rows.
            If _fuenteAnulado Is Nothing Then _fuenteAnulado = New Font(dgvAbonosRegistrados.Font, FontStyle.Strikeout)
            Dim estiloFila = dgvAbonosRegistrados.Rows(e.RowIndex).DefaultCellStyle
            ' The reference check makes the row style be written only the first time, instead of
            ' being reassigned on every formatting event for that row.
            If estiloFila.Font IsNot _fuenteAnulado Then
                estiloFila.ForeColor = Color.FromArgb(180, 30, 30)
                estiloFila.Font = _fuenteAnulado
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables actions from the current history row: Anular only for an active payment, Activar
    ''' only for an annulled one, and Imprimir for any valid row.
    ''' </summary>
    Private Sub ActualizarBotonesAbono()
        If BtnAnularAbono Is Nothing Then Return
        ' A row counts only if its index also lies inside _historial, which protects against a
        ' grid that is briefly out of step with the list.
        Dim hayFila As Boolean = (dgvAbonosRegistrados IsNot Nothing AndAlso dgvAbonosRegistrados.CurrentRow IsNot Nothing AndAlso dgvAbonosRegistrados.CurrentRow.Index >= 0 AndAlso dgvAbonosRegistrados.CurrentRow.Index < _historial.Count)
        Dim filaYaAnulada As Boolean = hayFila AndAlso _historial(dgvAbonosRegistrados.CurrentRow.Index).Anulado
        BtnAnularAbono.Enabled = (hayFila AndAlso Not filaYaAnulada)
        If BtnActivarAbono IsNot Nothing Then BtnActivarAbono.Enabled = (hayFila AndAlso filaYaAnulada)
        If BtnImprimirComprobante IsNot Nothing Then BtnImprimirComprobante.Enabled = hayFila
    End Sub

    ''' <summary>
    ''' Anula el abono seleccionado en el DGV. Pide motivo al usuario y persiste
    ''' via CreditoService.AnularAbono.
    ''' </summary>
    Private Sub BtnAnularAbono_Click(sender As Object, e As EventArgs)
        ' Reads the payment from _historial through the current row index, with the same bounds
        ' checks as the button logic. Already annulled payments are ignored.
        If dgvAbonosRegistrados Is Nothing OrElse dgvAbonosRegistrados.CurrentRow Is Nothing Then Return
        Dim idx = dgvAbonosRegistrados.CurrentRow.Index
        If idx < 0 OrElse idx >= _historial.Count Then Return
        Dim dto = _historial(idx)
        If dto.Anulado Then Return

        ' InputBox returns an empty string when cancelled, which the next check treats as "do
        ' nothing".
        Dim motivo As String = InputBox($"Motivo de anulacion del abono #{dto.Id} ({dto.Monto:C0} - {dto.MetodoPago}):", "Anular abono")
        If String.IsNullOrWhiteSpace(motivo) Then Return
        ' The reason must have at least 5 characters after trimming, so "  ok  " is rejected while
        ' "error de caja" passes.
        If motivo.Trim().Length < 5 Then
            MessageBox.Show("El motivo debe tener al menos 5 caracteres.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim svc = GetSvc()
        ' Without a service the annulment is silently skipped.
        If svc Is Nothing Then Return
        Try
            ' Annulment is persisted by the service with the trimmed reason and the current user
            ' id (0 without a session).
            svc.AnularAbono(dto.Id, motivo.Trim(), ObtenerUsuarioIdActual())
            MessageBox.Show("Abono anulado.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The customer id is captured before LoadPage replaces the list and clears the
            ' selection.
            Dim idCli = _clienteSeleccionado.ClienteId
            RecargarHistorial()
            LoadPage(_pageIndex)
            ReseleccionarCliente(idCli)
        Catch ex As ArgumentException
            MessageBox.Show(ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnAnularAbono_Click", ex, Nothing)
            MessageBox.Show("Error al anular abono: " & ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Selects and reloads the row with the given ClienteId. If the new filter results no longer
    ''' contain that customer, nothing is selected and no detail reload happens.
    ''' </summary>
    Private Sub ReseleccionarCliente(clienteId As Integer)
        For Each row As DataGridViewRow In ListaItems.Rows
            If row.Index >= 0 AndAlso row.Index < _clientes.Count AndAlso _clientes(row.Index).ClienteId = clienteId Then
                row.Selected = True
                ' Calling CargarDatosDesdeFila directly refreshes both tabs even if selecting the
                ' row raises no selection event.
                CargarDatosDesdeFila(row)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reactiva un abono ANULADO previo del cliente actuante. Pide motivo y hace UPDATE
    ''' credito_abono.anulado = 0. Se mantiene el registro y el motivo queda anotado en
    ''' anulado_motivo.
    ''' </summary>
    Private Sub BtnActivarAbono_Click(sender As Object, e As EventArgs)
        ' Mirrors the Anular handler but acts only on an annulled payment; an active one is
        ' ignored.
        If dgvAbonosRegistrados Is Nothing OrElse dgvAbonosRegistrados.CurrentRow Is Nothing Then Return
        Dim idx = dgvAbonosRegistrados.CurrentRow.Index
        If idx < 0 OrElse idx >= _historial.Count Then Return
        Dim dto = _historial(idx)
        If Not dto.Anulado Then Return

        ' Same prompt-and-reason rule as annulment: cancel or blank aborts, and fewer than 5
        ' trimmed characters shows a warning.
        Dim motivo As String = InputBox($"Motivo de reactivacion del abono #{dto.Id} ({dto.Monto:C0} - {dto.MetodoPago}):", "Activar abono")
        If String.IsNullOrWhiteSpace(motivo) Then Return
        If motivo.Trim().Length < 5 Then
            MessageBox.Show("El motivo debe tener al menos 5 caracteres.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The UPDATE clears the annulled flag, the annulment date and the annulment user, and
        ' appends a bracketed note to anulado_motivo with time (yyyy-MM-dd HH:mm), user id and
        ' reason. COALESCE lets the append work when the previous reason is NULL, and SqlEscape
        ' doubles quotes in the reason.
        Try
            Dim sqlUpd As String = "UPDATE credito_abono SET anulado = 0, anulado_motivo = COALESCE(anulado_motivo, '') || ' [REACTIVADO " &
                                   DateTime.Now.ToString("yyyy-MM-dd HH:mm") & " por usuario " & ObtenerUsuarioIdActual() &
                                   " - motivo: " & SqlEscape(motivo.Trim()) & "]', anulado_fecha = NULL, anulado_usuario_id = NULL " &
                                   "WHERE id = " & dto.Id
            ' Runs directly through DataService, so unlike the other payment actions it works with
            ' whatever database DataService points to.
            DataService.ExecuteNonQuery(sqlUpd)
            MessageBox.Show("Abono reactivado.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The customer is reselected so the history, the totals and the list balance all
            ' reflect the reactivated payment.
            Dim idCli = _clienteSeleccionado.ClienteId
            RecargarHistorial()
            LoadPage(_pageIndex)
            ReseleccionarCliente(idCli)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnActivarAbono_Click", ex, Nothing)
            MessageBox.Show("Error al reactivar abono: " & ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Impresion del comprobante de abono: por ahora muestra un MessageBox explicito
    ''' indicando que la impresion aun no esta disponible en este form.
    ''' </summary>
    Private Sub BtnImprimirComprobante_Click(sender As Object, e As EventArgs)
        ' Needs a valid current history row, then shows a message with the payment id and amount
        ' in place of printing.
        If dgvAbonosRegistrados Is Nothing OrElse dgvAbonosRegistrados.CurrentRow Is Nothing Then Return
        Dim idx = dgvAbonosRegistrados.CurrentRow.Index
        If idx < 0 OrElse idx >= _historial.Count Then Return
        Dim dto = _historial(idx)
        MessageBox.Show($"Impresion del comprobante del abono #{dto.Id} ({dto.Monto:C0}) todavia no esta " &
                        "disponible en este form V1.5." & vbCrLf & vbCrLf &
                        "Por ahora usa el menu tradicional (Ventana_Principal -> Ingresos legacy 'Imprimir') " &
                        "mientras se porta la logica completa.",
                        "Creditos V1.5 - Imprimir comprobante", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Recarga el historial de abonos del cliente seleccionado y refresca la UI.
    ''' El total abonado excluye los abonos ANULADOS.
    ''' </summary>
    Private Sub RecargarHistorial()
        ' Needs both a selected customer and the payment grid; it also returns quietly when the
        ' service is unavailable.
        If _clienteSeleccionado Is Nothing OrElse dgvAbonosRegistrados Is Nothing Then Return
        Dim svc = GetSvc()
        If svc Is Nothing Then Return

        Try
            ' The history is materialized into a List so CellFormatting and the buttons can index
            ' it in step with the grid rows.
            _historial = svc.HistorialAbonos(_clienteSeleccionado.ClienteId).ToList()
            ' Unbinding first makes the grid rebuild its rows from the new list, so new row styles
            ' are produced for the annulled rows.
            dgvAbonosRegistrados.DataSource = Nothing
            dgvAbonosRegistrados.DataSource = _historial

            ' El total abonado EXCLUYE los anulados para no inflar el saldo
            ' (anular abono revierte el impacto financiero).
            Dim abonoNetoNoAnulados As Decimal = _historial.
                Where(Function(a) Not a.Anulado).
                Sum(Function(a) a.Monto)

            ' Example: payments of 20000, 15000 (annulled) and 10000 show "Total abonado" as
            ' 30000.
            If LblTotalAbonado IsNot Nothing Then
                LblTotalAbonado.Text = String.Format("Total abonado: {0:C0}", abonoNetoNoAnulados)
            End If
            ' The balance still comes from the customer DTO, which changes only after LoadPage and
            ' reselection, not from the sum above.
            If LblSaldoPendiente IsNot Nothing Then
                LblSaldoPendiente.Text = String.Format("Saldo pendiente: {0:C0}", _clienteSeleccionado.SaldoPendiente)
            End If
            ' After a rebind the current row may have changed, so the action buttons are
            ' recomputed.
            ActualizarBotonesAbono()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("RecargarHistorial", ex, Nothing)
        End Try
    End Sub

#End Region

#Region "Pestania 'Detalle'"

    ''' <summary>
    ''' Builds the Detalle tab from top to bottom: header, customer fields, product grid, credit
    ''' history grid and the invoice action buttons.
    ''' </summary>
    Private Sub ConstruirPestañaDetalle(ByVal tbl As TableLayoutPanel)
        ' ----------------------------------------------------------
        ' Header con cliente seleccionado
        ' ----------------------------------------------------------
        LblDetalleHeader = New Label() With {
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 10.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(50, 50, 50),
            .Text = "Selecciona un cliente para ver el detalle.",
            .TextAlign = ContentAlignment.MiddleLeft,
            .Margin = New Padding(6, 4, 6, 4)
        }
        ' Same 40 px header row as the Registrar tab; CargarDatosDesdeFila fills both headers.
        AgregarControlEnPestaña(tbl, LblDetalleHeader, New RowStyle(SizeType.Absolute, 40))

        ' ----------------------------------------------------------
        ' Datos esquinados Cliente + Telefono + Total + Fecha
        ' ----------------------------------------------------------
        TxtClienteDet = New TextBox() With {
            .ReadOnly = True,
            .BackColor = Color.FromArgb(245, 245, 245)
        }
        AgregarFilaControlEnTabla(tbl, "Cliente:", TxtClienteDet)

        TxtTelefonoDet = New TextBox() With {
            .ReadOnly = True,
            .BackColor = Color.FromArgb(245, 245, 245)
        }
        AgregarFilaControlEnTabla(tbl, "Telefono:", TxtTelefonoDet)

        TxtTotalDet = New TextBox() With {
            .ReadOnly = True,
            .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold),
            .BackColor = Color.FromArgb(245, 245, 245),
            .TextAlign = HorizontalAlignment.Right
        }
        AgregarFilaControlEnTabla(tbl, "Total:", TxtTotalDet)

        TxtFechaDet = New TextBox() With {
            .ReadOnly = True,
            .BackColor = Color.FromArgb(245, 245, 245)
        }
        AgregarFilaControlEnTabla(tbl, "Fecha:", TxtFechaDet)

        ' ----------------------------------------------------------
        ' Label "Productos de la factura"
        ' ----------------------------------------------------------
        Dim lblProdCab As New Label() With {
            .Dock = DockStyle.Fill,
            .Text = "Productos de la factura",
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .Padding = New Padding(6, 8, 6, 4),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        AgregarControlEnPestaña(tbl, lblProdCab, New RowStyle(SizeType.Absolute, 32))

        ' ----------------------------------------------------------
        ' DGV productos de la factura
        ' ----------------------------------------------------------
        dgvProductosFactura = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .ReadOnly = True,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False,
            .ColumnHeadersHeight = 32,
            .EnableHeadersVisualStyles = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .BackgroundColor = Color.White,
            .Margin = New Padding(6, 0, 6, 4)
        }
        ' Column DataPropertyName values match the aliases in CargarProductosFactura's SELECT
        ' (Producto, Cantidad, Precio, Subtotal). Renaming either side breaks the binding.
        dgvProductosFactura.Columns.AddRange(New DataGridViewColumn() {
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Producto", .HeaderText = "Producto", .Name = "colProducto",
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 60
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Cantidad", .HeaderText = "Cant.", .Name = "colCant",
                .Width = 70, .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "N0", .Alignment = DataGridViewContentAlignment.MiddleCenter
                }
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Precio", .HeaderText = "Precio", .Name = "colPrecio",
                .Width = 100, .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight
                }
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Subtotal", .HeaderText = "Subtotal", .Name = "colSubtotal",
                .Width = 110, .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight
                }
            }
        })
        ' The product grid height is fixed at 130 px, so long invoices scroll inside the grid.
        AgregarControlEnPestaña(tbl, dgvProductosFactura, New RowStyle(SizeType.Absolute, 130))
        AplicarEstiloDgvSecundario(dgvProductosFactura)
        AplicarSeleccionOwnerDrawSecundario(dgvProductosFactura)

        ' ----------------------------------------------------------
        ' Header "Historial del cliente" (igual que Abonos registrados)
        ' ----------------------------------------------------------
        Dim tblHdrHc As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.White
        }
        ' The header uses a 60/40 split because the history title is longer than the helper text
        ' on the right.
        tblHdrHc.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60))
        tblHdrHc.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40))
        tblHdrHc.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Dim lblCabHc As New Label() With {
            .Dock = DockStyle.Fill,
            .Text = "Historial del cliente (ultimos creditos)",
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .Padding = New Padding(6, 0, 6, 0),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dim lblHelperHc As New Label() With {
            .Dock = DockStyle.Fill,
            .Text = "Base para decidir nuevo credito",
            .Font = New Font("Segoe UI", 8.5!, FontStyle.Italic),
            .ForeColor = Color.FromArgb(140, 140, 140),
            .Padding = New Padding(6, 0, 6, 0),
            .TextAlign = ContentAlignment.MiddleRight
        }
        tblHdrHc.Controls.Add(lblCabHc, 0, 0)
        tblHdrHc.Controls.Add(lblHelperHc, 1, 0)
        AgregarControlEnPestaña(tbl, tblHdrHc, New RowStyle(SizeType.Absolute, 28))

        ' DGV historial cliente
        dgvHistorialCreditos = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .ReadOnly = True,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False,
            .ColumnHeadersHeight = 32,
            .EnableHeadersVisualStyles = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .BackgroundColor = Color.White,
            .Margin = New Padding(6, 0, 6, 4)
        }
        ' Bound to the HistorialCreditoRow properties built in CargarHistorialCreditos; Estado and
        ' DiasPago arrive already formatted as text.
        dgvHistorialCreditos.Columns.AddRange(New DataGridViewColumn() {
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Fecha", .HeaderText = "Fecha", .Name = "colFechaHc",
                .Width = 110, .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "dd/MM/yyyy"}
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Factura", .HeaderText = "Factura", .Name = "colFacturaHc",
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 35
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Monto", .HeaderText = "Monto", .Name = "colMontoHc",
                .Width = 110, .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight
                }
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "Estado", .HeaderText = "Estado", .Name = "colEstadoHc", .Width = 100
            },
            New DataGridViewTextBoxColumn() With {
                .DataPropertyName = "DiasPago", .HeaderText = "Dias pago", .Name = "colDiasHc",
                .Width = 100, .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Alignment = DataGridViewContentAlignment.MiddleCenter
                }
            }
        })
        ' The history grid is fixed at 180 px and shows at most the 20 rows the query returns.
        AgregarControlEnPestaña(tbl, dgvHistorialCreditos, New RowStyle(SizeType.Absolute, 180))
        AplicarEstiloDgvSecundario(dgvHistorialCreditos)
        AplicarSeleccionOwnerDrawSecundario(dgvHistorialCreditos)

        ' Botones acciones (abajo)
        Dim flowAcc As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .FlowDirection = FlowDirection.LeftToRight,
            .Margin = New Padding(0),
            .Padding = New Padding(6, 8, 6, 6),
            .BackColor = Color.White
        }
        ' Anular, Activar and Imprimir start disabled; ActualizarBotonesCredito enables them from
        ' the invoice state.
        BtnAnularCredito = New Button() With {
            .Text = "Anular",
            .Size = New Size(130, 36),
            .Margin = New Padding(0, 0, 8, 0),
            .Enabled = False
        }
        AddHandler BtnAnularCredito.Click, AddressOf BtnAnularCredito_Click
        BtnActivarCredito = New Button() With {
            .Text = "Activar",
            .Size = New Size(130, 36),
            .Margin = New Padding(0, 0, 8, 0),
            .Enabled = False
        }
        AddHandler BtnActivarCredito.Click, AddressOf BtnActivarCredito_Click
        BtnImprimirFactura = New Button() With {
            .Text = "Imprimir",
            .Size = New Size(130, 36),
            .Margin = New Padding(0),
            .Enabled = False
        }
        AddHandler BtnImprimirFactura.Click, AddressOf BtnImprimirFactura_Click
        flowAcc.Controls.Add(BtnAnularCredito)
        flowAcc.Controls.Add(BtnActivarCredito)
        flowAcc.Controls.Add(BtnImprimirFactura)
        AgregarControlEnPestaña(tbl, flowAcc, New RowStyle(SizeType.Absolute, 50))
    End Sub

    ''' <summary>
    ''' Derives the invoice buttons from the primary invoice state, ignoring case. "Credito" or
    ''' "pendiente_pago" enables Anular, "anulada" enables Activar, and any other state (such as one
    ''' reached through the creditos fallback) enables only Imprimir.
    ''' </summary>
    Private Sub ActualizarBotonesCredito()
        Dim hayFactura As Boolean = (_facturaActivaId > 0)
        Dim esAnulada As Boolean = hayFactura AndAlso String.Equals(_facturaActivaEstado, "anulada", StringComparison.OrdinalIgnoreCase)
        Dim esCredito As Boolean = hayFactura AndAlso
                                    (String.Equals(_facturaActivaEstado, "credito", StringComparison.OrdinalIgnoreCase) OrElse
                                     String.Equals(_facturaActivaEstado, "pendiente_pago", StringComparison.OrdinalIgnoreCase))
        If BtnAnularCredito IsNot Nothing Then BtnAnularCredito.Enabled = esCredito
        ' The hayFactura test is already part of esAnulada; the result is the same either way.
        If BtnActivarCredito IsNot Nothing Then BtnActivarCredito.Enabled = (hayFactura AndAlso esAnulada)
        If BtnImprimirFactura IsNot Nothing Then BtnImprimirFactura.Enabled = hayFactura
    End Sub

    ''' <summary>
    ''' Anula la factura activa del cliente seleccionado. Pide motivo y hace UPDATE
    ''' ventas.estado='anulada', dejando rastro en nota.
    ''' </summary>
    Private Sub BtnAnularCredito_Click(sender As Object, e As EventArgs)
        ' Does nothing without an invoice or when the invoice is already annulled.
        If _facturaActivaId = 0 OrElse String.Equals(_facturaActivaEstado, "anulada", StringComparison.OrdinalIgnoreCase) Then Return

        ' Cancelling returns an empty string, which aborts; fewer than 5 trimmed characters shows
        ' a warning.
        Dim motivo As String = InputBox($"Motivo de anulacion del credito #{_facturaActivaId}:", "Anular credito")
        If String.IsNullOrWhiteSpace(motivo) Then Return
        If motivo.Trim().Length < 5 Then
            MessageBox.Show("El motivo debe tener al menos 5 caracteres.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            ' Sets the invoice state to 'anulada' and appends a bracketed note with time, user id
            ' and escaped reason to ventas.nota. COALESCE keeps the append working when nota is
            ' NULL.
            Dim sqlUpd As String = "UPDATE ventas SET estado = 'anulada', nota = COALESCE(nota, '') || ' [CREDITO ANULADO " &
                                   DateTime.Now.ToString("yyyy-MM-dd HH:mm") & " por usuario " & ObtenerUsuarioIdActual() &
                                   " - motivo: " & SqlEscape(motivo.Trim()) & "]' WHERE id = " & _facturaActivaId
            ' Written directly through DataService, with no call to the credit service.
            DataService.ExecuteNonQuery(sqlUpd)
            MessageBox.Show($"Credito #{_facturaActivaId} anulado.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Reload del panel izquierdo + reseleccion para que el SaldoPendiente
            ' se actualice (la factura ya no cuenta como credito activo).
            Dim idCli = _clienteSeleccionado.ClienteId
            ' The reload changes the customer's balance, and reselecting reruns
            ' CargarFacturaPrimaria. That may now pick another open credit invoice, or this one
            ' again as the latest annulled invoice.
            LoadPage(_pageIndex)
            ReseleccionarCliente(idCli)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnAnularCredito_Click", ex, Nothing)
            MessageBox.Show("Error al anular credito: " & ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reactiva una factura anulada del cliente seleccionado. Pide motivo y hace
    ''' UPDATE ventas.estado='credito'. Mantiene el registro y deja rastro en nota.
    ''' </summary>
    Private Sub BtnActivarCredito_Click(sender As Object, e As EventArgs)
        ' Runs only when the primary invoice is annulled; any other state returns at once.
        If _facturaActivaId = 0 OrElse Not String.Equals(_facturaActivaEstado, "anulada", StringComparison.OrdinalIgnoreCase) Then Return

        Dim motivo As String = InputBox($"Motivo de reactivacion del credito #{_facturaActivaId}:", "Activar credito")
        If String.IsNullOrWhiteSpace(motivo) Then Return
        If motivo.Trim().Length < 5 Then
            MessageBox.Show("El motivo debe tener al menos 5 caracteres.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            ' Sets the invoice back to 'credito', which is one of the states the primary-invoice
            ' lookup and the history query include. It appends a bracketed reactivation note to
            ' nota.
            Dim sqlUpd As String = "UPDATE ventas SET estado = 'credito', nota = COALESCE(nota, '') || ' [CREDITO REACTIVADO " &
                                   DateTime.Now.ToString("yyyy-MM-dd HH:mm") & " por usuario " & ObtenerUsuarioIdActual() &
                                   " - motivo: " & SqlEscape(motivo.Trim()) & "]' WHERE id = " & _facturaActivaId
            ' After this the invoice counts again as an open credit once the list is reloaded
            ' below.
            DataService.ExecuteNonQuery(sqlUpd)
            MessageBox.Show($"Credito #{_facturaActivaId} reactivado.", "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Reload del panel izquierdo + reseleccion para que el SaldoPendiente
            ' se actualice (la factura vuelve a contar como credito activo).
            Dim idCli = _clienteSeleccionado.ClienteId
            LoadPage(_pageIndex)
            ReseleccionarCliente(idCli)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnActivarCredito_Click", ex, Nothing)
            MessageBox.Show("Error al reactivar credito: " & ex.Message, "Creditos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Imprimir factura original del cliente: por ahora muestra un MessageBox
    ''' explicito indicando que la impresion aun no esta disponible en este form.
    ''' </summary>
    Private Sub BtnImprimirFactura_Click(sender As Object, e As EventArgs)
        ' Needs a resolved invoice, then shows a message with the invoice id in place of printing.
        If _facturaActivaId = 0 Then Return
        MessageBox.Show($"Impresion de la factura #{_facturaActivaId} todavia no esta disponible " &
                        "en este form V1.5." & vbCrLf & vbCrLf &
                        "Por ahora usa el menu tradicional (Ventana_Principal -> Ingresos legacy " &
                        "'Imprimir Copia') mientras se porta la logica completa.",
                        "Creditos V1.5 - Imprimir factura", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#Region "Queries del panel Detalle del cliente"

    ''' <summary>
    ''' Carga la factura primaria del cliente seleccionado (una por cliente: los
    ''' nuevos abonos se van incluyendo en la misma factura).
    ''' Busca primero la ultima venta en estado 'credito' o 'pendiente_pago'; si no
    ''' hay, la ultima 'anulada'; y si tampoco, la venta enlazada al ultimo registro
    ''' de creditos del cliente.
    ''' </summary>
    Private Sub CargarFacturaPrimaria()
        ' The fields are reset first, so any early return or failed query leaves the "no invoice"
        ' state (id 0).
        _facturaActivaId = 0
        _facturaActivaTotal = 0D
        _facturaActivaFecha = Nothing
        _facturaActivaEstado = String.Empty
        ' DataService is required because all three lookups are raw SQL run through it.
        If _clienteSeleccionado Is Nothing OrElse DataService Is Nothing Then Return

        Dim sql As String
        Dim dt As DataTable
        Try
            ' (1) Factura activa (en estado 'credito' o 'pendiente_pago').
            sql = "SELECT id, fecha, total, estado " &
                  "FROM ventas " &
                  "WHERE cliente_id = " & _clienteSeleccionado.ClienteId &
                  " AND LOWER(COALESCE(estado,'')) IN ('credito','pendiente_pago') " &
                  "ORDER BY fecha DESC, id DESC LIMIT 1"
            ' Latest open credit invoice first; ordering by id as well breaks ties between
            ' invoices with the same date.
            dt = DataService.ExecuteQuery(sql)

            ' (2) Si no hay activa, la ultima anulada.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                sql = "SELECT id, fecha, total, estado " &
                      "FROM ventas " &
                      "WHERE cliente_id = " & _clienteSeleccionado.ClienteId &
                      " AND LOWER(COALESCE(estado,'')) = 'anulada' " &
                      "ORDER BY fecha DESC, id DESC LIMIT 1"
                ' Reached only when there is no open credit, so a customer whose last credit was
                ' annulled still shows it and can reactivate it.
                dt = DataService.ExecuteQuery(sql)
            End If

            ' (3) Fallback via creditos -> ventas por legacy_access_id.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                sql = "SELECT v.id, v.fecha, v.total, v.estado " &
                      "FROM creditos cr JOIN ventas v ON v.legacy_access_id = cr.legacy_access_id " &
                      "WHERE cr.cliente_id = " & _clienteSeleccionado.ClienteId &
                      " ORDER BY cr.fecha DESC, cr.id DESC LIMIT 1"
                ' Last fallback: joins the customer's newest creditos record to ventas through
                ' legacy_access_id. The resulting invoice can be in any state.
                dt = DataService.ExecuteQuery(sql)
            End If

            ' With no invoice at all, the fields keep the reset values from the top of the method.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return

            Dim row = dt.Rows(0)
            ' TryParse writes straight into the field and leaves 0 if the value is empty or not
            ' numeric.
            Integer.TryParse(SafeStr(row("id")), _facturaActivaId)
            ' The total is converted and parsed with the invariant culture, so a stored value like
            ' 1500.5 is read the same under any UI culture.
            Decimal.TryParse(Convert.ToString(row("total"), CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, _facturaActivaTotal)
            Dim fechaTmp As Date
            ' Date parsing uses the current culture; when it fails the date stays Nothing and the
            ' Fecha box is left empty.
            If Date.TryParse(SafeStr(row("fecha")), fechaTmp) Then _facturaActivaFecha = fechaTmp
            ' The state is kept exactly as stored; the comparisons that use it ignore case.
            _facturaActivaEstado = SafeStr(row("estado"))
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarFacturaPrimaria", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Carga los productos de una factura en el dgvProductosFactura. Lee
    ''' venta_detalle filtrando por venta_id.
    ''' </summary>
    Private Sub CargarProductosFactura(ByVal facturaId As Integer)
        ' The grid is cleared before the id check, so selecting a customer with no invoice does
        ' not leave the previous products on screen.
        If dgvProductosFactura Is Nothing Then Return
        dgvProductosFactura.DataSource = Nothing
        If facturaId <= 0 Then Return

        Try
            ' Column aliases must match the product grid's DataPropertyName values. Lines are
            ' ordered by detail id, which keeps them in entry order.
            Dim sql As String =
                "SELECT nombre_producto AS Producto, cantidad AS Cantidad, " &
                "       precio_unitario AS Precio, total AS Subtotal " &
                "FROM venta_detalle " &
                "WHERE venta_id = " & facturaId & " ORDER BY id"
            ' The grid binds the query's DataTable directly.
            dgvProductosFactura.DataSource = DataService.ExecuteQuery(sql)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarProductosFactura", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Carga el historial de creditos del cliente (ventas con estado credito/pendiente_pago/anulada,
    ''' ultimas 20) en el dgvHistorialCreditos, para que el usuario vea su antecedente
    ''' al decidir un nuevo credito.
    ''' </summary>
    Private Sub CargarHistorialCreditos(ByVal clienteId As Integer)
        ' Builds the last 20 credit-related invoices of the customer as display rows with a
        ' derived state and a day count.
        If dgvHistorialCreditos Is Nothing Then Return
        dgvHistorialCreditos.DataSource = Nothing
        If clienteId <= 0 Then Return

        Try
            ' For each invoice the correlated subquery sums only non-annulled payments, and "dias"
            ' is the whole number of days since the invoice date. Example: an invoice 40.6 days
            ' old gives CAST(40.6) = 40.
            Dim sql As String =
                "SELECT v.id AS venta_id, v.fecha, v.total, v.estado, " &
                "       COALESCE((SELECT SUM(monto) FROM credito_abono ab WHERE ab.venta_id = v.id AND ab.anulado = 0), 0) AS abonado, " &
                "       CAST(julianday('now') - julianday(v.fecha) AS INTEGER) AS dias " &
                "FROM ventas v " &
                "WHERE v.cliente_id = " & clienteId &
                " AND LOWER(COALESCE(v.estado,'')) IN ('credito','pendiente_pago','anulada') " &
                "ORDER BY v.fecha DESC, v.id DESC LIMIT 20"
            Dim dt = DataService.ExecuteQuery(sql)
            ' A null result leaves the grid empty, because it was unbound above.
            If dt Is Nothing Then Return

            Dim lista As New List(Of HistorialCreditoRow)()
            For Each r As DataRow In dt.Rows
                Dim ventaId As Integer = 0
                Integer.TryParse(SafeStr(r("venta_id")), ventaId)
                Dim total As Decimal = 0D
                ' Total and paid amount are parsed with the invariant culture; a failed parse
                ' leaves 0.
                Decimal.TryParse(Convert.ToString(r("total"), CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, total)
                Dim abonado As Decimal = 0D
                Decimal.TryParse(Convert.ToString(r("abonado"), CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, abonado)
                ' Outstanding amount used only for the PAGADO test. Example: total 100000 minus
                ' paid 40000 leaves 60000.
                Dim saldo As Decimal = total - abonado
                Dim dias As Integer = 0
                Integer.TryParse(SafeStr(r("dias")), dias)
                ' Lowercased so the comparisons below match stored states with any capitalisation.
                Dim estado As String = SafeStr(r("estado")).ToLowerInvariant()
                Dim fechaTmp As DateTime
                DateTime.TryParse(SafeStr(r("fecha")), fechaTmp)

                ' Logica de estado derivado para el historial:
                Dim estadoTxt As String = "CREDITO"
                Dim diasTxt As String = dias.ToString()
                ' The checks run in order: anulada, then pendiente_pago, then fully paid, then
                ' older than 30 days. Example: total 100000, paid 100000 at 45 days gives PAGADO,
                ' not VENCIDO; paid 40000 at 31 days gives VENCIDO; at 12 days it gives CREDITO
                ' with "12 (en curso)".
                If estado = "anulada" Then
                    estadoTxt = "ANULADA"
                    ' Annulled invoices show a dash instead of a day count.
                    diasTxt = "—"
                ElseIf estado = "pendiente_pago" Then
                    estadoTxt = "PENDIENTE"
                ElseIf saldo <= 0 Then
                    estadoTxt = "PAGADO"
                ElseIf dias > 30 Then
                    estadoTxt = "VENCIDO"
                Else
                    estadoTxt = "CREDITO"
                    diasTxt = dias.ToString() & " (en curso)"
                End If

                Dim factLabel As String = "#" & ventaId.ToString()
                ' Tags the invoice picked by CargarFacturaPrimaria, which must have run first for
                ' the tag to be correct.
                If ventaId = _facturaActivaId Then factLabel &= " (actual)"

                lista.Add(New HistorialCreditoRow() With {
                    .Fecha = fechaTmp,
                    .Factura = factLabel,
                    .Monto = total,
                    .Estado = estadoTxt,
                    .DiasPago = diasTxt
                })
            Next

            dgvHistorialCreditos.DataSource = lista
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarHistorialCreditos", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Display row for dgvHistorialCreditos; its property names are the DataPropertyName values of
    ''' that grid's columns.
    ''' </summary>
    Private Class HistorialCreditoRow
        Public Property Fecha As Date
        Public Property Factura As String
        Public Property Monto As Decimal
        Public Property Estado As String
        Public Property DiasPago As String
    End Class

#End Region

#Region "Helpers de SQL"

    ''' <summary>Escape minimalista de SQL para texto que viene del usuario.</summary>
    Private Function SqlEscape(ByVal s As String) As String
        ' Doubles single quotes so user text stays inside a SQL string literal, e.g. it's becomes
        ' it''s. Null or empty input gives "".
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("'", "''")
    End Function

    Private Shared Function SafeStr(ByVal o As Object) As String
        ' Turns Nothing and DBNull into "" so the TryParse calls receive a string instead of
        ' throwing.
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

#End Region

#End Region

#Region "Filtros en zona B"

    ''' <summary>
    ''' Llamado desde Load. Ajusta la posicion del SplitContainer y construye
    ''' los filtros de Zona B (TableLayoutPanel de 6 columnas) y el empty state
    ''' de Zona C.
    ''' </summary>
    Private Sub ConstruirZonaBFiltros()
        ' The splitter is set only once the container has a real width. The scaled target is
        ' clamped between Panel1MinSize+1 and Width-Panel2MinSize-1. Example: target 560, width
        ' 500, Panel2MinSize 25 gives 474.
        If SplitContainer1 IsNot Nothing AndAlso SplitContainer1.Width > 100 Then
            Dim splitterTarget As Integer = Esc144(560)
            Dim minPanel1 As Integer = SplitContainer1.Panel1MinSize + 1
            ' Math.Max keeps the upper bound at or above the lower one, so a container narrower
            ' than both minimum sizes still gets a legal distance.
            Dim maxPanel1 As Integer = Math.Max(minPanel1, SplitContainer1.Width - SplitContainer1.Panel2MinSize - 1)
            SplitContainer1.SplitterDistance = Math.Max(minPanel1, Math.Min(splitterTarget, maxPanel1))
        End If

        PanelFiltros.SuspendLayout()
        ' Replaces whatever filter controls the base form put in PanelFiltros with this form's own
        ' six-column strip.
        PanelFiltros.Controls.Clear()
        PanelFiltros.Padding = New Padding(4, 4, 4, 4)

        Dim tbl As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 6,
            .RowCount = 1,
            .Margin = New Padding(0),
            .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }
        ' Fixed widths for period, status and the two date pickers; the client text box takes the
        ' remaining width, and the last 44 px column holds the search button.
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 105))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 95))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 44))
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' _cmbPeriodo: Dia / Semana / Mes / Rango / Total
        _cmbPeriodo = MakeFiltroCombo(New String() {"Dia", "Semana", "Mes", "Rango", "Total"}, 2)
        ' The combo is created with index 2 ("Mes") before the handler is attached, so the first
        ' load filters by the current month and the date pickers stay disabled.
        AddHandler _cmbPeriodo.SelectedIndexChanged, AddressOf OnPeriodoChanged
        AgregarFiltroEnTabla(tbl, 0, "PERIODO", _cmbPeriodo)

        ' _cmbEstadoFiltro: Todas / Con deuda / Al dia
        _cmbEstadoFiltro = MakeFiltroCombo(New String() {"Todas", "Con deuda", "Al dia"}, 0)
        AgregarFiltroEnTabla(tbl, 1, "ESTADO", _cmbEstadoFiltro)

        ' _dtpFechaIniFiltro / _dtpFechaFinFiltro (solo activos cuando _cmbPeriodo = "Rango")
        _dtpFechaIniFiltro = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Short,
            .Value = New Date(DateTime.Today.Year, DateTime.Today.Month, 1),
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5!)
        }
        ' The start picker defaults to the first day of the current month and is read only for
        ' "Rango".
        AgregarFiltroEnTabla(tbl, 2, "FECHA INI", _dtpFechaIniFiltro)

        _dtpFechaFinFiltro = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Short,
            .Value = DateTime.Today,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5!)
        }
        ' The end picker defaults to today; ResolverRangoPeriodo uses only its date part.
        AgregarFiltroEnTabla(tbl, 3, "FECHA FIN", _dtpFechaFinFiltro)

        ' TextBox CLIENTE (texto libre: nombre o telefono)
        _txtClienteFiltro = New TextBox() With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Font = New Font("Segoe UI", 9.5!)
        }
        ' Enter in the client box runs the same search as the button.
        AddHandler _txtClienteFiltro.KeyDown, AddressOf OnFiltroKeyDown
        AgregarFiltroEnTabla(tbl, 4, "CLIENTE", _txtClienteFiltro)

        ' Boton Buscar (columna 5) con icono
        _btnBuscarCustom = NxButtonHelper.CreateIconButtonPrimary(NxButtonHelper.NxIcon.Lupa)
        ' Docked to the top so the icon button keeps its own height instead of stretching over the
        ' whole filter row.
        _btnBuscarCustom.Dock = DockStyle.Top
        _btnBuscarCustom.Margin = New Padding(0)
        AddHandler _btnBuscarCustom.Click, AddressOf OnAplicarFiltrosClick
        tbl.Controls.Add(_btnBuscarCustom, 5, 0)

        ' Scales the filter table for the current DPI, using the same 144-based helper as the
        ' splitter.
        EscalarZonaBFiltros144(tbl, 102)
        PanelFiltros.Controls.Add(tbl)
        ' Layout is suspended while the controls are added and forced once at the end, so the
        ' strip is laid out in a single pass.
        PanelFiltros.ResumeLayout(False)
        PanelFiltros.PerformLayout()

        ' Construir la empty state label para la zona C (mensaje visual).
        ConstruirEmptyState()

        If tblLeftLayout IsNot Nothing Then tblLeftLayout.PerformLayout()
    End Sub

    ''' <summary>
    ''' Construye el label de empty state que se muestra en el PanelListaItems
    ''' cuando no hay clientes que cumplan el filtro. Queda oculto hasta que
    ''' ActualizarEmptyState lo muestra.
    ''' </summary>
    Private Sub ConstruirEmptyState()
        ' Builds the label only once, even if the filters are rebuilt.
        If _lblEmptyState IsNot Nothing Then Return
        If PanelListaItems Is Nothing Then Return

        _lblEmptyState = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.White,
            .ForeColor = Color.FromArgb(120, 120, 120),
            .Font = New Font("Segoe UI", 10.5!, FontStyle.Italic),
            .Text = "No hay clientes con el estado seleccionado." & vbCrLf &
                    "Cambia el filtro Estado o el Periodo para ver mas resultados.",
            .Visible = False
        }
        ' The label is docked to fill the list panel and brought to the front, so when visible it
        ' covers the empty grid.
        PanelListaItems.Controls.Add(_lblEmptyState)
        _lblEmptyState.BringToFront()
    End Sub

    ''' <summary>
    ''' Llamar al final de LoadPage para mostrar/ocultar el mensaje de vacio.
    ''' Cuando esta vacio agrega un hint de diagnostico con el modo de BD,
    ''' util para distinguir clientes al dia de datos no migrados.
    ''' </summary>
    Private Sub ActualizarEmptyState()
        ' Shows the label when the filtered count is zero and hides it otherwise. When shown, the
        ' text adds the current database type for diagnosis.
        If _lblEmptyState Is Nothing Then Return
        Dim vacio As Boolean = (_totalItems = 0)
        _lblEmptyState.Visible = vacio
        If vacio Then
            ' DatabaseType is read only when a data service exists; otherwise "(none)" is shown.
            Dim modo As String = If(DataService IsNot Nothing, DataService.DatabaseType, "(none)")
            _lblEmptyState.Text = "No hay clientes con el estado seleccionado." & vbCrLf &
                "Cambia el filtro Estado o el Periodo para ver mas resultados." & vbCrLf & vbCrLf &
                $"[Diagnostico — Modo BD: {modo}. Creditos consume cliente_credito_view " &
                "(SQLite, requiere ventas con estado 'Credito' migradas). " &
                "Pendiente: DESKTOP-V15-DATA-MIGRATION-FROM-LEGACY-001]"
            ' Brought to the front again because rebinding the grid can change its z-order.
            _lblEmptyState.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Only enables or disables the date pickers; the list is not reloaded until the user searches.
    ''' </summary>
    Private Sub OnPeriodoChanged(sender As Object, e As EventArgs)
        ' Si es "Rango", habilitamos los pickers de fecha.
        Dim esRango As Boolean = (_cmbPeriodo.SelectedItem IsNot Nothing AndAlso
                                  _cmbPeriodo.SelectedItem.ToString() = "Rango")
        If _dtpFechaIniFiltro IsNot Nothing Then _dtpFechaIniFiltro.Enabled = esRango
        If _dtpFechaFinFiltro IsNot Nothing Then _dtpFechaFinFiltro.Enabled = esRango
    End Sub

    ''' <summary>
    ''' Buscar al presionar Enter en el filtro de cliente.
    ''' </summary>
    Private Sub OnFiltroKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress stops the Enter key from reaching the text box after the search
            ' starts.
            e.SuppressKeyPress = True
            OnAplicarFiltrosClick(sender, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Buscar al hacer click en el boton de Zona B.
    ''' </summary>
    Private Sub OnAplicarFiltrosClick(sender As Object, e As EventArgs)
        ' A new search always starts at page 1, so an earlier page number cannot go past the new
        ' result count.
        _pageIndex = 1
        LoadPage(1)
    End Sub

    ''' <summary>
    ''' Resuelve el rango de fechas segun el periodo seleccionado.
    ''' </summary>
    Private Sub ResolverRangoPeriodo(ByRef ini As Date?, ByRef fin As Date?)
        ' Both bounds are cleared first, so an unknown period or "Total" means no date filter.
        ' With no combo yet, "Total" is assumed.
        ini = Nothing : fin = Nothing
        Dim per As String = If(_cmbPeriodo IsNot Nothing AndAlso _cmbPeriodo.SelectedItem IsNot Nothing,
                                _cmbPeriodo.SelectedItem.ToString(), "Total")
        Select Case per
            Case "Dia"
                ini = Date.Today : fin = Date.Today
            Case "Semana"
                ' Lunes a domingo de la semana actual.
                Dim diaLunes As Integer = CInt(DateTime.Today.DayOfWeek)
                ' DayOfWeek counts Sunday as 0, so it is remapped to 7 to get Monday-based weeks.
                ' Example: on a Wednesday (3) the range is today-2 to today+4; on a Sunday it is
                ' today-6 to today.
                If diaLunes = 0 Then diaLunes = 7 ' domingo
                ini = DateTime.Today.AddDays(-(diaLunes - 1))
                fin = ini.Value.AddDays(6)
            Case "Mes"
                ini = New Date(DateTime.Today.Year, DateTime.Today.Month, 1)
                ' The last day of the month is the first day of next month minus one, so February
                ' ends on the 29th in leap years.
                fin = ini.Value.AddMonths(1).AddDays(-1)
            Case "Rango"
                ' For "Rango" only the date parts are used. An inverted range (start after end)
                ' matches no customer.
                If _dtpFechaIniFiltro IsNot Nothing Then ini = _dtpFechaIniFiltro.Value.Date
                If _dtpFechaFinFiltro IsNot Nothing Then fin = _dtpFechaFinFiltro.Value.Date
            Case "Total"
                ' Sin filtro de fecha.
        End Select
    End Sub

#End Region

#Region "Eventos del formulario (Load / KeyDown / Limpieza)"

    ''' <summary>
    ''' Atajos de teclado a nivel forma (KeyPreview = True). F2 = ir al tab
    ''' "Registrar Abono" y pasar el foco al TxtMonto si hay un cliente con
    ''' saldo pendiente.
    ''' </summary>
    Private Sub FrmCreditosV15_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles Me.KeyDown
        ' F2 reaches here even with focus in a child control, because Load sets KeyPreview.
        If e.KeyCode = Keys.F2 Then
            e.SuppressKeyPress = True
            ActivarTabRegistrarOBeep()
        End If
    End Sub

    ''' <summary>
    ''' F2 contextual:
    '''   - Si hay un cliente con saldo pendiente > 0 Y se conoce la
    '''     factura activa: vuelve al tab "Registrar Abono" y pone el
    '''     foco en TxtMonto listo para escribir.
    '''   - Si no se cumple, hace un beep sencillo.
    ''' </summary>
    Private Sub ActivarTabRegistrarOBeep()
        ' All four conditions must hold: a customer with positive balance, a resolved invoice and
        ' at least one tab. Otherwise the user hears a beep.
        If _clienteSeleccionado IsNot Nothing AndAlso
           _clienteSeleccionado.SaldoPendiente > 0 AndAlso
           _facturaActivaId > 0 AndAlso
           tabDetalle IsNot Nothing AndAlso tabDetalle.TabPages.Count > 0 Then
            ' Index 0 is the "Registrar" tab, since ConfigurarCamposDetalle creates it first.
            tabDetalle.SelectedIndex = 0
            If TxtMonto IsNot Nothing Then TxtMonto.Focus()
            Return
        End If
        Try
            ' The beep is wrapped in Try because it can fail where no sound is available; a
            ' failure is ignored.
            Console.Beep()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lee el ID del usuario logeado desde el estado global de la app
    ''' (Variables_Generales.Usuario_Permisos.ID). Devuelve 0 si no hay
    ''' sesion activa o no se encuentra el dato.
    ''' </summary>
    Private Function ObtenerUsuarioIdActual() As Integer
        ' Reads the ID column of the first row of the global permissions table and returns 0 when
        ' the table is missing, empty or not numeric.
        Try
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso
               Variables_Generales.Usuario_Permisos.Rows.Count > 0 Then
                ' Only the first row is read; any further rows are ignored.
                Dim v = Variables_Generales.Usuario_Permisos.Rows(0)("ID")
                Dim n As Integer
                If v IsNot Nothing AndAlso Integer.TryParse(v.ToString(), n) Then Return n
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Order matters: the base form is initialised before the filters replace PanelFiltros content,
    ''' and the filters and paging setup must exist before the first LoadPage reads them.
    ''' </summary>
    Private Sub FrmCreditosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        ConstruirZonaBFiltros()
        ' The base CRUD buttons are hidden because writes happen only through the payment and
        ' invoice buttons.
        BtnNuevo.Visible = False
        BtnGuardar.Visible = False
        BtnCancelar.Visible = False
        BtnEliminar.Visible = False

        ' Ocultar paginacion como en FrmElementos04/05
        OcultarPaginacion()

        ' F2 a nivel forma.
        Me.KeyPreview = True

        _pageIndex = 1
        ' The first load uses the default filters: month period, status Todas and empty client
        ' text.
        LoadPage(1)
        ' View mode is entered after the data is loaded; the form is shown last.
        EnterViewMode()
        MostrarFormularioBase()
    End Sub

    ''' <summary>
    ''' Oculta el control de paginacion - mismo patron que FrmElementos04/05.
    ''' </summary>
    Private Sub OcultarPaginacion()
        Try
            ' A page size of 1000 feeds the base page count; LoadPage binds the whole filtered
            ' list anyway.
            _pageSize = 1000
            If PanelPaginacion IsNot Nothing Then PanelPaginacion.Visible = False
            ' The third row of the left layout is collapsed to zero height, but only if it exists,
            ' so the hidden pagination panel leaves no gap.
            If tblLeftLayout IsNot Nothing AndAlso tblLeftLayout.RowStyles.Count >= 3 Then
                tblLeftLayout.RowStyles(2).Height = 0
                tblLeftLayout.PerformLayout()
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("OcultarPaginacion", ex, Nothing)
        End Try
    End Sub

#End Region

End Class
