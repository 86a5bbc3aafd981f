Imports System.IO

' Dinero del legado: historial de ventas, creditos, egresos, clientes, arqueo, fidelizacion y reportes del mes.
Public Class DineroTests

    Implements IDisposable

    ''' <summary>
    ''' Captures the thread culture when the instance is built, before Entorno.Preparar switches the
    ''' thread to es-CO. Dispose puts it back, so whatever runs next on this thread does not inherit
    ''' the Colombian date and number formats.
    ''' </summary>
    Private ReadOnly _cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    ' Un PC de la lista trabaja en español de Colombia (fechas dd/MM/yyyy, moneda $).
    Private Sub Preparar()
        ' Must run first: it creates a fresh temporary data folder, points Ruta and the three
        ' Access connections at it, and resets the dialog watcher. Everything below reads that
        ' state.
        Entorno.Preparar()
        ' Set after Entorno.Preparar because VigilarDialogos resets RespuestaDialogos to OK. With
        ' Yes, confirmation boxes raised by the forms go ahead unless a test registers its own
        ' AlMostrar action.
        Entorno.RespuestaDialogos = DialogResult.Yes
        V15DataServiceFactory.Reset()
        PermisosV15Helper.LimpiarCache()
        Carga_Configuracion()
        ' Any exception from Permisos_Usuario is discarded. The next line still needs
        ' Usuario_Permisos to hold at least one row.
        Try : Permisos_Usuario() : Catch : End Try
        ' Overwrites the role on the first permission row, so every form under test opens as
        ' Propietario whatever was loaded.
        Usuario_Permisos.Rows(0)("Rol") = "Propietario"
        ' Sends printing to the cups-pdf queue set up in Entorno. Receipts become PDFs that
        ' Limpiar drains between tests.
        Impresora_Factura = Entorno.ImpresoraPdf
    End Sub

    ''' <summary>
    ''' Runs after every test: Limpiar disposes open forms and the My.Forms default instances, waits
    ''' for the print queue and closes the connections. The culture is restored only afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
        Threading.Thread.CurrentThread.CurrentCulture = _cultura
    End Sub

    ' Una linea de venta como la escribe FrmVentas.Registrar.
    Private Shared Sub Venta(id As Integer, producto As String, total As Integer, estado As String, Optional cliente As String = "", Optional idCliente As String = "")
        ' The dates are concatenated as text, so they take the current culture (es-CO after
        ' Preparar), the same way the program writes them. CANTIDAD is always 1, so PRECIO equals
        ' TOTAL. Example: Venta(7, "Bandeja", 30000, "Credito", "Ana Ruiz") stores ID '7', PRECIO
        ' and TOTAL '30000', Estado 'Credito' and an empty ID_Cliente.
        Instruccion = "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, ID_Cliente, Usuario) VALUES ('" &
            id & "','" & Date.Today & "','" & producto & "','1','" & total & "','" & total & "','" & CDate(Now.ToShortTimeString) & "', '" & estado & "','" & cliente & "','" & idCliente & "','Administrador')"
        ' Instruccion is shared global state read by Fun_Ejecutar_Consulta, so each SQL string
        ' must be executed before the next one is assigned.
        Fun_Ejecutar_Consulta("Registros")
    End Sub

    ' Un egreso ya registrado como lo deja FrmEgresos (fila de la grilla con concepto, pagada).
    Private Shared Sub Egreso(id As Integer, concepto As String, total As Integer, metodo As String)
        ' Unlike Venta, ID and Total go in unquoted as numbers. Codigo is always 'Variable' and
        ' Pago always 'Si', so the row counts as an already paid egreso.
        Instruccion = "INSERT INTO Egresos (ID, Concepto, Fecha, Codigo, Hora, Pago, Metodo, Total) VALUES (" & id & ", '" & concepto & "', '" & Date.Today.ToShortDateString & "', 'Variable', '" & CDate(Now.ToShortTimeString) & "', 'Si', '" & metodo & "', " & total & ")"
        Fun_Ejecutar_Consulta("Registros")
    End Sub

    Private Shared Function Fila(grid As DataGridView, columna As String, valor As Object) As DataGridViewRow
        ' Compares the cell text with CStr(valor), so an Integer 2 matches a cell holding "2".
        ' First throws when no row matches, which fails the test at that point.
        Return grid.Rows.Cast(Of DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(columna).Value) = CStr(valor))
    End Function

    Private Shared Function Pesos(v As Decimal) As String
        ' Custom format under the current culture: in es-CO the group separator is a dot, so 17000
        ' gives "$17.000" and -1000 gives "-$1.000". It must match how the forms format their
        ' totals.
        Return Format(v, "$#,##0")
    End Function

    ' El historial del dia con su total; anular (con el motivo de FrmApertura_Cajon en la bitacora) y reactivar.
    <Fact>
    Public Sub Ingresos_anular_con_motivo_saca_la_factura_del_total_y_reactivar_la_devuelve()
        Preparar()
        Venta(1, "Almuerzo", 12000, "Activa")
        Venta(2, "Jugo", 5000, "Activa")
        ' The My.Forms default instance. Limpiar sets it to Nothing after each test, so every test
        ' gets a freshly built form.
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmIngresos
        frm.Show()
        frm.Dtp_Fecha_Inicial.Value = Date.Today
        frm.Buscar.PerformClick()
        Assert.Equal(2, frm.Facturas.Rows.Count)
        ' Both active sales are listed: 12000 + 5000 = 17000.
        Assert.Equal(Pesos(17000), frm.Txt_TotalMes.Text)

        ' Registered before the click, because the motive dialog opens modally inside
        ' Activar_Anular. The watcher timer then runs this action through BeginInvoke, fills the
        ' detail and confirms.
        Entorno.AlMostrar("FrmApertura_Cajon") = Sub(f)
                                                   DirectCast(f, FrmApertura_Cajon).Txt_Detalle.Text = "Cliente no recibio"
                                                   DirectCast(f, FrmApertura_Cajon).Confirmar.PerformClick()
                                               End Sub
        ' The same button toggles the state of the current row. Here Activa becomes Anulada, and
        ' the total drops to 17000 - 5000 = 12000.
        frm.Facturas.CurrentCell = Fila(frm.Facturas, "ID", 2).Cells("ID")
        frm.Activar_Anular.PerformClick()
        Assert.Equal("Anulada", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 2"))
        Assert.Equal("Cliente no recibio", Valor("Registros", "SELECT Observacion FROM Notificaciones WHERE Tipo = 'Modificacion Factura' AND Detalle = '2'"))
        Assert.Equal(Pesos(12000), frm.Txt_TotalMes.Text)

        ' The row is now Anulada, so the same click reactivates it and the total returns to 17000.
        frm.Facturas.CurrentCell = Fila(frm.Facturas, "ID", 2).Cells("ID")
        frm.Activar_Anular.PerformClick()
        Assert.Equal("Activa", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 2"))
        Assert.Equal(Pesos(17000), frm.Txt_TotalMes.Text)
    End Sub

    ' Cambiar Metodo abre FrmCambioMetodo y deja el cambio y su motivo en callavia.db de Ruta.
    <Fact>
    Public Sub Ingresos_cambia_el_medio_de_pago_con_su_motivo()
        Preparar()
        Venta(1, "Almuerzo", 12000, "Activa")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmIngresos
        frm.Show()
        frm.Dtp_Fecha_Inicial.Value = Date.Today
        frm.Buscar.PerformClick()
        frm.Facturas.CurrentCell = Fila(frm.Facturas, "ID", 1).Cells("ID")
        ' FrmCambioMetodo se construye en codigo, sin nombre.
        Entorno.AlMostrar("") = Sub(f)
                                    Dim dialogo = DirectCast(f, FrmCambioMetodo)
                                    ' Takes the first ComboBox and the first TextBox among the
                                    ' dialog's direct controls only; nested controls are not
                                    ' searched.
                                    dialogo.Controls.OfType(Of ComboBox).First().SelectedItem = "Efectivo"
                                    dialogo.Controls.OfType(Of TextBox).First().Text = "Pago en efectivo, no tarjeta"
                                    dialogo.AcceptButton.PerformClick()
                                End Sub
        ' Searched recursively by name because the button is not a designer field. Single also
        ' asserts that exactly one such control exists.
        Dim boton = frm.Controls.Find("BtnCambiarMetodo", True).Single()
        DirectCast(boton, Button).PerformClick()
        ' Ruta ends with a backslash from Preparar, so it is trimmed before Path.Combine.
        Dim sqlite = Path.Combine(Ruta.TrimEnd("\"c), "callavia.db")
        Using c As New SQLite.SQLiteConnection("Data Source=" & sqlite)
            c.Open()
            ' legacy_access_id links the SQLite sale to the Access invoice ID 1 written by Venta.
            Using cmd As New SQLite.SQLiteCommand("SELECT v.medio_pago || '|' || h.motivo FROM ventas v JOIN venta_metodo_historial h ON h.venta_id = v.id WHERE v.legacy_access_id = 1", c)
                ' The captured dialog texts become the failure message, so an unexpected error box
                ' shows up in the test output.
                Assert.True("Efectivo|Pago en efectivo, no tarjeta" = CStr(cmd.ExecuteScalar()), String.Join(vbLf, Entorno.Dialogos))
            End Using
        End Using
    End Sub

    ' Una venta a credito pagada en dos abonos muestra su saldo tras cada uno; un abono mayor que el saldo se rechaza.
    <Fact>
    Public Sub Creditos_dos_abonos_dejan_la_factura_pagada_y_el_abono_de_mas_se_rechaza()
        Preparar()
        Venta(7, "Bandeja", 30000, "Credito", "Ana Ruiz")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmCreditos
        frm.Show()
        ' Setting CurrentCell to Nothing and then to the row forces a real selection change even
        ' when row 7 was already current, so the form reloads that invoice's balance.
        frm.Txt_Entregado.Focus()
        frm.Creditos.CurrentCell = Nothing
        frm.Creditos.CurrentCell = Fila(frm.Creditos, "ID", 7).Cells("ID")
        Assert.Equal(Pesos(30000), frm.Txt_Saldo_Abonos_Factura.Text)

        frm.Cmb_Tipo_Abono.Text = "Efectivo"
        frm.Txt_Entregado.Text = "10000"
        frm.Confirmar.PerformClick()
        ' 30000 - 10000 = 20000 left after the first abono.
        Assert.Equal(Pesos(20000), frm.Txt_Saldo_Abonos_Factura.Text)

        frm.Txt_Entregado.Text = "25000"
        frm.Confirmar.PerformClick()
        ' 25000 is more than the remaining 20000. The check looks for the program's own message
        ' text, letter for letter.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("El abono super la cantidad del credito"))
        ' The rejected abono wrote nothing: only the first 10000 abono is in Creditos.
        Assert.Equal(1L, CLng(Valor("Registros", "SELECT COUNT(*) FROM Creditos WHERE ID = 7")))

        frm.Cmb_Tipo_Abono.Text = "Transferencia"
        frm.Txt_Entregado.Text = "20000"
        frm.Confirmar.PerformClick()
        ' 20000 equals the remaining balance exactly, so the invoice closes.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("La Factura se ha pagado completamente"))
        Assert.Equal("Pagada", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 7"))
        ' The abono's Estado combines the "Abono-" prefix with the payment type chosen in
        ' Cmb_Tipo_Abono.
        Assert.Equal("Abono-Transferencia", Valor("Registros", "SELECT Estado FROM Creditos WHERE ID = 7 AND Total = 20000"))
    End Sub

    ' En Abono se ocultan el saldo global y los botones de la factura; al volver a Credito se muestran.
    <Fact>
    Public Sub Creditos_cambiar_el_estado_oculta_y_muestra_saldos_y_botones()
        Preparar()
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmCreditos
        frm.Show()
        ' A lambda, so Visible is read again on each call after the state changes.
        Dim visibles = Function() New Control() {frm.Txt_Total_Saldo_Creditos, frm.Activar_Factura, frm.Anular_Factura}.Select(Function(c) c.Visible).ToArray()
        For Each estado In {"Abono", "Credito"}
            frm.Cmb_Estado.Text = estado
            ' Calls OnLeave through reflection so every Leave handler runs, as when the user
            ' leaves the combo.
            Disparar(frm.Cmb_Estado, "Leave")
            ' Abono expects all three controls hidden; Credito expects all three visible.
            Assert.Equal(Enumerable.Repeat(estado = "Credito", 3).ToArray(), visibles())
        Next
    End Sub

    ' Anular el abono de una factura ya pagada la devuelve a Credito con su saldo.
    <Fact>
    Public Sub Creditos_anular_un_abono_devuelve_la_factura_pagada_a_credito()
        Preparar()
        Venta(7, "Bandeja", 30000, "Credito", "Ana Ruiz")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmCreditos
        frm.Show()
        frm.Txt_Entregado.Focus()
        frm.Creditos.CurrentCell = Nothing
        frm.Creditos.CurrentCell = Fila(frm.Creditos, "ID", 7).Cells("ID")
        frm.Cmb_Tipo_Abono.Text = "Efectivo"
        frm.Txt_Entregado.Text = "30000"
        frm.Confirmar.PerformClick()
        Assert.Equal("Pagada", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 7"))

        ' Once paid, the invoice no longer appears among credits, so the list is searched by
        ' Pagada to find it again.
        frm.Cmb_Estado.Text = "Pagada"
        frm.Buscar.PerformClick()
        frm.Creditos.CurrentCell = Nothing
        frm.Creditos.CurrentCell = Fila(frm.Creditos, "ID", 7).Cells("ID")
        ' Row 0 is both made current and selected, so whichever of the two the form reads, it
        ' points at the single abono.
        frm.Abonos.CurrentCell = frm.Abonos.Rows(0).Cells("Total")
        frm.Abonos.Rows(0).Selected = True
        frm.Activar_Anular.PerformClick()
        Assert.Equal("Credito", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 7"))
        Assert.Equal("Anulado", Valor("Registros", "SELECT Estado FROM Creditos WHERE ID = 7"))
        ' With the abono cancelled, the balance is back to the full 30000.
        Assert.Equal(Pesos(30000), frm.Txt_Saldo_Abonos_Factura.Text)
    End Sub

    ' Un rubro nuevo, un egreso con dos items bajo ese rubro; un egreso vacio se rechaza.
    <Fact>
    Public Sub Egresos_con_dos_items_aparecen_bajo_su_rubro_y_el_egreso_vacio_se_rechaza()
        Preparar()
        Dim rubros = Global.Callavia.My.MyProject.Forms.FrmRubros
        rubros.Show()
        ' Typed in lowercase; the query below finds 'Servicios Publicos', so the concept is saved
        ' title-cased.
        rubros.Txt_Concepto.Text = "servicios publicos"
        rubros.Cmb_Tipo.Text = "Fijo"
        rubros.Agregar.PerformClick()
        Assert.Equal("Fijo", Valor("Registros", "SELECT Codigo FROM Rubros WHERE Concepto = 'Servicios Publicos'"))
        rubros.Close()

        Dim frm = Global.Callavia.My.MyProject.Forms.FrmEgresos
        frm.Show()
        ' Confirming with every field empty must warn and insert no egreso.
        frm.Confirmar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Faltan datos"))
        Assert.Equal(0L, CLng(Valor("Registros", "SELECT COUNT(*) FROM Egresos")))

        frm.Cmb_Concepto.Text = "Servicios Publicos"
        frm.Txt_Total.Text = "50000"
        frm.Cmb_Metodo.Text = "Caja"
        frm.Confirmar.PerformClick()
        ' The ID is assigned by the program, so it is read back rather than assumed.
        Dim id = CInt(Valor("Registros", "SELECT ID FROM Egresos WHERE Concepto = 'Servicios Publicos'"))

        ' The selected egreso row is the one the new items attach to.
        frm.Egresos.CurrentCell = Fila(frm.Egresos, "ID", id).Cells("Concepto")
        Dim agregar = DirectCast(frm.Controls.Find("btnAgregarItem", True).Single(), Button)
        agregar.PerformClick()
        ' Editar commits each cell through BeginEdit and EndEdit, so the grid's edit handlers
        ' store the item. 20000 + 30000 = 50000, equal to the egreso total.
        Editar(frm.Detalle_Egresos, 0, "colConcepto", "Agua")
        Editar(frm.Detalle_Egresos, 0, "colValorUnitario", "20000")
        agregar.PerformClick()
        Editar(frm.Detalle_Egresos, 1, "colConcepto", "Energia")
        Editar(frm.Detalle_Egresos, 1, "colValorUnitario", "30000")
        ' Reads the items straight from the SQLite file in the test folder, independently of the
        ' grid.
        Dim items = New EgresoItemsService("Data Source=" & Path.Combine(Ruta.TrimEnd("\"c), "callavia.db")).ListarPorEgreso(id)
        Assert.True(2 = items.Count, String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal(50000D, items.Sum(Function(i) i.Subtotal))

        frm.Rdb_Ranking.Checked = True
        frm.Buscar.PerformClick()
        Assert.Equal(50000D, CDec(Fila(frm.Egresos, "Concepto", "Servicios Publicos").Cells("Total").Value))
    End Sub

    ' El arqueo del dia suma ventas, abonos y egresos al saldo esperado, guarda el conteo y llega al API;
    ' FrmAnalisis_Costos saca la utilidad del dia y FrmControl_Registros el total de ventas registradas.
    <Fact>
    Public Sub Arqueo_suma_ventas_abonos_y_egresos_guarda_el_conteo_y_lo_sube_al_api()
        Preparar()
        Venta(1, "Almuerzo", 12000, "Activa")
        Venta(2, "Bandeja", 30000, "Credito", "Ana Ruiz")
        ' A 10000 abono on credit invoice 2, dated today.
        Instruccion = "INSERT INTO Creditos (ID, Fecha, Cantidad, Total, Estado, Hora, Cliente) VALUES ('2','" & Date.Today.ToShortDateString & "','1','10000','Abono','" & CDate(Now.ToShortTimeString) & "','Ana Ruiz')"
        Fun_Ejecutar_Consulta("Registros")
        Venta(3, "Jugo", 8000, "Transferencia")
        Egreso(1, "Servicios", 5000, "Caja")
        Instruccion = "INSERT INTO Productos (Producto, Precio, Costo) VALUES ('Almuerzo', 12000, 7000)"
        Fun_Ejecutar_Consulta("Datos")

        Using api = Entorno.IniciarApi("{}")
            Dim frm = Global.Callavia.My.MyProject.Forms.FrmArqueo
            frm.Show()
            frm.Dtp_Fecha.Value = Date.Today
            ' Only the active sale and the abono count: 12000 + 10000 = 22000. The 30000 credit
            ' and the 8000 transferencia are left out.
            Assert.Equal(Pesos(22000), frm.Txt_Ingresos.Text)
            Assert.Equal(Pesos(5000), frm.Txt_Egresos.Text)
            ' Expected balance: 100000 + 22000 - 5000 = 117000.
            frm.Txt_Saldo_Inicial.Text = "100000"
            Disparar(frm.Txt_Saldo_Inicial, "Leave")
            frm.Txt_B100.Text = "1" : frm.Txt_B10.Text = "1" : frm.Txt_B5.Text = "1" : frm.Txt_B1.Text = "1"
            ' Leave on the last count field recomputes the totals. Together the four fields make
            ' 116000, so the difference is 116000 - 117000 = -1000.
            Disparar(frm.Txt_B1, "Leave")
            Assert.Equal(Pesos(117000), frm.Txt_Saldo_Final.Text)
            Assert.Equal(Pesos(-1000), frm.Txt_Diferencia.Text)

            frm.Confirmar.PerformClick()
            Dim fila = Consulta("Registros", "SELECT Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario FROM Arqueo").Rows(0)
            ' Saldo stores the counted 116000, not the expected 117000.
            Assert.Equal({100000D, 22000D, 5000D, 116000D, -1000D}, {CDec(fila(0)), CDec(fila(1)), CDec(fila(2)), CDec(fila(3)), CDec(fila(4))})
            Assert.Equal("Administrador", fila(5))
            ' The upload finishes asynchronously, so messages are pumped for up to 15 seconds
            ' until a success or an error dialog appears.
            Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("Arqueo enviado") OrElse d.Contains("Error")), 15)
            Assert.True(Entorno.Dialogos.Any(Function(d) d.Contains("Arqueo enviado exitosamente")), String.Join(vbLf, Entorno.Dialogos))
            ' The API replacement saved what it received into api.Archivo under "arqueos".
            Dim subido = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(api.Archivo))("arqueos")(0)
            Assert.Equal(22000D, CDec(subido("Ingresos")))
            Assert.Equal(-1000D, CDec(subido("Diferencia")))

            Dim utilidad As String = Nothing
            ' The analysis form opens modally from Busqueda. The action copies the utility and
            ' closes it with OK.
            Entorno.AlMostrar("FrmAnalisis_Costos") = Sub(f)
                                                         utilidad = DirectCast(f, FrmAnalisis_Costos).Txt_Utilidad.Text
                                                         f.DialogResult = DialogResult.OK
                                                     End Sub
            frm.Busqueda.PerformClick()
            ' 60000 equals 12000 + 30000 + 8000 + 10000; 7000 is the cost of the single Almuerzo.
            Assert.Equal(Pesos(60000 - 7000), utilidad)

            Dim control = Global.Callavia.My.MyProject.Forms.FrmControl_Registros
            control.Show()
            ' This total counts all three sales, including the credit and transferencia ones.
            Assert.Equal(Pesos(12000 + 30000 + 8000), control.Txt_Total_Registros.Text)
        End Using
    End Sub

    ' Registrar un cliente (la identificacion toma el telefono) y buscarlo; sin datos se rechaza.
    <Fact>
    Public Sub Clientes_registra_y_busca_un_cliente_y_rechaza_el_que_falta_de_datos()
        Preparar()
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmClientes
        frm.Show()
        frm.Confirmar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Faltan datos por ingresar"))

        frm.Txt_Nombre.Text = "ana ruiz"
        frm.Txt_Telefono.Text = "3001234567"
        ' Leave has to fire before Confirmar so the identification is filled from the phone.
        Disparar(frm.Txt_Telefono, "Leave")
        frm.Txt_Anexo.Text = "casa 2"
        frm.Confirmar.PerformClick()
        ' Name and Anexo come back title-cased.
        Assert.Equal("3001234567", Valor("Datos", "SELECT ID FROM Clientes WHERE Nombre = 'Ana Ruiz' AND Anexo = 'Casa 2'"))

        frm.Cmb_Dato.Text = "Ana Ruiz"
        frm.Buscar.PerformClick()
        Assert.Equal("3001234567", Fila(frm.Clientes, "Nombre", "Ana Ruiz").Cells("Telefono").Value)
    End Sub

    ' Inscribir al cliente, acumular 10 puntos por compra y redimir; redimir de mas se rechaza.
    <Fact>
    Public Sub Fidelizacion_acumula_por_compra_y_redime_sin_pasar_del_saldo()
        Preparar()
        Nuevo_Cliente("Ana Ruiz", "900", "3001234567", "", "Casa 2", "")
        ' A sale with no client must not earn points.
        Venta(1, "Almuerzo", 12000, "Activa")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmFidelizacion
        frm.Show()
        frm.Cmb_ID.Text = "900"
        frm.Gestionar.PerformClick()
        Assert.Equal("Ana Ruiz", frm.Txt_Cliente.Text)
        ' Written after the first Gestionar; the second Gestionar must pick them up.
        Venta(2, "Jugo", 5000, "Activa", "Ana Ruiz", "900")
        Venta(3, "Bandeja", 15000, "Activa", "Ana Ruiz", "900")

        frm.Gestionar.PerformClick()
        ' Two purchases by client 900, at 10 points each, give 20.
        Assert.Equal("20", frm.Txt_Puntos.Text)
        frm.Acumular.PerformClick()
        Assert.Equal("20", frm.Txt_Puntos_Totales.Text)

        frm.Txt_Cantidad.Text = "50"
        ' 50 is more than the 20 available, so it is refused.
        frm.Redimir.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("No se puede redimir"))
        frm.Txt_Cantidad.Text = "15"
        frm.Redimir.PerformClick()
        ' 20 - 15 = 5, and the stored Cantidad must agree.
        Assert.Equal("5", frm.Txt_Puntos_Totales.Text)
        Assert.Equal(5L, CLng(Valor("Registros", "SELECT Cantidad FROM Fidelizacion WHERE ID_Cliente = '900' AND Concepto = 'Puntos'")))
    End Sub

    ' La apertura del cajon desde el arqueo queda en la bitacora y FrmNotificaciones la muestra.
    <Fact>
    Public Sub Notificaciones_muestra_la_apertura_de_cajon_registrada()
        Preparar()
        Dim arqueo = Global.Callavia.My.MyProject.Forms.FrmArqueo
        arqueo.Show()
        ' The opening is recorded under Apertura Cajon with Concepto Otro and Detalle Varios,
        ' which is what the grid shows.
        arqueo.Abrir.PerformClick()
        arqueo.Close()
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmNotificaciones
        frm.Show()
        frm.Cmb_Tipo.Text = "Apertura Cajon"
        frm.Buscar.PerformClick()
        Dim fila = frm.Notificaciones.Rows(0)
        Assert.Equal({"Otro", "Varios"}, {CStr(fila.Cells("Concepto").Value), CStr(fila.Cells("Detalle").Value)})
    End Sub

    ' Los reportes del mes suman las filas del mes (ventas no anuladas, insumos por receta, arqueos, egresos por grupo).
    <Fact>
    Public Sub Reportes_del_mes_suman_ventas_arqueos_y_egresos()
        Preparar()
        Venta(1, "Almuerzo", 12000, "Activa")
        ' The annulled sale must not count: projected income stays at 12000.
        Venta(2, "Jugo", 5000, "Anulada")
        Instruccion = "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Arroz', 10, 1000)"
        Fun_Ejecutar_Consulta("Datos")
        Instruccion = "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad) VALUES ('Almuerzo', 'Arroz', 2)"
        Fun_Ejecutar_Consulta("Datos")
        Instruccion = "INSERT INTO Arqueo (Fecha, Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario, Hora) VALUES ('" & Date.Today.ToShortDateString & "', '100000', '12000', '50000', '62000', '0', 'Administrador', '" & CDate(Now.ToShortTimeString) & "')"
        Fun_Ejecutar_Consulta("Registros")
        Instruccion = "INSERT INTO Rubros (Concepto, Codigo, Grupo) VALUES ('Agua', 'Fijo', 'Servicios'), ('Energia', 'Fijo', 'Servicios')"
        Fun_Ejecutar_Consulta("Registros")
        Egreso(1, "Agua", 20000, "Caja")
        Egreso(2, "Energia", 30000, "Externo")

        Dim presupuesto = Global.Callavia.My.MyProject.Forms.FrmPresupuesto
        presupuesto.Show()
        Assert.Equal(Pesos(12000), presupuesto.Txt_Ingresos_Proyectados.Text)
        ' 2 units × 1000 cost × 0.52 = 1040.
        Assert.Equal(Pesos(2 * 0.52 * 1000), presupuesto.Txt_Insumos.Text)

        Dim consolidado = Global.Callavia.My.MyProject.Forms.FrmConsolidacion
        consolidado.Show()
        ' The sum over all rows equals the single arqueo's 12000.
        Assert.Equal(12000D, CDec(consolidado.Dinamico.Rows.Cast(Of DataGridViewRow).Sum(Function(r) CDec(r.Cells("Ingresos").Value))))

        Dim estado = Global.Callavia.My.MyProject.Forms.FrmEstado_Resultados
        estado.Show()
        ' Both egresos belong to group Servicios whatever their method: 20000 + 30000 = 50000.
        Assert.Equal(50000, CInt(Fila(estado.Grupos, "Grupo", "Servicios").Cells("Total").Value))
        ' Previous month, with January wrapping to 12, so no egreso falls inside it.
        estado.Nup_Mes.Value = If(Date.Today.Month = 1, 12, Date.Today.Month - 1)
        estado.Buscar.PerformClick()
        Assert.Equal(0, CInt(Fila(estado.Grupos, "Grupo", "Servicios").Cells("Total").Value))
        ' Searching again must not add a second Total column.
        Assert.Equal(1, estado.Grupos.Columns.Cast(Of DataGridViewColumn).Count(Function(c) c.Name = "Total"))
    End Sub

End Class
