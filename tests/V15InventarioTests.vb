Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection

' V1.5: productos, insumos, articulos de alquiler, hub de inventario, movimientos y conteo fisico.
Public Class V15InventarioTests
    Implements IDisposable

    ''' <summary>
    ''' Each test calls this first: it resets the environment, then resets the V15 data service
    ''' factory and asks it for a service, so no service state carries over between tests. Dialog
    ''' answers are set to Yes so confirmation prompts such as the ones before deleting go ahead,
    ''' and a current user is set.
    ''' </summary>
    Private Shared Sub Preparar()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        V15DataServiceFactory.GetService()
        Entorno.RespuestaDialogos = DialogResult.Yes
        Usuario = "Ana"
    End Sub

    ''' <summary>
    ''' xUnit disposes the class instance after each test, so Entorno.Limpiar runs after every test,
    ''' including failed ones.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ' Un producto con inventario directo crea su insumo y su receta 1:1, y guarda seccion, categorias y grupo.
    <Fact>
    Public Sub Producto_con_inventario_directo_crea_su_insumo_y_su_clasificacion()
        Preparar()
        ' One category per role. The form's seccion combo, category list and grupo combo each get
        ' a single entry, so index 0 picks ids 1, 2 and 3, which is what the assertions below
        ' expect.
        Sql("INSERT INTO categorias (id, nombre, rol) VALUES (1, 'Bebidas', 'seccion'), (2, 'Frias', 'categoria'), (3, 'Nevera', 'grupo')")
        Dim frm = Forma(New FrmProductosV15())
        Clic(frm, "OnNuevoClick")
        ' The name is typed in lower case while the queries look for 'Gaseosa Cola', so saving
        ' must store it title-cased.
        Campo(Of TextBox)(frm, "Txt_Producto").Text = "gaseosa cola"
        Campo(Of TextBox)(frm, "Txt_Precio").Text = "4000"
        ' "Si" turns on direct inventory, so the quantity and cost typed next also end up on the
        ' insumo that saving creates.
        Campo(Of ComboBox)(frm, "Cmb_Inventario").Text = "Si"
        Campo(Of TextBox)(frm, "Txt_Cantidad").Text = "24"
        Campo(Of TextBox)(frm, "Txt_Costo").Text = "2500"
        Campo(Of ComboBox)(frm, "_cmbSeccion").SelectedIndex = 0
        Campo(Of CheckedListBox)(frm, "_lstCategorias").SetItemChecked(0, True)
        Campo(Of ComboBox)(frm, "_cmbGrupo").SelectedIndex = 0
        ' La foto que devuelve el dialogo de archivo queda en el Tag del cuadro hasta guardar.
        Dim foto = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        Using bmp As New Bitmap(4, 4) : bmp.Save(foto) : End Using
        ' The Tag holds only a file path, not an image; saving must copy that file into
        ' Imagenes\Productos under the new product id.
        Campo(Of PictureBox)(frm, "pbProducto").Tag = foto
        Clic(frm, "OnGuardarClick")
        ' Rows(0) throws if no product was saved under the title-cased name, so a failed save
        ' fails here.
        Dim p = Sql("SELECT id, precio, inventario_directo, inventario, costo, seccion_id, grupo_id FROM productos WHERE nombre = 'Gaseosa Cola'").Rows(0)
        ' The element types matter: Double literals match REAL columns and Long literals match
        ' INTEGER columns as the SQLite provider returns them, so 4000 written as an Integer would
        ' not compare equal.
        Assert.Equal({4000.0, 1L, 24.0, 2500.0, 1L, 3L}, {p("precio"), p("inventario_directo"), p("inventario"), p("costo"), p("seccion_id"), p("grupo_id")})
        Dim i = Sql("SELECT id, inventario, costo FROM insumos WHERE nombre = 'Gaseosa Cola'").Rows(0)
        Assert.Equal({24.0, 2500.0}, {i("inventario"), i("costo")})
        ' A direct-inventory product consumes exactly one unit of its own insumo per sale, hence a
        ' recipe quantity of 1.0.
        Assert.Equal(1.0, Valor($"SELECT cantidad FROM recetas WHERE producto_id = {p("id")} AND insumo_id = {i("id")}"))
        Assert.Equal(2L, Valor($"SELECT categoria_id FROM producto_categorias WHERE producto_id = {p("id")}"))
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Producto agregado correctamente"))
        ' Ruta is trimmed of a trailing backslash before Path.Combine, so both "C:\x\" and "C:\x"
        ' lead to the same image path.
        Assert.True(File.Exists(Path.Combine(Ruta.TrimEnd("\"c), "Imagenes", "Productos", p("id") & ".png")))
        ' Borrar el producto se lleva su insumo directo y su receta.
        Seleccionar(frm, "Producto", "Gaseosa Cola")
        ' The Yes answer set in Preparar confirms the deletion prompt.
        Clic(frm, "OnEliminarClick")
        ' The three counts are summed in one query, so zero means products, insumos and recipes
        ' are all empty.
        Assert.Equal(0L, Valor("SELECT (SELECT COUNT(*) FROM productos) + (SELECT COUNT(*) FROM insumos) + (SELECT COUNT(*) FROM recetas)"))
    End Sub

    ' Pan lleva media de harina y un cuarto de azucar; el grupo es obligatorio para guardar un insumo.
    Private Shared Sub Receta()
        ' With these rows the cost of Pan is 0.5 × Harina cost + 0.25 × Azucar cost, which is 0.5
        ' × 2000 + 0.25 × 1000 = 1250. The stored costo is 0 until something recalculates it.
        Sql("INSERT INTO categorias (id, nombre, rol) VALUES (5, 'Secos', 'grupo');
             INSERT INTO insumos (id, nombre, costo, inventario, grupo, grupo_id) VALUES (1, 'Harina', 2000, 10, 'Secos', 5), (2, 'Azucar', 1000, 4, 'Secos', 5);
             INSERT INTO productos (id, nombre, precio, inventario_directo, costo) VALUES (1, 'Pan', 1000, 0, 0);
             INSERT INTO recetas (producto_id, insumo_id, cantidad) VALUES (1, 1, 0.5), (1, 2, 0.25)")
    End Sub

    ''' <summary>
    ''' Writes a 4×4 bitmap filled with one colour to a unique temp file. ".png" is saved as PNG and
    ''' any other extension as JPEG. The solid colour lets a test tell which file ended up in a
    ''' PictureBox by reading a single pixel.
    ''' </summary>
    Private Shared Function Foto(c As Color, ext As String) As String
        Dim archivo = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ext)
        Using bmp As New Bitmap(4, 4)
            Using gr = Graphics.FromImage(bmp) : gr.Clear(c) : End Using
            bmp.Save(archivo, If(ext = ".png", Imaging.ImageFormat.Png, Imaging.ImageFormat.Jpeg))
        End Using
        Return archivo
    End Function

    ' Cambiar el costo de un insumo recalcula el costo de los productos que lo usan; una foto nueva reemplaza la anterior.
    <Fact>
    Public Sub Costo_nuevo_del_insumo_llega_al_costo_del_producto()
        Preparar()
        Receta()
        Dim frm = Forma(New FrmInsumosV15())
        Seleccionar(frm, "Insumo", "Harina")
        ' This click comes before any edit. The tests consistently select a row, click Guardar,
        ' change fields and click Guardar again to correct a record.
        Clic(frm, "OnGuardarClick")
        Campo(Of TextBox)(frm, "Txt_Costo").Text = "3000"
        ' La foto elegida (en el Tag, como la deja el dialogo) se cambia luego por una de otra extension.
        Dim pb = Campo(Of PictureBox)(frm, "pbInsumo")
        pb.Tag = Foto(Color.Red, ".jpg")
        Clic(frm, "OnGuardarClick")
        Assert.Equal(3000.0, Valor("SELECT costo FROM insumos WHERE id = 1"))
        ' After the recalculation: 0.5 × 3000 + 0.25 × 1000 = 1500 + 250 = 1750.
        Assert.Equal(1750.0, Valor("SELECT costo FROM productos WHERE id = 1"))
        Clic(frm, "OnGuardarClick")
        ' The replacement has a different extension (.png instead of .jpg), so the stored photo
        ' must be replaced rather than a second file being kept beside it.
        pb.Tag = Foto(Color.Blue, ".png")
        Clic(frm, "OnGuardarClick")
        ' Only the blue PNG could give a blue pixel, so this shows the PictureBox loaded the newer
        ' photo and not the red JPEG.
        Assert.Equal(Color.Blue.ToArgb(), CType(pb.Image, Bitmap).GetPixel(1, 1).ToArgb())
    End Sub

    ''' <summary>
    ''' A movement that references an insumo blocks its deletion. An insumo without movements is
    ''' deleted together with its own recipe lines, and other insumos' lines stay.
    ''' </summary>
    <Fact>
    Public Sub Insumo_con_movimientos_no_se_elimina_y_sin_ellos_se_elimina_con_su_receta()
        Preparar()
        Receta()
        ' The movement is inserted directly with SQL, not through the movements form, so Harina's
        ' existence stays at 10; only the reference matters here.
        Sql("INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, fecha) VALUES (1, 'Entrada', 5, date('now'))")
        Dim frm = Forma(New FrmInsumosV15())
        Seleccionar(frm, "Insumo", "Harina")
        Clic(frm, "OnEliminarClick")
        ' The refusal is reported through a dialog, and Harina's row is still there afterwards.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("No se puede eliminar 'Harina'"))
        Assert.Equal(1L, Valor("SELECT COUNT(*) FROM insumos WHERE id = 1"))
        Seleccionar(frm, "Insumo", "Azucar")
        Clic(frm, "OnEliminarClick")
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM insumos WHERE id = 2"))
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM recetas WHERE insumo_id = 2"))
        ' Pan's recipe line for Harina survives, so deleting Azucar only removed recipe rows with
        ' insumo_id 2.
        Assert.Equal(1L, Valor("SELECT COUNT(*) FROM recetas WHERE insumo_id = 1"))
    End Sub

    ' Articulo de alquiler creado, corregido y eliminado.
    <Fact>
    Public Sub Articulo_de_alquiler_se_crea_corrige_y_elimina()
        Preparar()
        Dim frm = Forma(New FrmArticulosAlquilerV15())
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "Txt_Codigo").Text = "A1"
        Campo(Of TextBox)(frm, "Txt_Nombre").Text = "silla plegable"
        Campo(Of TextBox)(frm, "Txt_CantidadTotal").Text = "10"
        Campo(Of TextBox)(frm, "Txt_Disponible").Text = "10"
        Campo(Of TextBox)(frm, "Txt_CostoAlquiler").Text = "5000"
        Campo(Of ComboBox)(frm, "Cmb_Periodo").SelectedItem = "Por semana"
        Clic(frm, "OnGuardarClick")
        ' The saved name is looked up title-cased ("Silla Plegable"), just as for products.
        Seleccionar(frm, "Nombre", "Silla Plegable")
        Clic(frm, "OnGuardarClick")
        Campo(Of TextBox)(frm, "Txt_Disponible").Text = "7"
        Clic(frm, "OnGuardarClick")
        Dim a = Sql("SELECT codigo, cantidad_total, disponible, costo_alquiler, periodo, activo FROM articulos_alquiler").Rows(0)
        ' ItemArray is compared position by position, so the column order in the SELECT must
        ' match. The literal types must match too (REAL gives Double, text gives String), and
        ' activo must default to "Si" even though the test never sets it.
        Assert.Equal(New Object() {"A1", 10.0, 7.0, 5000.0, "Por semana", "Si"}, a.ItemArray)
        Seleccionar(frm, "Nombre", "Silla Plegable")
        Clic(frm, "OnEliminarClick")
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM articulos_alquiler"))
    End Sub

    ''' <summary>
    ''' Fills the insumo by Text, so the name is typed. The type is set by SelectedItem, so it must
    ''' match an entry of the combo exactly. The helper does not click Nuevo; callers do that first
    ''' so that each call adds a movement instead of editing the selected one.
    ''' </summary>
    Private Shared Sub Mover(frm As FrmMovInventarioV15, insumo As String, tipo As String, cantidad As String)
        Campo(Of ComboBox)(frm, "CmbInsumo").Text = insumo
        Campo(Of ComboBox)(frm, "CmbTipo").SelectedItem = tipo
        Campo(Of TextBox)(frm, "NumCantidad").Text = cantidad
        Clic(frm, "OnGuardarClick")
    End Sub

    ''' <summary>
    ''' Flattens each grid row into its cell values joined with "|". Convert.ToString turns null
    ''' cells into empty strings. Numbers are formatted by the current culture, which the assertions
    ''' expect to use a decimal comma.
    ''' </summary>
    Private Shared Function Filas(g As DataGridView) As List(Of String)
        Return g.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))).ToList()
    End Function

    ' Una entrada y un dano cambian la existencia, se corrigen y borran revirtiendo su efecto, y el hub
    ' los muestra en el historial del insumo y en los danos del mes.
    <Fact>
    Public Sub Entrada_y_dano_mueven_la_existencia_y_salen_en_el_historial_del_hub()
        Preparar()
        Receta()
        Dim mov = Forma(New FrmMovInventarioV15())
        Clic(mov, "OnNuevoClick")
        Mover(mov, "Harina", "Entrada", "5")
        Clic(mov, "OnNuevoClick")
        Mover(mov, "Harina", "Daño", "2")
        ' 10 initial + 5 entrada − 2 damage = 13.
        Assert.Equal(13.0, Valor("SELECT inventario FROM insumos WHERE id = 1"))
        ' Corregir la entrada a 8 revierte los 5 y aplica los 8; borrar el dano devuelve sus 2.
        Seleccionar(mov, "tipo", "Entrada")
        Clic(mov, "OnGuardarClick")
        Campo(Of TextBox)(mov, "NumCantidad").Text = "8"
        Clic(mov, "OnGuardarClick")
        ' The correction removes the old 5 and applies 8: 13 − 5 + 8 = 16.
        Assert.Equal(16.0, Valor("SELECT inventario FROM insumos WHERE id = 1"))
        Clic(mov, "OnNuevoClick")
        Mover(mov, "Azucar", "Daño", "1")
        Seleccionar(mov, "insumo", "Azucar")
        Clic(mov, "OnEliminarClick")
        ' The damage of 1 took Azucar from 4 to 3, and deleting it restores 4.
        Assert.Equal(4.0, Valor("SELECT inventario FROM insumos WHERE id = 2"))
        ' Left over are the corrected entrada of 8 and Harina's damage of 2.
        Assert.Equal(2L, Valor("SELECT COUNT(*) FROM movimientos_inventario"))
        ' Un movimiento que trae el inbox del panel refresca la lista abierta.
        RemoteInboxSyncService.Instance.Configure("http://127.0.0.1:9", "biz_1", "tok_1")
        ' The movement arrives as a DTO, not through the form. The open movements list has to pick
        ' it up on its own.
        RemoteInboxSyncService.Instance.ProcessMovInventarioFromSync(New MovimientoInventarioSyncDto With {.SyncId = "mv-1", .InsumoNombre = "Azucar", .Tipo = "ENTRADA", .Cantidad = 3D})
        ' Esperar polls because the refresh is not synchronous with the call. The grid goes from 2
        ' to 3 rows.
        Assert.True(Esperar(Function() Grilla(mov).Rows.Count = 3))

        ' Una venta para llevar de 4 panes (media harina cada uno), sin descuento de empaque.
        Sql("INSERT INTO ventas (id, fecha, tipo, estado, total) VALUES (1, date('now','localtime'), 'llevar', 'Activa', 4000);
             INSERT INTO venta_detalle (venta_id, producto_id, cantidad) VALUES (1, 1, 4)")
        ' The hub opens only after the sale is inserted, so its figures include the sale.
        Dim hub = Forma(New FrmInventarioHubV15())
        Seleccionar(hub, "Insumo", "Harina")
        ' Pan uses 0,5 of Harina per unit, 4 units were sold, and 0,5 × 4 = 2,0 consumed.
        Assert.Equal({"Pan|0,5|4|2,0"}, Filas(Campo(Of DataGridView)(hub, "Grid_Historial")))
        ' Entradas 8 is the corrected entrada, salidas 2 is the damage, and consumo 2 comes from
        ' the recipe times the sale. The synced entrada was for Azucar, so it does not count here.
        Assert.Equal({"8,00", "2,00", "2,00"}, {"LblEntradasValor", "LblSalidasValor", "LblConsumoValor"}.Select(Function(l) Campo(Of Label)(hub, l).Text).ToArray())
        ' A single packaging row dated today is expected for the one take-away sale.
        Assert.Equal({Date.Today.ToString("yyyy-MM-dd") & "|1|0|1|0|OK"}, Filas(Campo(Of DataGridView)(hub, "Grid_Empaques")))
        Dim kardex = Filas(Campo(Of DataGridView)(hub, "Grid_Kardex"))
        Assert.Contains(kardex, Function(f) f.Contains("Entrada") AndAlso f.Contains("|8|"))
        ' The kardex shows damages as negative quantities.
        Assert.Contains(kardex, Function(f) f.Contains("Daño") AndAlso f.Contains("|-2|"))
        Dim danos = Filas(Campo(Of DataGridView)(hub, "Grid_Danos"))
        ' Azucar's damage was deleted, so only Harina's damage of 2 is in this month's damage
        ' list.
        Assert.Equal(1, danos.Count)
        Assert.Contains("Harina", danos(0))
    End Sub

    ' Con Verificacion_Prioritaria el hub no abre hasta que haya un conteo del dia.
    <Fact>
    Public Sub Hub_pide_primero_la_verificacion_del_dia_si_es_prioritaria()
        Preparar()
        Receta()
        ' With this setting on and no count for today, the hub must refuse to stay open.
        ConfigurationService.Instance.SetConfigValue("Verificacion_Prioritaria", "Si", "String", "")
        Dim hub = Forma(New FrmInventarioHubV15())
        ' The hub closes itself after opening, so the test polls until the form is disposed.
        Assert.True(Esperar(Function() hub.IsDisposed))
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Verificación pendiente"))
        ' The date uses localtime to match "today" as the hub judges it.
        Sql("INSERT INTO verificacion_inventario (insumo_id, fecha) VALUES (1, date('now','localtime'))")
        Dim otro = Forma(New FrmInventarioHubV15())
        ' DoEvents lets any queued close run before the test checks that this second hub stayed
        ' open.
        Application.DoEvents()
        Assert.False(otro.IsDisposed)
        ' One row for each of the two insumos in Receta.
        Assert.Equal(2, Grilla(otro).Rows.Count)
    End Sub

    ''' <summary>
    ''' Returns the text of a column in the first row whose key column equals clave exactly
    ''' (case-sensitive after Convert.ToString). Returns Nothing when no row matches.
    ''' </summary>
    Private Shared Function Celda(g As DataGridView, columnaClave As String, clave As String, columna As String) As String
        Dim fila = g.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) Convert.ToString(r.Cells(columnaClave).Value) = clave)
        Return If(fila Is Nothing, Nothing, Convert.ToString(fila.Cells(columna).Value))
    End Function

    ' Confirma el conteo en curso y abre el reporte del dia.
    Private Shared Function ConfirmarYReportar(frm As FrmVerificacionInventarioV15) As DataGridView
        ' Confirming writes the adjustments before the report is read.
        Clic(frm, "BtnConfirmar_Click")
        Dim fecha = Campo(Of DateTimePicker)(frm, "Dtp_FechaReporte")
        ' ValueChanged fires only when the value actually changes. Moving to yesterday and back to
        ' today forces the daily report to reload even if the picker already showed today.
        fecha.Value = Date.Today.AddDays(-1)
        fecha.Value = Date.Today
        ' The grid is returned only after the reload that ValueChanged triggered.
        Return Campo(Of DataGridView)(frm, "Grid_ReporteDiario")
    End Function

    ' Un conteo enviado al escucha local (localhost:5959) llena la grilla; confirmarlo escribe los ajustes, la
    ' existencia y la sesion que lista el reporte del dia. Una pantalla anterior desechada sin cerrarse suelta el puerto.
    <Fact>
    Public Sub Conteo_recibido_por_el_escucha_local_se_confirma_con_sus_ajustes()
        Preparar()
        Receta()
        ' If disposing without Close left the listener running, the next form could not bind
        ' localhost:5959 and the upload below would fail.
        Forma(New FrmVerificacionInventarioV15()).Dispose()
        Dim frm = Forma(New FrmVerificacionInventarioV15())
        ' The upload runs on a worker thread, so the test thread is free to wait with Esperar
        ' instead of blocking on the request.
        Dim envio = Task.Run(Function()
                                 Using c As New Net.WebClient()
                                     c.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                                     ' UploadString posts the JSON: insumo 1 counted at 7 and
                                     ' insumo 2 at 6.
                                     Return c.UploadString("http://localhost:5959/inventario/descarga/", "{""insumos"":[{""id"":1,""cantidad_fisica"":7},{""id"":2,""cantidad_fisica"":6}]}")
                                 End Using
                             End Function)
        Assert.True(Esperar(Function() envio.IsCompleted))
        ' The listener's reply reports both items as received.
        Assert.Contains("""received"":2", envio.Result)
        Dim g = Grilla(frm)
        Assert.Equal("7", Celda(g, "Insumo", "Harina", "Cantidad_Fisica"))
        Assert.Equal("6", Celda(g, "Insumo", "Azucar", "Cantidad_Fisica"))
        Dim reporte = ConfirmarYReportar(frm)
        Assert.Equal(7.0, Valor("SELECT inventario FROM insumos WHERE id = 1"))
        Assert.Equal(6.0, Valor("SELECT inventario FROM insumos WHERE id = 2"))
        ' Harina goes from 10 to 7, a shortfall of 3 recorded as Ajuste-Daño. SQLite prints REAL
        ' values as "-3.0", so Replace strips ".0" before comparing.
        Assert.Equal("Ajuste-Daño|-3|Verificacion: Merma", Valor("SELECT tipo || '|' || cantidad || '|' || nota FROM movimientos_inventario WHERE insumo_id = 1").ToString().Replace(".0|", "|"))
        ' Azucar goes from 4 to 6, a surplus of 2 recorded as Ajuste-Entrada.
        Assert.Equal("Ajuste-Entrada|2|Verificacion: Sobrante", Valor("SELECT tipo || '|' || cantidad || '|' || nota FROM movimientos_inventario WHERE insumo_id = 2").ToString().Replace(".0|", "|"))
        Assert.Equal(1, reporte.Rows.Count)
        ' One session: entradas 2, damages 3, and 2 items counted.
        Assert.Equal({"2", "3", "2"}, {"Entradas", "Danos", "Items"}.Select(Function(c) Convert.ToString(reporte.Rows(0).Cells(c).Value)).ToArray())
        ' El detalle de la sesion (solo ajustes) vuelve a la grilla.
        Clic(frm, "BtnReporteAjustes_Click")
        ' The adjustment detail replaces the grid contents, and Harina's difference reads −3.
        Assert.Equal("-3", Celda(g, "Insumo", "Harina", "Diferencia"))
    End Sub

    ' Una existencia fraccionaria (12,5) contada en 13 sobra 0,5 y confirmar la deja en 13; la entera tambien cuadra.
    <Fact>
    Public Sub Conteo_tecleado_sobre_existencia_fraccionaria_ajusta_la_fraccion()
        Preparar()
        Receta()
        ' Harina starts with a fractional existence of 12,5.
        Sql("UPDATE insumos SET inventario = 12.5 WHERE id = 1")
        Dim frm = Forma(New FrmVerificacionInventarioV15())
        Dim g = Grilla(frm)
        ' Harina is counted at 13 (+0,5). Azucar is typed as "3,5" with a decimal comma against 4
        ' (−0,5). Editar changes the cell by the row index of the matching insumo.
        For Each conteo In {({"Harina", "13"}), ({"Azucar", "3,5"})}
            Editar(g, g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Insumo").Value) = conteo(0)).Index, "Cantidad_Fisica", conteo(1))
        Next
        ' Si falla el ajuste del azucar, confirmar otra vez no repite el de la harina ya aplicado.
        Sql("CREATE TRIGGER falla BEFORE INSERT ON movimientos_inventario WHEN NEW.insumo_id = 2 BEGIN SELECT RAISE(ABORT, 'bloqueado'); END")
        Clic(frm, "BtnConfirmar_Click")
        ' The partial result reports one insumo processed.
        Assert.Contains(Entorno.Dialogos, Function(d) d.StartsWith("Resultado parcial: Procesados: 1."))
        Sql("DROP TRIGGER falla")
        ConfirmarYReportar(frm)
        Assert.Equal(New Object() {13.0, 3.5}, {Valor("SELECT inventario FROM insumos WHERE id = 1"), Valor("SELECT inventario FROM insumos WHERE id = 2")})
        ' group_concat joins every matching row into one string. A single "Ajuste-Entrada|0.5"
        ' proves the second confirm did not repeat Harina's adjustment. SQLite prints the REAL
        ' with a period.
        Assert.Equal("Ajuste-Entrada|0.5|Verificacion: Sobrante", Valor("SELECT group_concat(tipo || '|' || cantidad || '|' || nota) FROM movimientos_inventario WHERE insumo_id = 1"))
        ' El detalle de ajustes de la sesion muestra la existencia y la diferencia como se contaron.
        Clic(frm, "BtnReporteAjustes_Click")
        ' The detail shows the existence as it was before confirming (12,5), not the new 13.
        Assert.Equal({"12,5", "0,5"}, {"Cantidad_Sistema", "Diferencia"}.Select(Function(c) Celda(g, "Insumo", "Harina", c)).ToArray())
    End Sub

    ' Las sesiones de conteo guardadas en el panel (sustituto del API) se descargan por dia, se aplican (gana la
    ' mas reciente) y se confirman.
    <Fact>
    Public Sub Conteos_del_panel_se_descargan_aplican_y_confirman()
        Preparar()
        Receta()
        ' The business id and API URL are read by the download. Nombre_Empresa matches the
        ' displayName in the data.
        For Each kv In {({"Business_Id", "biz_1"}), ({"API_Url_Produccion", "http://127.0.0.1:5258"})}
            ConfigurationService.Instance.SetConfigValue(kv(0), kv(1), "String", "")
        Next
        Nombre_Empresa = "Negocio Uno"
        ' Converts hour h of today's local date to a UTC ISO timestamp, so the two sessions fall
        ' on the same local day, at 9 and at 11.
        Dim hora = Function(h As Integer) Date.Today.AddHours(h).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")
        ' Two sessions on the same day. The later one spells "harina" in lower case and also
        ' counts Azucar.
        Dim datos = "{""businesses"":[{""businessId"":""biz_1"",""webToken"":""tok_1"",""displayName"":""Negocio Uno""}],""sync"":[" &
            "{""table"":""verificacion_inventario"",""businessId"":""biz_1"",""rowId"":""s1"",""data"":{""fecha"":""" & hora(9) & """,""usuario"":""Beto"",""items"":[{""insumo"":""Harina"",""contado"":8}]}}," &
            "{""table"":""verificacion_inventario"",""businessId"":""biz_1"",""rowId"":""s2"",""data"":{""fecha"":""" & hora(11) & """,""usuario"":""Caro"",""items"":[{""insumo"":""harina"",""contado"":9},{""insumo"":""Azucar"",""contado"":4}]}}]}"
        Using api = Entorno.IniciarApi(datos)
            Dim frm = Forma(New FrmVerificacionInventarioV15())
            Dim panel = Campo(Of DataGridView)(frm, "Grid_ConteosPanel")
            Clic(frm, "BtnDescargar_Click")
            ' The download is asynchronous. On failure the message shows the collected dialogs.
            Assert.True(Esperar(Function() panel.Rows.Count > 0), String.Join(vbLf, Entorno.Dialogos))
            ' Both sessions are grouped into one day row. Harina and harina count as one insumo,
            ' which with Azucar gives 2.
            Assert.Equal({Date.Today.ToString("yyyy-MM-dd"), "2", "Beto, Caro", "2"}, {"Fecha", "Sesiones", "Colaboradores", "Insumos contados"}.Select(Function(c) Convert.ToString(panel.Rows(0).Cells(c).Value)).ToArray())
            Clic(frm, "BtnAplicarConteo_Click")
            ' Where sessions overlap, the later one wins, so Harina takes 9 rather than 8.
            Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("gana Caro"))
            Assert.Equal("9", Celda(Grilla(frm), "Insumo", "Harina", "Cantidad_Fisica"))
            Dim reporte = ConfirmarYReportar(frm)
            Assert.Equal(9.0, Valor("SELECT inventario FROM insumos WHERE id = 1"))
            Assert.Equal(4.0, Valor("SELECT inventario FROM insumos WHERE id = 2"))
            ' Only Harina changes (10 to 9). Azucar is counted at its existing 4, so no movement
            ' is written for it.
            Assert.Equal(1L, Valor("SELECT COUNT(*) FROM movimientos_inventario"))
            ' Items still counts both insumos, including the one without a difference.
            Assert.Equal("2", Convert.ToString(reporte.Rows(0).Cells("Items").Value))
        End Using
    End Sub

    ' Tipo de conteo y grupo de conteo por usuario, sin negocio configurado: quedan en la base local y vuelven
    ' al abrir de nuevo.
    <Fact>
    Public Sub Tipo_de_conteo_y_grupos_por_usuario_se_guardan_localmente()
        Preparar()
        ' A grupo category for the assignment and a local user with id 1.
        Sql("INSERT INTO categorias (id, nombre, rol) VALUES (5, 'Secos', 'grupo'); INSERT INTO usuarios (id, nombre) VALUES (1, 'Ana')")
        Dim frm = Forma(New FrmVerificacionInventarioV15())
        ' The selected index is stored as the numeric tipo_conteo (index 1 is stored as 1).
        Campo(Of ComboBox)(frm, "_cmbTipoConteoV12").SelectedIndex = 1
        Clic(frm, "BtnGuardarTipoConteo_Click")
        Dim asig = Campo(Of DataGridView)(frm, "_gridAsignacionesV12")
        ' Rows.Add returns the new row's index. Usuario holds the user id as text and GrupoTitular
        ' holds the category id.
        Dim i = asig.Rows.Add()
        asig.Rows(i).Cells("Usuario").Value = "1"
        asig.Rows(i).Cells("GrupoTitular").Value = 5
        Clic(frm, "BtnGuardarAsignacionesV12_Click")
        Assert.Equal(1L, Valor("SELECT tipo_conteo FROM verificacion_config WHERE id = 1"))
        Assert.Equal(5L, Valor("SELECT grupo_conteo_id FROM usuarios WHERE id = 1"))
        ' The settings are closed out and must come back from the local tables when a new form
        ' loads.
        frm.Close()
        Dim otra = Forma(New FrmVerificacionInventarioV15())
        Assert.Equal(1, Campo(Of ComboBox)(otra, "_cmbTipoConteoV12").SelectedIndex)
        Assert.Equal("1", Convert.ToString(Campo(Of DataGridView)(otra, "_gridAsignacionesV12").Rows(0).Cells("Usuario").Value))
    End Sub

    ' Con negocio configurado la configuracion del conteo viene del panel (sustituto del API) y se guarda alla.
    <Fact>
    Public Sub Configuracion_del_conteo_se_trae_del_panel_y_se_guarda_alla()
        Preparar()
        For Each kv In {({"Business_Id", "biz_1"}), ({"API_Url_Produccion", "http://127.0.0.1:5258"})}
            ConfigurationService.Instance.SetConfigValue(kv(0), kv(1), "String", "")
        Next
        Nombre_Empresa = "Negocio Uno"
        ' The type "parcial_aleatorio" must select index 2. The collaborator's grupoConteoId 7
        ' refers to the Frescos category.
        Dim datos = "{""businesses"":[{""businessId"":""biz_1"",""displayName"":""Negocio Uno"",""tipoConteo"":""parcial_aleatorio""}]," &
            """categorias"":[{""id"":7,""nombre"":""Frescos"",""rol"":""grupo"",""businessId"":""biz_1""}]," &
            """colaboradores"":[{""id"":""col-1"",""businessId"":""biz_1"",""nombre_completo"":""Caro"",""grupoConteoId"":7}]}"
        Using api = Entorno.IniciarApi(datos)
            Dim frm = Forma(New FrmVerificacionInventarioV15())
            Dim tipo = Campo(Of ComboBox)(frm, "_cmbTipoConteoV12")
            Dim asig = Campo(Of DataGridView)(frm, "_gridAsignacionesV12")
            ' Both the type and the assignments load asynchronously from the panel, so the test
            ' polls until both have arrived.
            Assert.True(Esperar(Function() tipo.SelectedIndex = 2 AndAlso asig.Rows.Count > 1))
            Assert.Equal("col-1|7", asig.Rows(0).Cells("Usuario").Value.ToString() & "|" & asig.Rows(0).Cells("GrupoTitular").Value.ToString())
            ' Index 0 must reach the panel as "total".
            tipo.SelectedIndex = 0
            Clic(frm, "BtnGuardarTipoConteo_Click")
            ' The replacement group is saved to the panel as grupoConteoReemplazoId.
            asig.Rows(0).Cells("GrupoReemplazo").Value = 7
            Clic(frm, "BtnGuardarAsignacionesV12_Click")
            ' Rereads the API's data file on every call. ?. gives Nothing when the path is missing
            ' instead of throwing.
            Dim enPanel = Function(ruta As String) Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(api.Archivo)).SelectToken(ruta)?.ToString()
            ' The saves reach the file asynchronously, so the test polls. On failure the message
            ' shows the file contents.
            Assert.True(Esperar(Function() enPanel("businesses[0].tipoConteo") = "total" AndAlso enPanel("colaboradores[0].grupoConteoReemplazoId") = "7"),
                        File.ReadAllText(api.Archivo))
        End Using
    End Sub

    ' Un control se ve entero si cabe en el area de cada contenedor que lo rodea.
    Private Shared Function Entero(c As Control) As Boolean
        ' Everything is compared in screen coordinates, so nested containers with their own
        ' offsets can be checked against each other.
        Dim r = c.RectangleToScreen(c.ClientRectangle)
        Dim p = c.Parent
        Do Until p Is Nothing
            ' Client rectangles exclude borders and the title bar, so a control hidden under a
            ' form border counts as cut off. Checking stops at the first ancestor that does not
            ' fully contain the control.
            If Not p.RectangleToScreen(p.ClientRectangle).Contains(r) Then Return False
            p = p.Parent
        Loop
        Return True
    End Function

    ' Bajo Mono: las filas de las listas (hub y usuarios) caben su letra de 12 pt; el paginador, Cerrar y el resumen
    ' de Ventas se ven enteros, el resumen por encima de la barra de acciones.
    <Fact>
    Public Sub Listas_muestran_sus_filas_paginador_y_resumen_enteros()
        Preparar()
        Receta()
        ' Two users go into the Datos database, so both lists under test have exactly 2 rows (the
        ' hub has Harina and Azucar).
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Marta', '1', 'Empleado', 'Si'), ('Luis', '2', 'Administrador', 'Si')")
        Dim hub = Forma(New FrmInventarioHubV15())
        Dim usuarios = Forma(New FrmUsuarios_New())
        For Each g In {Grilla(hub), usuarios.dgvUsuarios}
            Assert.Equal(2, g.Rows.Count)
            ' A row must be at least the grid font's height plus 9 pixels. The message reports the
            ' actual height.
            Assert.True(g.Rows(0).Height >= g.DefaultCellStyle.Font.Height + 9, $"{g.Name}: fila de {g.Rows(0).Height} px")
        Next
        ' The summary label is found by its text, and First throws if no label reads "ENTRADAS:".
        Dim resumen = Controles(hub).OfType(Of Label).First(Function(l) l.Text = "ENTRADAS:")
        Dim barra = Campo(Of FlowLayoutPanel)(hub, "pnlActions")
        ' The action bar and the summary must not overlap on screen.
        Assert.False(barra.RectangleToScreen(barra.ClientRectangle).IntersectsWith(resumen.RectangleToScreen(resumen.ClientRectangle)))
        Assert.True(resumen.Height >= resumen.Font.Height, $"ENTRADAS: {resumen.Height} px")
        ' The pager controls are taken from both forms, then the closing and help buttons and the
        ' summary label are added. Each must lie entirely inside every container around it.
        For Each c In {"btnFirst", "btnPrev", "lblPage", "btnNext", "btnLast"}.SelectMany(Function(n) {Campo(Of Control)(hub, n), Campo(Of Control)(usuarios, n)}).Concat({usuarios.Cerrar, usuarios.BtnAyuda, Campo(Of Control)(hub, "BtnCerrar"), resumen})
            Assert.True(Entero(c), $"{c.FindForm().Name}.{c.Name} {c.Bounds} en {c.Parent.ClientRectangle}")
        Next
    End Sub

End Class
