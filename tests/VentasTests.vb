Imports System.Reflection

' Ventas del lado legado: abrir una mesa o la caja, tomar el pedido y registrar la venta en FrmVentas,
' el cajon y los domicilios pendientes.
Public Class VentasTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and disposes it afterwards, so
    ''' Entorno.Limpiar runs once after every test, even one that failed before reaching its Finally
    ''' block.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ''' <summary>
    ''' Each test calls this first. It prepares the environment, then loads the configuration and
    ''' the user permissions, then overwrites the printer and mode globals. Because those
    ''' assignments come after Carga_Configuracion, they are the values in force for the test,
    ''' whatever the configuration loaded. Both printers point at Entorno.ImpresoraPdf, so the tests
    ''' can read back what was printed through Entorno.Impresos.
    ''' </summary>
    Private Sub Preparar()
        Entorno.Preparar()
        Carga_Configuracion()
        Permisos_Usuario()
        Impresora_Factura = Entorno.ImpresoraPdf
        Impresora_Orden = Entorno.ImpresoraPdf
        Impresora_Orden_2 = ""
        Formato_Impresion = "POS"
        Pc_Auxiliar = "Principal"
        Domicilio = "No"
        ' Lo que Carga_Incial lee del negocio (PRINCIPAL y el logo) y la factura imprime.
        Nombre_Empresa = "Callavia Pruebas" : Nit_Empresa = "" : Telefono = "" : Ciudad_Empresa = "" : Direccion_Empresa = ""
        Principal().Logo.Image = New Bitmap(180, 150)
        ' Resets the 51 entries of Orden, indexes 0 through 50, to "No" before any table is
        ' opened.
        For i = 0 To 50 : Orden(i) = "No" : Next
        ' Seed catalogue: Hamburguesa (12000) is deducted through its recipe of 1 Pan and 1 Carne.
        ' Gaseosa (3000) has Inventario_Directo and its own Insumos row with 20 units. For
        ' example, 2 Hamburguesas and 1 Gaseosa cost 27000 and leave Pan 8, Carne 8 and Gaseosa
        ' 19.
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Hamburguesa', 12000, False, '')")
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Gaseosa', 3000, True, '')")
        Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario) VALUES ('Pan', False, 10)")
        Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario) VALUES ('Carne', False, 10)")
        Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario) VALUES ('Gaseosa', True, 20)")
        Ejecutar("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad) VALUES ('Hamburguesa', 'Pan', 1)")
        Ejecutar("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad) VALUES ('Hamburguesa', 'Carne', 1)")
        ' Runs after the inserts so the product combo lists the seeded products. Tests that insert
        ' more products call it again.
        Llenar_Cmb_Productos()
    End Sub

    ' La primera fila de la consulta, con sus columnas separadas por "|".
    Private Shared Function Valor(base As String, sql As String) As String
        ' Goes through the shared global Instruccion, which Fun_Cargar_Datos_Multiples reads. An
        ' empty result gives "", and a two-column row such as MIN and MAX gives "5000|7000".
        Instruccion = sql
        Dim t = Fun_Cargar_Datos_Multiples(base)
        Return If(t.Rows.Count = 0, "", String.Join("|", t.Rows(0).ItemArray))
    End Function

    ' La ventana principal del programa (su instancia por defecto, la que leen los formularios).
    Private Shared Function Principal() As Ventana_Principal
        Return Callavia.My.MyProject.Forms.Ventana_Principal
    End Function

    ' Abre la mesa como Mesa01_Click, pero sin modal, para que la prueba maneje la ventana.
    Private Shared Function Abrir(nombre As String) As FrmVentas
        Nombre_Mesa = nombre
        ' Find with searchAll True also looks inside nested containers. Indexing (0) throws when
        ' no control has that name, so only names that exist on the main window can be passed.
        Casilla = Principal().Controls.Find(nombre, True)(0)
        ' Nombre_Mesa and Casilla are assigned before the form is created. The instance is also
        ' kept in the global Mesa, and the function returns it.
        Mesa = New FrmVentas
        Mesa.Show()
        Return Mesa
    End Function

    ''' <summary>
    ''' Reproduces typing: the product text is set and its protected OnLeave is raised, then the
    ''' quantity is set and an Enter key press (ChrW(13)) is raised on it. Tests assert on the
    ''' resulting rows in Ordenes.
    ''' </summary>
    Private Shared Sub Agregar(frm As FrmVentas, producto As String, cantidad As String)
        frm.Cmb_Producto.Text = producto
        Disparar(frm.Cmb_Producto, "OnLeave", EventArgs.Empty)
        frm.Txt_Cantidad.Text = cantidad
        Disparar(frm.Txt_Cantidad, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
    End Sub

    ' FrmCambio (modal) se llena y se confirma cuando Registrar lo abra.
    Private Shared Sub PagarCon(metodo As String, efectivo As String)
        ' The handler is only stored here, so PagarCon must be called before the click that opens
        ' FrmCambio. It types the payment method and cash amount, then confirms. An empty cash
        ' text is passed by tests that pay without giving change.
        Entorno.AlMostrar("FrmCambio") = Sub(f)
                                             Dim c = CType(f, FrmCambio)
                                             c.Cmb_Metodo.Text = metodo
                                             c.Txt_Efectivo.Text = efectivo
                                             c.Confirmar.PerformClick()
                                         End Sub
    End Sub

    Private Function Diagnostico() As String
        ' Joins every recorded dialog message, with a leading line feed, for use as the failure
        ' text of an assertion.
        Return vbLf & String.Join(vbLf, Entorno.Dialogos)
    End Function

    <Fact>
    Public Sub Mesa_abre_la_venta_salvo_con_arqueo_pendiente()
        ' With Arqueo_Prioritario enabled but no Arqueo rows, opening Mesa05 must show no dialog.
        ' After two earlier-dated Arqueo rows are added, both a table and the Caja (Mesa00) must
        ' be blocked with a message.
        Preparar()
        Try
            Ejecutar("Datos", "UPDATE Configuracion SET Arqueo_Prioritario = 'Si'")
            ' The setting is reloaded after the UPDATE, and Comprobacion_Restricciones is run
            ' again after each data change, so the click sees the current state.
            Carga_Configuracion()
            Comprobacion_Restricciones()
            Dim vp = Principal()
            ' The table is made the active control before its click is raised, as a real mouse
            ' click would leave it.
            vp.ActiveControl = vp.Mesa05
            Disparar(vp.Mesa05, "OnClick", EventArgs.Empty)
            Assert.Empty(Entorno.Dialogos)

            ' Both rows are dated in the past (yesterday and two days before), formatted with the
            ' current culture's short date.
            Ejecutar("Registros", $"INSERT INTO Arqueo (ID, Fecha, Saldo, Usuario) VALUES (1, '{Today.AddDays(-1).ToShortDateString}', 0, 'Admin')")
            Ejecutar("Registros", $"INSERT INTO Arqueo (ID, Fecha, Saldo, Usuario) VALUES (2, '{Today.AddDays(-2).ToShortDateString}', 0, 'Admin')")
            Comprobacion_Restricciones()
            Disparar(vp.Mesa05, "OnClick", EventArgs.Empty)
            Assert.True(Entorno.Dialogos.Any(Function(d) d.StartsWith("Mesa 05")), Diagnostico())
            vp.ActiveControl = vp.Mesa00
            Disparar(vp.Mesa00, "OnClick", EventArgs.Empty)
            Assert.True(Entorno.Dialogos.Any(Function(d) d.StartsWith("Caja")), Diagnostico())
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Mesa_con_orden_y_pago_en_efectivo()
        Preparar()
        Try
            Dim frm = Abrir("Mesa05")
            ' Three actions but only two rows are expected: the note typed in Anotaciones is
            ' stored when it loses focus, not as an order line.
            Agregar(frm, "Hamburguesa", "2")
            Agregar(frm, "Gaseosa", "1")
            frm.Anotaciones.Text = "sin cebolla"
            Disparar(frm.Anotaciones, "OnLeave", EventArgs.Empty)
            Assert.Equal(2, frm.Ordenes.Rows.Count)

            ' Taking the time just before the click limits Entorno.Impresos to what this click
            ' printed.
            Dim desde = DateTime.Now
            frm.Solo_Orden.PerformClick()
            Dim orden = String.Join(vbLf, Entorno.Impresos(desde))
            Assert.True(orden.Contains("Hamburguesa") AndAlso orden.Contains("sin cebolla"), orden & Diagnostico())
            ' Solo_Orden prints the order and records one Control_Pedidos row per line as Impresa,
            ' and the table turns LawnGreen on the main window.
            Assert.Equal("2", Valor("Registros", "SELECT COUNT(*) FROM Control_Pedidos WHERE Mesa = 'Mesa05' AND Estado = 'Impresa'"))
            Assert.Equal(Color.LawnGreen, Principal().Mesa05.BackColor)

            ' Reopening the table checks that the lines and the note persisted after the first
            ' window.
            frm = Abrir("Mesa05")
            Assert.Equal("sin cebolla", frm.Anotaciones.Text)
            PagarCon("Efectivo", "30000")
            desde = DateTime.Now
            frm.Registrar.PerformClick()
            Dim factura = String.Join(vbLf, Entorno.Impresos(desde, 2))
            Assert.True(factura.Contains("Hamburguesa") AndAlso factura.Contains("Gaseosa"), factura & Diagnostico())
            ' Total 2×12000 + 3000 = 27000, and paying 30000 leaves 3000 change. Replacing commas
            ' with dots makes the check independent of the culture's thousands separator.
            Assert.Contains("Cambio= $3.000", factura.Replace(",", "."))

            ' After registering, the table's rows are gone from both Mesa and Mesas and its button
            ' is white again. The Control_Pedidos rows move from Impresa to Registrada.
            Assert.Equal("0", Valor("Datos", "SELECT COUNT(*) FROM Mesa WHERE Mesa = 'Mesa05'"))
            Assert.Equal("0", Valor("Datos", "SELECT COUNT(*) FROM Mesas WHERE Mesa = 'Mesa05'"))
            Assert.Equal(Color.White, Principal().Mesa05.BackColor)
            Assert.Equal("27000", Valor("Registros", "SELECT SUM(Total) FROM Ingresos WHERE Estado = 'Activa'"))
            Assert.Equal("2", Valor("Registros", "SELECT COUNT(*) FROM Control_Pedidos WHERE Mesa = 'Mesa05' AND Estado = 'Registrada'"))
            ' Recipe deduction: Pan and Carne 10 - 2 = 8 each, and the directly tracked Gaseosa 20
            ' - 1 = 19.
            Assert.Equal("8", Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Pan'"))
            Assert.Equal("8", Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Carne'"))
            Assert.Equal("19", Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Gaseosa'"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Una cantidad con decimales (coma de es-CO) se suma a la linea de la mesa y la venta descuenta la receta; un
    ' producto con apostrofe, y su insumo, tambien se registra.
    <Fact>
    Public Sub Cantidad_con_decimales_se_suma_y_se_registra()
        Preparar()
        Try
            ' The doubled quotes are SQL escaping, so the stored names are Pony's and Malta's.
            Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Pony''s', 2000, False, '')")
            Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario) VALUES ('Malta''s', False, 10)")
            Ejecutar("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad) VALUES ('Pony''s', 'Malta''s', 1)")
            Llenar_Cmb_Productos()
            Dim frm = Abrir("Mesa06")
            Agregar(frm, "Hamburguesa", "1")
            ' The second Hamburguesa line adds 1,5 to the existing 1, giving 2,5. Total: 2,5×12000
            ' + 2000 = 32000. Pan becomes 10 - 2,5 = 7,5 and Malta's 10 - 1 = 9.
            Agregar(frm, "Hamburguesa", "1,5")
            Agregar(frm, "Pony's", "1")
            PagarCon("Efectivo", "")
            frm.Registrar.PerformClick()
            Assert.True("32000" = Valor("Registros", "SELECT SUM(Total) FROM Ingresos"), Diagnostico())
            Assert.Equal("0", Valor("Datos", "SELECT COUNT(*) FROM Mesa WHERE Mesa = 'Mesa06'"))
            Assert.Equal("7,5", Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Pan'"))
            Assert.Equal("9", Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Malta''s'"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' En la caja, el domicilio se imprime y se registra desde la orden, queda pendiente en la
    ' ventana principal y Confirmado lo despacha abriendo el cajon.
    <Fact>
    Public Sub Domicilio_de_caja_queda_pendiente_y_Confirmado_lo_despacha()
        Preparar()
        Try
            ' Total expected later: 12000 + 2000 = 14000.
            Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Domicilio Centro', 2000, False, '')")
            Llenar_Cmb_Productos()
            Dim vp = Principal()
            ' The delivery list is cleared so the count checked later only reflects this sale.
            vp.Lista_Domicilios.Rows.Clear()
            Dim frm = Abrir("Mesa00")
            Agregar(frm, "Hamburguesa", "1")
            Agregar(frm, "Domicilio Centro", "1")
            Assert.True(frm.Rdb_Domicilio.Checked)
            ' Every confirmation dialog shown while this is set is answered Yes.
            Entorno.RespuestaDialogos = DialogResult.Yes
            PagarCon("Efectivo", "")
            ' Here Solo_Orden, not Registrar, is what opens FrmCambio and writes Ingresos, so
            ' PagarCon is set before it.
            frm.Solo_Orden.PerformClick()
            Assert.Equal("14000", Valor("Registros", "SELECT SUM(Total) FROM Ingresos"))
            Assert.Equal(1, vp.Lista_Domicilios.Rows.Count)
            ' The second cell of the pending row shows the amount, formatted as currency.
            Assert.Equal("$14.000", CStr(vp.Lista_Domicilios.Rows(0).Cells(1).Value).Replace(",", "."))

            ' Confirmado acts on the current row of Lista_Domicilios, so a cell of row 0 is
            ' selected before the click. The row is removed and something is printed.
            vp.Lista_Domicilios.CurrentCell = vp.Lista_Domicilios.Rows(0).Cells(0)
            Dim desde = DateTime.Now
            Disparar(vp.Confirmado, "OnClick", EventArgs.Empty)
            Assert.Equal(0, vp.Lista_Domicilios.Rows.Count)
            Assert.NotEmpty(Entorno.Impresos(desde))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Separar_pasa_lineas_a_otra_mesa()
        Preparar()
        Try
            Nombre_Pc = "PC-DESARROLLO"
            ' Mesa03 is given an open line so it is occupied. The destination list captured in the
            ' handler must then exclude 3 and include the free table 7.
            Agregar(Abrir("Mesa03"), "Gaseosa", "1")
            Dim frm = Abrir("Mesa05")
            Agregar(frm, "Hamburguesa", "2")
            Agregar(frm, "Gaseosa", "1")
            Dim libres As New List(Of String)
            ' Everything in this handler runs while FrmSeparar is shown. Its Assert therefore
            ' checks the database between the two transfers, before the window closes.
            Entorno.AlMostrar("FrmSeparar") = Sub(f)
                                                  Dim s = CType(f, FrmSeparar)
                                                  ' The destination list is captured before any
                                                  ' transfer, so it reflects only the tables occupied
                                                  ' beforehand.
                                                  libres.AddRange(s.Cmb_Mesa.Items.Cast(Of Object).Select(Function(m) m.ToString()))
                                                  ' La Gaseosa (1) se elige sin pulsar su texto y se piden 2: pasa 1.
                                                  s.Mesa_Principal.CurrentCell = s.Mesa_Principal.Rows(1).Cells(0)
                                                  s.Nup_Cantidad.UpButton()
                                                  s.Pasar.PerformClick()
                                                  ' Sin mesa de destino Confirmar avisa y no pasa nada.
                                                  s.Confirmar.PerformClick()
                                                  ' With destination 7, one of the two Hamburguesas is
                                                  ' moved, leaving Cantidad 1 in Mesa05 as the inner
                                                  ' Assert checks. Pasar_Todo then moves the rest.
                                                  s.Cmb_Mesa.Text = "7"
                                                  s.Mesa_Principal.CurrentCell = s.Mesa_Principal.Rows(0).Cells(0)
                                                  s.Nup_Cantidad.Value = 1
                                                  s.Pasar.PerformClick()
                                                  s.Confirmar.PerformClick()
                                                  Assert.Equal("1", Valor("Datos", "SELECT Cantidad FROM Mesa WHERE Mesa = 'Mesa05' AND Producto = 'Hamburguesa'"))
                                                  s.Pasar_Todo.PerformClick()
                                                  s.Confirmar.PerformClick()
                                                  s.Cerrar.PerformClick()
                                              End Sub
            frm.Separar.PerformClick()
            Assert.DoesNotContain(Entorno.Dialogos, Function(d) d.StartsWith("Error"))
            Assert.Contains("7", libres)
            Assert.DoesNotContain("3", libres)
            ' Mesa05 ends empty, and Mesa07 holds 2×12000 + 3000 = 27000. Hamburguesa is summed
            ' because it may sit in more than one Mesa07 row after two transfers.
            Assert.Equal(0, frm.Ordenes.Rows.Count)
            Assert.Equal("0", Valor("Datos", "SELECT COUNT(*) FROM Mesa WHERE Mesa = 'Mesa05'"))
            Assert.Equal("27000", Valor("Datos", "SELECT SUM(Total) FROM Mesa WHERE Mesa = 'Mesa07'"))
            Assert.Equal("2", Valor("Datos", "SELECT SUM(Cantidad) FROM Mesa WHERE Mesa = 'Mesa07' AND Producto = 'Hamburguesa'"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' El cliente creado en FrmClientes pasa a la venta, a Ingresos y a la factura tipo carta.
    <Fact>
    Public Sub Cliente_nuevo_queda_en_la_venta()
        Preparar()
        Try
            Dim frm = Abrir("Mesa02")
            Agregar(frm, "Gaseosa", "2")
            Entorno.AlMostrar("FrmClientes") = Sub(f)
                                                   Dim c = CType(f, FrmClientes)
                                                   ' The name and address are typed in lowercase. The
                                                   ' sale is expected to receive them capitalised, with
                                                   ' the address and the annex joined by a dash: "Calle
                                                   ' 5-Casa 2".
                                                   c.Txt_Nombre.Text = "ana ruiz"
                                                   c.Txt_Id.Text = "1001"
                                                   c.Txt_Telefono.Text = "3001234567"
                                                   c.Txt_Direccion.Text = "calle 5"
                                                   c.Txt_Anexo.Text = "casa 2"
                                                   ' Confirmar runs first, then Agregar, which passes
                                                   ' the client to the sale window.
                                                   c.Confirmar.PerformClick()
                                                   c.Agregar.PerformClick()
                                               End Sub
            frm.Cliente_Nuevo.PerformClick()
            Assert.Equal("Ana Ruiz", frm.Txt_Cliente.Text)
            Assert.Equal("Calle 5-Casa 2", frm.Direccion.Text)
            PagarCon("Efectivo", "")
            Dim desde = DateTime.Now
            frm.Registrar.PerformClick()
            ' The sale row in Ingresos carries the client's name and ID.
            Assert.Equal("Ana Ruiz|1001", Valor("Registros", "SELECT Cliente, ID_Cliente FROM Ingresos"))
            Dim factura = String.Join(vbLf, Entorno.Impresos(desde, 2))
            Assert.True(factura.Contains("Ana Ruiz") AndAlso factura.Contains("Gaseosa"), factura & Diagnostico())
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' El cliente elegido (el primero de la lista) o escrito en Cmb_Dato llena Txt_Cliente, y la venta a credito a
    ' ese cliente queda registrada y aparece en FrmCreditos.
    <Fact>
    Public Sub Cliente_de_la_lista_o_escrito_y_venta_a_credito()
        Preparar()
        Try
            Ejecutar("Datos", "INSERT INTO Clientes (ID, Nombre, Estado) VALUES ('1001', 'Ana Ruiz', 'Activo')")
            Ejecutar("Datos", "INSERT INTO Clientes (ID, Nombre, Estado) VALUES ('1002', 'Beto Gil', 'Activo')")
            Dim frm = Abrir("Mesa02")
            Agregar(frm, "Gaseosa", "2")
            ' The lookup type is set to ID and its Leave is raised before choosing from Cmb_Dato.
            ' Index 0 then gives the first listed client, Ana Ruiz.
            frm.Cmb_TCliente.Text = "ID"
            Disparar(frm.Cmb_TCliente, "Leave")
            frm.Cmb_Dato.SelectedIndex = 0
            Disparar(frm.Cmb_Dato, "Leave")
            Assert.True(frm.Txt_Cliente.Text = "Ana Ruiz", Diagnostico())
            ' Lo que hace el teclado en la caja de texto del combo de Mono.
            Dim escrito = Campo(Of TextBox)(frm.Cmb_Dato, "textbox_ctrl")
            ' The key press comes before the text is set. Raising Leave on the combo afterwards
            ' resolves 1002 to Beto Gil.
            Disparar(escrito, "OnKeyPress", New KeyPressEventArgs("1"c))
            escrito.Text = "1002"
            Disparar(frm.Cmb_Dato, "Leave")
            Assert.True(frm.Txt_Cliente.Text = "Beto Gil", Diagnostico())
            PagarCon("Credito", "")
            frm.Registrar.PerformClick()
            ' Paying with Credito stores Estado Credito on the sale. FrmCreditos, opened on the
            ' same data, must list that client.
            Assert.Equal("Beto Gil|1002|Credito", Valor("Registros", "SELECT Cliente, ID_Cliente, Estado FROM Ingresos"))
            Using creditos As New FrmCreditos()
                creditos.Show()
                Assert.Contains(creditos.Creditos.Rows.Cast(Of DataGridViewRow), Function(r) CStr(r.Cells("Cliente").Value) = "Beto Gil")
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Orden_en_linea_del_auxiliar_se_carga_en_la_mesa()
        Preparar()
        Try
            ' Conectar_BD_Online runs before the auxiliary mode is set.
            Conectar_BD_Online()
            ' With Pc_Auxiliar "Si", Registrar writes no row to Ingresos.
            Pc_Auxiliar = "Si"
            Dim frm = Abrir("Mesa03")
            Agregar(frm, "Hamburguesa", "1")
            Agregar(frm, "Gaseosa", "2")
            frm.Registrar.PerformClick()
            Assert.Equal("0", Valor("Registros", "SELECT COUNT(*) FROM Ingresos"))

            ' Back in Principal mode the reopened table is empty. Orden_Online, confirmed through
            ' FrmConect, loads the 2 lines: 12000 + 2×3000 = 18000.
            Pc_Auxiliar = "Principal"
            frm = Abrir("Mesa03")
            Assert.Equal(0, frm.Ordenes.Rows.Count)
            Entorno.AlMostrar("FrmConect") = Sub(f) CType(f, FrmConect).Confirmar.PerformClick()
            frm.Orden_Online.PerformClick()
            Assert.Equal(2, frm.Ordenes.Rows.Count)
            Assert.Equal("18000", Valor("Datos", "SELECT SUM(Total) FROM Mesa WHERE Mesa = 'Mesa03'"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Pago dividido (efectivo + transferencia) y por transferencia: el estado de la venta, los abonos parciales
    ' y el cajon (solo se abre con efectivo).
    <Fact>
    Public Sub Pago_dividido_y_por_transferencia()
        Preparar()
        Try
            Dim frm = Abrir("Mesa04")
            Agregar(frm, "Hamburguesa", "1")
            ' Multiple with 5000 in cash on a 12000 sale is expected to leave two Creditos rows
            ' under Pago-Multiple, 5000 and 12000 - 5000 = 7000.
            PagarCon("Multiple", "5000")
            frm.Registrar.PerformClick()
            Assert.Equal("Multiple", Valor("Registros", "SELECT Estado FROM Ingresos"))
            Assert.Equal("5000|7000", Valor("Registros", "SELECT MIN(Total), MAX(Total) FROM Creditos WHERE Cliente = 'Pago-Multiple'"))

            frm = Abrir("Mesa04")
            Agregar(frm, "Gaseosa", "1")
            PagarCon("Transferencia", "")
            ' Passing 0 waits for the first sale's printing to finish before the second click is
            ' timed. This keeps its prints out of the count of two.
            Entorno.Impresos(DateTime.Now, 0) ' la primera venta termina de imprimir antes de contar las de la segunda
            Dim desde = DateTime.Now
            frm.Registrar.PerformClick()
            Assert.Equal("3000", Valor("Registros", "SELECT SUM(Total) FROM Ingresos WHERE Estado = 'Transferencia'"))
            Assert.Equal(2, Entorno.Impresos(desde, 2).Count)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Registrar sin lineas no hace nada; sin existencias (con Restriccion_Inventario) la linea no entra; con
    ' efectivo insuficiente FrmCambio no deja seguir, y al cerrarlo la mesa sigue igual.
    <Fact>
    Public Sub Registrar_rechaza_orden_vacia_y_pago_incompleto()
        Preparar()
        Try
            Dim frm = Abrir("Mesa06")
            ' With no lines, Registrar must show no dialog and leave the ID in Principal at 0.
            frm.Registrar.PerformClick()
            Assert.Empty(Entorno.Dialogos)
            Assert.Equal("0", Valor("Datos", "SELECT ID FROM Principal"))

            Ejecutar("Datos", "UPDATE Configuracion SET Restriccion_Inventario = 'Si'")
            Carga_Configuracion()
            ' With Restriccion_Inventario on, 21 Gaseosas exceed the 20 in stock, so the line is
            ' refused with a message and Ordenes stays empty.
            Agregar(frm, "Gaseosa", "21")
            Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no cuenta con existencias"))
            Assert.Equal(0, frm.Ordenes.Rows.Count)

            Agregar(frm, "Hamburguesa", "1")
            ' Replaces the earlier payment handler. It gives 1000 against a 12000 total, confirms
            ' so the shortfall message appears, then closes. The sale is not recorded and the
            ' Mesa06 line remains.
            Entorno.AlMostrar("FrmCambio") = Sub(f)
                                                 Dim c = CType(f, FrmCambio)
                                                 c.Txt_Efectivo.Text = "1000"
                                                 c.Confirmar.PerformClick()
                                                 c.Cerrar.PerformClick()
                                             End Sub
            frm.Registrar.PerformClick()
            Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("menor al total"))
            Assert.Equal("0", Valor("Registros", "SELECT COUNT(*) FROM Ingresos"))
            Assert.Equal("1", Valor("Datos", "SELECT COUNT(*) FROM Mesa WHERE Mesa = 'Mesa06'"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Orden_Unica manda a la impresora de ordenes solo la linea seleccionada (el boton esta oculto en esta version).
    <Fact>
    Public Sub Orden_unica_imprime_la_linea_seleccionada()
        Preparar()
        Try
            Dim frm = Abrir("Mesa08")
            Agregar(frm, "Hamburguesa", "1")
            Agregar(frm, "Gaseosa", "1")
            ' Row 1 is the Gaseosa line, so only it may reach the order printer.
            frm.Ordenes.CurrentCell = frm.Ordenes.Rows(1).Cells("Producto")
            Dim desde = DateTime.Now
            ' The click is raised directly through OnClick because the button is hidden.
            Disparar(frm.Orden_Unica, "OnClick", EventArgs.Empty)
            Dim texto = String.Join(vbLf, Entorno.Impresos(desde))
            Assert.True(texto.Contains("Gaseosa"), texto & Diagnostico())
            Assert.DoesNotContain("Hamburguesa", texto)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' FrmVentas.Factura_PDF: la factura PDF (iTextSharp) se escribe en el escritorio del usuario.
    <Fact>
    Public Sub Factura_PDF_se_escribe_en_el_escritorio()
        Preparar()
        Try
            ' The desktop folder is created in case it does not exist. The old file is deleted
            ' first, and File.Delete does not throw when the file is missing, so the existence
            ' check only passes if Button1 wrote a new PDF.
            Dim escritorio = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            IO.Directory.CreateDirectory(escritorio)
            Dim archivo = IO.Path.Combine(escritorio, "Factura Callavia.pdf")
            IO.File.Delete(archivo)
            Dim frm = Abrir("Mesa09")
            Disparar(frm.Button1, "OnClick", EventArgs.Empty)
            Assert.True(IO.File.Exists(archivo), Diagnostico())
            ' The size check rejects an empty or truncated file.
            Assert.True(New IO.FileInfo(archivo).Length > 1000)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Cajon_abre_por_la_impresora_de_facturas()
        Preparar()
        Try
            Dim desde = DateTime.Now
            ' The drawer button must produce a print job, which Entorno records because the
            ' invoice printer is the PDF printer.
            Principal().Cajon.PerformClick()
            Assert.NotEmpty(Entorno.Impresos(desde))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

End Class
