' Shows sales from the ventas table as a read-only list with a custom filter bar, and a tabbed
' detail pane for the selected sale: its fields, its invoice lines and its payment-method change
' history. On Load the filter bar is built, pagination is hidden, and LoadPage counts and fills
' the grid using the WHERE clause that WhereBusquedaVentas builds from the filter controls.
' Selecting a row runs CargarDatosDesdeFila, which re-reads that sale by id and sets
' _ventaIdActual and _ventaAnuladaActual. It then enables the action buttons from those two fields
' and loads the lines and history. The pencil button changes the payment method through
' VentaMetodoService, and the Anular and Activar buttons update ventas and recipe stock in one
' SQLite transaction; each handler then reloads the page and reselects the same sale.
Option Compare Text

Imports System.ComponentModel
Imports System.Data.SQLite

Partial Public Class FrmIngresosV15
    Inherits FrmBaseListadoVisual

    ' Historial de cambios
    Private _metodoSvc As IVentaMetodoService
    ''' <summary>
    ''' Id of the sale shown in the detail pane, or 0 when none is loaded. CargarDatosDesdeFila sets
    ''' it and LimpiarCamposDetalle resets it. Each action handler returns early when it is 0, and
    ''' ActualizarBotonesVenta treats any value above 0 as "a sale is selected".
    ''' </summary>
    Private _ventaIdActual As Integer = 0
    ''' <summary>
    ''' True when the loaded sale's estado, trimmed and lowercased, equals "anulada". It decides
    ''' whether Anular or Activar is enabled, and it blocks the payment-method combo and pencil
    ''' button.
    ''' </summary>
    Private _ventaAnuladaActual As Boolean = False
    ''' <summary>
    ''' Extra combo entry that SeleccionarMedioEnCombo adds for a stored medio_pago that is not
    ''' among the listed methods. It is removed at the start of the next call, so the combo holds at
    ''' most one such entry.
    ''' </summary>
    Private _itemMedioVisual As Object = Nothing

    ' Filtros custom de la Zona B (se construyen en Load — Ver ConstruirZonaBFiltros)
    Private _cmbPeriodo As ComboBox
    Private _cmbEstadoFiltro As ComboBox
    ''' <summary>
    ''' Both date pickers are read only when the PERIODO combo says "Rango", and OnPeriodoChanged
    ''' enables them only then.
    ''' </summary>
    Private _dtpFechaIniFiltro As DateTimePicker
    Private _dtpFechaFinFiltro As DateTimePicker
    Private _cmbUsuarioFiltro As ComboBox
    ''' <summary>
    ''' Holds an autocomplete combo. GetCurrentComboValue reads it, so text the user typed counts as
    ''' the filter even when no list item is selected.
    ''' </summary>
    Private _cmbProductoFiltro As ComboBox
    Private _btnBuscarCustom As Button
    ''' <summary>
    ''' Overlay label placed over the list grid. It stays Nothing until ConstruirEmptyState runs,
    ''' and ActualizarEmptyState does nothing while it is Nothing.
    ''' </summary>
    Private _lblEmptyState As Label

    ''' <summary>
    ''' Only the designer layout is created here. The filter controls and detail fields are created
    ''' later by ConstruirZonaBFiltros and ConfigurarCamposDetalle, which is why many methods below
    ''' check those controls for Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ' =========================================================
    ' Detalle con pestañas (Datos venta + Historial)
    ' =========================================================
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        ' The detail builders below use CrearTablaEnPestaña and add a page to tabDetalle, so they
        ' rely on the tabbed detail layout this opts into.
        Return True
    End Function

    ' =========================================================
    ' Título + nombre item
    ' =========================================================
    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Ingresos V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "venta"
    End Function

    ' =========================================================
    ' ConfigurarCamposDetalle — tab "Datos venta"
    ' =========================================================
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' Tabla principal
        tblDatos = CrearTablaEnPestaña("Datos venta")

        ' Fecha + Hora (solo lectura)
        TxtFecha = AgregarCampoTextoEnTabla(tblDatos, "Fecha:")
        ' Every detail field is read-only because this form never writes a sale through the base
        ' CRUD path: SaveItem and DeleteItem do nothing. Rows are appended in call order, so the
        ' order of these calls is the visual order of the fields.
        TxtFecha.ReadOnly = True
        TxtHora = AgregarCampoTextoEnTabla(tblDatos, "Hora:")
        TxtHora.ReadOnly = True

        ' Cliente
        TxtCliente = AgregarCampoTextoEnTabla(tblDatos, "Cliente:")
        TxtCliente.ReadOnly = True

        ' Subtotal / Total
        TxtSubtotal = AgregarCampoTextoEnTabla(tblDatos, "Subtotal:")
        TxtSubtotal.ReadOnly = True
        ' Amounts are right-aligned, like the money columns in the grids.
        TxtSubtotal.TextAlign = HorizontalAlignment.Right
        TxtTotal = AgregarCampoTextoEnTabla(tblDatos, "Total:")
        TxtTotal.ReadOnly = True
        TxtTotal.TextAlign = HorizontalAlignment.Right

        ' Medio de pago (combo + boton lapiz)
        ConstruirFilaMedioPago(tblDatos)

        ' Estado / Tipo / Usuario
        TxtEstado = AgregarCampoTextoEnTabla(tblDatos, "Estado:")
        TxtEstado.ReadOnly = True
        TxtTipoVenta = AgregarCampoTextoEnTabla(tblDatos, "Tipo:")
        TxtTipoVenta.ReadOnly = True
        TxtUsuario = AgregarCampoTextoEnTabla(tblDatos, "Usuario:")
        TxtUsuario.ReadOnly = True

        ' Grilla de productos de la factura
        ConstruirDetalleFactura(tblDatos)

        ' Acciones (Anular / Activar venta + Imprimir copia)
        ConstruirAccionesVenta(tblDatos)

        ' Pestaña "Historial" (con dgvHistorial)
        ConstruirPestañaHistorial()
    End Sub

    ''' <summary>
    ''' Adds the "Medio pago" row as a two-column inner table: the combo fills the width and the
    ''' pencil button sits in a fixed-width column. Both controls start disabled, and only
    ''' ActualizarBotonesVenta turns them on once a non-annulled sale is loaded.
    ''' </summary>
    Private Sub ConstruirFilaMedioPago(tbl As TableLayoutPanel)
        ' Mini-panel con combo + boton lapiz
        Dim pnlMedio As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1,
            .Margin = New Padding(0, 4, 0, 4), .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }
        pnlMedio.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Fixed column for the pencil button. The combo's column takes all remaining width.
        pnlMedio.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, Esc144(50)))
        pnlMedio.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        CmbMedioPago = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 12),
            .Margin = New Padding(4, Esc144(8), 4, Esc144(8)),
            .Enabled = False
        }
        ' Items desde VentaV15Service.ListarMetodosPago: solo los de tipo efectivo y transferencia
        Try
            ' Only methods whose Tipo, trimmed and lowercased, is "efectivo" or "transferencia"
            ' are offered. For example, a Tipo of " Efectivo " passes and a Nothing Tipo becomes
            ' "" and is skipped. The empty Catch means a failing service call just leaves the
            ' combo empty.
            For Each m As VentaV15Service.MetodoPago In VentaV15Service.ListarMetodosPago()
                Dim tipo = If(m.Tipo, "").Trim().ToLowerInvariant()
                If tipo = "efectivo" OrElse tipo = "transferencia" Then
                    CmbMedioPago.Items.Add(If(m.Nombre, ""))
                End If
            Next
        Catch
        End Try
        ' Guarantees at least one entry, so the combo is never empty even when the service listing
        ' failed or returned no matching types.
        If CmbMedioPago.Items.Count = 0 Then CmbMedioPago.Items.Add("Efectivo")

        ' Lapiz (U+270F)
        BtnEditarMetodo = New Button() With {
            .Text = Char.ConvertFromUtf32(9999),
            .Font = New Font("Segoe UI Symbol", 13),
            .Size = New Size(Esc144(40), Esc144(36)),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right,
            .Margin = New Padding(2, Esc144(8), 4, Esc144(8)),
            .Enabled = False,
            .FlatStyle = FlatStyle.Standard
        }
        ' The click handler takes the combo's current selection as the new method, so the combo
        ' must be changed before the button is pressed.
        AddHandler BtnEditarMetodo.Click, AddressOf BtnEditarMetodo_Click

        pnlMedio.Controls.Add(CmbMedioPago, 0, 0)
        pnlMedio.Controls.Add(BtnEditarMetodo, 1, 0)

        Dim lblMedio As New Label() With {
            .Text = "Medio pago:",
            .Font = New Font("Segoe UI", 12, FontStyle.Regular),
            .AutoSize = False, .AutoEllipsis = True,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Tag = "Titulo Control",
            .TextAlign = ContentAlignment.MiddleLeft
        }

        ' Appends one row at the bottom of the detail table. RowCount grows by one and the label
        ' and inner panel go into the new last index; for example, a table with 5 rows becomes 6
        ' and the controls land in row 5.
        With tbl
            .RowCount += 1
            ' The row height is Esc144(64) but never less than 42.
            tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, Math.Max(42, Esc144(64))))
            Dim r = tbl.RowCount - 1
            tbl.Controls.Add(lblMedio, 0, r)
            tbl.Controls.Add(pnlMedio, 1, r)
        End With
    End Sub

    ''' <summary>
    ''' Builds the "Productos de la factura" block: a caption, a read-only grid of invoice lines,
    ''' and the Factura/Producto radios that switch which actions ActualizarBotonesVenta allows.
    ''' </summary>
    Private Sub ConstruirDetalleFactura(tbl As TableLayoutPanel)
        ' Label "Productos" + DataGridView + radios Factura/Producto
        Dim lblProd As New Label() With {
            .Dock = DockStyle.Fill,
            .Text = "Productos de la factura",
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .Margin = New Padding(6, 12, 6, 6),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        AgregarControlEnPestaña(tbl, lblProd, New RowStyle(SizeType.Absolute, 44))

        ' With AutoGenerateColumns off, only the four columns declared below appear. Their
        ' DataPropertyName values must match the column aliases in the CargarDetalleFactura query
        ' (Producto, Cantidad, Precio, Subtotal).
        dgvDetalleFactura = New DataGridView() With {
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
            .Margin = New Padding(6, 4, 6, 4)
        }
        ' Quantity uses N0 and prices use C0, the current culture's currency format with no
        ' decimals, so fractional amounts are shown rounded.
        dgvDetalleFactura.Columns.AddRange({
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "Producto", .HeaderText = "Producto", .Name = "colProducto", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 60},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "Cantidad", .HeaderText = "Cant.", .Name = "colCantidad", .Width = 70, .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "N0", .Alignment = DataGridViewContentAlignment.MiddleCenter}},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "Precio", .HeaderText = "Precio", .Name = "colPrecio", .Width = 100, .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight}},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "Subtotal", .HeaderText = "Subtotal", .Name = "colSubtotal", .Width = 110, .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "C0", .Alignment = DataGridViewContentAlignment.MiddleRight}}
        })
        ' Recalcular Anular/Activar según el modo Factura vs Producto actual
        AddHandler dgvDetalleFactura.SelectionChanged, Sub(s, e) ActualizarBotonesVenta()
        ' Fixed 180-pixel row for the lines grid; longer invoices scroll inside it.
        AgregarControlEnPestaña(tbl, dgvDetalleFactura, New RowStyle(SizeType.Absolute, 180))
        AplicarEstiloDgvSecundario(dgvDetalleFactura)
        AplicarSeleccionOwnerDrawSecundario(dgvDetalleFactura)

        ' Radios Factura / Producto: definen qué acciones quedan habilitadas.
        Dim pnlRadios As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight,
            .Padding = New Padding(6, 4, 6, 4), .BackColor = Color.White,
            .WrapContents = False
        }
        ' Factura starts checked. The two radios share one panel, so checking one unchecks the
        ' other.
        RdbEstadoFactura = New RadioButton() With {
            .Text = "Factura", .Checked = True, .Margin = New Padding(0, 4, 16, 4),
            .AutoSize = True, .Font = New Font("Segoe UI", 9.5!)
        }
        RdbEstadoProducto = New RadioButton() With {
            .Text = "Producto", .Checked = False, .Margin = New Padding(0, 4, 0, 4),
            .AutoSize = True, .Font = New Font("Segoe UI", 9.5!)
        }
        ' Switching radios raises CheckedChanged on both buttons, so ActualizarBotonesVenta runs
        ' twice; the second run sees the final state.
        AddHandler RdbEstadoFactura.CheckedChanged, Sub(s, e) ActualizarBotonesVenta()
        AddHandler RdbEstadoProducto.CheckedChanged, Sub(s, e) ActualizarBotonesVenta()
        pnlRadios.Controls.Add(RdbEstadoFactura)
        pnlRadios.Controls.Add(RdbEstadoProducto)
        AgregarControlEnPestaña(tbl, pnlRadios, New RowStyle(SizeType.Absolute, 40))
    End Sub

    ''' <summary>
    ''' Builds the action row. All three buttons start disabled and only ActualizarBotonesVenta
    ''' enables them.
    ''' </summary>
    Private Sub ConstruirAccionesVenta(tbl As TableLayoutPanel)
        ' Panel de botones de acción en la fila de Datos venta: Anular / Activar venta / Imprimir copia
        Dim pnlAcciones As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight,
            .Padding = New Padding(0, 12, 0, 8), .BackColor = Color.White,
            .WrapContents = True,
            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink
        }

        BtnAnularVenta = New Button() With {
            .Text = "Anular venta", .Size = New Size(130, 36),
            .Margin = New Padding(0, 0, 8, 0), .Enabled = False
        }
        AddHandler BtnAnularVenta.Click, AddressOf BtnAnularVenta_Click

        BtnActivarVenta = New Button() With {
            .Text = "Activar venta", .Size = New Size(130, 36),
            .Margin = New Padding(0, 0, 8, 0), .Enabled = False
        }
        AddHandler BtnActivarVenta.Click, AddressOf BtnActivarVenta_Click

        BtnImprimirCopia = New Button() With {
            .Text = "Imprimir copia", .Size = New Size(140, 36),
            .Margin = New Padding(0, 0, 0, 0), .Enabled = False
        }
        AddHandler BtnImprimirCopia.Click, AddressOf BtnImprimirCopia_Click

        pnlAcciones.Controls.Add(BtnAnularVenta)
        pnlAcciones.Controls.Add(BtnActivarVenta)
        pnlAcciones.Controls.Add(BtnImprimirCopia)
        ' AutoSize row, so the wrapping flow panel can grow taller when the buttons wrap on a
        ' narrow pane.
        AgregarControlEnPestaña(tbl, pnlAcciones, New RowStyle(SizeType.AutoSize))
    End Sub

    ' =========================================================
    ' Sobrescrituras abstractas
    ' =========================================================
    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Configuramos anchos + alineación + formatos para display amigable.
        If ListaItems.Columns.Contains("ID") Then ListaItems.Columns("ID").Visible = False
        ' Both spellings are checked, so the id column is hidden whichever case the query returns.
        If ListaItems.Columns.Contains("id") Then ListaItems.Columns("id").Visible = False

        ' numero_factura comes from the COALESCE in LoadPage, so it always has a value. It is
        ' moved to the first display position.
        If ListaItems.Columns.Contains("numero_factura") Then
            ListaItems.Columns("numero_factura").HeaderText = "Fact. #"
            ListaItems.Columns("numero_factura").Width = 70
            ListaItems.Columns("numero_factura").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ListaItems.Columns("numero_factura").DisplayIndex = 0
            ListaItems.Columns("numero_factura").Visible = True
        End If
        ' Si el periodo activo es "Dia", no mostramos la columna fecha (todas son hoy y meten ruido).
        If ListaItems.Columns.Contains("fecha") Then
            ListaItems.Columns("fecha").HeaderText = "Fecha"
            ListaItems.Columns("fecha").Width = 130
            ListaItems.Columns("fecha").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ListaItems.Columns("fecha").DisplayIndex = 1
            ' Falls back to "" while the period combo does not exist yet, which keeps the date
            ' column visible.
            Dim periodo = If(_cmbPeriodo IsNot Nothing AndAlso _cmbPeriodo.SelectedItem IsNot Nothing,
                             _cmbPeriodo.SelectedItem.ToString(), "")
            ' Option Compare Text makes this comparison case-insensitive. It is re-evaluated on
            ' every LoadPage, so choosing another period and applying the filters brings the
            ' column back.
            ListaItems.Columns("fecha").Visible = (periodo <> "Dia")
        End If
        If ListaItems.Columns.Contains("hora") Then
            ListaItems.Columns("hora").HeaderText = "Hora"
            ListaItems.Columns("hora").Width = 100
            ListaItems.Columns("hora").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ListaItems.Columns("hora").DisplayIndex = 2
        End If
        ' total is shown as currency with no decimals.
        If ListaItems.Columns.Contains("total") Then
            ListaItems.Columns("total").HeaderText = "Total"
            ListaItems.Columns("total").DefaultCellStyle.Format = "C0"
            ListaItems.Columns("total").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ListaItems.Columns("total").Width = 120
            ListaItems.Columns("total").DisplayIndex = 3
        End If
        ' Orden: Factura (numero), Fecha, Hora, Total, Medio de pago.
        If ListaItems.Columns.Contains("medio_pago") Then
            ' The last column fills the remaining width.
            ListaItems.Columns("medio_pago").HeaderText = "Medio de pago"
            ListaItems.Columns("medio_pago").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ListaItems.Columns("medio_pago").DisplayIndex = 4
        End If

        ' WrapMode False: forzamos una sola linea por celda.
        ListaItems.DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ' Header text is also kept on one line.
        ListaItems.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]

        ' Formato amigable de la columna Hora (12h con AM/PM).
        RemoveHandler ListaItems.CellFormatting, AddressOf OnIngresosCellFormatting
        ' This method runs after every page fill. Removing the handler before adding it leaves
        ' exactly one subscription however many times it runs.
        AddHandler ListaItems.CellFormatting, AddressOf OnIngresosCellFormatting
    End Sub

    ' CellFormatting handler — convierte el valor de la columna Hora
    ' (ej. '2026-04-09 14:04:25' o '14:04') a '02:04 PM' (formato 12h con AM/PM).
    Private Sub OnIngresosCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        ' Only the hora column's data cells are reformatted. Header cells (index -1) and other
        ' columns keep their default formatting.
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If ListaItems.Columns(e.ColumnIndex).Name <> "hora" Then Return
            ' Nothing and DBNull become "", which FormatearHora12h turns back into "".
            Dim raw As String = If(e.Value Is Nothing OrElse IsDBNull(e.Value), "", e.Value.ToString().Trim())
            ' For example "09:30" shows as "09:30 AM", while an unparsable value such as "abc"
            ' shows as a blank cell. Setting FormattingApplied stops the grid from applying its
            ' own formatting on top.
            e.Value = FormatearHora12h(raw)
            e.FormattingApplied = True
        Catch
            ' silencio total: formatting es UI no critico
        End Try
    End Sub

    ' Toma la parte posterior al ultimo espacio (si lo hay) y acepta:
    '  - 'H:mm:ss' o 'HH:mm:ss'
    '  - 'HH:mm' (sin segundos).
    ' Devuelve 12h o "" si no se puede interpretar.
    Private Shared Function FormatearHora12h(raw As String) As String
        ' Worked cases: "8:05:00" gives h=8, m=5 and "08:05 AM"; "00:15" gives h12=0, which
        ' becomes 12, so "12:15 AM"; "12:00" is "12:00 PM"; "23:59" is "11:59 PM"; "24:00" fails
        ' the range check and returns "". Seconds are ignored.
        If String.IsNullOrWhiteSpace(raw) Then Return ""
        Dim valor = raw
        Dim idxSpace = raw.LastIndexOf(" "c)
        ' A space at the very end fails the second test, so the whole string is kept.
        ' Integer.TryParse accepts trailing whitespace by default, so a value like "14:00 " still
        ' parses.
        If idxSpace >= 0 AndAlso idxSpace < raw.Length - 1 Then
            valor = raw.Substring(idxSpace + 1)
        End If
        Dim partes = valor.Split(":"c)
        Dim h As Integer
        Dim m As Integer
        ' At least hour and minute are required. Any third part (seconds) is neither parsed nor
        ' checked.
        If partes.Length >= 2 AndAlso Integer.TryParse(partes(0), h) AndAlso
           Integer.TryParse(partes(1), m) AndAlso h >= 0 AndAlso h <= 23 AndAlso m >= 0 AndAlso m <= 59 Then
            Dim sufijo = If(h < 12, "AM", "PM")
            ' Mod 12 maps 13..23 to 1..11, and 0 or 12 to 0; 0 is then shown as 12.
            Dim h12 = h Mod 12
            If h12 = 0 Then h12 = 12
            Return h12.ToString("00") & ":" & m.ToString("00") & " " & sufijo
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Clears any previous extra entry first, so the combo goes back to the listed methods before
    ''' matching. A blank value leaves no selection.
    ''' </summary>
    Private Sub SeleccionarMedioEnCombo(medio As String)
        If CmbMedioPago Is Nothing Then Return
        If _itemMedioVisual IsNot Nothing Then CmbMedioPago.Items.Remove(_itemMedioVisual) : _itemMedioVisual = Nothing
        If String.IsNullOrWhiteSpace(medio) Then
            CmbMedioPago.SelectedIndex = -1
            Return
        End If
        Dim v = medio.Trim()
        For i = 0 To CmbMedioPago.Items.Count - 1
            ' Matches ignoring case, so a stored "efectivo" selects the listed "Efectivo".
            If String.Equals(CmbMedioPago.Items(i).ToString(), v, StringComparison.OrdinalIgnoreCase) Then
                CmbMedioPago.SelectedIndex = i
                Return
            End If
        Next
        ' No estaba en el combo (ej. "Credito", "Mixto") → lo agregamos como item visual
        ' para que quede visible sin romper el flujo de cambio de metodo.
        CmbMedioPago.Items.Add(v)
        ' Remembered so the next call can remove this entry again.
        _itemMedioVisual = v
        CmbMedioPago.SelectedIndex = CmbMedioPago.Items.Count - 1
    End Sub

    ' Convierte tipo='mesa' a "Mesa N". Otros tipos los devuelve capitalizados.
    Private Shared Function FormatearTipoVenta(tipo As String, mesaNumero As String) As String
        ' Lowercases then capitalizes only the first letter. For example "MOSTRADOR" becomes
        ' "Mostrador", ("mesa", " 5") becomes "Mesa 5", and "mesa" with no number becomes "Mesa".
        Dim t = (If(tipo, "")).Trim().ToLowerInvariant()
        If t = "" Then Return ""
        If t = "mesa" Then
            Return If(String.IsNullOrWhiteSpace(mesaNumero), "Mesa", "Mesa " & mesaNumero.Trim())
        End If
        Return Char.ToUpperInvariant(t(0)) & t.Substring(1)
    End Function

    ' La fecha puede venir como 'yyyy-MM-dd HH:mm:ss'. Extraemos sólo el
    ' componente date para mostrar en TxtFecha.
    Private Shared Function FormatearFechaSolo(raw As String) As String
        ' Keeps the text before the first space of the trimmed value. A value with no space, such
        ' as a date alone, is returned unchanged.
        If String.IsNullOrWhiteSpace(raw) Then Return ""
        Dim v = raw.Trim()
        Dim idx = v.IndexOf(" "c)
        If idx > 0 Then Return v.Substring(0, idx)
        Return v
    End Function

    ''' <summary>
    ''' Reads the id from the clicked row and re-queries that sale, because the list grid lacks
    ''' cliente, usuario, tipo and subtotal. A row without a parseable id returns immediately,
    ''' leaving the detail pane and the current id as they were.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        ' Guardamos el ID y el flag de anulado para el recalculo de enablement de botones.
        Dim idRaw As Integer = 0
        If row Is Nothing OrElse row.Cells("id") Is Nothing OrElse row.Cells("id").Value Is Nothing OrElse
           Not Integer.TryParse(row.Cells("id").Value.ToString(), idRaw) Then
            Return
        End If
        ' The id is stored before the query runs, so the button update, detail lines and history
        ' below use the new sale even if the query fails.
        _ventaIdActual = idRaw

        ' Forzamos recarga fresca desde la BD.
        Try
            ' The medio_pago CASE matches the one in LoadPage, so list and detail agree. An empty
            ' medio_pago with estado 'Credito' shows 'Credito', and both empty show 'Efectivo'.
            ' The LEFT JOINs keep sales with no matching cliente or usuario and give '' for those
            ' names. idRaw is an Integer, so only digits are concatenated.
            Dim sql As String = "SELECT v.id, v.fecha, v.hora, v.subtotal, v.total, v.estado, " &
                                "       CASE WHEN v.medio_pago IS NOT NULL AND TRIM(v.medio_pago) <> '' THEN v.medio_pago " &
                                "            WHEN LOWER(COALESCE(v.estado,'')) = 'transferencia' THEN 'Transferencia' " &
                                "            WHEN LOWER(COALESCE(v.estado,'')) = 'credito' THEN 'Credito' " &
                                "            WHEN LOWER(COALESCE(v.estado,'')) = 'anulada' THEN 'Anulada' " &
                                "            ELSE 'Efectivo' END AS medio_pago, " &
                                "       COALESCE(v.tipo, '') AS tipo, v.mesa_numero, " &
                                "       COALESCE(c.nombre, '') AS cliente_nombre, " &
                                "       COALESCE(u.nombre, '') AS usuario_nombre " &
                                "FROM ventas v " &
                                "LEFT JOIN clientes c ON c.id = v.cliente_id " &
                                "LEFT JOIN usuarios u ON u.id = v.usuario_id " &
                                "WHERE v.id = " & idRaw
            Dim dt = DataService.ExecuteQuery(sql)
            ' With no row, the method returns before the buttons, lines and history are refreshed.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
            Dim r = dt.Rows(0)

            ' Fecha sin hora y Hora formateada 12h (mismo formato que el grid: "02:05 PM").
            TxtFecha.Text = FormatearFechaSolo(SafeStr(r("fecha")))
            TxtHora.Text = FormatearHora12h(SafeStr(r("hora")))
            TxtCliente.Text = SafeStr(r("cliente_nombre"))

            ' Amounts are passed to FormatearPesos as their raw text.
            TxtSubtotal.Text = FormatearPesos(SafeStr(r("subtotal")))
            TxtTotal.Text = FormatearPesos(SafeStr(r("total")))
            SeleccionarMedioEnCombo(SafeStr(r("medio_pago")))
            Dim estadoStr = SafeStr(r("estado"))
            TxtEstado.Text = estadoStr
            ' Trim plus lowercase makes "Anulada " count. This flag is the only input that chooses
            ' between Anular and Activar.
            _ventaAnuladaActual = (estadoStr.Trim().ToLower() = "anulada")

            ' Tipo de venta (mesa / delivery / mostrador / ...)
            If TxtTipoVenta IsNot Nothing Then
                TxtTipoVenta.Text = FormatearTipoVenta(SafeStr(r("tipo")), SafeStr(r("mesa_numero")))
            End If

            ' Usuario
            TxtUsuario.Text = SafeStr(r("usuario_nombre"))
        Catch ex As Exception
            ' Failures are only logged; the user sees stale or empty fields but no message.
            If _logger IsNot Nothing Then _logger.LogError("CargarDatosDesdeFila", ex, Nothing)
        End Try

        ' Must run after _ventaAnuladaActual is set above, because the enabled state of every
        ' action depends on it.
        ActualizarBotonesVenta()
        CargarDetalleFactura(_ventaIdActual)
        ' Cargar historial para la venta actual
        CargarHistorialActual()
    End Sub

    ' Carga las líneas de la venta en la grilla "Productos de la factura" de la pestaña Datos venta.
    Private Sub CargarDetalleFactura(ventaId As Integer)
        ' The grid is cleared first, so an id of 0 or a failing query never leaves the previous
        ' sale's lines on screen.
        If dgvDetalleFactura Is Nothing Then Return
        dgvDetalleFactura.DataSource = Nothing
        If ventaId <= 0 Then Return
        Try
            Dim sql As String = "SELECT nombre_producto AS Producto, cantidad AS Cantidad, " &
                                "       precio_unitario AS Precio, total AS Subtotal " &
                                "FROM venta_detalle WHERE venta_id = " & ventaId & " ORDER BY id"
            ' Lines are ordered by their own id. The column aliases feed the DataPropertyName
            ' bindings set in ConstruirDetalleFactura.
            dgvDetalleFactura.DataSource = DataService.ExecuteQuery(sql)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarDetalleFactura", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Worked cases: an active sale in Factura mode enables Anular, Imprimir, the combo and the
    ''' pencil. An annulled sale in Producto mode with a line selected enables only Activar. With no
    ''' sale (id 0), everything is off. Null checks let this run before all controls exist.
    ''' </summary>
    Private Sub ActualizarBotonesVenta()
        ' Reglas:
        '   - Modo Producto: Anular/Activar SOLO habilitado si hay un item seleccionado en la grilla.
        '   - Modo Factura: requiere venta seleccionada (existe ventaIdActual).
        '   - Imprimir: solo con venta completa (modo Factura).
        Dim hayVenta = (_ventaIdActual > 0)
        Dim modoProducto = (RdbEstadoProducto IsNot Nothing AndAlso RdbEstadoProducto.Checked)
        ' Only computed in Producto mode; in Factura mode it is False and not used.
        Dim hayItemSeleccionado = modoProducto AndAlso dgvDetalleFactura IsNot Nothing AndAlso
                                  dgvDetalleFactura.CurrentRow IsNot Nothing AndAlso
                                  dgvDetalleFactura.CurrentRow.Index >= 0
        ' In Factura mode a selected sale is enough; in Producto mode a selected line is also
        ' required.
        Dim puedeAccion = hayVenta AndAlso (Not modoProducto OrElse hayItemSeleccionado)

        ' Anular and Activar are never enabled together, because they read opposite values of
        ' _ventaAnuladaActual.
        If BtnAnularVenta IsNot Nothing Then BtnAnularVenta.Enabled = puedeAccion AndAlso Not _ventaAnuladaActual
        If BtnActivarVenta IsNot Nothing Then BtnActivarVenta.Enabled = puedeAccion AndAlso _ventaAnuladaActual

        ' Imprimir copia: solo modo Factura.
        If BtnImprimirCopia IsNot Nothing Then
            ' Printing is only offered in Factura mode, and it does not depend on whether the sale
            ' is annulled.
            BtnImprimirCopia.Enabled = hayVenta AndAlso Not modoProducto
        End If

        If BtnEditarMetodo IsNot Nothing Then
            ' The pencil and the combo are enabled together, only for a loaded sale that is not
            ' annulled.
            BtnEditarMetodo.Enabled = hayVenta AndAlso Not _ventaAnuladaActual
        End If
        If CmbMedioPago IsNot Nothing Then
            CmbMedioPago.Enabled = hayVenta AndAlso Not _ventaAnuladaActual
        End If
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        ' Returns no message because nothing in the detail pane is editable.
        Return String.Empty  ' Read-only
    End Function

    ''' <summary>
    ''' Clears every detail field and both secondary grids, resets the current id and flag, then
    ''' disables all actions through ActualizarBotonesVenta.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        TxtFecha.Clear() : TxtHora.Clear()
        TxtCliente.Clear()
        TxtSubtotal.Clear() : TxtTotal.Clear()
        If CmbMedioPago IsNot Nothing Then CmbMedioPago.SelectedIndex = -1
        TxtEstado.Clear()
        If TxtTipoVenta IsNot Nothing Then TxtTipoVenta.Clear()
        TxtUsuario.Clear()
        _ventaIdActual = 0 : _ventaAnuladaActual = False
        If dgvHistorial IsNot Nothing Then dgvHistorial.DataSource = Nothing
        If dgvDetalleFactura IsNot Nothing Then dgvDetalleFactura.DataSource = Nothing
        ActualizarBotonesVenta()
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        ' Solo lectura.
    End Sub

    ''' <summary>
    ''' Writes nothing and hands back the current id unchanged.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Return _ventaIdActual  ' No-op en V1.5
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' No-op en V1.5 — el cambio de metodo se hace desde el boton lapiz
    End Sub

    ' =========================================================
    ' Helper general: escapa comillas simples en strings inyectados al SQL
    ' =========================================================
    Private Function SqlEscape(s As String) As String
        ' Doubles each single quote so the value can sit inside a quoted SQL literal; for example
        ' a'b becomes a''b. Nothing or "" gives "".
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Nothing and DBNull both become "", so callers can Trim or compare without null checks.
    ''' </summary>
    Private Shared Function SafeStr(o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

    ' =========================================================
    ' Filtros: construye WHERE dinámico a partir de los controles
    ' de la zona B. Se usa tanto para el COUNT como para el SELECT paginado.
    ' =========================================================
    Private Function WhereBusquedaVentas() As String
        ' Builds one WHERE clause from the filter controls. GetTotalItems, LoadPage and
        ' ActualizarFooterProducto all use it, so the count, the page and the product sum cover
        ' the same sales. Conditions are joined with AND, and with no active filter it returns ""
        ' so the query has no WHERE at all.
        Dim wh As New List(Of String)

        ' Estado: Todas / Activa / Anulada.
        ' Las anuladas tienen estado='anulada'. 'Activa' = no-anulada.
        Dim estadoSel = If(_cmbEstadoFiltro IsNot Nothing AndAlso _cmbEstadoFiltro.SelectedItem IsNot Nothing,
                           _cmbEstadoFiltro.SelectedItem.ToString(), "Todas")
        ' Option Compare Text makes these checks case-insensitive, while the SQL side compares
        ' LOWER(estado) with a lowercase literal.
        If estadoSel = "Activa" Then
            wh.Add("LOWER(COALESCE(estado,'')) <> 'anulada'")
        ElseIf estadoSel = "Anulada" Then
            wh.Add("LOWER(COALESCE(estado,'')) = 'anulada'")
        End If

        ' Rango de periodo → comparamos sólo la fecha: usamos date(fecha)
        Dim inicio As Date?, fin As Date?
        ' Fills both bounds by reference; a Nothing bound adds no condition.
        ResolverRangoPeriodo(inicio, fin)
        ' date(fecha) drops the time part and both bounds are inclusive, so a sale late on the end
        ' date is still counted. Dates are written as yyyy-MM-dd to match SQLite's date() output.
        If inicio.HasValue Then wh.Add("date(fecha) >= '" & inicio.Value.ToString("yyyy-MM-dd") & "'")
        If fin.HasValue Then wh.Add("date(fecha) <= '" & fin.Value.ToString("yyyy-MM-dd") & "'")

        ' Combo usuario → filtramos por nombre → resolvemos a usuario_id vía subquery
        Dim usuarioSel = If(_cmbUsuarioFiltro IsNot Nothing, GetCurrentComboValue(_cmbUsuarioFiltro), "")
        If Not String.IsNullOrWhiteSpace(usuarioSel) AndAlso usuarioSel <> "Todos" Then
            ' Matches by name, so every user row with that exact name counts.
            wh.Add("usuario_id IN (SELECT id FROM usuarios WHERE nombre = '" & SqlEscape(usuarioSel) & "')")
        End If

        ' Combo producto → filtramos por nombre_producto en venta_detalle via subquery
        Dim productoSel = If(_cmbProductoFiltro IsNot Nothing, GetCurrentComboValue(_cmbProductoFiltro), "")
        If Not String.IsNullOrWhiteSpace(productoSel) AndAlso productoSel <> "Todos" Then
            ' Keeps a sale if any of its lines has exactly this product name.
            wh.Add("id IN (SELECT vd.venta_id FROM venta_detalle vd WHERE vd.nombre_producto = '" & SqlEscape(productoSel) & "')")
        End If

        If wh.Count = 0 Then Return ""
        ' Starts with a space so it can be appended straight after a table name.
        Return " WHERE " & String.Join(" AND ", wh)
    End Function

    ''' <summary>
    ''' Prefers the selected item and falls back to the typed text, which matters for the
    ''' autocomplete product combo.
    ''' </summary>
    Private Shared Function GetCurrentComboValue(cmb As ComboBox) As String
        If cmb Is Nothing Then Return ""
        If cmb.SelectedItem IsNot Nothing Then Return cmb.SelectedItem.ToString()
        Return cmb.Text
    End Function

    ''' <summary>Resuelve el rango (inicio, fin) según _cmbPeriodo y los DateTimePickers.</summary>
    Private Sub ResolverRangoPeriodo(ByRef ini As Date?, ByRef fin As Date?)
        ' Both bounds are reset first. The period defaults to "Mes" when the combo is missing or
        ' has nothing selected.
        ini = Nothing : fin = Nothing
        Dim periodo = If(_cmbPeriodo IsNot Nothing AndAlso _cmbPeriodo.SelectedItem IsNot Nothing,
                         _cmbPeriodo.SelectedItem.ToString(), "Mes")
        Select Case periodo
            Case "Dia"
                ini = Date.Today : fin = Date.Today
            Case "Semana"
                ' Lunes-domingo de la semana actual
                Dim dow = CInt(Date.Today.DayOfWeek)  ' Sunday=0, Monday=1...
                ' DayOfWeek counts Sunday as 0, so Sunday becomes 7 to start weeks on Monday. On a
                ' Wednesday, dow is 3 and ini is today minus 2 (Monday); on a Sunday, ini is today
                ' minus 6. fin is always ini plus 6, the Sunday.
                If dow = 0 Then dow = 7
                ini = Date.Today.AddDays(-(dow - 1))
                fin = ini.Value.AddDays(6)
            Case "Mes"
                ini = New Date(Date.Today.Year, Date.Today.Month, 1)
                ' One month after the 1st, minus one day, is the last day of the month, for
                ' example the 29th in a leap-year February.
                fin = ini.Value.AddMonths(1).AddDays(-1)
            Case "Rango"
                ' Only the date part of each picker is used. The pickers are read as they are, so
                ' a start after the end simply matches no sales.
                If _dtpFechaIniFiltro IsNot Nothing Then ini = _dtpFechaIniFiltro.Value.Date
                If _dtpFechaFinFiltro IsNot Nothing Then fin = _dtpFechaFinFiltro.Value.Date
            Case "Total"
                ' Sin restricción de fechas
        End Select
    End Sub

    ''' <summary>
    ''' Counts sales with the same WHERE clause as the page query. Any error or null result gives 0,
    ''' which ActualizarEmptyState then shows as the empty state.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim sql As String = "SELECT COUNT(*) FROM ventas" & WhereBusquedaVentas()
            Dim r = DataService.ExecuteScalar(sql)
            If r IsNot Nothing AndAlso Not IsDBNull(r) Then Return CInt(r)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' Recalculamos el total de paginas y acotamos page antes de fijar _pageIndex.
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            If page < 1 Then page = 1
            ' Clamps the requested page: 0 becomes 1, and 5 becomes 3 when there are 3 pages. With
            ' no rows (_totalPages 0), the page stays at 1.
            If _totalPages > 0 AndAlso page > _totalPages Then page = _totalPages
            _pageIndex = page
            ' The filter controls are read again here, so the page and the count above see the
            ' same state.
            Dim where = WhereBusquedaVentas()
            ' Campos:
            '  - id
            '  - numero_factura (COALESCE numero_factura/legacy_access_id/id)
            '  - fecha (sólo date)
            '  - hora
            '  - total
            '  - medio_pago (con fallback segun estado: 'Transferencia'/'Credito'/'Anulada'/'Efectivo')
            Dim fields = "id, " &
                         "COALESCE(numero_factura, legacy_access_id, CAST(id AS TEXT)) AS numero_factura, " &
                         "date(fecha) AS fecha, " &
                         "hora, " &
                         "total, " &
                         "CASE WHEN medio_pago IS NOT NULL AND TRIM(medio_pago) <> '' THEN medio_pago " &
                         "     WHEN LOWER(COALESCE(estado,'')) = 'transferencia' THEN 'Transferencia' " &
                         "     WHEN LOWER(COALESCE(estado,'')) = 'credito' THEN 'Credito' " &
                         "     WHEN LOWER(COALESCE(estado,'')) = 'anulada' THEN 'Anulada' " &
                         "     ELSE 'Efectivo' END AS medio_pago"
            ' Newest ids come first. numero_factura falls back to legacy_access_id and then to the
            ' id as text, so the column is never empty.
            Dim sql = BuildPagedQuery(fields, "ventas", where, "id DESC", _pageIndex, _pageSize)
            CargarPaginaSinParpadeo(Sub()
                                        ' Column settings are reapplied after every fill, so
                                        ' headers, widths, the hidden id and the Hora formatter
                                        ' apply to the columns just loaded.
                                        DataService.FillGrid(ListaItems, sql)
                                        ConfigurarColumnasGrid()
                                    End Sub)
            ActualizarPaginacion()
            ' Runs after the pagination refresh, so with a product filter its text is the last one
            ' written to lblTotal during this load.
            ActualizarFooterProducto()
            ActualizarEmptyState()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Si el periodo + filtros resultan en 0 ventas, mostramos un mensaje
    ''' amigable en el panel del grid en vez de quedar vacio, con el modo de BD
    ''' como diagnostico.
    ''' </summary>
    Private Sub ActualizarEmptyState()
        ' The overlay is visible only when the current filters matched no sales. The text is
        ' rebuilt each time with the database type reported by DataService, or "(none)" when there
        ' is no service.
        If _lblEmptyState Is Nothing Then Return
        Dim vacio = (_totalItems = 0)
        _lblEmptyState.Visible = vacio
        If vacio Then
            Dim modoBD = If(DataService Is Nothing, "(none)", DataService.DatabaseType)
            _lblEmptyState.Text = "No hay ventas para los filtros aplicados." & vbCrLf &
                                  "Cambia el Periodo o registra una venta nueva desde Caja." & vbCrLf & vbCrLf &
                                  $"[Diagnostico — Modo BD: {modoBD}. Si Access, la tabla 'Ingresos' esta en " &
                                  "Registros.accdb y NO se migra automaticamente a SQLite. " &
                                  "Pendiente: DESKTOP-V15-DATA-MIGRATION-FROM-LEGACY-001]"
            ' Brought to the front so it covers the grid that shares the same panel.
            _lblEmptyState.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Footer del paginador refleja el producto filtrado: si hay producto
    ''' seleccionado, mostramos el monto generado SOLO por ese producto (sumando
    ''' venta_detalle filtrado por nombre_producto dentro de las ventas del filtro).
    ''' </summary>
    Private Sub ActualizarFooterProducto()
        ' With a product filter active, replaces the footer with the invoice count and the money
        ' earned by that product alone. For example, 3 matching sales whose lines for the product
        ' total 100 and 250 give "Total: 3 facturas | (350 formatted) en" followed by the product
        ' name. _totalItems counts sales, not lines.
        Try
            ' Skips the update if the footer label is missing or already disposed, for example
            ' while the form is closing.
            If lblTotal Is Nothing OrElse lblTotal.IsDisposed Then Return
            Dim productoSel = If(_cmbProductoFiltro IsNot Nothing, GetCurrentComboValue(_cmbProductoFiltro), "")
            If String.IsNullOrWhiteSpace(productoSel) OrElse productoSel = "Todos" Then
                ' Sin filtro de producto → se deja el total que pinta la base.
                Return
            End If
            Dim whereFacturas As String = WhereBusquedaVentas()
            Dim sqlSum As String = "SELECT COALESCE(SUM(vd.total), 0) FROM venta_detalle vd " &
                                   "WHERE vd.nombre_producto = '" & SqlEscape(productoSel) & "' " &
                                   "AND vd.venta_id IN (SELECT id FROM ventas" & whereFacturas & ")"
            Dim totalProductoRaw = DataService.ExecuteScalar(sqlSum)
            Dim totalProducto As Decimal = If(totalProductoRaw IsNot Nothing AndAlso Not IsDBNull(totalProductoRaw),
                                              Convert.ToDecimal(totalProductoRaw), 0D)
            lblTotal.Text = String.Format("Total: {0} facturas  |  {1} en {2}",
                _totalItems, FormatearPesos(totalProducto.ToString()), productoSel)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("ActualizarFooterProducto", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the rows loaded in the grid. An id that is not on the current page loads
    ''' nothing.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        For Each row As DataGridViewRow In ListaItems.Rows
            Dim idRaw As Integer
            If row.Cells("id") IsNot Nothing AndAlso row.Cells("id").Value IsNot Nothing AndAlso
               Integer.TryParse(row.Cells("id").Value.ToString(), idRaw) AndAlso idRaw = itemId Then
                CargarDatosDesdeFila(row)
                Return
            End If
        Next
    End Sub

    ' =========================================================
    ' Pestaña "Historial" con dgvHistorial
    ' =========================================================
    Private Sub ConstruirPestañaHistorial()
        ' Builds the "Historial" tab: a caption, a grid of method changes, and a footer line. It
        ' is appended to tabDetalle after "Datos venta".
        Dim tabHist As New TabPage("Historial") With {
            .BackColor = Color.White,
            .Padding = New Padding(8, 8, 8, 8)
        }

        Dim tbl As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3, .BackColor = Color.White
        }
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))   ' hint arriba
        tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))   ' grid
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 28))   ' placeholder abajo

        lblHistorialHint = New Label() With {
            .Dock = DockStyle.Fill,
            .Text = "Historial de cambios de medio de pago:",
            .Padding = New Padding(12, 8, 12, 4),
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(80, 80, 80),
            .TextAlign = ContentAlignment.MiddleLeft
        }

        dgvHistorial = New DataGridView() With {
            .Dock = DockStyle.Fill,
            .AutoGenerateColumns = False,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .RowHeadersVisible = False,
            .ReadOnly = True,
            .ColumnHeadersHeight = 32,
            .EnableHeadersVisualStyles = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .BackgroundColor = Color.White,
            .Margin = New Padding(12, 0, 12, 4)
        }
        ' DataPropertyName values must match the property names of MetodoHistorialDto. The
        ' dd/MM/yyyy HH:mm format is applied only when FechaCambio holds a date value; text is
        ' shown as it is.
        dgvHistorial.Columns.AddRange({
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "FechaCambio", .HeaderText = "Fecha", .Name = "colFecha", .Width = 130, .DefaultCellStyle = New DataGridViewCellStyle() With {.Format = "dd/MM/yyyy HH:mm"}},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "MetodoAnterior", .HeaderText = "Anterior", .Name = "colAnt", .Width = 100},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "MetodoNuevo", .HeaderText = "Nuevo", .Name = "colNuevo", .Width = 100},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "Motivo", .HeaderText = "Motivo", .Name = "colMotivo", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, .FillWeight = 60},
            New DataGridViewTextBoxColumn() With {.DataPropertyName = "UsuarioNombre", .HeaderText = "Usuario", .Name = "colUsuario", .Width = 110}
        })
        AplicarEstiloDgvSecundario(dgvHistorial)
        AplicarSeleccionOwnerDrawSecundario(dgvHistorial)

        ' Leyenda informativa al pie de la pestaña.
        Dim lblFutureHint As New Label() With {
            .Dock = DockStyle.Fill,
            .Text = "(Próximamente: KPIs y graficos de ventas — DESKTOP-V15-INGRESOS-KPIS-001)",
            .Font = New Font("Segoe UI", 8.5!, FontStyle.Italic),
            .ForeColor = Color.FromArgb(150, 150, 150),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Padding = New Padding(12, 4, 12, 4)
        }

        tbl.Controls.Add(lblHistorialHint, 0, 0)
        tbl.Controls.Add(dgvHistorial, 0, 1)
        tbl.Controls.Add(lblFutureHint, 0, 2)

        tabHist.Controls.Add(tbl)
        ' Added last, so it is the second tab after the "Datos venta" page created earlier.
        tabDetalle.TabPages.Add(tabHist)
    End Sub

    ''' <summary>
    ''' Creates the method service once and reuses it. When DataService is not the SQLite
    ''' implementation, the service stays Nothing, the hint text explains why, and the next call
    ''' tries again.
    ''' </summary>
    Private Sub IntentarInicializarMetodoSvc()
        If _metodoSvc IsNot Nothing Then Return
        Dim svc = TryCast(DataService, SQLiteV15DataService)
        If svc Is Nothing Then
            If lblHistorialHint IsNot Nothing Then lblHistorialHint.Text = "Cambio de metodo disponible solo en modo SQLite (V1.5)."
            Return
        End If
        ' The service opens its own connections from the same connection string the data service
        ' uses.
        _metodoSvc = New VentaMetodoService(svc.ConnectionString)
    End Sub

    Private Sub CargarHistorialActual()
        IntentarInicializarMetodoSvc()
        ' Without the service there is no history to show, so the grid is left as it is.
        If _metodoSvc Is Nothing OrElse dgvHistorial Is Nothing Then Return
        Try
            If _ventaIdActual > 0 Then
                Dim historial = _metodoSvc.Historial(_ventaIdActual)
                ' The result is copied into a new List before binding.
                dgvHistorial.DataSource = New List(Of MetodoHistorialDto)(historial)
            Else
                dgvHistorial.DataSource = Nothing
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarHistorialActual", ex, Nothing)
        End Try
    End Sub

    ' =========================================================
    ' Cambiar metodo de pago (sin trigger electronico)
    ' =========================================================
    Private Sub BtnEditarMetodo_Click(sender As Object, e As EventArgs)
        ' Rechecks the same conditions that enable the button, then asks for a reason and passes
        ' the request to the method service.
        If _ventaIdActual = 0 Then Return
        If _ventaAnuladaActual Then
            MessageBox.Show("No se puede cambiar el metodo de una venta anulada.", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        IntentarInicializarMetodoSvc()
        If _metodoSvc Is Nothing Then
            MessageBox.Show("Cambio de metodo disponible solo en modo SQLite (V1.5).", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Tomar nuevo metodo del combo
        If CmbMedioPago Is Nothing OrElse CmbMedioPago.SelectedItem Is Nothing Then
            MessageBox.Show("Selecciona un metodo nuevo en el combo (arriba a la izquierda del lapiz).", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The new method is whatever the combo shows, including an extra entry added by
        ' SeleccionarMedioEnCombo.
        Dim metodoNuevo = CmbMedioPago.SelectedItem.ToString()

        ' Pedir motivo (input simple vía InputBox).
        Dim motivo = InputBox($"Motivo del cambio de metodo a '{metodoNuevo}' (venta #{_ventaIdActual}):",
                              "Cambiar metodo de pago", "")
        ' Cancelling the InputBox returns "", so Cancel and an empty answer both abort without a
        ' message.
        If String.IsNullOrWhiteSpace(motivo) Then Return
        ' Counts characters after trimming: "  ab  " has 2 and is rejected, "cliente" has 7 and
        ' passes.
        If motivo.Trim().Length < 5 Then
            MessageBox.Show("El motivo debe tener al menos 5 caracteres.", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Sin auditoria PIN: el ultimo argumento va en Nothing.
        Try
            _metodoSvc.CambiarMetodo(New CambioMetodoRequestDto With {
                .VentaId = _ventaIdActual,
                .MetodoNuevo = metodoNuevo,
                .Motivo = motivo.Trim()
            }, ObtenerUsuarioIdActual(), Nothing)
            MessageBox.Show($"Metodo de pago actualizado a '{metodoNuevo}'.",
                            "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Refrescar UI
            Dim ventaIdGuardado = _ventaIdActual
            ' The page reload replaces the grid rows, so the sale is found again by comparing its
            ' id as text. If the current filters no longer include it, nothing is reselected.
            LoadPage(_pageIndex)
            ' Re-seleccionar la misma fila post-recarga
            For Each rw As DataGridViewRow In ListaItems.Rows
                If rw.Cells("id") IsNot Nothing AndAlso rw.Cells("id").Value IsNot Nothing AndAlso
                   rw.Cells("id").Value.ToString() = ventaIdGuardado.ToString() Then
                    rw.Selected = True
                    CargarDatosDesdeFila(rw)
                    Exit For
                End If
            Next
        Catch ex As ArgumentException
            ' ArgumentException messages are shown as warnings and InvalidOperationException
            ' messages as information. Any other exception is logged and reported as an error.
            MessageBox.Show(ex.Message, "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As InvalidOperationException
            ' Caso "ya tiene ese metodo" u otros
            MessageBox.Show(ex.Message, "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnEditarMetodo_Click", ex, Nothing)
            MessageBox.Show("No se pudo cambiar el metodo: " & ex.Message, "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the "ID" column of the first row of Variables_Generales.Usuario_Permisos. A missing
    ''' table, no rows, a non-numeric value or any exception all give 0.
    ''' </summary>
    Private Function ObtenerUsuarioIdActual() As Integer
        Try
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso
               Variables_Generales.Usuario_Permisos.Rows.Count > 0 Then
                Dim uid = Variables_Generales.Usuario_Permisos.Rows(0)("ID")
                Dim pn As Integer
                If uid IsNot Nothing AndAlso Integer.TryParse(uid.ToString(), pn) Then Return pn
            End If
        Catch
        End Try
        Return 0
    End Function

    ' =========================================================
    ' Filtros custom de la Zona B
    ' Construye el sub-panel de filtros (periodo, estado, fechas, usuario,
    ' producto y boton de busqueda). El Período "Rango" habilita las fechas.
    ' =========================================================
    Private Sub ConstruirZonaBFiltros()
        ' Reservamos 60% del ancho al grid de ventas.
        If SplitContainer1 IsNot Nothing AndAlso SplitContainer1.Width > 100 Then
            ' Gives the list side 60% of the width; for example a 1000-pixel container puts the
            ' splitter at 600. Widths of 100 or less are left alone.
            SplitContainer1.SplitterDistance = CInt(SplitContainer1.Width * 0.6)
        End If
        PanelFiltros.SuspendLayout()
        ' Removes whatever PanelFiltros already held, so this row of custom filters is its only
        ' content.
        PanelFiltros.Controls.Clear()
        PanelFiltros.Padding = New Padding(4, 4, 4, 4)

        ' Tabla 7x1: [PERIODO] [ESTADO] [FECHA INI] [FECHA FIN] [USUARIO] [PRODUCTO] [BTN]
        Dim tblFiltros As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 7, .RowCount = 1,
            .Margin = New Padding(0), .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 105)) ' PERIODO
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 95))  ' ESTADO
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130)) ' FECHA INI
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130)) ' FECHA FIN
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))   ' USUARIO
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))   ' PRODUCTO
        ' Four fixed columns and the button column; USUARIO and PRODUCTO split the remaining width
        ' equally.
        tblFiltros.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 44))  ' LUPA
        tblFiltros.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' Filtro PERIODO (Dia/Semana/Mes/Rango/Total)
        _cmbPeriodo = MakeFiltroCombo(New String() {"Dia", "Semana", "Mes", "Rango", "Total"}, 0)
        ' Changing the period only toggles the date pickers. Filters take effect when the search
        ' button is clicked.
        AddHandler _cmbPeriodo.SelectedIndexChanged, AddressOf OnPeriodoChanged
        AgregarFiltroEnTabla(tblFiltros, 0, "PERIODO", _cmbPeriodo)

        ' Filtro ESTADO (Todas/Activa/Anulada) — sobre ventas.estado. Default 'Todas'.
        _cmbEstadoFiltro = MakeFiltroCombo(New String() {"Todas", "Activa", "Anulada"}, 0)
        AgregarFiltroEnTabla(tblFiltros, 1, "ESTADO", _cmbEstadoFiltro)

        ' Filtro FECHA INI (empieza deshabilitado; se activa cuando Período == "Rango")
        _dtpFechaIniFiltro = New DateTimePicker() With {
            .Format = DateTimePickerFormat.[Short],
            .Value = New Date(Date.Today.Year, Date.Today.Month, 1),
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5!)
        }
        ' The pickers start on the first day of the month and today, so choosing "Rango" starts
        ' from the current month up to today.
        AgregarFiltroEnTabla(tblFiltros, 2, "FECHA INI", _dtpFechaIniFiltro)

        ' Filtro FECHA FIN
        _dtpFechaFinFiltro = New DateTimePicker() With {
            .Format = DateTimePickerFormat.[Short],
            .Value = Date.Today,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Enabled = False,
            .Font = New Font("Segoe UI", 9.5!)
        }
        AgregarFiltroEnTabla(tblFiltros, 3, "FECHA FIN", _dtpFechaFinFiltro)

        ' Filtro USUARIO
        _cmbUsuarioFiltro = MakeFiltroCombo(CargarOpcionesUsuarios(), 0)
        AgregarFiltroEnTabla(tblFiltros, 4, "USUARIO", _cmbUsuarioFiltro)

        ' Filtro PRODUCTO — combo con autocompletado.
        Dim cmbProducto As New NxComboBoxAutocomplete() With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(4, 0, 4, 0),
            .Font = New Font("Segoe UI", 9.5!)
        }
        cmbProducto.Items.AddRange(CargarOpcionesProductos())
        If cmbProducto.Items.Count > 0 Then cmbProducto.SelectedIndex = 0
        _cmbProductoFiltro = cmbProducto
        AgregarFiltroEnTabla(tblFiltros, 5, "PRODUCTO", _cmbProductoFiltro)

        ' Botón LUPA primary (filtro Aplicar)
        _btnBuscarCustom = NxButtonHelper.CreateIconButtonPrimary(NxButtonHelper.NxIcon.Lupa)
        _btnBuscarCustom.Dock = DockStyle.Top
        _btnBuscarCustom.Margin = New Padding(0)
        ' The search button is the only control in this row that reloads the list.
        AddHandler _btnBuscarCustom.Click, AddressOf OnAplicarFiltrosClick
        tblFiltros.Controls.Add(_btnBuscarCustom, 6, 0)
        EscalarZonaBFiltros144(tblFiltros, 102)

        PanelFiltros.Controls.Add(tblFiltros)
        PanelFiltros.ResumeLayout(False)
        ' Layout is resumed without an immediate pass and then laid out once explicitly, after the
        ' table is in place.
        PanelFiltros.PerformLayout()

        ' Empty state overlay en el panel del grid (se muestra si _totalItems=0).
        ConstruirEmptyState()

        ' Re-lays out the left column so it adapts to the new filter row.
        If tblLeftLayout IsNot Nothing Then tblLeftLayout.PerformLayout()
    End Sub

    ''' <summary>
    ''' Creates the overlay only once and only if the list panel exists. It starts hidden until
    ''' ActualizarEmptyState finds zero sales.
    ''' </summary>
    Private Sub ConstruirEmptyState()
        If _lblEmptyState IsNot Nothing OrElse PanelListaItems Is Nothing Then Return
        _lblEmptyState = New Label() With {
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .BackColor = Color.White,
            .ForeColor = Color.FromArgb(120, 120, 120),
            .Font = New Font("Segoe UI", 10.5!, FontStyle.Italic),
            .Text = "No hay ventas para los filtros aplicados." & vbCrLf &
                    "Cambia el Periodo o registra una venta nueva desde Caja.",
            .Visible = False
        }
        PanelListaItems.Controls.Add(_lblEmptyState)
        _lblEmptyState.BringToFront()
    End Sub

    ''' <summary>
    ''' Devuelve lista de "Todos" + nombres de la tabla 'usuarios'.
    ''' </summary>
    Private Function CargarOpcionesUsuarios() As String()
        Dim lista As New List(Of String) From {"Todos"}
        Try
            Dim dt = DataService.ExecuteQuery("SELECT nombre FROM usuarios ORDER BY nombre")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim v = SafeStr(r("nombre")).Trim()
                    If Not String.IsNullOrEmpty(v) Then lista.Add(v)
                Next
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarOpcionesUsuarios", ex, Nothing)
        End Try
        Return lista.ToArray()
    End Function

    ''' <summary>
    ''' Devuelve lista de "Todos" + nombres distintos de productos en venta_detalle.
    ''' </summary>
    Private Function CargarOpcionesProductos() As String()
        Dim lista As New List(Of String) From {"Todos"}
        Try
            ' Only non-blank distinct names are returned, sorted by name. Each name is trimmed
            ' before it is added to the list.
            Dim dt = DataService.ExecuteQuery("SELECT DISTINCT nombre_producto AS nombre FROM venta_detalle WHERE nombre_producto IS NOT NULL AND TRIM(nombre_producto) <> '' ORDER BY nombre_producto")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim v = SafeStr(r("nombre")).Trim()
                    If Not String.IsNullOrEmpty(v) Then lista.Add(v)
                Next
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("CargarOpcionesProductos", ex, Nothing)
        End Try
        Return lista.ToArray()
    End Function

    Private Sub OnPeriodoChanged(sender As Object, e As EventArgs)
        ' Option Compare Text makes this test case-insensitive.
        Dim esRango As Boolean = _cmbPeriodo.SelectedItem IsNot Nothing AndAlso
                                 _cmbPeriodo.SelectedItem.ToString() = "Rango"
        If _dtpFechaIniFiltro IsNot Nothing Then _dtpFechaIniFiltro.Enabled = esRango
        If _dtpFechaFinFiltro IsNot Nothing Then _dtpFechaFinFiltro.Enabled = esRango
    End Sub

    Private Sub OnAplicarFiltrosClick(sender As Object, e As EventArgs)
        ' Filtering always starts again from the first page.
        _pageIndex = 1
        LoadPage(1)
    End Sub

    ' =========================================================
    ' Carga inicial
    ' =========================================================
    Private Sub FrmIngresosV15_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Order matters: the filter controls must exist before LoadPage builds its WHERE clause,
        ' and OcultarPaginacion sets the page size before the first load.
        InicializarFormularioBase()
        ConstruirZonaBFiltros()
        ' V15 lectura pura: deshabilita CRUD de la base
        BtnNuevo.Visible = False
        BtnGuardar.Visible = False
        BtnCancelar.Visible = False
        BtnEliminar.Visible = False
        ' Ocultamos el panel de paginación manual y forzamos un _pageSize alto
        ' para que LoadPage traiga el dataset en una sola consulta.
        OcultarPaginacion()
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        MostrarFormularioBase()
    End Sub

    ''' <summary>
    ''' Oculta el panel de paginación manual (pageSize alto + panel invisible)
    ''' para mostrar el grid con scroll continuo en todo el alto disponible.
    ''' </summary>
    Private Sub OcultarPaginacion()
        ' A single page holds up to 1000 sales. Setting the third row of tblLeftLayout to height 0
        ' removes the space the paging bar used.
        Try
            _pageSize = 1000
            If PanelPaginacion IsNot Nothing Then PanelPaginacion.Visible = False
            If tblLeftLayout IsNot Nothing AndAlso tblLeftLayout.RowStyles.Count >= 3 Then
                tblLeftLayout.RowStyles(2).Height = 0.0F
                tblLeftLayout.PerformLayout()
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("OcultarPaginacion", ex, Nothing)
        End Try
    End Sub

    ' =========================================================
    ' Acciones de venta
    '   Anular venta    → pone estado 'anulada' + nota con motivo y revierte descuento de recetas
    '   Activar venta   → pone estado 'Activa' y reaplica descuento de recetas
    '   Imprimir copia  → sólo avisa que la impresión no está disponible en este form
    ' =========================================================
    Private Sub BtnAnularVenta_Click(sender As Object, e As EventArgs)
        ' Returns if there is no sale or it is already annulled. Otherwise it asks for a reason of
        ' at least 5 characters, then writes the annulment and the recipe reversal inside one
        ' SQLite transaction.
        If _ventaIdActual = 0 OrElse _ventaAnuladaActual Then Return
        ' En modo Producto se anularía el item individual, lo que aún no está soportado.
        If RdbEstadoProducto IsNot Nothing AndAlso RdbEstadoProducto.Checked Then
            ' Anular can be enabled in Producto mode once a line is selected, so this message is
            ' where that click ends.
            MessageBox.Show("Anular un producto individual de la factura todavia NO esta soportado en V1.5 (la tabla venta_detalle no tiene columna estado en el schema actual)." & vbCrLf & vbCrLf &
                            "Selecciona el radio 'Factura' para anular toda la venta, o usa el menu tradicional (Ingresos legacy) que opera sobre la tabla legacy Ingresos.",
                            "Ingresos V1.5 — Producto individual", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim motivo = InputBox($"Motivo de anulacion de la venta #{_ventaIdActual}:",
                              "Anular venta", "")
        If String.IsNullOrWhiteSpace(motivo) Then Return
        If motivo.Trim().Length < 5 Then
            MessageBox.Show("El motivo debe tener al menos 5 caracteres.", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            Dim svc = TryCast(DataService, SQLiteV15DataService)
            If svc Is Nothing Then
                MessageBox.Show("Anular solo esta disponible en modo SQLite (V1.5).", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' Appended to the existing nota, for example " [ANULADA yyyy-MM-dd HH:mm - motivo:
            ' cliente devolvio]", so earlier notes are kept.
            Dim notaAnulacion As String = " [ANULADA " & Date.Now.ToString("yyyy-MM-dd HH:mm") & " - motivo: " & motivo.Trim() & "]"
            ' In SQLite an UPDATE's SET expressions read the row's old values, so the CASE still
            ' sees the original estado. A sale with an empty medio_pago and estado 'credito' keeps
            ' 'Credito' in medio_pago while estado becomes 'anulada', which lets Activar restore
            ' it later.
            Dim sqlUpd As String = "UPDATE ventas SET estado = 'anulada', nota = COALESCE(nota, '') || @nota, " &
                                   "medio_pago = CASE WHEN TRIM(COALESCE(medio_pago, '')) <> '' THEN medio_pago " &
                                   "WHEN LOWER(COALESCE(estado, '')) = 'credito' THEN 'Credito' " &
                                   "WHEN LOWER(COALESCE(estado, '')) = 'transferencia' THEN 'Transferencia' " &
                                   "ELSE medio_pago END " &
                                   "WHERE id = @id"
            Using cnx As New SQLiteConnection(svc.ConnectionString)
                cnx.Open()
                ' If anything throws before Commit, the transaction is disposed uncommitted and
                ' both the ventas update and the recipe change are rolled back.
                Using tx = cnx.BeginTransaction()
                    ' update cabecera ventas
                    Using cmdUpd As New SQLiteCommand(sqlUpd, cnx, tx)
                        cmdUpd.Parameters.AddWithValue("@nota", notaAnulacion)
                        cmdUpd.Parameters.AddWithValue("@id", _ventaIdActual)
                        cmdUpd.ExecuteNonQuery()
                    End Using
                    ' recetas: revertir descuento de items de la venta anulada
                    Dim srvRec As New RecipeService(svc.ConnectionString)
                    ' Runs on the same connection and transaction as the update. Activar passes -1
                    ' for the same call.
                    srvRec.RevertirOReaplicarDescuento(cnx, tx, _ventaIdActual, 1)
                    tx.Commit()
                End Using
            End Using
            MessageBox.Show($"Venta #{_ventaIdActual} anulada.", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Dim ventaIdGuardado = _ventaIdActual
            ' After the reload, the same sale is reselected by id so the detail pane and buttons
            ' show its new state.
            LoadPage(_pageIndex)
            For Each rw As DataGridViewRow In ListaItems.Rows
                If rw.Cells("id") IsNot Nothing AndAlso rw.Cells("id").Value IsNot Nothing AndAlso
                   rw.Cells("id").Value.ToString() = ventaIdGuardado.ToString() Then
                    rw.Selected = True
                    CargarDatosDesdeFila(rw)
                    Exit For
                End If
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnAnularVenta_Click", ex, Nothing)
            MessageBox.Show("Error al anular: " & ex.Message, "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnActivarVenta_Click(sender As Object, e As EventArgs)
        ' Only an annulled sale can be reactivated. The user must confirm in a Yes/No dialog
        ' before anything is written.
        If _ventaIdActual = 0 OrElse Not _ventaAnuladaActual Then Return
        If RdbEstadoProducto IsNot Nothing AndAlso RdbEstadoProducto.Checked Then
            MessageBox.Show("Activar un producto individual NO esta soportado en V1.5 (mismo motivo que Anular Producto). Usa radio 'Factura' para reactivar toda la venta.",
                            "Ingresos V1.5 — Producto individual", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If MessageBox.Show($"¿Activar la venta #{_ventaIdActual}?", "Ingresos V1.5",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            Dim svc = TryCast(DataService, SQLiteV15DataService)
            If svc Is Nothing Then
                MessageBox.Show("Activar solo esta disponible en modo SQLite (V1.5).", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Using cnx As New SQLiteConnection(svc.ConnectionString)
                cnx.Open()
                Using tx = cnx.BeginTransaction()
                    ' Update cabecera ventas. A sale without payment rows carries its kind in estado, so
                    ' the Credito or Transferencia that anular kept in medio_pago comes back.
                    Using cmd As New SQLiteCommand("UPDATE ventas SET estado = CASE WHEN medio_pago IN ('Credito', 'Transferencia') " &
                                                   "AND NOT EXISTS (SELECT 1 FROM venta_pagos WHERE venta_id = ventas.id) THEN medio_pago ELSE 'Activa' END WHERE id = @id", cnx, tx)
                        ' For example, medio_pago 'Credito' with no venta_pagos rows restores
                        ' estado 'Credito', while 'Efectivo', or 'Transferencia' with payment
                        ' rows, gives 'Activa'. The IN test is case-sensitive in SQLite, so it
                        ' matches the capitalized values Anular writes.
                        cmd.Parameters.AddWithValue("@id", _ventaIdActual)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' recetas: reaplica el descuento de items de la venta reactivada
                    Dim srvRec As New RecipeService(svc.ConnectionString)
                    ' Runs inside the same transaction as the estado update, so both are committed
                    ' together.
                    srvRec.RevertirOReaplicarDescuento(cnx, tx, _ventaIdActual, -1)
                    tx.Commit()
                End Using
            End Using
            MessageBox.Show($"Venta #{_ventaIdActual} reactivada.", "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Dim ventaIdGuardado = _ventaIdActual
            LoadPage(_pageIndex)
            ' Re-seleccionar la misma venta post-recarga
            For Each rw As DataGridViewRow In ListaItems.Rows
                If rw.Cells("id") IsNot Nothing AndAlso rw.Cells("id").Value IsNot Nothing AndAlso
                   rw.Cells("id").Value.ToString() = ventaIdGuardado.ToString() Then
                    rw.Selected = True
                    CargarDatosDesdeFila(rw)
                    Exit For
                End If
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("BtnActivarVenta_Click", ex, Nothing)
            MessageBox.Show("Error al activar: " & ex.Message, "Ingresos V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnImprimirCopia_Click(sender As Object, e As EventArgs)
        ' Only shows a message; nothing is printed.
        If _ventaIdActual = 0 Then Return
        ' La impresión de copia no está disponible en este form: sólo se informa al usuario.
        MessageBox.Show($"Impresion de copia para la venta #{_ventaIdActual} todavia no esta disponible " &
                        "en este form V1.5." & vbCrLf & vbCrLf &
                        "Por ahora usa el menu tradicional (Ventana_Principal → Ingresos legacy) " &
                        "para imprimir copia mientras se porta la logica completa.",
                        "Ingresos V1.5 — Imprimir copia", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
