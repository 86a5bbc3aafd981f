Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection
Imports Newtonsoft.Json.Linq

' V1.5: gestion (usuarios, clientes, categorias, capacitacion, notificaciones), financiero (egresos, ingresos,
' creditos, rubros, arqueo), pedidos desde el panel y configuracion.
Public Class V15GestionTests
    Implements IDisposable

    ''' <summary>
    ''' Negocio writes this address as API_Url_Produccion, and the connection test types the same
    ''' address into its field.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1:5258"

    Private Shared Sub Preparar()
        ' _dia is shared and the arqueo test moves it to the working day, so it is set back to the
        ' calendar day here before any date is built.
        _dia = Date.Today
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        ' The data service is obtained right after the reset and before any test inserts rows
        ' through Sql.
        V15DataServiceFactory.GetService()
        ' Confirmations are answered Yes unless a test sets another answer.
        Entorno.RespuestaDialogos = DialogResult.Yes
        Usuario = "Ana"
    End Sub

    ''' <summary>
    ''' xUnit disposes the instance after each test, so Entorno.Limpiar runs even when a test fails.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ' Un reinicio del programa: los formularios se cierran y el servicio de datos se abre de nuevo.
    Private Shared Sub Reiniciar()
        ' The list is copied first because disposing a form removes it from Application.OpenForms,
        ' and that would break enumeration of the live collection.
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        ' After the reset, the next form gets a new data service, so what it shows must come from
        ' the database and not from memory.
        V15DataServiceFactory.Reset()
    End Sub

    ' Como lo abre el shell: embebido en una ventana, sin borde y del tamano que tiene alli.
    Private Shared Function Forma(Of T As Form)(f As T) As T
        ' The host window always has the same 1366 × 768 size, so layouts that depend on the
        ' available space behave the same in every run.
        Dim ventana As New Form With {.Size = New Size(1366, 768)}
        ' WinForms allows a Form to be added as a child control only when TopLevel is False.
        f.TopLevel = False
        f.FormBorderStyle = FormBorderStyle.None
        f.Dock = DockStyle.Fill
        ventana.Controls.Add(f)
        ventana.Show()
        f.Show()
        ' Pumping messages, forcing layout and pumping again lets Load and the layout handlers run
        ' before the test reads any control.
        Application.DoEvents()
        f.PerformLayout()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Reads the named column of each row as text; a wrong column name throws.
    ''' </summary>
    Private Shared Function Columna(g As DataGridView, nombre As String) As String()
        Return g.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(nombre).Value)).ToArray()
    End Function

    ''' <summary>
    ''' Returns the chain of parents, nearest first, and an empty list for a control with no parent;
    ''' it is used to find the TabPage that holds a control.
    ''' </summary>
    Private Shared Function Padres(c As Control) As IEnumerable(Of Control)
        Return If(c.Parent Is Nothing, {}, {c.Parent}.Concat(Padres(c.Parent)))
    End Function

    ' Un usuario nuevo con su rol y un permiso quitado queda tras reiniciar; se edita y se borra.
    <Fact>
    Public Sub Usuarios_crea_edita_y_borra_y_la_clave_debe_coincidir()
        Preparar()
        Dim frm = Forma(New FrmUsuariosV15())
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "TxtNombre").Text = "pedro"
        Campo(Of ComboBox)(frm, "CmbRol").SelectedItem = "Caja"
        Campo(Of TextBox)(frm, "TxtPwdNueva").Text = "4321"
        ' The confirmation differs by one digit, so the save must be refused and nothing written.
        Campo(Of TextBox)(frm, "TxtPwdConfirmar").Text = "4322"
        Clic(frm, "OnGuardarClick")
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no coincide"))
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM usuarios"))
        Campo(Of TextBox)(frm, "TxtPwdConfirmar").Text = "4321"
        ' The permission checkboxes sit in a private dictionary keyed by permission column name;
        ' unchecking Visualizar_Arqueo must store No for that column.
        Campo(Of Dictionary(Of String, CheckBox))(frm, "_permChecks")("Visualizar_Arqueo").Checked = False
        Clic(frm, "OnGuardarClick")
        Reiniciar()
        frm = Forma(New FrmUsuariosV15())
        ' The name typed in lowercase comes back capitalized after the restart.
        Assert.Equal({"Pedro"}, Columna(Grilla(frm), "Nombre"))
        Dim u = Sql("SELECT rol, activo, Visualizar_Arqueo, Visualizar_Totales, contraseña FROM usuarios").Rows(0)
        ' Checks the role, the active flag and two permission columns: the unchecked one is No and
        ' the untouched one is Si.
        Assert.Equal({"Caja", "Si", "No", "Si"}, u.ItemArray.Take(4).Select(Function(x) Convert.ToString(x)).ToArray())
        ' The stored password differs from the typed one but verifies through PasswordHasher, so
        ' only a hash is kept.
        Assert.True(CStr(u(4)) <> "4321" AndAlso PasswordHasher.VerifyPassword("4321", CStr(u(4))))
        Seleccionar(frm, "Nombre", "Pedro")
        ' As in the other forms here, the first Guardar after selecting a row is followed by edits
        ' and then a second Guardar that stores them.
        Clic(frm, "OnGuardarClick")
        Campo(Of ComboBox)(frm, "CmbEstado").SelectedItem = "Inactivo"
        Campo(Of TextBox)(frm, "TxtPwdNueva").Text = "8765"
        Campo(Of TextBox)(frm, "TxtPwdConfirmar").Text = "8765"
        Clic(frm, "OnGuardarClick")
        ' An inactive user is stored with activo set to No.
        Assert.Equal("No", Valor("SELECT activo FROM usuarios"))
        Dim nueva = CStr(Valor("SELECT contraseña FROM usuarios"))
        Assert.True(nueva <> "8765" AndAlso PasswordHasher.VerifyPassword("8765", nueva))
        Seleccionar(frm, "Nombre", "Pedro")
        Clic(frm, "OnEliminarClick")
        ' Deleting a user removes the row, whereas clients and categories below are only
        ' deactivated.
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM usuarios"))
        Assert.Empty(Grilla(frm).Rows)
    End Sub

    ' El cliente nuevo queda tras reiniciar, el duplicado se rechaza, el POS lo elige y borrarlo lo oculta.
    <Fact>
    Public Sub Clientes_crea_rechaza_duplicado_se_elige_para_la_venta_y_se_borra()
        Preparar()
        Dim frm = Forma(New FrmClientesV15())
        ' The same client is entered twice, and the second save must be refused as a duplicate of
        ' an active client.
        For vez = 1 To 2
            Clic(frm, "OnNuevoClick")
            Campo(Of TextBox)(frm, "TxtNombre").Text = "maria lopez"
            Campo(Of TextBox)(frm, "TxtTelefono").Text = "3001234567"
            Clic(frm, "OnGuardarClick")
        Next
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Ya existe un cliente activo"))
        Assert.Equal(1L, Valor("SELECT COUNT(*) FROM clientes"))
        Clic(frm, "OnCancelarClick")
        Reiniciar()
        ' The True argument opens the form as a picker that returns the chosen client.
        Dim dlg As New FrmClientesV15(True)
        Dim elegido As VentaV15Service.ClienteItem = Nothing
        ' The hook runs when the picker is shown modally; it selects the client and adds it to the
        ' sale, and the dialog must then end with OK.
        Entorno.AlMostrar("FrmClientesV15") = Sub(f)
                                                   Seleccionar(f, "Nombre", "Maria Lopez")
                                                   Clic(f, "OnAgregarAVentaClick")
                                               End Sub
        Assert.Equal(DialogResult.OK, dlg.ShowDialog())
        ' The name typed in lowercase is returned capitalized, together with its phone.
        Assert.Equal({"Maria Lopez", "3001234567"}, {dlg.ClienteSeleccionado.Nombre, dlg.ClienteSeleccionado.Telefono})
        frm = Forma(New FrmClientesV15())
        Seleccionar(frm, "Nombre", "Maria Lopez")
        Clic(frm, "OnGuardarClick")
        Campo(Of TextBox)(frm, "TxtDireccion").Text = "calle 5"
        Clic(frm, "OnGuardarClick")
        ' The address is also stored capitalized.
        Assert.Equal("Calle 5", Valor("SELECT direccion FROM clientes"))
        Seleccionar(frm, "Nombre", "Maria Lopez")
        Clic(frm, "OnEliminarClick")
        ' Deleting a client only sets activo to 0, and the grid then stops listing it.
        Assert.Equal(0L, Valor("SELECT activo FROM clientes"))
        Assert.Empty(Grilla(frm).Rows)
    End Sub

    ' Una seccion pide impresora; un grupo nuevo queda tras reiniciar, se renombra y al borrarlo se suelta de sus insumos.
    <Fact>
    Public Sub Categorias_seccion_pide_impresora_y_el_grupo_borrado_se_suelta_de_sus_insumos()
        Preparar()
        Dim frm = Forma(New FrmGestion_CategoriasV15())
        Clic(frm, "OnNuevoClick")
        ' On the first tab, a record named without a printer cannot be saved.
        Campo(Of TextBox)(frm, "_txtNombre").Text = "Cocina"
        Clic(frm, "OnGuardarClick")
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("La impresora es obligatoria"))
        Clic(frm, "OnCancelarClick")
        ' Tab index 2 lists groups, as the query below for rol = 'grupo' confirms; DoEvents lets
        ' the tab change reload the grid.
        Campo(Of TabControl)(frm, "_tabRoles").SelectedIndex = 2
        Application.DoEvents()
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "_txtNombre").Text = "Secos"
        Clic(frm, "OnGuardarClick")
        Dim id = CLng(Valor("SELECT id FROM categorias WHERE nombre = 'Secos' AND rol = 'grupo' AND activo = 1"))
        ' An insumo is tied to the new group to check what happens to it when the group is
        ' deleted.
        Sql($"INSERT INTO insumos (nombre, grupo_id) VALUES ('Harina', {id})")
        Reiniciar()
        frm = Forma(New FrmGestion_CategoriasV15())
        Campo(Of TabControl)(frm, "_tabRoles").SelectedIndex = 2
        Application.DoEvents()
        Assert.Contains("Secos", Columna(Grilla(frm), "Nombre"))
        Seleccionar(frm, "Nombre", "Secos")
        Clic(frm, "OnGuardarClick")
        Campo(Of TextBox)(frm, "_txtNombre").Text = "Secos y granos"
        Clic(frm, "OnGuardarClick")
        Assert.Equal("Secos y granos", Valor($"SELECT nombre FROM categorias WHERE id = {id}"))
        Seleccionar(frm, "Nombre", "Secos y granos")
        Clic(frm, "OnEliminarClick")
        ' The group is only deactivated, not removed.
        Assert.Equal(0L, Valor($"SELECT activo FROM categorias WHERE id = {id}"))
        ' The insumo's grupo_id becomes NULL, so it no longer points to the deleted group.
        Assert.IsType(Of DBNull)(Valor("SELECT grupo_id FROM insumos"))
    End Sub

    ' Un rubro nuevo queda tras reiniciar, se edita su tipo y se borra.
    <Fact>
    Public Sub Rubros_crea_edita_y_borra()
        Preparar()
        Dim frm = Forma(New FrmRubrosV15())
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "TxtConcepto").Text = "servicios publicos"
        ' The combo's Text is set directly instead of selecting an item.
        Campo(Of ComboBox)(frm, "CmbTipo").Text = "Fijo"
        Clic(frm, "OnGuardarClick")
        Reiniciar()
        frm = Forma(New FrmRubrosV15())
        ' The concept is stored in title case.
        Assert.Equal({"Servicios Publicos"}, Columna(Grilla(frm), "Concepto"))
        Seleccionar(frm, "Concepto", "Servicios Publicos")
        Clic(frm, "OnGuardarClick")
        Campo(Of ComboBox)(frm, "CmbTipo").Text = "Variable"
        Clic(frm, "OnGuardarClick")
        Assert.Equal("Variable", Valor("SELECT tipo FROM rubros_egreso"))
        Seleccionar(frm, "Concepto", "Servicios Publicos")
        Clic(frm, "OnEliminarClick")
        ' Deleting a rubro removes its row.
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM rubros_egreso"))
    End Sub

    ''' <summary>
    ''' Builds a one-row table with ID, Nombre and Rol columns; tests assign it to Usuario_Permisos
    ''' so the forms see that role. The id defaults to 1.
    ''' </summary>
    Private Shared Function Permisos(rol As String, Optional id As Integer = 1) As DataTable
        Dim t As New DataTable()
        t.Columns.Add("ID", GetType(Integer)) : t.Columns.Add("Nombre") : t.Columns.Add("Rol")
        t.Rows.Add(id, "Ana", rol)
        Return t
    End Function

    ' El dia de los datos: el de calendario, o el dia laboral del arqueo (antes de las 5 AM es el anterior).
    Private Shared _dia As Date = Date.Today

    Private Shared Function Hoy(Optional dias As Integer = 0) As String
        ' Dates are built from _dia plus an offset in days and formatted as yyyy-MM-dd, the text
        ' form the tables store.
        Return _dia.AddDays(dias).ToString("yyyy-MM-dd")
    End Function

    ' El cajero no ve el boton; el propietario abre la bandeja y ve el doble arqueo del dia en su caja.
    <Fact>
    Public Sub Notificaciones_solo_para_el_propietario_muestran_el_arqueo_repetido()
        Preparar()
        ' Two arqueos today in Caja 1 and one yesterday; only today's pair should raise an alert.
        Sql($"INSERT INTO arqueos (fecha, hora, caja, usuario_id) VALUES ('{Hoy()}', '20:00', 'Caja 1', 1), ('{Hoy()}', '21:30', 'Caja 1', 1), ('{Hoy(-1)}', '21:00', 'Caja 1', 1)")
        ' User 1 is the user that must appear in the alert's detail.
        Sql("INSERT INTO usuarios (id, nombre) VALUES (1, 'Ana')")
        ' With the Caja role the notifications button must stay hidden.
        Usuario_Permisos = Permisos("Caja")
        Dim shell As New VentanaPrincipalV15()
        Try
            shell.Show()
            Application.DoEvents()
            Clic(shell, "BtnGestion_Click")
            Dim boton = Campo(Of Button)(shell, "BtnGesNotificaciones")
            Assert.False(boton.Visible)
            Usuario_Permisos = Permisos("Propietario")
            ' The role change shows up only after the header is refreshed, which makes the button
            ' visible.
            Llamar(shell, "ActualizarUsuarioHeader")
            Application.DoEvents()
            Assert.True(boton.Visible)
            ' Cerrado y abierto de nuevo, Notificaciones cabe entera en el panel.
            Clic(shell, "BtnGestion_Click") : Clic(shell, "BtnGestion_Click")
            ' After the submenu collapses and expands again, the button's bottom edge must lie
            ' within the panel's height.
            Assert.InRange(boton.Bottom, 1, Campo(Of Panel)(shell, "PanelSubGestion").Height)
            Clic(shell, "BtnGesNotificaciones_Click")
            ' The notifications form opens embedded, so it is found among the shell's controls and
            ' not in OpenForms.
            Dim frm = Controles(shell).OfType(Of FrmNotificacionesV15).First()
            ' The grid can fill after the click returns, so the wait ends only once it has rows
            ' and is visible.
            Assert.True(Esperar(Function() Grilla(frm).Rows.Count > 0 AndAlso Grilla(frm).Visible, 15))
            ' Two arqueos in Caja 1 today give exactly one alert; yesterday's arqueo is left out.
            Assert.Equal({"2 arqueos en Caja 1"}, Columna(Grilla(frm), "Alerta"))
            Assert.Contains("Ana", Columna(Grilla(frm), "Detalle")(0))
        Finally
            shell.Close() : shell.Dispose()
            ' Usuario_Permisos is global, so it is cleared even when an assertion fails.
            Usuario_Permisos = Nothing
        End Try
    End Sub

    ' Un egreso de caja abre el cajon, lleva dos items que cuadran, queda tras reiniciar, se edita y se borra.
    <Fact>
    Public Sub Egresos_de_caja_abren_el_cajon_llevan_items_y_se_editan_y_borran()
        Preparar()
        ' Printing goes to the PDF printer so that Entorno.Impresos can count what was printed.
        Impresora_Factura = Entorno.ImpresoraPdf
        Sql("INSERT INTO rubros_egreso (nombre, tipo) VALUES ('Plaza', 'Variable')")
        Dim frm = Forma(New FrmEgresosV15())
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "TxtTotal").Text = "30000"
        Clic(frm, "OnGuardarClick")
        ' A total without a concept must be refused.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Ingrese el concepto"))
        Campo(Of ComboBox)(frm, "CmbConcepto").Text = "Plaza"
        Campo(Of ComboBox)(frm, "CmbMetodo").SelectedItem = "Caja"
        ' The time is taken before saving so only prints from this save are counted.
        Dim desde = DateTime.Now
        Clic(frm, "OnGuardarClick")
        ' Saving an expense paid from Caja must produce exactly one print.
        Assert.Single(Entorno.Impresos(desde))
        Dim e = Sql("SELECT id, concepto, total, metodo_pago, fecha FROM egresos").Rows(0)
        Assert.Equal({"Plaza", "30000", "Caja", Hoy()}, {e("concepto"), e("total"), e("metodo_pago"), e("fecha")}.Select(Function(x) Convert.ToString(x)).ToArray())
        ' Items: 2 x 10000 + 1 x 10000 cuadran con el total.
        Seleccionar(frm, "concepto", "Plaza")
        Clic(frm, "OnGuardarClick")
        ' The items grid is bound to a private BindingList; the test edits the entries directly
        ' and then raises the end-edit handler.
        Dim items = Campo(Of System.ComponentModel.BindingList(Of EgresoItemDto))(frm, "_items")
        For Each it In {({"Tomate", 2}), ({"Cebolla", 1})}
            Clic(frm, "BtnAgregarItem_Click")
            ' BtnAgregarItem appends an entry, so the new item is at the last index.
            Dim fila = items.Count - 1
            items(fila).Concepto = CStr(it(0)) : items(fila).Cantidad = CInt(it(1)) : items(fila).ValorUnitario = 10000D
            ' Raising CellEndEdit for column 1 of the edited row makes the form recalculate and
            ' store the items.
            Llamar(frm, "DgvItems_CellEndEdit", Nothing, New DataGridViewCellEventArgs(1, fila))
        Next
        ' 2 × 10000 + 1 × 10000 = 30000 equals the total, so the badge must read Cuadra.
        Assert.StartsWith("Cuadra", Campo(Of Label)(frm, "lblBadge").Text)
        ' SUM over the subtotals returns a Double here, hence the comparison with 30000.0.
        Assert.Equal(30000.0, Valor($"SELECT SUM(subtotal) FROM egreso_items WHERE egreso_id = {e("id")}"))
        ' Raising the total to 35000 leaves the items 5000 short, so after the restart the badge
        ' must read Difiere.
        Campo(Of TextBox)(frm, "TxtTotal").Text = "35000"
        Clic(frm, "OnGuardarClick")
        Reiniciar()
        frm = Forma(New FrmEgresosV15())
        ' The total may come back with decimals, so it is formatted without them before comparing.
        Assert.Equal({"35000"}, Columna(Grilla(frm), "total").Select(Function(x) CDec(x).ToString("0")).ToArray())
        Seleccionar(frm, "concepto", "Plaza")
        Assert.StartsWith("Difiere", Campo(Of Label)(frm, "lblBadge").Text)
        Clic(frm, "OnEliminarClick")
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM egresos"))
    End Sub

    ' Una venta en efectivo de hoy por 20000 (con su pago).
    Private Shared Sub VentaEfectivo(total As Integer, Optional estado As String = "Activa", Optional clienteId As Integer = 0, Optional dias As Integer = 0)
        ' numero_factura is one more than the current maximum, worked out inside the same INSERT,
        ' so consecutive calls number 1, 2 and so on. cliente_id is NULL when it is 0, and dias
        ' moves the date away from _dia.
        Sql($"INSERT INTO ventas (fecha, hora, subtotal, total, medio_pago, estado, cliente_id, numero_factura) VALUES ('{Hoy(dias)}', '10:00', {total}, {total}, 'Efectivo', '{estado}', {If(clienteId = 0, "NULL", clienteId.ToString())}, (SELECT COALESCE(MAX(numero_factura), 0) + 1 FROM ventas))")
        ' Only an Activa sale gets a payment row, so credit sales start with no payments.
        If estado = "Activa" Then Sql($"INSERT INTO venta_pagos (venta_id, medio, monto, fecha) VALUES ((SELECT MAX(id) FROM ventas), 'Efectivo', {total}, '{Hoy(dias)}')")
    End Sub

    Private Shared Function Arqueo() As FrmArqueoV15
        Return Forma(New FrmArqueoV15())
    End Function

    Private Shared Function Texto(frm As Form, nombre As String) As String
        Return Campo(Of Label)(frm, nombre).Text
    End Function

    ' Cambiar el medio de pago pide motivo, queda en el historial y el arqueo lo pasa a transferencias; anular y reactivar.
    <Fact>
    Public Sub Ingresos_cambia_el_medio_con_historial_que_llega_al_arqueo_y_anula_y_reactiva()
        Preparar()
        ' One cash sale of 20000, with id 1.
        VentaEfectivo(20000)
        Usuario_Permisos = Permisos("Administrador")
        Dim frm = Forma(New FrmIngresosV15())
        Seleccionar(frm, "id", "1")
        Campo(Of ComboBox)(frm, "CmbMedioPago").SelectedItem = "Transferencia"
        ' Responder supplies the text answers for the prompts that follow.
        Dim r = Responder("ok", "Cliente pago por transferencia")
        Try
            ' The first click leaves the payment as Efectivo; only the second click changes it to
            ' Transferencia.
            Clic(frm, "BtnEditarMetodo_Click")
            Assert.Equal("Efectivo", Valor("SELECT medio FROM venta_pagos"))
            Clic(frm, "BtnEditarMetodo_Click")
            Assert.Equal("Transferencia", Valor("SELECT medio FROM venta_pagos"))
            Dim historial = Campo(Of DataGridView)(frm, "dgvHistorial")
            Assert.Equal(1, historial.Rows.Count)
            ' The single history row must contain the reason that was given.
            Assert.Contains("Cliente pago por transferencia", String.Join("|", historial.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value))))
            Dim arq = Arqueo()
            Campo(Of DateTimePicker)(arq, "_dtpFecha").Value = Date.Today
            ' Today's arqueo counts the 20000 as transfer and not as cash income.
            Assert.Equal(0D, Campo(Of Decimal)(arq, "_tIngresos"))
            Assert.Equal(20000D, Campo(Of Decimal)(arq, "_tTransfer"))
            arq.Dispose()
            Entorno.Dialogos.Clear()
        Finally
            ' This answer feed is stopped before the next one is set up.
            r.Stop()
        End Try
        ' Two answers: the annulment reason and the reactivation reason.
        r = Responder("Devolucion del cliente", "Error al anular la venta")
        Try
            Clic(frm, "BtnAnularVenta_Click")
            Assert.Equal("anulada", Valor("SELECT estado FROM ventas"))
            Clic(frm, "BtnActivarVenta_Click")
            Assert.Equal("Activa", Valor("SELECT estado FROM ventas"))
            ' After reactivation the note still carries the [ANULADA mark.
            Assert.Contains("[ANULADA", CStr(Valor("SELECT nota FROM ventas")))
        Finally
            r.Stop()
            Usuario_Permisos = Nothing
        End Try
        ' Una venta migrada a credito (sin medio ni pagos) anulada y reactivada sigue a credito.
        Sql($"INSERT INTO ventas (fecha, hora, subtotal, total, medio_pago, estado, legacy_access_id) VALUES ('{Hoy()}', '11:00', 30000, 30000, '', 'Credito', 7)")
        frm = Forma(New FrmIngresosV15())
        ' Sale 2 was migrated on credit: it has an empty medio_pago, no payment rows and a legacy
        ' id.
        Seleccionar(frm, "id", "2")
        r = Responder("Credito anulado por error")
        Try
            Clic(frm, "BtnAnularVenta_Click")
            Clic(frm, "BtnActivarVenta_Click")
            ' Reactivation must restore Credito, not Activa.
            Assert.Equal("Credito", Valor("SELECT estado FROM ventas WHERE id = 2"))
        Finally
            r.Stop()
        End Try
    End Sub

    ' Dos facturas a credito de 20000 y 30000; un abono de 25000 paga la primera y abona la segunda (FIFO), otro de
    ' 15000 deja 10000; anular ese abono devuelve el saldo y la factura se anula con su motivo.
    <Fact>
    Public Sub Creditos_abono_en_dos_partes_fifo_y_anulaciones_ajustan_el_saldo()
        Preparar()
        Impresora_Factura = Entorno.ImpresoraPdf
        Sql("INSERT INTO clientes (id, nombre, telefono) VALUES (7, 'Juan Perez', '3100000000')")
        ' Two credit sales for client 7: 20000 two days ago (id 1) and 30000 yesterday (id 2),
        ' both without payment rows.
        VentaEfectivo(20000, "Credito", 7, -2)
        VentaEfectivo(30000, "Credito", 7, -1)
        ' Desde su entrada en el menu (Financiero > Creditos), embebido en el shell.
        Dim shell As New VentanaPrincipalV15()
        shell.Show()
        Application.DoEvents()
        Clic(shell, "BtnFinCreditos_Click")
        ' The credits form is found among the shell's embedded controls.
        Dim frm = Controles(shell).OfType(Of FrmCreditosV15).First()
        Application.DoEvents()
        ' The pending balance is read from the view, so it reflects the abonos the form has
        ' stored.
        Dim saldo = Function() CDec(Valor("SELECT saldo_pendiente FROM cliente_credito_view WHERE cliente_id = 7"))
        Seleccionar(frm, "Nombre", "Juan Perez")
        Dim tabs = Campo(Of TabControl)(frm, "tabDetalle")
        ' The payment tab is the TabPage that contains TxtMonto, found by walking up its parents.
        tabs.SelectedTab = Padres(Campo(Of TextBox)(frm, "TxtMonto")).OfType(Of TabPage).First()
        Application.DoEvents()
        ' 60000 is more than the 50000 owed and must be refused. 25000 pays sale 1's 20000 plus
        ' 5000 of sale 2, and 15000 goes to sale 2, leaving 10000.
        For Each monto In {"60000", "25000", "15000"}
            Campo(Of ComboBox)(frm, "CmbMetodo").SelectedItem = "Efectivo"
            ' Como al teclear: por el ciclo de mensajes (en Mono el relleno de la pestana puede fallar al ajustar su barra).
            frm.BeginInvoke(New Action(Sub() Campo(Of TextBox)(frm, "TxtMonto").Text = monto))
            Application.DoEvents()
            Clic(frm, "BtnRegistrarAbono_Click")
        Next
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("excede el saldo pendiente"))
        Assert.Equal(10000D, saldo())
        ' The abonos in id order: 20000 to sale 1, then 5000 and 15000 to sale 2.
        Assert.Equal("1=20000;2=5000;2=15000", Valor("SELECT group_concat(venta_id || '=' || CAST(monto AS INTEGER), ';') FROM (SELECT venta_id, monto FROM credito_abono ORDER BY id)"))
        Dim abonos = Campo(Of DataGridView)(frm, "dgvAbonosRegistrados")
        Dim r = Responder("Abono mal digitado", "Factura duplicada")
        Try
            ' The 15000 abono is found by its amount; the failure message lists every cell and
            ' dialog.
            Dim ultimo = abonos.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(x) CDec(x.Cells("colMonto").Value) = 15000D)
            Assert.True(ultimo IsNot Nothing, abonos.Rows.Count & " " & String.Join("|", abonos.Rows.Cast(Of DataGridViewRow).SelectMany(Function(x) x.Cells.Cast(Of DataGridViewCell)).Select(Function(c) Convert.ToString(c.Value))) & String.Join(vbLf, Entorno.Dialogos))
            abonos.CurrentCell = ultimo.Cells("colMonto")
            Clic(frm, "BtnAnularAbono_Click")
            ' Annulling it adds 15000 back to the balance: 10000 + 15000 = 25000.
            Assert.Equal(25000D, saldo())
            Seleccionar(frm, "Nombre", "Juan Perez")
            ' With the client selected again, the credit annulment must annul sale 2, the sale
            ' that still has a balance.
            Clic(frm, "BtnAnularCredito_Click")
            Assert.Equal("anulada", Valor("SELECT estado FROM ventas WHERE id = 2"))
        Finally
            r.Stop()
            shell.Close() : shell.Dispose()
        End Try
    End Sub

    ' Saldo inicial sugerido, ventas, abono y egreso del dia; un conteo de 1000 menos da FALTANTE, se guarda, se ve tras
    ' reiniciar y se borra.
    <Fact>
    Public Sub Arqueo_suma_el_dia_marca_faltante_y_se_guarda_ve_y_borra()
        Preparar()
        ' The arqueo day is the working day with a 5 AM cutoff, so before 5 AM every row below
        ' uses the previous date.
        _dia = ArqueoCuadreService.FechaDiaLaboral(Date.Now, 5)
        ' Yesterday's arqueo closed at 100000 with a difference of -2000; the suggested opening
        ' balance checked below is 98000, the sum of the two.
        Sql($"INSERT INTO arqueos (fecha, caja, saldo_final, diferencia) VALUES ('{Hoy(-1)}', 'Caja 1', 100000, -2000)")
        VentaEfectivo(50000)
        Sql("INSERT INTO clientes (id, nombre) VALUES (7, 'Juan')")
        ' Credit sale id 2 of 30000; the next line records a cash abono of 10000 against it.
        VentaEfectivo(30000, "Credito", 7)
        Sql($"INSERT INTO credito_abono (cliente_id, venta_id, monto, metodo_pago, fecha_abono) VALUES (7, 2, 10000, 'Efectivo', '{Hoy()} 12:00:00')")
        ' One 5000 expense paid from Caja and one 900000 expense marked Externo.
        Sql($"INSERT INTO egresos (fecha, hora, concepto, total, metodo_pago) VALUES ('{Hoy()}', '11:00', 'Hielo', 5000, 'Caja'), ('{Hoy()}', '11:00', 'Arriendo', 900000, 'Externo')")
        Dim frm = Arqueo()
        Assert.Equal(98000D, Campo(Of Decimal)(frm, "_saldoInicial"))
        ' Cash income is 60000 (the 50000 sale plus the 10000 abono), cash expenses 5000, credit
        ' 30000 and external expenses 900000.
        Assert.Equal({60000D, 5000D, 30000D, 900000D}, {Campo(Of Decimal)(frm, "_tIngresos"), Campo(Of Decimal)(frm, "_tEgresos"), Campo(Of Decimal)(frm, "_tCreditos"), Campo(Of Decimal)(frm, "_tEgresosExt")})
        ' Count rows are found by the denomination held in their Tag, and the end-edit handler is
        ' raised with the grid as sender so the form recalculates.
        Dim contar = Sub(grilla As String, denom As Integer, cant As Integer)
                         Dim g = Campo(Of DataGridView)(frm, grilla)
                         Dim fila = g.Rows.Cast(Of DataGridViewRow).First(Function(x) CInt(x.Tag) = denom)
                         fila.Cells("cant").Value = cant
                         Llamar(frm, "OnConteoCellEndEdit", g, New DataGridViewCellEventArgs(1, fila.Index))
                     End Sub
        ' Expected cash is 98000 + 60000 − 5000 = 153000, and two 100000 bills (200000) exceed it,
        ' so the result is SOBRANTE.
        contar("_gridBilletes", 100000, 2)
        Assert.Equal("SOBRANTE", Texto(frm, "_lblSemaforoTitulo"))
        contar("_gridBilletes", 100000, 0)
        ' 3 × 50000 + 2 × 1000 = 152000, which is 1000 under 153000.
        contar("_gridBilletes", 50000, 3)
        contar("_gridMonedas", 1000, 2)
        Assert.Equal("FALTANTE", Texto(frm, "_lblSemaforoTitulo"))
        Assert.Equal(-1000D, Campo(Of ArqueoCalculo)(frm, "_ultimoCalculo").Diferencia)
        Entorno.RespuestaDialogos = DialogResult.OK
        Clic(frm, "OnConfirmarClick")
        Dim a = Sql($"SELECT saldo_inicial, total_ingresos, total_egresos, saldo_final, diferencia, caja FROM arqueos WHERE fecha = '{Hoy()}'").Rows(0)
        ' The stored arqueo holds the opening 98000, income 60000, expenses 5000, final 153000,
        ' difference -1000 and Caja 1.
        Assert.Equal({"98000", "60000", "5000", "153000", "-1000", "Caja 1"}, a.ItemArray.Select(Function(x) Convert.ToString(x)).ToArray())
        ' Only denominations with a non-zero count are saved; the 100000 row set back to 0 is
        ' absent.
        Assert.Equal("1000=2;50000=3", Valor("SELECT group_concat(CAST(denominacion AS INTEGER) || '=' || cantidad, ';') FROM (SELECT * FROM arqueo_billetes ORDER BY denominacion)"))
        Reiniciar()
        frm = Arqueo()
        ' After the restart, the day's saved arqueo opens in view mode.
        Assert.True(Campo(Of Boolean)(frm, "_modoVista"))
        Assert.Equal("FALTANTE", Texto(frm, "_lblSemaforoTitulo"))
        Entorno.RespuestaDialogos = DialogResult.Yes
        Clic(frm, "OnEliminarArqueoClick")
        Assert.Equal(0L, Valor($"SELECT COUNT(*) FROM arqueos WHERE fecha = '{Hoy()}'"))
        ' Once the arqueo is deleted, the form leaves view mode.
        Assert.False(Campo(Of Boolean)(frm, "_modoVista"))
    End Sub

    ' Negocio enlazado (como lo deja el primer arranque) y datos del sustituto del API para el.
    Private Shared Function Negocio(Optional datos As String = "{}") As JObject
        ' Must run after Preparar. Besides the three settings and Business_Id, it sets
        ' Nombre_Empresa to the displayName the server lists.
        For Each kv In {({"Business_Id", "biz_1"}), ({"Webhook_Token", "tok_1"}), ({"API_Url_Produccion", Url})}
            ConfigurationService.Instance.SetConfigValue(kv(0), kv(1), "String", "")
        Next
        Business_Id = "biz_1"
        Nombre_Empresa = "Negocio Uno"
        Dim d = JObject.Parse(datos)
        ' businesses is always replaced, so any value for it in datos is lost.
        d("businesses") = JArray.Parse("[{""businessId"":""biz_1"",""webToken"":""tok_1"",""displayName"":""Negocio Uno""}]")
        Return d
    End Function

    ' El plan baja del servidor, la colaboradora responde el quiz y su avance llega al servidor.
    <Fact>
    Public Sub Capacitacion_baja_el_plan_se_responde_y_el_avance_sube()
        Preparar()
        ' The collaborator's documento, 1010, is the key that the progress rows and the upload
        ' use.
        Sql("INSERT INTO usuarios (nombre, activo, documento) VALUES ('Luisa', 'Si', '1010')")
        ' One skill and one topic T1 holding one question P1; correcta is 1, the index of option
        ' "4".
        Dim d = Negocio("{""capacitacion"":{""biz_1"":{""skills"":[{""code"":""SK1"",""audience"":""colaborador""}]," &
            """temas"":[{""code"":""T1"",""skill_code"":""SK1"",""categoria"":""caja"",""nombre"":""Caja basica"",""orden"":1,""question_count"":1}]," &
            """preguntas"":[{""panel_id"":""q-1"",""code"":""P1"",""categoria"":""T1"",""texto"":""Cuanto es 2+2"",""opciones"":[""3"",""4""],""correcta"":1,""explicacion"":""Suma""}]}}}")
        Using api = Entorno.IniciarApi(d.ToString())
            Dim frm = Forma(New FrmCapacitacionV15())
            ' The wait ends once the question has been stored locally.
            Assert.True(Esperar(Function() CLng(Valor("SELECT COUNT(*) FROM capacitacion_preguntas")) = 1, 15), String.Join(vbLf, Entorno.Dialogos))
            Dim cmb = Campo(Of ComboBox)(frm, "CmbColaborador")
            cmb.SelectedIndex = 0
            Application.DoEvents()
            ' Exactly one topic must be listed for document 1010.
            Dim tema = CapacitacionV15Service.ListarTemasConAvance("1010").Single()
            Llamar(frm, "SeleccionarTema", tema)
            Llamar(frm, "IniciarQuiz")
            ' The button labelled B) is the second option, the correct answer.
            Controles(frm).OfType(Of Button).First(Function(b) b.Text.StartsWith("B)")).PerformClick()
            Assert.Equal(1L, Valor("SELECT es_correcta FROM capacitacion_progreso WHERE colaborador_doc = '1010' AND question_code = 'P1'"))
            ' Se espera bombeando mensajes: la tarea sigue en el hilo de la ventana.
            Dim drenado = CapacitacionV15Service.DrenarProgresoPendienteAsync()
            Dim subidos = Function() If(JObject.Parse(File.ReadAllText(api.Archivo))("learningProgress"), New JArray())
            ' Both the drain task and the server's learningProgress list must be complete; the
            ' failure message shows the last auth diagnostic.
            Assert.True(Esperar(Function() drenado.IsCompleted AndAlso subidos().Count() = 1, 20), CallaviaApiAuthHelper.LastAuthDiagnostic)
            Dim subido = subidos().Single()
            ' The upload sends the document as userId and the question's panel_id q-1 as
            ' questionId, not its code P1.
            Assert.Equal({"1010", "q-1", "True"}, {CStr(subido("userId")), CStr(subido("questionId")), CStr(subido("isCorrect"))})
            ' After the upload the local progress row is marked enviado.
            Assert.Equal("enviado", Valor("SELECT sync_estado FROM capacitacion_progreso"))
        End Using
    End Sub

    ' Los pedidos del panel bajan una vez, se listan con su detalle y se actualiza su estado.
    <Fact>
    Public Sub Pedidos_remotos_bajan_una_vez_y_se_actualizan()
        Preparar()
        ' One panel order for today with one line of 2 × 9000.
        Dim d = Negocio("{""sync"":[{""table"":""ordenes"",""businessId"":""biz_1"",""rowId"":""ord-1"",""data"":{""id"":""ord-1"",""fecha"":""" & Hoy() & """,""hora"":""12:30"",""usuario_panel"":""Web"",""estado"":""nuevo"",""detalle"":[{""nombre_producto"":""Perro"",""cantidad"":2,""precio"":9000}]}}]}")
        Using api = Entorno.IniciarApi(d.ToString())
            Dim frm = Forma(New FrmPedidosRemotosV15())
            ' Synchronizing twice must insert the order only once, and the last dialog must say
            ' nothing new arrived.
            For vez = 1 To 2
                Entorno.Dialogos.Clear()
                Clic(frm, "BtnSincronizar_Click")
                Assert.True(Esperar(Function() Entorno.Dialogos.Any(Function(x) x.StartsWith("Sincronizacion")), 15), String.Join(vbLf, Entorno.Dialogos))
            Next
            Assert.Contains("No hay pedidos nuevos", Entorno.Dialogos.Last())
            Assert.Equal(1L, Valor("SELECT COUNT(*) FROM pedidos WHERE sync_id = 'ord-1'"))
            ' The order's row is found by its panel user.
            Seleccionar(frm, "usuario_panel", "Web")
            Assert.Contains("Perro", Campo(Of TextBox)(frm, "Txt_Items").Text)
            ' The first Guardar enters edit mode, as in the other forms.
            Clic(frm, "OnGuardarClick")
            Campo(Of ComboBox)(frm, "Cmb_Estado").Text = "completado"
            Campo(Of TextBox)(frm, "Txt_Notas").Text = "Entregado"
            Clic(frm, "OnGuardarClick")
            Reiniciar()
            frm = Forma(New FrmPedidosRemotosV15())
            ' The completado state and the note must survive the restart.
            Assert.Equal({"completado"}, Columna(Grilla(frm), "estado"))
            Assert.Equal("Entregado", Valor("SELECT notas FROM pedidos"))
        End Using
    End Sub

    ' La conexion se prueba y restaurar trae grupos y colaboradores.
    <Fact>
    Public Sub Configuracion_prueba_conexion_y_restaura_grupos_y_colaboradores()
        Preparar()
        ' The server offers group 5 and a collaborator whose grupoConteoId points to that group.
        Dim d = Negocio("{""categorias"":[{""businessId"":""biz_1"",""id"":5,""nombre"":""Barra"",""rol"":""grupo"",""activo"":true}]," &
            """colaboradores"":[{""businessId"":""biz_1"",""id"":""c-1"",""documento"":""1010"",""nombre_completo"":""Luisa Gomez"",""cargo"":""Cajera"",""estado"":""activo"",""grupoConteoId"":5}]}")
        Using api = Entorno.IniciarApi(d.ToString())
            Dim frm = Forma(New FrmConfigDesarrolloV15())
            ' The API URL is typed into the form before the connection is tested.
            Campo(Of TextBox)(frm, "TxtApiUrl").Text = Url
            Clic(frm, "BtnProbarConexion_Click")
            Assert.True(Esperar(Function() Campo(Of Label)(frm, "LblConexionStatus").Text.StartsWith("Conexion exitosa"), 15), Campo(Of Label)(frm, "LblConexionStatus").Text)
            Clic(frm, "BtnSyncColaboradores_Click")
            ' The wait needs the restore button enabled again and at least one user row present.
            Assert.True(Esperar(Function() Campo(Of Button)(frm, "BtnSyncColaboradores").Enabled AndAlso CLng(Valor("SELECT COUNT(*) FROM usuarios")) > 0, 30), String.Join(vbLf, Entorno.Dialogos))
            Dim u = Sql("SELECT nombre_completo, cargo FROM usuarios WHERE documento = '1010'").Rows(0)
            Assert.Equal({"Luisa Gomez", "Cajera"}, u.ItemArray.Select(Function(x) Convert.ToString(x)).ToArray())
            ' The group must be restored exactly once.
            Assert.True(1L = CLng(Valor("SELECT COUNT(*) FROM categorias WHERE nombre = 'Barra' AND rol = 'grupo'")), String.Join(vbLf, Entorno.Dialogos))
        End Using
    End Sub

    ' Los modulos guardados siguen marcados tras un reinicio.
    <Fact>
    Public Sub Configuracion_guarda_los_modulos_y_los_lee_tras_reiniciar()
        Preparar()
        Dim frm = Forma(New FrmConfigDesarrolloV15())
        ' Three settings held in different control types, all read back after the restart.
        Campo(Of CheckBox)(frm, "ChkModuloAlquiler").Checked = True
        Campo(Of ComboBox)(frm, "CmbModoVenta").SelectedItem = "Solo Mostrador"
        Campo(Of NumericUpDown)(frm, "NudLimiteImpresion").Value = 30
        ' Clicking the real button runs the handler it is wired to.
        Campo(Of Button)(frm, "BtnGuardar").PerformClick()
        Assert.StartsWith("Config Desarrollo V1.5: Configuracion guardada", Entorno.Dialogos.Last())
        Reiniciar()
        frm = Forma(New FrmConfigDesarrolloV15())
        Assert.True(Campo(Of CheckBox)(frm, "ChkModuloAlquiler").Checked)
        Assert.Equal("Solo Mostrador", Campo(Of ComboBox)(frm, "CmbModoVenta").SelectedItem)
        Assert.Equal(30D, Campo(Of NumericUpDown)(frm, "NudLimiteImpresion").Value)
    End Sub

    ' Una grilla legada de letra de 12 pt llenada por Fun_Cargar_Tabla da a sus filas el alto de su letra mas 9
    ' (el de WinForms para la de 8,25 pt es 22 px); en filas de 22 px Mono no pinta el texto de 12 pt.
    <Fact>
    Public Sub Filas_de_una_grilla_legada_tienen_el_alto_de_su_letra()
        Preparar()
        ' The legacy configuration is loaded before the legacy inserts and the form.
        Carga_Configuracion()
        For Each producto In {"Arepa", "Jugo"}
            ' Two internal movements dated today in the short date format.
            Ejecutar("Registros", $"INSERT INTO Movimientos_Internos (Fecha, Producto, Cantidad, Tipo, Estado) VALUES ('{Today.ToShortDateString}', '{producto}', 1, 'Refrigerio', 'Activo')")
        Next
        Dim g = Entorno.Forma(New FrmMovimientos_Internos()).Lista_Movimientos
        ' The grid's new-row placeholder is left out.
        Dim filas = g.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow)
        ' The names are sorted, since the grid's own order is not what is checked.
        Assert.Equal({"Arepa", "Jugo"}, filas.Select(Function(r) CStr(r.Cells("Producto").Value)).OrderBy(Function(p) p).ToArray())
        ' Every row must be at least as tall as the font height plus 9 px.
        Assert.All(filas, Sub(r) Assert.True(r.Height >= g.DefaultCellStyle.Font.Height + 9, $"{r.Height} px para {g.DefaultCellStyle.Font.Size} pt"))
    End Sub

End Class
