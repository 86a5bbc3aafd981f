' Runs a screen for credit invoices and the payments made on them. LlenarGrid fills the Creditos
' grid with the query built from Cmb_Estado and the filter fields that Parametrizar_Filtros sets.
' Selecting a row puts its ID and client into Txt_ID and Txt_Cliente_Factura, and
' LlenarGrid_Detalle then loads the payments, the invoice lines and the totals. The action buttons
' then change the Estado columns in the Ingresos and Creditos tables and reload both grids. Every
' query writes its SQL into the shared Variables_Generales.Instruccion and then calls a Funciones
' helper with only a connection name, so the text must be complete before each call.
Option Compare Text

Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

''' <summary>
''' Option Compare Text above makes every = and &lt;&gt; between strings in this class ignore case,
''' including the checks on estado values such as "Abono", "Pagada" and "Multiple".
''' </summary>
Public Class FrmCreditos
    ''' <summary>
    ''' Sum of Total for the current estado and filters, kept as text. LlenarGrid sets it just
    ''' before it calls Calcular_Saldo, which passes it on to the shared balance routine.
    ''' </summary>
    Dim Saldo_Creditos As String
    Dim Filtro_Fecha As String = ""
    ''' <summary>
    ''' SQL fragment " AND Cliente = '…' " with single quotes doubled, or empty when no client is
    ''' chosen. LlenarGrid appends it before Filtro_Fecha.
    ''' </summary>
    Dim Filtro_Cliente As String = ""
    ''' <summary>
    ''' Letter-format renderer for one print job. ImprimirComprobanteCarta builds it on the first
    ''' page, reuses it on later pages and sets it back to Nothing when the job ends or fails, so
    ''' the next print rebuilds it from the current form values.
    ''' </summary>
    Dim _cartaRenderer As CartaFacturaRenderer = Nothing

    ''' <summary>
    ''' InitializeComponent must run before the DPI setup, because that setup works on the controls
    ''' it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Esta llamada es exigida por el Diseñador.
        InitializeComponent()

        ' ========== INICIALIZACIÓN OPTIMIZADA DPI ==========
        ' Configuración DPI - Formulario moderado
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub
    ''' <summary>
    ''' The grid is loaded only after the combo boxes get their items and default values, because
    ''' LlenarGrid reads Cmb_Estado.Text to choose its table and WHERE clause; with the default
    ''' "Credito" the first view lists credit invoices.
    ''' </summary>
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormularioColores.ConfigurarColoresFormulario(Me)
        ' Configurar colores específicos para botones oscuros
        FormularioColores.ConfigurarColoresBotonOscuro(Me, New Object() {Activar_Anular, Anular_Factura})
        ' The fixed estado list is what Cmb_Estado_Leave checks typed text against; "Multiple"
        ' only changes which controls are visible, and LlenarGrid uses the text as a literal
        ' estado.
        FormularioComboBoxes.ConfigurarComboBox(Cmb_Estado, New String() {"Abono", "Credito", "Pagada", "Multiple"}, "Credito")
        FormularioComboBoxes.ConfigurarComboBox(Cmb_Tipo_Abono, New String() {"Efectivo", "Transferencia"}, "Efectivo")
        ' Client names come from the Clientes table on the "Datos" connection, while invoices and
        ' payments are read through "Registros".
        FormularioComboBoxes.ConfigurarComboBoxDesdeBD(Cmb_Cliente, "SELECT Nombre FROM Clientes", "Datos", "Nombre", "")
        Funciones.Fun_Alto_Filas(Creditos)
        LlenarGrid()
        ' Restriccion must be set before Restriccion_Version is called, since the value names this
        ' screen for that check.
        Variables_Generales.Restriccion = "Creditos"
        Restricciones.Restriccion_Version()
        ' Emptying Txt_ID fires Txt_ID_TextChanged, which clears every selected-invoice field and
        ' both detail grids, so the form opens with no invoice selected.
        Txt_ID.Text = ""
    End Sub
    ''' <summary>
    ''' Rebuilds the Creditos grid and the two summary totals. In "Abono" mode it lists payment rows
    ''' from Creditos and shows their sum. In every other mode it lists invoices from Ingresos,
    ''' stores their sum in Saldo_Creditos and lets Calcular_Saldo work out the payments total and
    ''' the remaining balance.
    ''' </summary>
    Private Sub LlenarGrid()
        'Definimos las variables de fecha para el filtro
        Dim Fecha_Inicial As Date = Dtp_Fecha_Inicial.Value.ToShortDateString
        Dim Fecha_Final As Date = Dtp_Fecha_Final.Value.ToShortDateString
        Dim Total As String = 0
        Dim Tabla As New DataTable

        ' Payments live in Creditos and invoice lines in Ingresos; SUM(Total) with the GROUP BY
        ' added later folds all lines of one invoice ID into a single grid row.
        Select Case Cmb_Estado.Text
            Case "Abono"
                Variables_Generales.Instruccion = "SELECT ID, Fecha, SUM(Total) as Total, Estado, Cliente FROM Creditos "
            Case Else
                Variables_Generales.Instruccion = "SELECT ID, Fecha, SUM(Total) as Total, Estado, Cliente FROM Ingresos "
        End Select

        Dim Where_Suma As String

        ' Where_Suma keeps the same estado condition so the later SUM query counts exactly the
        ' rows the grid shows. Both payment kinds are included: cash ("Abono") and transfer
        ' ("Abono-Transferencia").
        Select Case Cmb_Estado.Text
            Case "Abono"
                'Construimos la instruccion
                Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE (Estado = 'Abono' OR Estado = 'Abono-Transferencia') "
                Where_Suma = " WHERE (Estado = 'Abono' OR Estado = 'Abono-Transferencia') "
            Case "Todas"
                Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  (Estado = 'Credito' OR Estado = 'Pagada') "
                Where_Suma = " WHERE  (Estado = 'Credito' OR Estado = 'Pagada') "
            Case Else
                ' The combo text is placed inside a SQL literal, so each single quote is doubled
                ' to keep the literal closed.
                Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  Estado = '" & Replace(Cmb_Estado.Text, "'", "''") & "' "
                Where_Suma = " WHERE  Estado = '" & Replace(Cmb_Estado.Text, "'", "''") & "' "
        End Select

        ' Both filters start with AND, so they are only valid here, after the estado WHERE clause;
        ' an empty filter adds nothing.
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & Filtro_Cliente & Filtro_Fecha
        ' Grouping by every non-summed column gives one row per invoice. If one ID had lines with
        ' different Fecha, Estado or Cliente values, it would show up as more than one row.
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " GROUP BY ID, Fecha, Estado, Cliente"

        'Cargamos la tabla
        Creditos.DataSource = Funciones.Fun_Consulta_Fecha_Acotada("Registros", Fecha_Inicial, Fecha_Final)

        ' Formatting runs after each reload because the DataSource has just been replaced; ID is
        ' passed to the setup helper and Total is shown as money.
        FormularioDataGridView.ConfigurarDataGridView(Creditos, "ID")
        FormularioDataGridView.AplicarFormatoMoneda_dgv(Creditos, "Total")
        ' The five percentages add up to 100, so together the columns fill the grid width.
        FormularioDataGridView.ConfigurarAnchosPorcentuales_dgv(Creditos, "ID", 12.0F, "Fecha", 15.0F, "Total", 15.0F, "Estado", 10.0F, "Cliente", 48.0F)

        'Verificamos que tipo de estado es
        If Cmb_Estado.Text = "Abono" Then
            'Si es abono calculamos el valor del los registros
            Variables_Generales.Instruccion = "SELECT SUM(Total) FROM Creditos "
            ' The total query reuses Where_Suma and the same two filters as the grid, so the
            ' figure matches the rows shown.
            Variables_Generales.Instruccion = Variables_Generales.Instruccion & Where_Suma & Filtro_Cliente & Filtro_Fecha
            Txt_Total_Abonos_Creditos.Text = Funciones.Fun_Consulta_Fecha_Acotada("Registros", Fecha_Inicial, Fecha_Final).Rows(0).Item(0).ToString

            ' SUM over no rows gives NULL, which comes back as an empty string here and is shown
            ' as 0.
            If Txt_Total_Abonos_Creditos.Text = "" Then
                Txt_Total_Abonos_Creditos.Text = 0
            End If

            ' The pending-balance box has no meaning when only payments are listed, so it is set
            ' to zero.
            Txt_Total_Saldo_Creditos.Text = 0

        Else
            ' In invoice modes the sum of matching invoice totals is read first; Calcular_Saldo
            ' may then replace both boxes.
            Variables_Generales.Instruccion = "SELECT SUM(Total) FROM Ingresos "
            Variables_Generales.Instruccion = Variables_Generales.Instruccion & Where_Suma & Filtro_Cliente & Filtro_Fecha
            Txt_Total_Saldo_Creditos.Text = Funciones.Fun_Consulta_Fecha_Acotada("Registros", Fecha_Inicial, Fecha_Final).Rows(0).Item(0).ToString

            If Txt_Total_Saldo_Creditos.Text = "" Then
                Txt_Total_Saldo_Creditos.Text = 0
            End If

            ' Read back from the text box after the empty-to-0 step, so Saldo_Creditos is never
            ' empty when Calcular_Saldo receives it.
            Saldo_Creditos = Txt_Total_Saldo_Creditos.Text

            ' Must run after Saldo_Creditos is set; it writes TotalAbonos and SaldoCalculado over
            ' both summary boxes.
            Calcular_Saldo(Filtro_Fecha)
        End If

        ' Clearing the selection after binding keeps the first row from looking chosen while
        ' Txt_ID still holds whatever it had before.
        Creditos.ClearSelection()

    End Sub
    ''' <summary>
    ''' Loads everything for the invoice in Txt_ID: its payment rows, its item lines, the invoice
    ''' total, the active-payment total and the client phone, and then the pending balance as total
    ''' minus payments, e.g. 100000 - 40000 = 60000. Txt_Cliente_Factura must already hold the
    ''' client name, because the phone lookup reads it.
    ''' </summary>
    Private Sub LlenarGrid_Detalle()
        'Definimos la variable ID
        Dim ID As Long = Txt_ID.Text

        'Llenamos la grilla abonos
        Variables_Generales.Instruccion = "SELECT Producto, Fecha, Total, Estado, Hora FROM Creditos "
        ' The ID goes into the SQL as a number; assigning Txt_ID.Text to a Long makes the text a
        ' number first.
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  ID = " & ID

        ' Payment rows come from Creditos with the same ID as the invoice; their Producto value is
        ' the key Activar_Anular_Click later uses to update a single payment.
        Funciones.Fun_Cargar_Tabla(Abonos, "Registros")
        FormularioDataGridView.ConfigurarDataGridView(Abonos, "Producto")
        FormularioDataGridView.AplicarFormatoMoneda_dgv(Abonos, "Total")
        FormularioDataGridView.AplicarFormatoHora_dgv(Abonos, "Hora")
        FormularioDataGridView.ConfigurarHeadersColumnas_dgv(Abonos, "Producto", "ID")
        FormularioDataGridView.ConfigurarVisibilidadColumnas_dgv(Abonos, "Producto")
        FormularioDataGridView.ConfigurarAnchosPorcentuales_dgv(Abonos,
                                                                "Fecha", 20.0F,
                                                                "Total", 25.0F,
                                                                "Estado", 20.0F,
                                                                "Hora", 20.0F)

        'Calculamos el valor de los abonos
        Variables_Generales.Instruccion = "SELECT SUM(Total) FROM Creditos "
        ' Only active payments count toward the paid amount; rows with an Estado of "Anulado" stay
        ' in the Abonos grid but are left out of this sum.
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  ID = " & ID & " AND (Estado = 'Abono' OR Estado= 'Abono-Transferencia')"
        ' The last argument is the fallback text, so an invoice with no active payments shows 0
        ' paid.
        Funciones.Fun_Cargar_Dato_Unico(Txt_Abonos_Factura, "Registros", "0")

        'Buscamos los datos en la tabla ingresos
        'Pasamos el ID para construir la instruccion
        Variables_Generales.Instruccion = "SELECT Producto, Cantidad, Precio, Total, Estado " &
                                          " FROM  Ingresos WHERE ID = " & Txt_ID.Text & ""

        ' Item lines are read from Ingresos; Anular_Factura_Click later walks these same grid rows
        ' to put stock back.
        Funciones.Fun_Cargar_Tabla(Detalle_Factura, "Registros")
        FormularioDataGridView.ConfigurarDataGridView(Detalle_Factura, "")
        FormularioDataGridView.AplicarFormatoMoneda_dgv(Detalle_Factura, "Precio", "Total")
        FormularioDataGridView.ConfigurarAlineacionColumnas_dgv(Detalle_Factura, "Cantidad", "Precio", "Total", "Estado")
        FormularioDataGridView.ConfigurarAnchosPorcentuales_dgv(Detalle_Factura,
                                                                "Cantidad", 12.0F,
                                                                "Precio", 18.0F,
                                                                "Total", 18.0F,
                                                                "Estado", 12.0F,
                                                                "Producto", 40.0F)

        'Sumamos el total
        Variables_Generales.Instruccion = "SELECT  SUM(Total) FROM  Ingresos" &
                                          " WHERE ID = " & ID & ""

        ' The invoice total is the sum of all its Ingresos lines.
        Funciones.Fun_Cargar_Dato_Unico(Txt_Total_Factura, "Registros", "0")

        'Consultamos el telefono del cliente
        Variables_Generales.Instruccion = "SELECT Telefono  FROM  Clientes" &
                                          " WHERE Nombre = '" & Replace(Txt_Cliente_Factura.Text, "'", "''") & "'"

        ' The lookup matches by client name, with quotes doubled, using the name
        ' Creditos_CurrentCellChanged wrote just before this method ran.
        Funciones.Fun_Cargar_Dato_Unico(Txt_Telefono_Cliente, "Datos", "0")

        'Calculamos el saldo pendiente de la factura
        Txt_Saldo_Abonos_Factura.Text = Txt_Total_Factura.Text - Txt_Abonos_Factura.Text

        ' Both detail grids are left with nothing selected; Activar_Anular_Click does nothing
        ' until the user picks a payment row.
        Abonos.ClearSelection()
        Detalle_Factura.ClearSelection()

    End Sub
    ''' <summary>
    ''' Hands the current picker dates, estado, client and the stored invoice sum to the shared
    ''' balance routine, then shows its results. The result is read by key: TotalAbonos,
    ''' SaldoCalculado, Exitoso and MensajeError.
    ''' </summary>
    Private Sub Calcular_Saldo(filtrofecha As String)
        Dim Fecha_Inicial As Date = Dtp_Fecha_Inicial.Value.ToShortDateString
        Dim Fecha_Final As Date = Dtp_Fecha_Final.Value.ToShortDateString
        Dim Estado As String = Cmb_Estado.Text
        Dim cliente As String = Cmb_Cliente.Text

        ' The filter argument is the date fragment from Parametrizar_Filtros; the client is passed
        ' as the raw combo text, not as Filtro_Cliente.
        Dim resultado = FuncionesRefactorizadas.Calcular_Saldo_Refactorizada(filtrofecha, Fecha_Inicial, Fecha_Final, Estado, cliente, Saldo_Creditos)

        ' Actualizar controles de UI con los resultados
        Txt_Total_Abonos_Creditos.Text = resultado("TotalAbonos").ToString()
        ' Both boxes are overwritten even when Exitoso is false, so a failed calculation still
        ' shows whatever values the routine returned.
        Txt_Total_Saldo_Creditos.Text = resultado("SaldoCalculado").ToString()

        ' Mostrar estadísticas de optimización
        FuncionesPerformance.MostrarEstadisticasOptimizacion(resultado, "ESTADÍSTICAS DE OPTIMIZACIÓN")

        ' Manejo adicional de errores si es necesario
        If Not Convert.ToBoolean(resultado("Exitoso")) Then
            ' Exitoso is converted with Convert.ToBoolean, so the routine has to return a value
            ' that converts to Boolean.
            MsgBox(String.Format("Error en cálculo de saldos: {0}", resultado("MensajeError")),
                   vbCritical, Variables_Generales.Nombre_Empresa)
        End If
    End Sub
    ''' <summary>
    ''' Runs the shared performance comparison with the same picker dates, estado, client and stored
    ''' sum that Calcular_Saldo uses, but with an empty date-filter string; any exception is shown
    ''' in a message box rather than passed on.
    ''' </summary>
    Private Sub ProbarPerformanceOptimizacionLocal()
        Try
            Dim Fecha_Inicial As Date = Dtp_Fecha_Inicial.Value.ToShortDateString
            Dim Fecha_Final As Date = Dtp_Fecha_Final.Value.ToShortDateString
            Dim Estado As String = Cmb_Estado.Text
            Dim cliente As String = Cmb_Cliente.Text
            ' The last argument is passed as True; the empty first argument means no date fragment
            ' is given for this run.
            FuncionesPerformance.ProbarPerformanceOptimizacion("", Fecha_Inicial, Fecha_Final, Estado, cliente, Saldo_Creditos, True)

        Catch ex As Exception
            MsgBox(String.Format("Error en prueba de performance: {0}", ex.Message), MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
        End Try
    End Sub
    ''' <summary>
    ''' Passes "Creditos" as the screen name to the shared check of which helper routines are
    ''' available.
    ''' </summary>
    Private Sub ProbarDisponibilidadFuncionesLocal()
        ' Llamar a la función global para probar disponibilidad de funciones
        FuncionesPerformance.ProbarDisponibilidadFunciones("Creditos")
    End Sub
    Private Sub Parametrizar_Filtros(Tipo As String)

        'Configuramos los filtros por fecha
        If Tipo = "Fecha" Or Tipo = "Todos" Then

            ' Month mode takes its month and year from the start picker; the end picker is
            ' ignored.
            Dim Fecha As Date = Dtp_Fecha_Inicial.Value.ToShortDateString

            ' Total mode drops every date condition, so all dates match.
            If Rdb_Total.Checked Then
                Dtp_Fecha_Final.Enabled = False
                Filtro_Fecha = ""
            ElseIf Rdb_Mes.Checked Then
                Dtp_Fecha_Final.Enabled = False
                ' Any day in a month gives MONTH(Fecha) = that month AND YEAR(Fecha) = that year,
                ' so the whole month matches no matter which day was picked.
                Filtro_Fecha = " AND  MONTH(Fecha) =  " & Month(Fecha) & " AND YEAR(Fecha) =  " & Year(Fecha) & " "
            ElseIf Rdb_Rango.Checked Then
                Dtp_Fecha_Final.Enabled = True
                ' Bounds are left as named parameters; the two picker dates passed to
                ' Fun_Consulta_Fecha_Acotada fill them, and both ends are included.
                Filtro_Fecha = " AND Fecha >= @FechaInicio AND Fecha <= @FechaFinal "
            End If
        End If

        'Configramos el filtro del cliente

        If Tipo = "Cliente" Or Tipo = "Todos" Then

            Dim Cliente = Cmb_Cliente.Text

            ' An empty combo removes the condition; otherwise the name is placed inside a literal
            ' with quotes doubled.
            If Cliente <> "" Then
                Filtro_Cliente = " AND Cliente = '" & Replace(Cliente, "'", "''") & "' "
            Else
                Filtro_Cliente = ""
            End If


        End If
    End Sub
    ''' <summary>
    ''' Changing the period option only rebuilds the date filter; the grid is not reloaded until
    ''' Buscar is pressed.
    ''' </summary>
    Private Sub Rdb_Periodo_CheckedChanged(sender As Object, e As EventArgs) Handles Rdb_Total.CheckedChanged, Rdb_Rango.CheckedChanged, Rdb_Mes.CheckedChanged
        Parametrizar_Filtros("Fecha")
    End Sub
    ''' <summary>
    ''' Rejects estado text that is not in the list and switches which controls are shown for the
    ''' chosen mode. sender is used late-bound, so this handler expects a ComboBox.
    ''' </summary>
    Private Sub Cmb_Estado_Leave(sender As Object, e As EventArgs) Handles Cmb_Estado.Leave
        ' SelectedIndex = -1 with some text means the user typed a value that is not in the list;
        ' the text is cleared and focus kept so the combo never holds a free value.
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Seleccione una opcion valida", vbInformation, Variables_Generales.Nombre_Empresa)
            sender.ResetText()
            sender.Focus()

        Else

            ' Multiple mode turns off payment entry and the payment toggle, hides the payment
            ' totals and clears the selection, since the grid is no longer tied to a single
            ' invoice.
            If Cmb_Estado.Text = "Multiple" Then
                Gpb_Ingreso_Abonos.Enabled = False
                Activar_Anular.Enabled = False

                ' Configurar visibilidad controlada usando método unificado
                Dim uiControls = New Object() {
                    New Object() {Label4, False}, New Object() {Label10, False}, New Object() {Label12, False},
                    New Object() {Txt_Saldo_Abonos_Factura, False}, New Object() {Txt_Total_Abonos_Creditos, False},
                    New Object() {Txt_Abonos_Factura, False}, New Object() {Activar_Factura, True}, New Object() {Anular_Factura, True}
                }
                FuncionesUI.VisibilidadControl(uiControls)

                Txt_ID.Text = ""
                Detalle_Factura.DataSource = Nothing
            Else
                ' Payment mode hides the pending-balance box and the invoice activate/annul
                ' buttons, because the grid rows are then payments rather than invoices.
                If Cmb_Estado.Text = "Abono" Then
                    Gpb_Ingreso_Abonos.Enabled = True
                    Activar_Anular.Enabled = True

                    ' Configurar visibilidad controlada usando método unificado
                    Dim uiControls = New Object() {
                        New Object() {Label3, False}, New Object() {Txt_Total_Saldo_Creditos, False},
                        New Object() {Activar_Factura, False}, New Object() {Anular_Factura, False}
                    }
                    FuncionesUI.VisibilidadControl(uiControls)

                Else
                    ' Every other estado shows all totals and invoice buttons again and clears the
                    ' current invoice so the old detail does not stay on screen.
                    Gpb_Ingreso_Abonos.Enabled = True
                    Activar_Anular.Enabled = True

                    ' Configurar visibilidad controlada usando método unificado
                    Dim uiControls = New Object() {
                        New Object() {Label3, True}, New Object() {Label4, True}, New Object() {Label10, True}, New Object() {Label12, True},
                        New Object() {Txt_Saldo_Abonos_Factura, True}, New Object() {Txt_Total_Abonos_Creditos, True},
                        New Object() {Txt_Total_Saldo_Creditos, True}, New Object() {Txt_Abonos_Factura, True},
                        New Object() {Activar_Factura, True}, New Object() {Anular_Factura, True}
                    }
                    FuncionesUI.VisibilidadControl(uiControls)

                    Txt_ID.Text = ""
                    Detalle_Factura.DataSource = Nothing

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both filters are rebuilt before the reload, so client or date changes made without a
    ''' period-option change still take effect.
    ''' </summary>
    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        Parametrizar_Filtros("Todos")
        LlenarGrid()
        FuncionesUI.LimpiadorFormulario(New TextBox() {Txt_ID}, New DataGridView() {Abonos})
    End Sub
    ''' <summary>
    ''' Follows the current grid row: it copies the row's ID and client into the invoice fields and
    ''' loads the detail. It fires on any current-cell change, including those caused by rebinding.
    ''' </summary>
    Private Sub Creditos_CurrentCellChanged(sender As Object, e As EventArgs) Handles Creditos.CurrentCellChanged

        sender.ToString()
        e.ToString()

        ' CurrentRow is Nothing after ClearSelection or on an empty grid, so the detail is loaded
        ' only when a row really is current.
        If Not Creditos.CurrentRow Is Nothing Then

            Txt_ID.Text = Creditos.Rows(Creditos.CurrentRow.Index).Cells("ID").Value
            ' The client name is set before LlenarGrid_Detalle because the phone lookup there
            ' reads Txt_Cliente_Factura.
            Txt_Cliente_Factura.Text = Creditos.Rows(Creditos.CurrentRow.Index).Cells("Cliente").Value
            LlenarGrid_Detalle()
        End If

    End Sub
    ''' <summary>
    ''' An empty ID means no invoice is selected, so every field and grid for the selected invoice
    ''' is cleared; other ID changes leave them alone.
    ''' </summary>
    Private Sub Txt_ID_TextChanged(sender As Object, e As EventArgs) Handles Txt_ID.TextChanged
        If Txt_ID.Text = "" Then
            ' Limpiar los datos de factura seleccionada
            FuncionesUI.LimpiadorFormulario(New TextBox() {Txt_Cliente_Factura, Txt_Telefono_Cliente,
                Txt_Total_Factura, Txt_Abonos_Factura, Txt_Saldo_Abonos_Factura},
                                            New DataGridView() {Abonos, Detalle_Factura})

        End If
    End Sub
    ''' <summary>
    ''' Sets the selected invoice back to 'Activa' and marks all its payments 'Anulado', unless a
    ''' cash count (Arqueo) already exists for the invoice date.
    ''' </summary>
    Private Sub Activar_Factura_Click(sender As Object, e As EventArgs) Handles Activar_Factura.Click

        'Obtenemos el ID
        Dim ID = Txt_ID.Text
        If ID = "" Then
            MsgBox("No ha seleccionado ninguna factura", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Exit Sub
        End If
        'Verificamos la fecha de la factura
        Variables_Generales.Instruccion = "SELECT Fecha FROM Ingresos "
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  ID = " & ID

        Dim fecha_factura As Date
        ' Reads the invoice date; Vector(0) is then set to "" and reused to record whether a
        ' cash-count row was found.
        Dim Vector = Funciones.Fun_Cargar_Vector("Registros", 1)

        ' The first value is converted to text and then to Date, so Fecha must hold a value that
        ' parses as a date.
        fecha_factura = Vector(0).ToString
        Vector(0) = ""

        'Buscamos si la factura ha sido arqueada
        Variables_Generales.Instruccion = "SELECT Fecha FROM Arqueo "
        ' @FechaInicio is filled with the invoice date by Fun_Consulta_Fecha, so any Arqueo row
        ' for that day blocks the change.
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  Fecha = @FechaInicio "

        ' The query is run twice, once to count the rows and once to read the first one; both runs
        ' use the same statement.
        If Funciones.Fun_Consulta_Fecha("Registros", fecha_factura).Rows.Count > 0 Then
            Vector(0) = Funciones.Fun_Consulta_Fecha("Registros", fecha_factura).Rows(0).Item(0).ToString
        End If


        ' A non-empty value means that day has been counted, so the invoice is locked.
        If Vector(0) <> "" Then
            MsgBox("Esta factura no puede activarse, ya que ha sido arqueada", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
        Else

            If Txt_ID.Text = "" Then
                MsgBox("No ha seleccionado ninguna factura", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                'Pedimos confirmacion antes de activar
            Else
                ' Nothing is changed unless the user answers Yes.
                If MsgBox("¿Esta seguro que desea Activar esta facura? Todo los abonos seran anulados", MsgBoxStyle.Information + vbYesNo, Variables_Generales.Nombre_Empresa) = vbYes Then

                    'Actulizamos el estado en la tabla ingresos y creditos
                    Variables_Generales.Instruccion = "UPDATE Ingresos SET "
                    ' The invoice is updated first and its payments second; both use the same ID,
                    ' with no transaction around them.
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = 'Activa' "
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "

                    Funciones.Fun_Ejecutar_Consulta("Registros")

                    ' Every payment of the invoice becomes 'Anulado', so after this the paid
                    ' amount computed in LlenarGrid_Detalle is 0.
                    Variables_Generales.Instruccion = "UPDATE Creditos SET "
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = 'Anulado' "
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "

                    Funciones.Fun_Ejecutar_Consulta("Registros")


                    'Actualizamos al grilla
                    LlenarGrid()
                    FuncionesUI.LimpiadorFormulario(New TextBox() {Txt_ID}, New DataGridView() {Abonos})

                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Switches the selected payment between active ("Abono") and "Anulado" and keeps the invoice
    ''' estado in step. Turning a payment back on is refused if the paid total would go above the
    ''' invoice total. Annulling a payment on a fully paid invoice moves it back to Credito, and
    ''' turning one on that completes the total marks the invoice Pagada.
    ''' </summary>
    Private Sub Activar_Anular_Click(sender As Object, e As EventArgs) Handles Activar_Anular.Click

        If Abonos.RowCount > 0 Then
            ' Nothing happens unless a payment row is selected; the values are then read from
            ' CurrentRow.
            If Abonos.SelectedRows.Count > 0 Then
                Dim ID As String
                Dim Abono As Long
                Dim Estado_Abono As String
                Dim Estado As String
                Dim Total_Abono As Integer
                Dim Estado_Factura As String
                Dim Total_Factura As Integer
                Dim Total_Abono_Factura As Integer

                ID = Txt_ID.Text

                ' Producto holds the payment's own key from Creditos, used below in WHERE Producto
                ' = to update that one row.
                Abono = Abonos.Rows(Abonos.CurrentRow.Index).Cells("Producto").Value
                Estado_Abono = Convert.ToString(Abonos.Rows(Abonos.CurrentRow.Index).Cells("Estado").Value)
                Total_Abono = Abonos.Rows(Abonos.CurrentRow.Index).Cells("Total").Value
                ' This is the only parameterised command in the form; the parameters are cleared
                ' first so ones left from an earlier command are not sent again.
                Variables_Generales.Instruccion = "SELECT Estado FROM Ingresos WHERE ID = @ID"
                Variables_Generales.Comando.Parameters.Clear()
                Variables_Generales.Comando.Parameters.AddWithValue("@ID", CLng(ID))
                Estado_Factura = Convert.ToString(Funciones.Fun_Cargar_Vector("Registros", 1)(0))
                ' The totals come from the formatted text boxes and are converted to Integer, so
                ' whole currency units are assumed.
                Total_Factura = Txt_Total_Factura.Text
                Total_Abono_Factura = Txt_Abonos_Factura.Text

                Try
                    'Actulizamos el estado en la tabla ingresos y creditos

                    'Comprobamos que tipo de estado se va a cambiar
                    'Que el abono no supere el total del credito
                    If Estado_Abono = "Anulado" Then
                        'Si el abono esta anulado sumamos el abono anulado con el valor de los abonos
                        'si el valor es mayor que total de la factura
                        'No se hace el cambio y se informa al usuario
                        If Total_Abono_Factura + Total_Abono > Total_Factura Then
                            MsgBox("Con este abono se supera el valor del credito", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                            Exit Sub
                        Else
                            ' E.g. invoice 100000, active payments 60000, annulled payment 40000:
                            ' 60000 + 40000 is not above 100000, so the payment can be turned back
                            ' on.
                            Estado = "Abono"
                        End If
                    Else
                        ' Any payment that is not "Anulado", cash or transfer, is annulled;
                        ' turning one back on always gives "Abono", even if it was a transfer.
                        Estado = "Anulado"
                    End If
                    'Verificamos si al reactivar el abono se pagaria la factura
                    'Y si la factura esta pagada cambiar su estado a factura
                    If Total_Abono_Factura = Total_Factura And Estado_Factura = "Pagada" Then
                        ' Paid total equal to the invoice total while marked Pagada: the annulment
                        ' below lowers the paid amount, so the invoice goes back to Credito before
                        ' the payment row is changed.
                        Variables_Generales.Instruccion = "UPDATE Ingresos SET "
                        'Cambiamos el estado de la factura a credito
                        Estado_Factura = "Credito"
                        'Actulizamos el estado
                        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado= '" & Estado_Factura & "' "
                        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "
                        Funciones.Fun_Ejecutar_Consulta("Registros")
                        'Con el ID consultamos de nuevo la tabla ingresos
                        LlenarGrid()
                    Else
                        'Verificamos que al sumar el abono anulado la factura sea pagada totalmente
                        If Total_Abono_Factura + Total_Abono = Total_Factura And Estado_Factura = "Credito" And Estado = "Abono" Then
                            ' E.g. 60000 paid + 40000 turned back on = 100000 total on a Credito
                            ' invoice: the invoice becomes Pagada and the user is told.
                            Variables_Generales.Instruccion = "UPDATE Ingresos SET "
                            'Cambiamos el estado de la factura a pagada
                            Estado_Factura = "Pagada"
                            'Actulizamos el estado
                            Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado= '" & Estado_Factura & "' "
                            Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "
                            Funciones.Fun_Ejecutar_Consulta("Registros")
                            'Con el ID consultamos de nuevo la tabla ingresos
                            LlenarGrid()
                            MsgBox("La Factura se ha pagado completamente", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                        Else
                            ' No invoice change is needed, so only the detail is reloaded; it is
                            ' reloaded again after the payment update below.
                            LlenarGrid_Detalle()
                        End If
                    End If

                    'Si pasa las verificaciones procedemos a hacer el cambio
                    Variables_Generales.Instruccion = "UPDATE Creditos SET "
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = '" & Estado & "' "
                    ' The payment update runs after any invoice update, in both branches; the exit
                    ' above is the only path that leaves without changing the payment.
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE Producto = " & Abono & " "
                    Funciones.Fun_Ejecutar_Consulta("Registros")
                    LlenarGrid_Detalle()
                    ' The summary totals are refreshed with the current date filter so the header
                    ' matches the new payment state.
                    Calcular_Saldo(Filtro_Fecha)
                Catch ex As Exception
                    ' Any failure in the update steps, not just a missing selection, ends here
                    ' with the same selection message.
                    MsgBox("Seleccione el abono que desea modificar", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                End Try
            End If

        End If

    End Sub
    ''' <summary>
    ''' Annuls the selected invoice and all its payments, unless its date has a cash count, and then
    ''' puts each sold item's quantity back into stock.
    ''' </summary>
    Private Sub Anular_Factura_Click(sender As Object, e As EventArgs) Handles Anular_Factura.Click
        Dim ID As String
        ID = Txt_ID.Text
        If Txt_ID.Text = "" Then
            MsgBox("No ha seleccionado ninguna factura", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Exit Sub
        Else
            'Verificamos la fecha de la factura
            Variables_Generales.Instruccion = "SELECT Fecha FROM Ingresos "
            Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  ID = " & ID

            ' Same date check as Activar_Factura_Click: Arreglo(0) first holds the invoice date,
            ' then is reused to record whether an Arqueo row exists.
            Dim Arreglo As Object = Funciones.Fun_Cargar_Vector("Registros", 1)

            Dim fecha_factura As Date = Arreglo(0).ToString
            Arreglo(0) = ""

            'Buscamos si la factura ha sido arqueada
            Variables_Generales.Instruccion = "SELECT Fecha FROM Arqueo "
            Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  Fecha = @FechaInicio "

            ' A cash count for the invoice day blocks annulment, as it does for activation.
            If Funciones.Fun_Consulta_Fecha("Registros", fecha_factura).Rows.Count > 0 Then
                Arreglo(0) = Funciones.Fun_Consulta_Fecha("Registros", fecha_factura).Rows(0).Item(0).ToString
            End If

            If Arreglo(0) <> "" Then
                MsgBox("Esta factura no puede anularse, ya que ha sido arqueada", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Else

                'De ser confirmado el mensaje de anular por el usuario
                If MsgBox("Al anular esta factura no podra volver a ponerse como Credito/Multiple y los abonos seran anulados, ¿Desea continuar?", MsgBoxStyle.Information + vbYesNo, Variables_Generales.Nombre_Empresa) = vbYes Then

                    'Anulamos la factura actulizamos el estado en la tabla ingresos y creditos
                    Variables_Generales.Instruccion = "UPDATE Ingresos SET "
                    ' Invoice and payments both become 'Anulada'; nothing on this screen sets them
                    ' back to Credito.
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = 'Anulada' "
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "

                    Funciones.Fun_Ejecutar_Consulta("Registros")

                    Variables_Generales.Instruccion = "UPDATE Creditos SET "
                    ' Payments get 'Anulada' here, while Activar_Factura_Click and
                    ' Activar_Anular_Click use 'Anulado'.
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = 'Anulada' "
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "

                    Funciones.Fun_Ejecutar_Consulta("Registros")
                    'Actualizamos la cantidad de los insumos
                    'Utilizamos la tabla detalle_factura mostrada en la grilla

                    Dim insumo As String
                    Dim cantidad As Integer
                    Dim cantidadpro As Integer

                    ' Stock is restored from the Detalle_Factura rows on screen, so this relies on
                    ' LlenarGrid_Detalle having loaded the selected invoice's lines.
                    For Each fila As DataGridViewRow In Detalle_Factura.Rows
                        insumo = fila.Cells("Producto").Value
                        Try

                            cantidad = fila.Cells("Cantidad").Value

                            Variables_Generales.Instruccion = "SELECT Inventario_Directo FROM Productos WHERE Producto = '" & Replace(insumo, "'", "''") & "'"

                            ' Inventario_Directo = True means the product is itself a stock item
                            ' in Insumos, matched by the same name; otherwise its stock comes from
                            ' the ingredients listed in Insumos_Asignados.
                            If Funciones.Fun_Cargar_Vector("Datos", 1)(0) = True Then

                                Variables_Generales.Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "
                                cantidadpro = Funciones.Fun_Cargar_Vector("Datos", 1)(0)
                                ' Read, add, write back: e.g. stock 10 plus 3 sold gives 12
                                ' stored.
                                cantidadpro = cantidadpro + cantidad

                                Variables_Generales.Instruccion = "UPDATE Insumos SET "
                                Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Inventario = " & cantidadpro & " "
                                Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE Insumo = '" & Replace(insumo, "'", "''") & "' "
                                Funciones.Fun_Ejecutar_Consulta("Datos")
                            Else
                                Dim Productos_Asignados As DataTable
                                Variables_Generales.Instruccion = "SELECT Insumo, Cantidad FROM Insumos_Asignados WHERE Producto = '" & Replace(insumo, "'", "''") & "' "

                                ' Each assigned ingredient carries a per-unit quantity for the
                                ' product.
                                Productos_Asignados = Funciones.Fun_Cargar_Datos_Multiples("Datos")

                                Dim total_insumos_descontar, insumo_asignado As String

                                For Each row As DataRow In Productos_Asignados.Rows
                                    'Obtenemos el insumo y la cantidad a descontar
                                    insumo_asignado = row("Insumo")
                                    ' E.g. an ingredient used 2 per unit on a line of 3 gives 6
                                    ' units added back to that ingredient's stock.
                                    total_insumos_descontar = row("Cantidad") * cantidad
                                    'Consultamos que cantidad tiene el insumo
                                    Variables_Generales.Instruccion = "SELECT Inventario FROM Insumos WHERE Insumo = '" & Replace(insumo_asignado, "'", "''") & "' "
                                    'Llenamos la variable
                                    cantidadpro = Funciones.Fun_Cargar_Vector("Datos", 1)(0)
                                    'Le sumamos la cantidad a consultada al insumo
                                    cantidadpro = cantidadpro + total_insumos_descontar

                                    'Actualizamos la cantidad del insumo

                                    Variables_Generales.Instruccion = "UPDATE Insumos SET "
                                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Inventario = " & cantidadpro & " "
                                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE Insumo = '" & Replace(insumo_asignado, "'", "''") & "' "

                                    Funciones.Fun_Ejecutar_Consulta("Datos")
                                Next

                            End If

                        Catch ex As Exception
                            ' Each line has its own Try, so one failing product does not stop the
                            ' others; the error text is shown only when Modo_Instalador is not
                            ' "GM".
                            If Variables_Generales.Modo_Instalador <> "GM" Then
                                MsgBox(ex.ToString, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                            End If

                        End Try
                    Next

                    'Actualizamos al tabla
                    LlenarGrid()

                    ' After the reload, the ID and both detail grids are cleared so no annulled
                    ' invoice stays selected.
                    FuncionesUI.LimpiadorFormulario(New TextBox() {Txt_ID}, New DataGridView() {Abonos, Detalle_Factura})

                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Records a new payment on the selected invoice: a cash payment is stored as "Abono" and a
    ''' transfer as "Abono-Transferencia". It refuses amounts that would go above the invoice total
    ''' and marks the invoice Pagada when the total is reached exactly.
    ''' </summary>
    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click

        'Definimos las variables
        Dim ID As Long
        ' Date and time are taken from the clock, truncated to the day and to minutes, and both
        ' are written as literals in the INSERT.
        Dim fecha As Date = Now.ToShortDateString
        Dim Total_Factura As Integer
        Dim Abonos As Integer
        Dim Abono_Nuevo As Integer
        Dim Cliente As String
        Dim Hora As Date = Now.ToShortTimeString
        Dim Estado As String

        ' Validar que hayan ingresado un abono
        If Txt_ID.Text <> "" And Txt_Entregado.Text <> "" And Cmb_Tipo_Abono.Text <> "" Then
            ' The string-to-number comparison converts the text, so zero or negative amounts are
            ' skipped without any message.
            If Not (Txt_Entregado.Text <= 0) Then
                ID = Txt_ID.Text
                Total_Factura = Txt_Total_Factura.Text
                Abonos = Txt_Abonos_Factura.Text
                Abono_Nuevo = Txt_Entregado.Text
                ' The client is taken from the current Creditos row, so that grid still needs a
                ' current row here.
                Cliente = Creditos.Rows(Creditos.CurrentRow.Index).Cells("Cliente").Value

                ' Calcular el tipo del abono
                Estado = Cmb_Tipo_Abono.Text
                ' Si el abono es efectivo se marca abono
                ' Si es transferencia se marca abono-trasferencia
                If Estado = "Efectivo" Then
                    ' The payment kind decides both the stored estado and, further down, whether
                    ' the cash drawer opens.
                    Estado = "Abono"
                Else
                    Estado = "Abono-Transferencia"
                End If

                ' Verificamos que el abono no supere el valor del credito
                If Abonos + Abono_Nuevo <= Total_Factura Then
                    'Ingresamos el abono en la tabla creditos
                    'Consultamos los datos no se cargan las hora
                    'En registros se ingresa directamente
                    Variables_Generales.Instruccion = "INSERT INTO Creditos (ID, Fecha, Cantidad, Total, Estado, Hora, Cliente)"
                    ' Cantidad is always 1; Total is the new amount; Cliente has its quotes
                    ' doubled before it goes into the literal.
                    Variables_Generales.Instruccion = Variables_Generales.Instruccion & "VALUES ('" & ID & "','" & fecha & "','" & "1" & "','" & Abono_Nuevo & "','" & Estado & "','" & Hora & "','" & Replace(Cliente, "'", "''") & "')"

                    Funciones.Fun_Ejecutar_Consulta("Registros")

                    'Comprobamos si ya se pago la factura completamente
                    'Si es asi actualizamos el estado en la tabla ingresos
                    If Abonos + Abono_Nuevo = Total_Factura Then
                        ' E.g. total 50000, paid 30000, new 20000: 30000 + 20000 = 50000, so the
                        ' invoice becomes Pagada with today as Fecha_Pago.
                        Variables_Generales.Instruccion = "UPDATE Ingresos SET "
                        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado= 'Pagada', "
                        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Fecha_Pago = '" & fecha & "' "
                        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "
                        Funciones.Fun_Ejecutar_Consulta("Registros")
                        ' The grid cell is changed as well, so the row shows Pagada before the
                        ' reload at the end.
                        Creditos.Rows(Creditos.CurrentRow.Index).Cells("Estado").Value = "Pagada"
                        MsgBox("La Factura se ha pagado completamente", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                    End If
                    'Actualizamos la factura seleccionada
                    LlenarGrid_Detalle()
                    Txt_Entregado.ResetText()

                    ' Si el abono es efectivo se abre la caja
                    If Estado = "Abono" Then
                        ' The drawer opens only for cash payments, after the row has been stored.
                        Funciones_Alternas.Abrir_Cajon()
                    End If

                    'Actualizamos al tabla
                    LlenarGrid()


                Else
                    ' E.g. total 50000, paid 30000, new 25000 gives 55000, which is over the
                    ' total, so nothing is stored.
                    MsgBox("El abono super la cantidad del credito", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    Txt_Entregado.Focus()
                End If
            End If
        Else
            MsgBox("Faltan datos para poder registrar el abono", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Txt_Entregado.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Prints only when an invoice is selected; the print routines read everything from the form's
    ''' current fields and Abonos grid.
    ''' </summary>
    Private Sub Imprimir_Click(sender As Object, e As EventArgs) Handles Imprimir.Click
        If Txt_ID.Text <> "" Then
            ' The page handlers below decide between the narrow receipt and the Letter layout.
            FuncionesImpresion.ImprimirDocumentoSeguro(Me.HojaImpresion, Variables_Generales.Impresora_Factura, "el comprobante de abono")
        End If
    End Sub
    ' El papel Carta va antes de la primera página: Mono hace la hoja con el papel del documento al empezar.
    Private Sub HojaImpresion_BeginPrint(sender As Object, e As PrintEventArgs) Handles HojaImpresion.BeginPrint
        If Variables_Generales.Formato_Impresion = "Carta" Then HojaImpresion.DefaultPageSettings.PaperSize = New PaperSize("Letter", 850, 1100) ' 8.5 x 11 pulgadas
    End Sub
    ''' <summary>
    ''' Draws the payment receipt on one page: company header, invoice data, a three-column payment
    ''' table, the summary and a closing line. In Letter format the whole job goes to
    ''' ImprimirComprobanteCarta. Pos_Y is the running vertical position; each drawn line adds its
    ''' font height plus a small gap to it.
    ''' </summary>
    Private Sub HojaImpresion_PrintPage(sender As Object, e As PrintPageEventArgs) Handles HojaImpresion.PrintPage
        AjustarEscalaHoja(sender, e)

        Try
            ' Letter printing returns straight after the renderer call, so the receipt layout
            ' below is not drawn.
            If Variables_Generales.Formato_Impresion = "Carta" Then
                ImprimirComprobanteCarta(e)
                Return
            End If

            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

            ' --- Dimensiones dinámicas ---
            Dim Margen_Izq As Integer = 5
            ' Printable width in drawing units: 180 when Limite_Impresion is 21, otherwise 245.
            Dim Ancho_util As Integer = If(Variables_Generales.Limite_Impresion = 21, 180, 245)
            Dim Pos_Y As Integer = 10

            ' --- Fuentes ---
            Using Fuente_Nombre As New Font("Arial", 9, FontStyle.Bold),
                  Fuente_Titulo As New Font("Arial", 7, FontStyle.Bold),
                  Fuente_Label As New Font("Arial", 7, FontStyle.Regular),
                  Fuente_Detalle As New Font("Arial", 6, FontStyle.Regular)

            ' --- Formatos ---
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            Dim Formato_Centro As New StringFormat With {.Alignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoClip}
            Dim Formato_Izq As New StringFormat With {.Alignment = StringAlignment.Near, .FormatFlags = StringFormatFlags.NoClip}
            Dim Formato_Der As New StringFormat With {.Alignment = StringAlignment.Far, .FormatFlags = StringFormatFlags.NoClip}

            ' --- Fuentes de negrita y regular ---
            Using Brocha As New SolidBrush(Color.Black),
                  Fuente_Bold As New Font("Arial", 7, FontStyle.Bold),
                  Fuente_Reg As New Font("Arial", 7, FontStyle.Regular)

                ' --- Cargamos los datos de la empresa desde las variables globales estáticas ---
                ' Nombre de la empresa
                If Not String.IsNullOrWhiteSpace(Variables_Generales.Nombre_Empresa) Then
                    g.DrawString(
                        Variables_Generales.Nombre_Empresa.Trim(),
                        Fuente_Nombre, Brocha,
                        New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Nombre.Height + 4),
                        Formato_Centro)
                    ' GetHeight(g) uses the device resolution, so the step down matches the height
                    ' on the printed page.
                    Pos_Y += CInt(Fuente_Nombre.GetHeight(g)) + 4
                End If

                ' NIT de la empresa (con prefijo negrita), centrado
                If Not String.IsNullOrWhiteSpace(Variables_Generales.Nit_Empresa) Then
                    ' Prefix and value are measured and drawn separately so the label can be bold
                    ' while the pair stays centred.
                    DibujarPrefijoValorCentradoCredito(g, "NIT:", Variables_Generales.Nit_Empresa.Trim(),
                                Fuente_Bold, Fuente_Reg, Brocha, Margen_Izq, Ancho_util, Pos_Y)
                    Pos_Y += CInt(Fuente_Reg.GetHeight(g)) + 2
                End If

                ' Teléfono del local (con prefijo negrita), centrado
                If Not String.IsNullOrWhiteSpace(Variables_Generales.Telefono) Then
                    DibujarPrefijoValorCentradoCredito(g, "Tel:", Variables_Generales.Telefono.Trim(),
                                Fuente_Bold, Fuente_Reg, Brocha, Margen_Izq, Ancho_util, Pos_Y)
                    Pos_Y += CInt(Fuente_Reg.GetHeight(g)) + 2
                End If

                ' Ciudad (sin prefijo), centrada
                If Not String.IsNullOrWhiteSpace(Variables_Generales.Ciudad_Empresa) Then
                    g.DrawString(
                        Variables_Generales.Ciudad_Empresa.Trim(),
                        Fuente_Reg, Brocha,
                        New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Reg.Height + 2),
                        Formato_Centro)
                    Pos_Y += CInt(Fuente_Reg.GetHeight(g)) + 2
                End If

                ' Dirección (sin prefijo), centrada
                If Not String.IsNullOrWhiteSpace(Variables_Generales.Direccion_Empresa) Then
                    g.DrawString(
                        Variables_Generales.Direccion_Empresa.Trim(),
                        Fuente_Reg, Brocha,
                        New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Reg.Height + 2),
                        Formato_Centro)
                    Pos_Y += CInt(Fuente_Reg.GetHeight(g)) + 2
                End If

                ' Título de la pieza: "COMPROBANTE DE ABONO"
                Pos_Y += 8
                ' The title is pushed 8 units lower first to leave space after the header block.
                g.DrawString(
                    "COMPROBANTE DE ABONO",
                    Fuente_Titulo, Brocha,
                    New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Titulo.Height + 2),
                    Formato_Centro)
                Pos_Y += CInt(Fuente_Titulo.GetHeight(g)) + 4

                ' Línea divisoria
                Using Pluma As New Pen(Color.Black, 0.5)
                    g.DrawLine(Pluma, Margen_Izq, Pos_Y, Margen_Izq + Ancho_util, Pos_Y)
                End Using
                Pos_Y += 4

                ' --- Datos de la factura: número, fecha y cliente ---
                ' Número de factura
                g.DrawString("Factura N°:", Fuente_Label, Brocha, New PointF(Margen_Izq, Pos_Y))
                ' The label is drawn at the left edge and the value right-aligned in a rectangle
                ' the full width, so both share one line.
                g.DrawString(Txt_ID.Text, Fuente_Label, Brocha,
                             New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Label.Height), Formato_Der)
                Pos_Y += CInt(Fuente_Label.GetHeight(g)) + 2

                ' Fecha y hora
                g.DrawString("Fecha:", Fuente_Label, Brocha, New PointF(Margen_Izq, Pos_Y))
                ' The receipt shows the time of printing, not the invoice or payment date.
                g.DrawString(DateTime.Now.ToString("dd/MM/yyyy HH:mm"), Fuente_Label, Brocha,
                             New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Label.Height), Formato_Der)
                Pos_Y += CInt(Fuente_Label.GetHeight(g)) + 2

                ' Cliente (si tiene)
                If Not String.IsNullOrWhiteSpace(Txt_Cliente_Factura.Text) Then
                    g.DrawString("Cliente:", Fuente_Label, Brocha, New PointF(Margen_Izq, Pos_Y))
                    g.DrawString(Txt_Cliente_Factura.Text, Fuente_Label, Brocha,
                                 New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Label.Height), Formato_Der)
                    Pos_Y += CInt(Fuente_Label.GetHeight(g)) + 2
                End If

                ' --- Historial de abonos: tabla con Fecha | Valor | Tipo ---
                ' Línea separadora antes de la tabla
                Pos_Y += 6
                Using Pluma As New Pen(Color.Gray, 0.5)
                    g.DrawLine(Pluma, Margen_Izq, Pos_Y, Margen_Izq + Ancho_util, Pos_Y)
                End Using
                Pos_Y += 4

                ' Título de la tabla
                g.DrawString("Historial de abonos", Fuente_Titulo, Brocha,
                             New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Titulo.Height), Formato_Izq)
                Pos_Y += CInt(Fuente_Titulo.GetHeight(g)) + 2

                ' Definir anchos de columnas: 32% | 32% | 36%
                Dim Ancho_Col1 As Integer = CInt(Ancho_util * 0.32)
                Dim Ancho_Col2 As Integer = CInt(Ancho_util * 0.32)
                ' Column widths are 32%, 32% and the rest: with 245 that gives 78, 78 and 89; with
                ' 180 it gives 58, 58 and 64, so rounding never makes the columns wider than the
                ' line.
                Dim Ancho_Col3 As Integer = Ancho_util - Ancho_Col1 - Ancho_Col2

                ' Cabecera de la tabla
                g.DrawString("Fecha", Fuente_Detalle, Brocha, New PointF(Margen_Izq, Pos_Y))
                g.DrawString("Valor", Fuente_Detalle, Brocha,
                             New RectangleF(Margen_Izq + Ancho_Col1, Pos_Y, Ancho_Col2, Fuente_Detalle.Height), Formato_Der)
                g.DrawString("Tipo", Fuente_Detalle, Brocha,
                             New RectangleF(Margen_Izq + Ancho_Col1 + Ancho_Col2, Pos_Y, Ancho_Col3, Fuente_Detalle.Height), Formato_Der)
                Pos_Y += CInt(Fuente_Detalle.GetHeight(g)) + 2

                ' Línea divisoria bajo la cabecera
                Using Pluma As New Pen(Color.LightGray, 0.5)
                    g.DrawLine(Pluma, Margen_Izq, Pos_Y, Margen_Izq + Ancho_util, Pos_Y)
                End Using
                Pos_Y += 2

                ' Filas de abonos del Abonos DataGridView
                If Abonos IsNot Nothing AndAlso Abonos.Rows.Count > 0 Then
                    ' Every row in the Abonos grid is listed, annulled ones included, each showing
                    ' its estado in the last column.
                    For Each Fila As DataGridViewRow In Abonos.Rows
                        ' The new-row placeholder, if the grid has one, is skipped.
                        If Not Fila.IsNewRow Then
                            Dim Valor_Fecha As String = If(Fila.Cells("Fecha")?.Value?.ToString(), "")
                            ' A missing total prints as 0 so the row stays in line.
                            Dim Valor_Total As String = If(Fila.Cells("Total")?.Value?.ToString(), "0")
                            Dim Valor_Estado As String = If(Fila.Cells("Estado")?.Value?.ToString(), "")

                            ' Formatear el valor del abono con signo de pesos
                            Dim Valor_Formateado As String = FormatearValorMoneda(Valor_Total)

                            ' Columna 1: Fecha
                            g.DrawString(Valor_Fecha, Fuente_Detalle, Brocha, New RectangleF(Margen_Izq, Pos_Y, Ancho_Col1, Fuente_Detalle.Height), Formato_Izq)
                            ' Columna 2: Valor del abono
                            g.DrawString(Valor_Formateado, Fuente_Detalle, Brocha, New RectangleF(Margen_Izq + Ancho_Col1, Pos_Y, Ancho_Col2, Fuente_Detalle.Height), Formato_Der)
                            ' Columna 3: Tipo (Abono / Abono-Transferencia)
                            g.DrawString(Valor_Estado, Fuente_Detalle, Brocha, New RectangleF(Margen_Izq + Ancho_Col1 + Ancho_Col2, Pos_Y, Ancho_Col3, Fuente_Detalle.Height), Formato_Der)

                            ' Rows are not limited to the page height, and the receipt is always a
                            ' single page.
                            Pos_Y += CInt(Fuente_Detalle.GetHeight(g)) + 2
                        End If
                    Next
                Else
                    ' Sin abonos registrados
                    g.DrawString("(sin abonos registrados)", Fuente_Detalle, Brocha,
                                 New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Detalle.Height), Formato_Centro)
                    Pos_Y += CInt(Fuente_Detalle.GetHeight(g)) + 2
                End If

                ' --- Resumen de la factura ---
                ' Línea divisoria antes del resumen
                Pos_Y += 4
                ' The summary reuses the three on-screen text boxes, so it shows the values from
                ' the last LlenarGrid_Detalle.
                Using Pluma As New Pen(Color.Black, 0.5)
                    g.DrawLine(Pluma, Margen_Izq, Pos_Y, Margen_Izq + Ancho_util, Pos_Y)
                End Using
                Pos_Y += 6

                ' Total de la factura
                DibujarFilaResumen(g, Margen_Izq, Ancho_util, Fuente_Label, Brocha, Pos_Y, "Total Factura:", FormatearValorMoneda(Txt_Total_Factura.Text))
                Pos_Y += CInt(Fuente_Label.GetHeight(g)) + 2

                ' Abonos acumulados
                DibujarFilaResumen(g, Margen_Izq, Ancho_util, Fuente_Label, Brocha, Pos_Y, "Abonos acumulados:", FormatearValorMoneda(Txt_Abonos_Factura.Text))
                Pos_Y += CInt(Fuente_Label.GetHeight(g)) + 2

                ' Saldo pendiente (resaltado)
                DibujarFilaResumen(g, Margen_Izq, Ancho_util, Fuente_Titulo, Brocha, Pos_Y, "Saldo pendiente:", FormatearValorMoneda(Txt_Saldo_Abonos_Factura.Text))
                ' The balance line uses the bold title font and leaves a larger gap before the
                ' thank-you line.
                Pos_Y += CInt(Fuente_Titulo.GetHeight(g)) + 10

                ' Mensaje de agradecimiento
                g.DrawString("¡Gracias por su pago!", Fuente_Label, Brocha,
                             New RectangleF(Margen_Izq, Pos_Y, Ancho_util, Fuente_Label.Height + 2), Formato_Centro)

            End Using
            End Using

            ' A single page is always reported.
            e.HasMorePages = False

        Catch ex As Exception
            ' Drawing errors are shown to the user and not passed on to the print system.
            MessageBox.Show("Error al generar el comprobante: " & ex.Message, Variables_Generales.Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one label-value line: the label left-aligned and the value right-aligned inside the
    ''' same full-width rectangle.
    ''' </summary>
    Private Sub DibujarFilaResumen(g As Graphics, x As Integer, ancho As Integer,
                                   fnt As Drawing.Font, br As Brush, y As Integer,
                                   etiqueta As String, valor As String)
        Dim formIzq As New StringFormat With {.Alignment = StringAlignment.Near, .FormatFlags = StringFormatFlags.NoClip}
        Dim formDer As New StringFormat With {.Alignment = StringAlignment.Far, .FormatFlags = StringFormatFlags.NoClip}
        g.DrawString(etiqueta, fnt, br, New RectangleF(x, y, ancho, fnt.Height), formIzq)
        ' Both strings use the same y and height, so they share one line.
        g.DrawString(valor, fnt, br, New RectangleF(x, y, ancho, fnt.Height), formDer)
    End Sub
    ''' <summary>
    ''' Turns numeric text into whole-unit money text, e.g. "12500" becomes "$12,500" using the
    ''' current culture's group separator; text that does not parse is returned as it is.
    ''' </summary>
    Private Function FormatearValorMoneda(texto As String) As String
        Dim valor As Decimal
        If Decimal.TryParse(texto, valor) Then
            ' The format has no decimal places, so any fraction is rounded away.
            Return Format(valor, "$#,##0")
        End If
        ' Only a Nothing input becomes "$0"; an unparsable string comes back unchanged.
        Return If(texto, "$0")
    End Function
    ''' <summary>
    ''' Dispose after Close releases the form and its controls at once.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Txt_Entregado has two KeyPress handlers, this one and Solo_Numeros, and both run for each
    ''' key.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Entregado.KeyPress, Txt_ID.KeyPress, Txt_ID_Factura.KeyPress
        Funciones.Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    ''' <summary>
    ''' Limits keys typed into the payment amount box; the numeric checks in Confirmar_Click rely on
    ''' this.
    ''' </summary>
    Private Sub Solo_Numeros(sender As Object, e As KeyPressEventArgs) Handles Txt_Entregado.KeyPress
        Funciones.Fun_Solo_Numeros(sender, e)
    End Sub
    ''' <summary>
    ''' Arrow-key moving between fields is shared with the other forms through Funciones.
    ''' </summary>
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Entregado.KeyDown, Txt_ID.KeyDown, Txt_ID_Factura.KeyDown
        Funciones.Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    ''' <summary>
    ''' Enter on any of the three combos is handled by the shared routine.
    ''' </summary>
    Private Sub Combo_Enter_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Estado.KeyDown, Cmb_Tipo_Abono.KeyDown, Cmb_Cliente.KeyDown
        Funciones.Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    ''' <summary>
    ''' The client combo is checked on leave with the shared routine, which shows the given message.
    ''' </summary>
    Private Sub Cmb_Cliente_Leave(sender As Object, e As EventArgs) Handles Cmb_Cliente.Leave
        Funciones.Fun_Cmb_Leave(sender, e, "Selecione un Cliente Valido")
    End Sub
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo_Abono.Leave
        Funciones.Fun_Cmb_Leave(sender, e, "Selecione una opcion valida")
    End Sub
    ''' <summary>
    ''' The typed payment is reformatted as money when focus leaves the box.
    ''' </summary>
    Private Sub Formato_Moneda_Leave(sender As Object, e As EventArgs) Handles Txt_Entregado.Leave
        Funciones.Fun_Formato_Moneda(sender, e, "")
    End Sub
    ''' <summary>
    ''' Every total box reformats itself whenever code sets it, so later reads such as Total_Factura
    ''' = Txt_Total_Factura.Text get the formatted text, and ParsearDecimalCarta strips symbols for
    ''' that reason.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Total_Abonos_Creditos.TextChanged, Txt_Total_Saldo_Creditos.TextChanged, Txt_Total_Factura.TextChanged, Txt_Abonos_Factura.TextChanged, Txt_Saldo_Abonos_Factura.TextChanged
        Funciones.Fun_Formato_Moneda(sender, e, "")
    End Sub
    ''' <summary>
    ''' Moving the start date forward raises the lowest date the end picker accepts, so a range
    ''' cannot end before it starts.
    ''' </summary>
    Private Sub Dtp_Fecha_Inicial_Leave(sender As Object, e As EventArgs) Handles Dtp_Fecha_Inicial.Leave
        Dtp_Fecha_Final.MinDate = Dtp_Fecha_Inicial.Value
    End Sub
    ''' <summary>
    ''' Hidden maintenance button. Every Pagada invoice whose total differs from the sum of its
    ''' 'Abono' and 'Abono-Transferencia' payments is set back to Credito.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Arreglador_Pagadas.Click
        ' Invoices are grouped the same way as in LlenarGrid, so the Total column is the full
        ' invoice amount.
        Variables_Generales.Instruccion = "SELECT ID, Fecha, SUM(Total) as Total, Estado, Cliente FROM Ingresos "
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE  Estado = 'Pagada'"
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & " GROUP BY ID, Fecha, Estado, Cliente"

        ' The list is loaded into a DataGridView only so its rows can be looped over below.
        Funciones.Fun_Cargar_Tabla(DataGridView1, "Registros")

        Dim ID As String
        Dim coincidencias As Integer
        Dim factura As Integer

        For Each fila_actual As DataGridViewRow In DataGridView1.Rows

            ' ID is kept as text and placed straight into the SQL, so it must be the numeric value
            ' from the grid.
            ID = fila_actual.Cells("ID").Value
            factura = fila_actual.Cells("Total").Value

            Variables_Generales.Instruccion = "Select SUM(Total) FROM Creditos "
            Variables_Generales.Instruccion = Variables_Generales.Instruccion & " WHERE ID =" & ID & " AND (Estado='Abono' OR Estado='Abono-Transferencia') "
            ' Only active payments are summed; NULL (no payments) is counted as 0.
            Dim suma As Object = Funciones.Fun_Cargar_Vector("Registros", 1)(0)
            coincidencias = If(suma Is Nothing OrElse IsDBNull(suma), 0, suma)

            ' E.g. invoice 80000 with 50000 in active payments does not match, so it goes back to
            ' Credito; invoices where the two match are left alone.
            If factura <> coincidencias Then

                Variables_Generales.Instruccion = "UPDATE Ingresos SET "
                Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = 'Credito' "
                Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & ID & " "

                Funciones.Fun_Ejecutar_Consulta("Registros")

            End If

        Next

    End Sub
    ''' <summary>
    ''' Marks the selected invoice 'Pendiente'; the grid is not reloaded, so the change appears
    ''' after the next search.
    ''' </summary>
    Private Sub Pendiente_Click(sender As Object, e As EventArgs) Handles Pendiente.Click
        'Pasamos el id a una variable
        Dim ID As String = Txt_ID.Text
        Dim Numero As Long
        ' Parsing to Long both checks that an invoice is selected and makes sure only a number is
        ' placed in the SQL.
        If Not Long.TryParse(ID, Numero) Then
            MsgBox("No ha seleccionado ninguna factura", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Exit Sub
        End If
        Variables_Generales.Instruccion = "UPDATE Ingresos SET "
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "Estado = 'Pendiente' "
        ' The parsed number, not the raw text, is what goes into the statement.
        Variables_Generales.Instruccion = Variables_Generales.Instruccion & "WHERE ID = " & Numero & " "
        Funciones.Fun_Ejecutar_Consulta("Registros")
    End Sub
#Region "Formato Carta"
    ''' <summary>
    ''' Imprime el comprobante de abono en formato Carta usando CartaFacturaRenderer.
    ''' Construye un objeto FacturaDatos con el historial de abonos y saldo pendiente de la factura.
    ''' </summary>
    Private Sub ImprimirComprobanteCarta(e As PrintPageEventArgs)
        ' On the first page the receipt data is turned into the shared FacturaDatos shape, with
        ' each payment as a one-unit line. Later pages reuse the renderer already built.
        Try
            ' Crear el renderer solo una vez (en la primera página)
            If _cartaRenderer Is Nothing Then

                ' Fecha and Hora are the printing moment, the same as in the receipt layout.
                Dim datos As New FacturaDatos()

                ' --- Datos básicos ---
                datos.NumeroFactura = Txt_ID.Text
                datos.Fecha = DateTime.Now.ToShortDateString()
                datos.Hora = DateTime.Now.ToShortTimeString()
                datos.Estado = "Abono"
                datos.MetodoPago = "Abono"

                ' --- Datos de la empresa (desde variables globales) ---
                datos.NombreEmpresa = If(Variables_Generales.Nombre_Empresa, "").Trim()
                ' If(x, "") turns Nothing into an empty string before Trim, so a missing company
                ' field cannot throw here.
                datos.Nit = If(Variables_Generales.Nit_Empresa, "").Trim()
                datos.Telefono = If(Variables_Generales.Telefono, "").Trim()
                datos.Ciudad = If(Variables_Generales.Ciudad_Empresa, "").Trim()
                datos.Direccion = If(Variables_Generales.Direccion_Empresa, "").Trim()

                ' --- Logo ---
                Try
                    ' The logo is optional; a failure reading it is ignored and the page prints
                    ' without it.
                    If Ventana_Principal IsNot Nothing AndAlso
                       Ventana_Principal.Logo IsNot Nothing AndAlso
                       Ventana_Principal.Logo.Image IsNot Nothing Then
                        datos.LogoImage = Ventana_Principal.Logo.Image
                    End If
                Catch
                    ' Sin logo disponible — continúa sin él
                End Try

                ' --- Datos del cliente ---
                Dim clienteNombre As String = If(Txt_Cliente_Factura IsNot Nothing,
                                                  Txt_Cliente_Factura.Text.Trim(), "")
                datos.ClienteNombre = clienteNombre
                ' The phone is fetched again from the database instead of being taken from
                ' Txt_Telefono_Cliente.
                datos.ClienteTelefono = ObtenerTelefonoCliente(clienteNombre)

                ' --- Colores institucionales ---
                datos.ColorPrimario = Variables_Generales.Color_Form
                ' Header colours are taken from the same global colour settings as the form.
                datos.ColorSecundario = Variables_Generales.Color_Form_Oscuro
                datos.ColorTextoHeader = Variables_Generales.Color_Label

                ' --- Historial de abonos como IngresosFacturados ---
                ' Cada fila del DataGrid de Abonos se mapea a un ItemFactura
                Dim sumAbonos As Decimal = 0D
                ' Each payment row becomes one item: Cantidad 1, with unit price and total both
                ' equal to the payment, e.g. a 20000 payment is 1 × 20000 = 20000.
                If Abonos IsNot Nothing AndAlso Abonos.Rows.Count > 0 Then
                    For Each fila As DataGridViewRow In Abonos.Rows
                        If Not fila.IsNewRow Then
                            Dim fechaAbono As String = If(fila.Cells("Fecha")?.Value?.ToString(), "")
                            Dim estadoAbono As String = If(fila.Cells("Estado")?.Value?.ToString(), "Abono")
                            Dim totalAbono As Decimal = ParsearDecimalCarta(fila.Cells("Total")?.Value)

                            ' Cada abono cuenta como 1 ítem en el historial
                            Dim item As New ItemFactura()
                            ' The product text combines the payment's date and estado, so annulled
                            ' payments are shown as such.
                            item.Producto = $"Abono {fechaAbono} ({estadoAbono})"
                            item.Cantidad = 1
                            item.PrecioUnitario = totalAbono
                            item.Total = totalAbono
                            datos.Items.Add(item)

                            sumAbonos += totalAbono
                        End If
                    Next
                End If

                ' --- Totales ---
                Dim totalFactura As Decimal = ParsearDecimalCarta(Txt_Total_Factura.Text)
                Dim acumulados As Decimal = ParsearDecimalCarta(Txt_Abonos_Factura.Text)
                Dim saldoPendiente As Decimal = ParsearDecimalCarta(Txt_Saldo_Abonos_Factura.Text)

                ' Subtotal carries the invoice total and Total the pending balance, so the letter
                ' layout's totals area shows total, payments and balance.
                datos.Subtotal = totalFactura
                datos.Descuento = acumulados    ' Se muestra como resumen en la zona de totales
                datos.Total = saldoPendiente

                ' --- Texto adicional en cabecera del comprobante ---
                datos.TextoAdicional = "COMPROBANTE DE ABONO"

                ' --- Mensaje de agradecimiento ---
                datos.MensajePie = If(saldoPendiente <= 0,
                                       "Factura pagada completamente. ¡Gracias por elegirnos!",
                                       "¡Gracias por elegirnos!")

                ' The renderer is built once per job; it holds the data as it was when the first
                ' page printed.
                _cartaRenderer = New CartaFacturaRenderer(datos)

            End If

            ' The renderer draws the page and sets e.HasMorePages itself.
            _cartaRenderer.PrintPage(Nothing, e)

            ' Si no hay más páginas, liberar el renderer para permitir nuevos comprobantes
            If Not e.HasMorePages Then
                ' Releasing it after the last page makes the next print read the form again.
                _cartaRenderer = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Error al imprimir comprobante en formato Carta: " & ex.Message, Variables_Generales.Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' After an error the renderer is dropped so a retry starts clean.
            _cartaRenderer = Nothing
        End Try
    End Sub

    ''' <summary>Convierte un valor (posiblemente con formato moneda) a Decimal.</summary>
    Private Function ParsearDecimalCarta(valor As Object) As Decimal
        ' Nothing and DBNull both count as 0.
        If valor Is Nothing OrElse IsDBNull(valor) Then Return 0D
        ' Currency sign, commas and dots are all removed before parsing, so "$12.500" becomes
        ' 12500; any dot is treated as a thousands separator.
        Dim s As String = valor.ToString().Replace("$", "").Replace(",", "").Replace(".", "").Trim()
        Dim resultado As Decimal = 0D
        ' If parsing fails, resultado stays 0.
        Decimal.TryParse(s, resultado)
        Return resultado
    End Function

    ''' <summary>
    ''' Obtiene el teléfono del cliente desde la tabla Clientes, dado su nombre.
    ''' Retorna cadena vacía si el cliente no existe o no tiene teléfono.
    ''' </summary>
    Private Function ObtenerTelefonoCliente(nombreCliente As String) As String
        ' A blank name returns at once without a query.
        If String.IsNullOrWhiteSpace(nombreCliente) Then Return ""
        Try
            ' Sanitizar el nombre para evitar inyección SQL
            Dim nombreSeguro As String = nombreCliente.Replace("'", "''")
            ' The name is placed in a SQL literal with single quotes doubled.
            Variables_Generales.Instruccion = "SELECT Telefono FROM Clientes WHERE Nombre = '" & nombreSeguro & "'"
            Dim dt As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")
            ' Only the first matching row is used; a NULL phone gives an empty string.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)(0)) Then
                Return dt.Rows(0)(0).ToString().Trim()
            End If
        Catch
            ' Error al consultar — retornar vacío sin interrumpir la impresión
        End Try
        ' Reached when there is no match, a NULL value or a query error.
        Return ""
    End Function
#End Region

#Region "Funciones Auxiliares"
    ''' <summary>
    ''' Dibuja un par prefijo-valor centrado, con el prefijo en negrita.
    ''' </summary>
    ''' <param name="g">Objeto Graphics para dibujar</param>
    ''' <param name="prefijo">Texto del prefijo</param>
    ''' <param name="valor">Valor a mostrar</param>
    ''' <param name="fontBold">Fuente para el prefijo</param>
    ''' <param name="fontRegular">Fuente para el valor</param>
    ''' <param name="brush">Brocha para dibujar</param>
    ''' <param name="xBase">Posición X base</param>
    ''' <param name="longitud">Longitud disponible</param>
    ''' <param name="posicionY">Posición Y donde dibujar</param>
    Private Sub DibujarPrefijoValorCentradoCredito(ByVal g As Graphics, ByVal prefijo As String, ByVal valor As String,
                              ByVal fontBold As Font, ByVal fontRegular As Font, ByVal brush As Brush,
                              ByVal xBase As Integer, ByVal longitud As Integer, ByVal posicionY As Integer)

        ' Centres a bold prefix plus a regular value as one unit: both widths are measured, the
        ' start x is xBase + (longitud - total width) / 2, and the value is drawn right after the
        ' prefix. E.g. xBase 5, longitud 180 and a total width of 60 start at 5 + 60 = 65; text
        ' wider than longitud starts at xBase.
        Dim textoCompleto As String = prefijo & " "
        ' GenericTypographic leaves out the extra padding MeasureString normally adds, so the two
        ' widths join without a gap.
        Dim stringFormat As StringFormat = StringFormat.GenericTypographic

        ' Medir el ancho del prefijo y el valor
        Dim tamañoPrefijo As SizeF = g.MeasureString(textoCompleto, fontBold, Integer.MaxValue, stringFormat)
        ' Integer.MaxValue as the width keeps each measurement on one line, so the width is the
        ' full text length.
        Dim tamañoValor As SizeF = g.MeasureString(valor, fontRegular, Integer.MaxValue, stringFormat)

        ' Calcular el ancho total del texto (prefijo + valor)
        Dim anchoTotal As Single = tamañoPrefijo.Width + tamañoValor.Width

        ' Calcular la posición X para centrar el texto
        Dim xInicio As Single = xBase + (longitud - anchoTotal) / 2

        ' Asegurarse de que la posición X no salga del área disponible
        If xInicio < xBase Then xInicio = xBase

        ' Dibujar el prefijo en negrita
        g.DrawString(textoCompleto, fontBold, brush, xInicio, posicionY, stringFormat)

        ' Dibujar el valor (sin negrita) justo después del prefijo
        g.DrawString(valor, fontRegular, brush, xInicio + tamañoPrefijo.Width, posicionY, stringFormat)
    End Sub
#End Region

End Class
