Imports System.Reflection

' V1.5: el shell (primer arranque, sesion), el POS y el plano de salon.
Public Class V15VentasTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the test class instance after each test, so Entorno.Limpiar runs once per
    ''' test even when an assertion fails.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ' Datos del legado que el primer arranque migra: dos usuarios, dos productos y la receta de uno.
    Private Shared Sub Preparar()
        ' Each test starts from a fresh environment: the legacy rows below are written first, and
        ' the V1.5 store is only reached later through V15DataServiceFactory.
        Entorno.Preparar()
        ' Resetting the factory makes the test's first GetService the point where the V1.5 data is
        ' built from the legacy rows. Arrancar resets it again for each boot.
        V15DataServiceFactory.Reset()
        ' Only Arrancar sets DirectBootV15 to True, and it puts False back in its Finally. Every
        ' other test opens the shell or the POS with this left False.
        DirectBootV15 = False
        ' Clearing the session lets the login tests check that Usuario was set by the dialog and
        ' not left over from an earlier test.
        Usuario = Nothing
        Usuario_Permisos = Nothing
        ' Both printers point at the PDF printer, so output can be read back through
        ' Entorno.Impresos. The mesa 3 test then blanks Impresora_Orden to force printing per
        ' section.
        Impresora_Orden = Entorno.ImpresoraPdf
        Impresora_Factura = Entorno.ImpresoraPdf
        ' Hamburguesa's recipe takes 1 Pan and 2 Carne per unit, with 50 Pan and 40 Carne in
        ' stock. Selling two leaves Pan = 48 and Carne = 36, which the mesa 3 test checks. Only
        ' Hamburguesa has Precio_2 (17000), which the price-level test reads through code 770001.
        For Each texto In {"INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Ana', '1234', 'Administrador', 'Si')",
                         "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Beto', '9999', 'Mesero', 'Si')",
                         "INSERT INTO Productos (Producto, Precio, Precio_2, Inventario_Directo, Inventario, Costo, Codigo) VALUES ('Hamburguesa', 15000, 17000, False, 0, 0, '770001')",
                         "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Inventario, Costo, Codigo) VALUES ('Gaseosa', 4000, False, 0, 0, '770002')",
                         "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario, Costo) VALUES ('Pan', False, 50, 500)",
                         "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario, Costo) VALUES ('Carne', False, 40, 3000)",
                         "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Hamburguesa', 'Pan', 1, 500, 500)",
                         "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Hamburguesa', 'Carne', 2, 3000, 6000)"}
            ' Fun_Ejecutar_Consulta reads the shared Instruccion, so it has to be set before every
            ' call.
            Instruccion = texto
            Fun_Ejecutar_Consulta("Datos")
        Next
    End Sub

    ''' <summary>
    ''' Queries go to the V1.5 store, not the legacy one. Counts come back as 64-bit integers, so
    ''' callers compare them with Long literals.
    ''' </summary>
    Private Shared Function Sql(consulta As String) As DataTable
        Return V15DataServiceFactory.GetService().ExecuteQuery(consulta)
    End Function

    Private Shared Function Valor(consulta As String) As Object
        Dim t = Sql(consulta)
        ' Returns Nothing when there are no rows, and otherwise the first column of the first row.
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ' Entra por el dialogo de sesion abierto (modal): elige el usuario y prueba cada clave en orden (PIN por el
    ' teclado, o contrasena), guardando el aviso que deja cada intento.
    Private Shared Function ConducirLogin(nombre As String, claves As String(), avisos As List(Of String), porPin As Boolean) As Timer
        ' paso counts the keys already submitted. Once it passes claves.Length, every later tick
        ' does nothing.
        Dim paso As Integer = 0
        ' After this deadline the login dialog itself is cancelled, so Arrancar's wait fails with
        ' its messages instead of hanging.
        Dim limite = DateTime.Now.AddSeconds(40)
        Dim t As New Timer With {.Interval = 100}
        ' The handler runs on the UI thread every 100 ms while the modal dialog pumps messages. It
        ' sends at most one key per tick.
        AddHandler t.Tick, Sub()
                               ' Ningun otro modal ni un dialogo que no cede dejan colgada la prueba.
                               For Each otro In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso (DateTime.Now > limite OrElse TypeOf f IsNot FrmCambioUsuarioV15)).ToList()
                                   avisos.Add(otro.Text)
                                   otro.DialogResult = If(TypeOf otro Is FrmCambioUsuarioV15, DialogResult.Cancel, DialogResult.Yes)
                               Next
                               Dim dlg = Application.OpenForms.OfType(Of FrmCambioUsuarioV15).FirstOrDefault()
                               ' Nothing to do until the dialog is open, or once all keys have
                               ' been tried and their messages collected.
                               If dlg Is Nothing OrElse paso > claves.Length Then Return
                               Dim estado = Campo(Of Label)(dlg, "_lblEstado")
                               ' From the second submission on, the tick first waits while
                               ' validation is still running. It then records the status text left
                               ' by the previous key.
                               If paso > 0 Then
                                   If estado.Text = "Validando..." Then Return
                                   avisos.Add(estado.Text)
                               End If
                               ' Worked case with {"0000", "1234"}: tick 1 submits 0000, tick 2
                               ' records "Contraseña incorrecta." and submits 1234. If 1234
                               ' succeeds the dialog closes and the null check stops further work.
                               ' Otherwise the next tick records its message and moves paso past
                               ' the end.
                               If paso = claves.Length Then paso += 1 : Return
                               Dim cmb = Campo(Of ComboBox)(dlg, "_cmbUsuarios")
                               ' The user is chosen by the prefix of its display text. FindIndex
                               ' gives -1 when nothing matches, which leaves the combo with no
                               ' selection.
                               cmb.SelectedIndex = cmb.Items.Cast(Of Object).ToList().FindIndex(Function(i) i.ToString().StartsWith(nombre))
                               Dim clave = claves(paso)
                               paso += 1
                               ' PIN mode types each digit on the on-screen keypad and then
                               ' presses OK.
                               If porPin Then
                                   For Each digito As Char In clave
                                       Boton(dlg, digito.ToString()).PerformClick()
                                   Next
                                   Boton(dlg, "OK").PerformClick()
                               Else
                                   ' Password mode switches the dialog into password entry only if
                                   ' it isn't there already, because AlternarModo toggles.
                                   If Not Campo(Of Boolean)(dlg, "_modoPassword") Then Llamar(dlg, "AlternarModo")
                                   Campo(Of TextBox)(dlg, "_txtPassword").Text = clave
                                   Boton(dlg, "Entrar").PerformClick()
                               End If
                           End Sub
        ' The timer must already run before the shell is shown, since the modal login dialog only
        ' moves forward through these ticks.
        t.Start()
        Return t
    End Function

    ' Un arranque directo de V1.5 (como lo deja Carga_Incial): sesion por el dialogo y luego el inicio (el plano).
    Private Shared Function Arrancar(nombre As String, claves As String(), Optional porPin As Boolean = False) As List(Of String)
        V15DataServiceFactory.Reset()
        DirectBootV15 = True
        ' The dialogs in this boot are answered by the timer above rather than by a preset Entorno
        ' response.
        Entorno.RespuestaDialogos = DialogResult.None
        Dim avisos As New List(Of String)
        Dim conductor = ConducirLogin(nombre, claves, avisos, porPin)
        Dim shell As New VentanaPrincipalV15()
        Try
            shell.Show()
            ' The failure message joins the recorded login messages and Entorno.Dialogos, so a
            ' boot that never reaches the plan explains why.
            Assert.True(Esperar(Function() Controles(shell).OfType(Of FrmPlanoSalonV15).Any(), 30), String.Join(vbLf, avisos.Concat(Entorno.Dialogos)))
        Finally
            ' Stopping the timer before closing keeps it from clicking on forms from a later step.
            conductor.Stop()
            shell.Close() : shell.Dispose()
            DirectBootV15 = False
        End Try
        ' Index 0 is the message left by the first key, which the callers make a wrong one.
        Return avisos
    End Function

    <Fact>
    Public Sub Primer_arranque_migra_el_legado_y_pide_sesion_luego_entra_por_PIN()
        Preparar()
        Try
            ' Ana's legacy password is 1234, so 0000 is refused first.
            Assert.Equal("Contraseña incorrecta.", Arrancar("Ana", {"0000", "1234"})(0))
            Assert.Equal("Ana", Usuario)
            ' Two legacy products gave two products, and the two assigned ingredients gave two
            ' recipe rows.
            Assert.Equal(2L, Valor("SELECT COUNT(*) FROM productos"))
            Assert.Equal(2L, Valor("SELECT COUNT(*) FROM recetas"))
            ' Los PIN llegan de los colaboradores del Panel; el siguiente arranque no vuelve a migrar encima.
            Dim uuid = Guid.NewGuid().ToString()
            ' The PIN is hashed with the same HashPin the dialog uses, with the uuid as its second
            ' input. The row is written straight into V1.5 usuarios.
            V15DataServiceFactory.GetService().ExecuteNonQuery(
                $"UPDATE usuarios SET colaborador_uuid = '{uuid}', pin_hash = '{FrmCambioUsuarioV15.HashPin("4321", uuid)}' WHERE nombre = 'Beto'")
            ' Same pattern by PIN: 1111 is refused, 4321 is accepted, and Beto becomes the session
            ' user.
            Assert.Equal("PIN incorrecto. Intenta de nuevo.", Arrancar("Beto", {"1111", "4321"}, porPin:=True)(0))
            Assert.Equal("Beto", Usuario)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    Private Shared Function Tile(plano As FrmPlanoSalonV15, numero As Integer) As Control
        ' First throws if the plan has no tile with that number, which fails the test right there.
        Return Controles(plano).First(Function(c) TypeOf c.Tag Is SalonMesasService.MesaTile AndAlso CType(c.Tag, SalonMesasService.MesaTile).Numero = numero)
    End Function

    Private Shared Sub ClicMesa(plano As FrmPlanoSalonV15, numero As Integer, Optional boton As MouseButtons = MouseButtons.Left)
        ' Invokes the tile's OnMouseUp directly, with one click at (5, 5). Left click opens the
        ' table and right click opens its menu.
        Disparar(Tile(plano, numero), "OnMouseUp", New MouseEventArgs(boton, 1, 5, 5, 0))
    End Sub

    <Fact>
    Public Sub Pedido_de_mesa_3_va_a_cocina_ocupa_la_mesa_y_se_cobra_dividido()
        Preparar()
        Dim shell As New VentanaPrincipalV15()
        Try
            shell.Show()
            Dim plano = Embebido(Of FrmPlanoSalonV15)(shell)
            ' La comanda sale por la impresora de la seccion de cada producto (sin impresora de orden general).
            Impresora_Orden = ""
            ' With no general order printer, the comanda can only come out through the section
            ' printer of category 70. That printer is also the PDF one.
            V15DataServiceFactory.GetService().ExecuteNonQuery($"INSERT INTO categorias (id, nombre, rol, impresora) VALUES (70, 'Cocina', 'seccion', '{Entorno.ImpresoraPdf}')")
            V15DataServiceFactory.GetService().ExecuteNonQuery("UPDATE productos SET seccion_id = 70")
            ClicMesa(plano, 3)
            Dim venta = Embebido(Of FrmVentaV15)(shell)
            Assert.Equal(3, venta.MesaNumero)
            ' Hamburguesa x2 por el buscador; Gaseosa con doble clic en su tarjeta.
            Dim buscar = Campo(Of TextBox)(venta, "TxtBuscar")
            buscar.Text = "Hambur"
            ' The search text is confirmed with Enter, the quantity is set to 2, and a second
            ' Enter handler adds the line.
            Llamar(venta, "TxtBuscar_KeyDown", buscar, New KeyEventArgs(Keys.Enter))
            Campo(Of NumericUpDown)(venta, "NudCantidad").Value = 2
            Llamar(venta, "Cinta_KeyDown", buscar, New KeyEventArgs(Keys.Enter))
            buscar.Text = ""
            AgregarConTarjeta(venta, "Gaseosa")

            ' The timestamp is taken before the click, so only what this comanda printed is read.
            Dim desde = DateTime.Now
            Campo(Of Button)(venta, "BtnComandaOrden").PerformClick()
            Dim comanda = String.Join(vbLf, Entorno.Impresos(desde))
            Assert.Contains("Orden Mesa: 3", comanda)
            Assert.Contains("2 x Hamburguesa", comanda)
            Assert.Contains("1 x Gaseosa", comanda)

            Boton(venta, "Cancelar").PerformClick()
            plano = Embebido(Of FrmPlanoSalonV15)(shell)
            Dim mesa3 = CType(Tile(plano, 3).Tag, SalonMesasService.MesaTile)
            ' 2 × 15000 + 4000 = 34000. The cancelled sale screen leaves the table occupied with
            ' that total.
            Assert.Equal({"ocupada", "34000"}, {mesa3.Estado, mesa3.Total.ToString("0")})
            ' The tile shows the same total in the "$ #,##0" format.
            Assert.Contains(Format(34000D, "$ #,##0"), Controles(Tile(plano, 3)).Select(Function(c) c.Text))

            ClicMesa(plano, 3)
            venta = Embebido(Of FrmVentaV15)(shell)
            Dim metodo = Campo(Of ComboBox)(venta, "CmbMetodo")
            metodo.SelectedItem = metodo.Items.OfType(Of VentaV15Service.MetodoPago).First(Function(m) m.Tipo = "multiple")
            ' 20000 + 14000 = 34000 matches the total, so the split is accepted. The split test
            ' uses 10000 + 4000 against 15000.
            Campo(Of TextBox)(venta, "TxtMultiEfectivo").Text = "20000"
            Campo(Of TextBox)(venta, "TxtMultiTransfer").Text = "14000"
            Boton(venta, "Confirmar venta   F2").PerformClick()
            ' Waits for the shell to show the plan again after the sale is confirmed.
            Embebido(Of FrmPlanoSalonV15)(shell)

            Assert.Equal("libre", Valor("SELECT estado FROM salon_mesas WHERE numero = 3"))
            Assert.Equal("cobrada", Valor("SELECT estado FROM comanda_log WHERE mesa_numero = 3"))
            Dim v = Sql("SELECT id, total, medio_pago, mesa_numero FROM ventas").Rows
            Assert.Equal(1, v.Count)
            Assert.Equal({34000D, 3D}, {CDec(v(0)("total")), CDec(v(0)("mesa_numero"))})
            ' Two detail lines, one per product, not one per unit.
            Assert.Equal(2L, Valor("SELECT COUNT(*) FROM venta_detalle WHERE venta_id = " & v(0)("id").ToString()))
            ' Ordering by medio makes the concatenated string deterministic.
            Assert.Equal("Efectivo=20000;Transferencia=14000", Valor("SELECT group_concat(medio || '=' || CAST(monto AS INTEGER), ';') FROM (SELECT medio, monto FROM venta_pagos ORDER BY medio)"))
            ' Stock after the recipe: Pan 50 − 2×1 = 48, Carne 40 − 2×2 = 36. Gaseosa has no
            ' recipe and takes nothing.
            Assert.Equal("Carne=36;Pan=48", Valor("SELECT group_concat(nombre || '=' || CAST(inventario AS INTEGER), ';') FROM (SELECT nombre, inventario FROM insumos ORDER BY nombre)"))
        Finally
            shell.Close() : shell.Dispose()
            Entorno.Cerrar()
        End Try
    End Sub

    ' Abre el menu contextual de la mesa (clic derecho) y elige la opcion que empieza por "opcion".
    Private Shared Sub MenuMesa(plano As FrmPlanoSalonV15, numero As Integer, opcion As String)
        ClicMesa(plano, numero, MouseButtons.Right)
        ' Reads ToolStripManager's non-public static "toolstrips" list of weak references by
        ' reflection. That ties the test to that internal field name.
        Dim barras = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IEnumerable)
        ' The last visible ContextMenuStrip is taken to be the one the right click just opened.
        Dim menu = barras.Cast(Of WeakReference).Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Last(Function(m) m IsNot Nothing AndAlso m.Visible)
        menu.Items.Cast(Of ToolStripItem).First(Function(i) i.Text.StartsWith(opcion)).PerformClick()
        menu.Close()
        ' The condition never holds, so this only waits out the timeout, giving the chosen action
        ' and its dialogs time to finish.
        Esperar(Function() False, 1)
    End Sub

    Private Shared Function Mesas(plano As FrmPlanoSalonV15) As List(Of SalonMesasService.MesaTile)
        ' One table can show up on more than one control, so tiles are grouped by number and one
        ' is kept per table.
        Return Controles(plano).Select(Function(c) TryCast(c.Tag, SalonMesasService.MesaTile)).Where(Function(m) m IsNot Nothing).
            GroupBy(Function(m) m.Numero).Select(Function(g) g.First()).ToList()
    End Function

    Private Shared Sub AgregarConTarjeta(venta As FrmVentaV15, nombre As String)
        Dim tarjeta = Controles(venta).First(Function(c) TypeOf c.Tag Is VentaV15Service.ProductoItem AndAlso CType(c.Tag, VentaV15Service.ProductoItem).Nombre = nombre)
        ' Fires click and then double click in that order, as a real double click would.
        Disparar(tarjeta, "OnClick", EventArgs.Empty)
        Disparar(tarjeta, "OnDoubleClick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub Plano_muestra_las_mesas_de_la_configuracion_y_reserva_cobra_y_libera()
        Preparar()
        Dim shell As New VentanaPrincipalV15()
        Dim respuestas As Timer = Nothing
        Try
            shell.Show()
            Embebido(Of FrmPlanoSalonV15)(shell)
            Campo(Of Button)(shell, "BtnConfigDesarrollo").PerformClick()
            Dim cfg = Embebido(Of FrmConfigDesarrolloV15)(shell)
            ' Eight tables are saved. Going back Home rebuilds the plan, which must then show
            ' exactly 1 to 8.
            Campo(Of NumericUpDown)(cfg, "NudCantidadMesas").Value = 8
            Campo(Of Button)(cfg, "BtnGuardar").PerformClick()
            Campo(Of Button)(shell, "BtnHome").PerformClick()
            Dim plano = Embebido(Of FrmPlanoSalonV15)(shell)
            Assert.Equal(Enumerable.Range(1, 8), Mesas(plano).Select(Function(m) m.Numero))

            ' The answers are handed out in order, first the time and then the name, and end up in
            ' ReservaHora and ReservaNombre.
            respuestas = Responder("8:30 pm", "Flia. Perez")
            MenuMesa(plano, 5, "Reservar")
            Dim m5 = Mesas(plano).First(Function(m) m.Numero = 5)
            Assert.Equal({"reservada", "8:30 pm", "Flia. Perez"}, {m5.Estado, m5.ReservaHora, m5.ReservaNombre})

            ' Abrir la mesa 2: el pedido guardado la ocupa; luego por cobrar y liberar (confirmado).
            ClicMesa(plano, 2)
            Dim venta = Embebido(Of FrmVentaV15)(shell)
            AgregarConTarjeta(venta, "Gaseosa")
            Boton(venta, "Cancelar").PerformClick()
            plano = Embebido(Of FrmPlanoSalonV15)(shell)
            Assert.Equal("ocupada", Mesas(plano).First(Function(m) m.Numero = 2).Estado)
            ' Menu options are matched by prefix. They move an occupied table to por_cobrar and
            ' then to libre.
            MenuMesa(plano, 2, "Marcar")
            Assert.Equal("por_cobrar", Mesas(plano).First(Function(m) m.Numero = 2).Estado)
            MenuMesa(plano, 2, "Liberar")
            Assert.Equal("libre", Mesas(plano).First(Function(m) m.Numero = 2).Estado)
            MenuMesa(plano, 5, "Cancelar reserva")
            ' The cancelled reservation is checked in the database rather than on the tile.
            Assert.Equal("libre", Valor("SELECT estado FROM salon_mesas WHERE numero = 5"))
        Finally
            If respuestas IsNot Nothing Then respuestas.Stop()
            ' Puts back the OK default that the other tests rely on.
            Entorno.RespuestaDialogos = DialogResult.OK
            shell.Close() : shell.Dispose()
            Entorno.Cerrar()
        End Try
    End Sub

    ' Venta de caja suelta (sin shell), con la base V1.5 ya poblada desde el legado.
    Private Shared Function AbrirCaja() As FrmVentaV15
        ' The first GetService after Preparar happens here, before the form exists. The cart then
        ' holds one Hamburguesa at 15000.
        V15DataServiceFactory.GetService()
        Dim venta As New FrmVentaV15()
        venta.Show()
        AgregarConTarjeta(venta, "Hamburguesa")
        Return venta
    End Function

    Private Shared Sub ElegirMetodo(venta As FrmVentaV15, tipo As String)
        Dim metodo = Campo(Of ComboBox)(venta, "CmbMetodo")
        ' First throws if the combo offers no payment method of that type.
        metodo.SelectedItem = metodo.Items.OfType(Of VentaV15Service.MetodoPago).First(Function(m) m.Tipo = tipo)
    End Sub

    <Fact>
    Public Sub Credito_sin_cliente_se_rechaza_y_con_cliente_queda_como_deuda()
        Preparar()
        Dim venta As FrmVentaV15 = Nothing
        Try
            venta = AbrirCaja()
            ElegirMetodo(venta, "credito")
            ' A credit sale with no client shows a warning and writes no sale.
            Boton(venta, "Confirmar venta   F2").PerformClick()
            Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("selecciona el cliente"))
            Assert.Equal(0L, Valor("SELECT COUNT(*) FROM ventas"))

            V15DataServiceFactory.GetService().ExecuteNonQuery("INSERT INTO clientes (nombre, telefono) VALUES ('Carla', '3001234567')")
            Dim telefono = Campo(Of TextBox)(venta, "TxtTelefono")
            telefono.Text = "3001234567"
            ' The client is looked up by phone, so the second confirm has a client to charge.
            Llamar(venta, "BuscarClientePorTelefonoVenta")
            Boton(venta, "Confirmar venta   F2").PerformClick()
            Dim v = Sql("SELECT estado, total, cliente_id, (SELECT COUNT(*) FROM venta_pagos) AS pagos FROM ventas").Rows
            Assert.Equal(1, v.Count)
            ' A credit sale stores no payment rows. The full 15000 stays pending in the client's
            ' credit view.
            Assert.Equal({"Credito", "15000", "0"}, {CStr(v(0)("estado")), CDec(v(0)("total")).ToString("0"), v(0)("pagos").ToString()})
            Assert.Equal(15000D, CDec(Valor("SELECT saldo_pendiente FROM cliente_credito_view WHERE nombre = 'Carla'")))
        Finally
            If venta IsNot Nothing Then venta.Close()
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Pago_dividido_que_no_cuadra_se_rechaza_sin_registrar()
        Preparar()
        Dim venta As FrmVentaV15 = Nothing
        Try
            venta = AbrirCaja()
            ElegirMetodo(venta, "multiple")
            Campo(Of TextBox)(venta, "TxtMultiEfectivo").Text = "10000"
            ' 10000 + 4000 = 14000 does not cover the 15000 Hamburguesa, so nothing is recorded.
            Campo(Of TextBox)(venta, "TxtMultiTransfer").Text = "4000"
            Boton(venta, "Confirmar venta   F2").PerformClick()
            Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("El split no cuadra"))
            Assert.Equal(0L, Valor("SELECT COUNT(*) FROM ventas"))
        Finally
            If venta IsNot Nothing Then venta.Close()
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Niveles_de_precio_de_la_configuracion_V15_llegan_al_POS()
        Preparar()
        ' Modo_Instalador is switched only for this test and set back to "CM" in the Finally.
        Modo_Instalador = "TD"
        Dim venta As FrmVentaV15 = Nothing
        Try
            V15DataServiceFactory.GetService()
            Using cfg As New FrmConfigDesarrolloV15()
                cfg.Show()
                Campo(Of CheckBox)(cfg, "ChkPreciosMultiples").Checked = True
                ' Two price levels make the level combo visible on the POS.
                Campo(Of NumericUpDown)(cfg, "NudCantidadPrecios").Value = 2
                Campo(Of Button)(cfg, "BtnGuardar").PerformClick()
            End Using
            venta = New FrmVentaV15()
            venta.Show()
            Dim nivel = Campo(Of ComboBox)(venta, "CmbNivel")
            Assert.True(nivel.Visible)
            ' Index 1 is the second level, so code 770001 is charged at Precio_2 = 17000.
            nivel.SelectedIndex = 1
            Dim barras = Campo(Of TextBox)(venta, "TxtBarcode")
            barras.Text = "770001"
            Llamar(venta, "TxtBarcode_KeyDown", barras, New KeyEventArgs(Keys.Enter))
            Assert.Equal("$ 17.000", Campo(Of Label)(venta, "LblTotalVal").Text)
        Finally
            If venta IsNot Nothing Then venta.Close()
            Modo_Instalador = "CM"
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Eliminar_un_pedido_ya_enviado_a_cocina_exige_motivo_y_libera_la_mesa()
        Preparar()
        Dim venta As FrmVentaV15 = Nothing
        Dim respuestas As Timer = Nothing
        Try
            ' The tables have to exist before the sale form is opened for table 4.
            SalonMesasService.EnsureMesas()
            venta = New FrmVentaV15(4)
            venta.Show()
            AgregarConTarjeta(venta, "Gaseosa")
            ' Sending the order to the kitchen is what marks table 4 as occupied.
            Campo(Of Button)(venta, "BtnComandaOrden").PerformClick()
            Assert.Equal("ocupada", Valor("SELECT estado FROM salon_mesas WHERE numero = 4"))
            ' The answers go out in order. The first delete gets "abc" and leaves the order open
            ' with its one item. The second gets "se fue el cliente" and goes through.
            respuestas = Responder("abc", "se fue el cliente")
            Boton(venta, "Eliminar todo").PerformClick()
            Assert.Equal("abierta", Valor("SELECT estado FROM comanda_log WHERE mesa_numero = 4"))
            Assert.Equal("Ítems: 1", Campo(Of Label)(venta, "LblItems").Text)
            Boton(venta, "Eliminar todo").PerformClick()
            Assert.Equal({"eliminada", "se fue el cliente"}, Sql("SELECT estado, eliminado_motivo FROM comanda_log WHERE mesa_numero = 4").Rows(0).ItemArray.Cast(Of String))
            ' Deleting frees the table and cancels its pedido.
            Assert.Equal({"libre", "cancelado"}, {Valor("SELECT estado FROM salon_mesas WHERE numero = 4"), Valor("SELECT estado FROM pedidos WHERE mesa_numero = 4")})
        Finally
            If respuestas IsNot Nothing Then respuestas.Stop()
            Entorno.RespuestaDialogos = DialogResult.OK
            If venta IsNot Nothing Then venta.Close()
            Entorno.Cerrar()
        End Try
    End Sub

End Class
