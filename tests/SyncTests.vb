Imports System.Data.SQLite
Imports System.IO
Imports Newtonsoft.Json.Linq

' Servicios de sincronizacion con el API (sustituto en stubs/ApiServer) y migracion de Access a SQLite.
Public Class SyncTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test and disposes it afterwards, so
    ''' Entorno.Limpiar runs after each test here, whether the test passed or failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ''' <summary>
    ''' Preparar writes this address as API_Url_Produccion, and the tests that drive the inbox
    ''' service directly pass it to Configure, so both ways of configuring reach the same server.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1:5258"

    ' Negocio configurado como lo deja el primer arranque (FrmPrimerArranque) y datos del sustituto del API.
    Private Shared Function Preparar(Optional datos As String = "{}") As JObject
        Entorno.Preparar()
        ' The factory is reset right after the environment is prepared, so this test gets a newly
        ' created data service instead of one a previous test obtained.
        V15DataServiceFactory.Reset()
        ' Each element is a two-string array holding a key and a value, and all three are stored
        ' as String settings.
        For Each kv In {({"Business_Id", "biz_1"}), ({"Webhook_Token", "tok_1"}), ({"API_Url_Produccion", Url})}
            ConfigurationService.Instance.SetConfigValue(kv(0), kv(1), "String", "")
        Next
        ' The module-level Business_Id gets the same value as the stored setting, so code that
        ' reads either one sees biz_1.
        Business_Id = "biz_1"
        ' Cada prueba es un arranque nuevo: el cursor del inbox (since) solo vive en memoria.
        GetType(RemoteInboxSyncService).GetField("_lastSyncTimestamp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(RemoteInboxSyncService.Instance, "")
        ' The caller's JSON is parsed first, so a test can pass extra top-level arrays such as
        ' sync or insumosConfig; the default is an empty object.
        Dim d = JObject.Parse(datos)
        ' businesses is always overwritten, so any value for it in datos is lost. Its one entry
        ' uses the same business id and token as the settings above, so the server data and the
        ' local settings describe the same business.
        d("businesses") = JArray.Parse("[{""businessId"":""biz_1"",""webToken"":""tok_1"",""displayName"":""Negocio Uno""}]")
        ' Each test extends the returned object, serializes it and hands it to Entorno.IniciarApi.
        Return d
    End Function

    ''' <summary>
    ''' Each call opens a new connection to callavia.db in the Ruta folder, after TrimEnd removes a
    ''' trailing backslash from Ruta. The connection comes back open and the caller owns it, which
    ''' is why every caller wraps it in Using.
    ''' </summary>
    Private Shared Function Db() As SQLiteConnection
        Dim c As New SQLiteConnection("Data Source=" & Path.Combine(Ruta.TrimEnd("\"c), "callavia.db") & ";Version=3;")
        c.Open()
        Return c
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row. SQLite returns COUNT(*) as Int64,
    ''' which is why the counts below are compared with Long literals such as 1L.
    ''' </summary>
    Private Shared Function Escalar(sql As String) As Object
        Using c = Db(), cmd As New SQLiteCommand(sql, c)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Every cell of every row is turned into text and joined with "|", so a Contains check matches
    ''' a value in any column. The same string serves as the failure message.
    ''' </summary>
    Private Shared Function Textos(g As DataGridView) As String
        Return String.Join("|", g.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).Select(Function(c) Convert.ToString(c.Value)))
    End Function

    <Fact>
    Public Sub Inbox_trae_egreso_con_items_y_movimiento_una_vez_los_confirma_y_los_muestra()
        ' Dates are written as yyyy-MM-dd, the format the payloads use, so the egreso and the
        ' movement both carry today's date.
        Dim hoy = DateTime.Today.ToString("yyyy-MM-dd")
        Dim d = Preparar()
        ' The entries are in created_at order: the egreso first, then two items and one inventory
        ' movement that refer to it through egreso_sync_id. The parent therefore exists locally by
        ' the time its children are applied.
        d("inbox") = JArray.Parse("[" &
            "{""businessId"":""biz_1"",""entidad"":""egreso"",""sync_id"":""eg-1"",""created_at"":""2025-01-01T10:00:00Z"",""payload"":{""sync_id"":""eg-1"",""concepto"":""Compra plaza remota"",""total"":35000,""fecha_operativa"":""" & hoy & """}}," &
            "{""businessId"":""biz_1"",""entidad"":""egreso_item"",""sync_id"":""it-1"",""created_at"":""2025-01-01T10:00:01Z"",""payload"":{""egreso_sync_id"":""eg-1"",""orden"":1,""concepto"":""Tomate"",""cantidad"":2,""valor_unitario"":10000}}," &
            "{""businessId"":""biz_1"",""entidad"":""egreso_item"",""sync_id"":""it-2"",""created_at"":""2025-01-01T10:00:02Z"",""payload"":{""egreso_sync_id"":""eg-1"",""orden"":2,""concepto"":""Cebolla"",""cantidad"":3,""valor_unitario"":5000}}," &
            "{""businessId"":""biz_1"",""entidad"":""movimiento_inventario"",""sync_id"":""mv-1"",""created_at"":""2025-01-01T10:00:03Z"",""payload"":{""egreso_sync_id"":""eg-1"",""insumo_nombre"":""Tomate Chonto"",""insumo_sync_id"":""ins-uuid-1"",""tipo"":""ENTRADA"",""cantidad"":2,""fecha"":""" & hoy & """}}]")
        Dim sync = RemoteInboxSyncService.Instance
        Dim recibidos As New List(Of String)
        ' The handlers are kept in typed variables so Finally can remove the same delegate
        ' instances. The service is a shared singleton and would otherwise keep calling them
        ' during later tests.
        Dim alEgreso As RemoteInboxSyncService.EgresoRecibidoEventHandler = Sub(e) recibidos.Add(e.SyncId)
        Dim alMov As RemoteInboxSyncService.MovInventarioRecibidoEventHandler = Sub(m) recibidos.Add(m.SyncId)
        AddHandler sync.EgresoRecibido, alEgreso
        AddHandler sync.MovInventarioRecibido, alMov
        ' A half-second poll keeps each step well within the ten-second waits below.
        sync.PollIntervalMs = 500
        ' The shell is created outside the Try so Finally can always close and dispose it.
        Dim shell As New VentanaPrincipalV15()
        Using api = Entorno.IniciarApi(d.ToString())
            Try
                ' El shell arranca el sondeo del inbox con la configuracion del negocio.
                shell.Show()
                ' The private click handler is invoked by name with a null sender, which opens the
                ' expenses view inside the shell; Embebido then returns that embedded form.
                Llamar(shell, "BtnFinEgresos_Click", Nothing, EventArgs.Empty)
                Dim egresos = Embebido(Of FrmEgresosV15)(shell)
                ' This is true once every inbox entry in the server's data file carries acked_at.
                ' On an empty inbox, All would also be true.
                Dim acusados = Function() JObject.Parse(File.ReadAllText(api.Archivo))("inbox").All(Function(x) x("acked_at") IsNot Nothing)
                ' El insumo que crea el movimiento se sube aparte; editar el archivo antes pierde la edicion.
                Dim subido = Function() If(JObject.Parse(File.ReadAllText(api.Archivo))("sync"), New JArray()).Any(Function(x) CStr(x("table")) = "Insumos")
                ' Both the acknowledgements and the separate upload of an Insumos row must appear
                ' before the file is edited. The failure message carries the service's LastError
                ' and every dialog shown.
                Assert.True(Esperar(Function() acusados() AndAlso subido(), 10), sync.LastError & String.Join(vbLf, Entorno.Dialogos))
                Assert.True(Esperar(Function() Textos(Grilla(egresos)).Contains("Compra plaza remota"), 10), Textos(Grilla(egresos)))
                ' El siguiente sondeo no duplica nada aunque el servidor vuelva a servir lo mismo.
                Dim otra = JObject.Parse(File.ReadAllText(api.Archivo))
                ' For each entry, the parent of acked_at is its JProperty, so removing that
                ' property unmarks the entry. created_at moves to 2030, later than any cursor the
                ' service holds, so the server serves the entries again. The loop needs every
                ' entry to have acked_at, which the wait above guaranteed; a missing one would
                ' make Parent throw.
                For Each x In otra("inbox") : x("acked_at").Parent.Remove() : x("created_at") = "2030-01-01T00:00:00Z" : Next
                File.WriteAllText(api.Archivo, otra.ToString())
                ' A second round of acknowledgements shows the entries were fetched again, and the
                ' counts that follow show the repeat added nothing.
                Assert.True(Esperar(acusados, 10))
                ' Four entries delivered twice must still leave one egreso, two items joined
                ' through egreso_id and one movement.
                Assert.Equal(1L, Escalar("SELECT COUNT(*) FROM egresos WHERE sync_id = 'eg-1'"))
                Assert.Equal(2L, Escalar("SELECT COUNT(*) FROM egreso_items i JOIN egresos e ON e.id = i.egreso_id WHERE e.sync_id = 'eg-1'"))
                Assert.Equal(1L, Escalar("SELECT COUNT(*) FROM movimientos_inventario WHERE sync_id = 'mv-1'"))
                ' Both subscribed events fire on each delivery, so every id appears twice, with
                ' the egreso before the movement in each round. The items are not reported through
                ' either event.
                Assert.Equal({"eg-1", "mv-1", "eg-1", "mv-1"}, recibidos.ToArray())
                ' The movements view is opened only after the sync work is done, so its grid must
                ' already list the insumo named in the movement's payload.
                Llamar(shell, "BtnInvMovimientos_Click", Nothing, EventArgs.Empty)
                Dim movs = Embebido(Of FrmMovInventarioV15)(shell)
                Assert.True(Esperar(Function() Textos(Grilla(movs)).Contains("Tomate Chonto"), 10), Textos(Grilla(movs)))
            Finally
                ' The handlers come off the singleton first, then the shell closes and the polling
                ' stops, and Entorno.Cerrar runs last.
                RemoveHandler sync.EgresoRecibido, alEgreso
                RemoveHandler sync.MovInventarioRecibido, alMov
                shell.Close() : shell.Dispose()
                ' The inbox service is a singleton with its own timer, so stopping it here keeps
                ' it from polling during later tests.
                sync.Stop()
                Entorno.Cerrar()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Inbox_sin_servidor_espacia_los_sondeos_y_se_pone_al_dia_al_volver()
        Dim d = Preparar()
        ' The payload has no sync_id, yet the row is later found under eg-9, so the egreso is
        ' identified by the envelope's sync_id.
        d("inbox") = JArray.Parse("[{""businessId"":""biz_1"",""entidad"":""egreso"",""sync_id"":""eg-9"",""created_at"":""2025-01-01T10:00:00Z"",""payload"":{""concepto"":""Gas"",""total"":9000}}]")
        Dim sync = RemoteInboxSyncService.Instance
        ' With a 300 ms base, the wait below expects the timer to stretch to at least 1200 ms,
        ' four times the base, while no server is running.
        sync.PollIntervalMs = 300
        Try
            ' Configure comes before Start, and no shell is opened, so only the inbox service
            ' polls in this test.
            sync.Configure(Url, "biz_1", "tok_1")
            sync.Start()
            ' Reads the private System.Timers.Timer through reflection; its Interval is the delay
            ' currently used between polls.
            Dim intervalo = Function() CType(GetType(RemoteInboxSyncService).GetField("_timer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(sync), Timers.Timer).Interval
            Assert.True(Esperar(Function() intervalo() >= 1200, 5))
            ' The server starts only after the back-off has been seen, so the egreso can only
            ' arrive on one of the spaced-out polls.
            Using api = Entorno.IniciarApi(d.ToString())
                Assert.True(Esperar(Function() CLng(Escalar("SELECT COUNT(*) FROM egresos WHERE sync_id = 'eg-9'")) = 1, 15))
                ' After a successful poll the interval must return to exactly the 300 ms base.
                Assert.True(Esperar(Function() intervalo() = 300, 5))
            End Using
        Finally
            sync.Stop()
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Inbox_no_confirma_el_item_que_llega_antes_que_su_egreso_y_lo_aplica_al_volver_a_arrancar()
        Dim d = Preparar()
        ' The item comes first in created_at order, so when it is processed its egreso eg-7 does
        ' not yet exist locally.
        d("inbox") = JArray.Parse("[" &
            "{""businessId"":""biz_1"",""entidad"":""egreso_item"",""sync_id"":""it-7"",""created_at"":""2025-01-01T10:00:00Z"",""payload"":{""egreso_sync_id"":""eg-7"",""concepto"":""Hielo"",""cantidad"":1,""valor_unitario"":3000}}," &
            "{""businessId"":""biz_1"",""entidad"":""egreso"",""sync_id"":""eg-7"",""created_at"":""2025-01-01T10:00:01Z"",""payload"":{""concepto"":""Hielo"",""total"":3000}}]")
        Dim sync = RemoteInboxSyncService.Instance
        sync.PollIntervalMs = 300
        Using api = Entorno.IniciarApi(d.ToString())
            Try
                ' Finds one entry by sync_id and reports whether the server has marked it
                ' acknowledged.
                Dim acusado = Function(id As String) JObject.Parse(File.ReadAllText(api.Archivo))("inbox").Any(Function(x) CStr(x("sync_id")) = id AndAlso x("acked_at") IsNot Nothing)
                sync.Configure(Url, "biz_1", "tok_1")
                sync.Start()
                ' In the first run the egreso is acknowledged but the item is not, so an item that
                ' could not be attached is left on the server to be fetched again.
                Assert.True(Esperar(Function() acusado("eg-7"), 10))
                Assert.False(acusado("it-7"))
                ' Un arranque nuevo (sin cursor) lo vuelve a pedir, ya con su egreso.
                sync.Stop()
                ' Waiting on a condition that never holds is used here only to let about a second
                ' pass after Stop, so any poll already running can finish before the cursor is
                ' reset.
                Esperar(Function() False, 1)
                ' Clearing the private cursor gives the same state as a fresh start. With the
                ' cursor kept, the next poll would skip entries it had already been served.
                GetType(RemoteInboxSyncService).GetField("_lastSyncTimestamp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(sync, "")
                sync.Start()
                Assert.True(Esperar(Function() acusado("it-7"), 10))
                ' After the second start the item is attached to eg-7 exactly once, even though
                ' the egreso was applied in the first run.
                Assert.Equal(1L, Escalar("SELECT COUNT(*) FROM egreso_items i JOIN egresos e ON e.id = i.egreso_id WHERE e.sync_id = 'eg-7'"))
            Finally
                sync.Stop()
                Entorno.Cerrar()
            End Try
        End Using
    End Sub

    ' Filas que el servidor guardo por tabla.
    Private Shared Function Subidas(api As Entorno.ApiLocal) As Dictionary(Of String, Integer)
        ' Groups the server's stored sync rows by table name and counts each group. The data file
        ' must contain a sync array, because GroupBy on a missing one throws.
        Return JObject.Parse(File.ReadAllText(api.Archivo))("sync").GroupBy(Function(x) CStr(x("table"))).ToDictionary(Function(g) g.Key, Function(g) g.Count())
    End Function

    ''' <summary>
    ''' The statements run in order on one connection, each as its own command and with no
    ''' transaction, so each statement sees the effects of the ones before it.
    ''' </summary>
    Private Shared Sub Ejecutar(ParamArray sql As String())
        Using c = Db()
            For Each s In sql
                Using cmd As New SQLiteCommand(s, c) : cmd.ExecuteNonQuery() : End Using
            Next
        End Using
    End Sub

    <Theory>
    <InlineData("Si")>
    <InlineData("No")>
    Public Sub Subida_guarda_en_el_servidor_las_filas_que_informa(financiero As String)
        Dim d = Preparar()
        ' The server holds a config entry for the insumo with sync_uuid uuid-pan, giving 12 units
        ' per package; the last assertion checks that this value reaches the local insumos row.
        d("insumosConfig") = JArray.Parse("[{""businessId"":""biz_1"",""sync_uuid"":""uuid-pan"",""cantidad_por_unidad"":12,""unidad_conteo"":""paquete""}]")
        ' Sync_Financiero_Habilitado decides whether payments, the arqueo and egresos are
        ' uploaded; the Theory runs once with each value.
        ConfigurationService.Instance.SetConfigValue("Sync_Financiero_Habilitado", financiero, "String", "")
        V15DataServiceFactory.GetService()
        ' The data is two products, one insumo with a recipe line, one category, two egresos (one
        ' today, one in 2001), one arqueo with one detail row, and one active sale with a legacy
        ' id.
        Ejecutar("INSERT INTO productos (nombre, precio) VALUES ('Perro', 9000), ('Jugo', 4000)",
                 "INSERT INTO insumos (nombre, costo, sync_uuid) VALUES ('Pan', 500, 'uuid-pan')",
                 "INSERT INTO recetas (producto_id, insumo_id, cantidad) VALUES (1, 1, 1)",
                 "INSERT INTO categorias (nombre) VALUES ('Comidas')",
                 "INSERT INTO egresos (fecha, concepto, total) VALUES (date('now'), 'Hielo', 3000), ('2001-01-01', 'Viejo', 1)",
                 "INSERT INTO arqueos (fecha, saldo_inicial, total_ingresos, total_egresos, saldo_final) VALUES (date('now'), 100000, 13000, 3000, 110000)",
                 "INSERT INTO arqueo_detalle (arqueo_id, medio, monto) VALUES (1, 'efectivo', 13000)",
                 "INSERT INTO ventas (fecha, total, estado, legacy_access_id) VALUES (date('now'), 13000, 'Activa', 7)")
        ' Every confirmation shown during the sync is answered Yes.
        Entorno.RespuestaDialogos = DialogResult.Yes
        Using api = Entorno.IniciarApi(d.ToString())
            Try
                Dim frm As New FrmConfigDesarrolloV15()
                Llamar(frm, "BtnSyncPostgres_Click", Nothing, EventArgs.Empty)
                Assert.True(Esperar(Function() Entorno.Dialogos.Any(Function(x) x.StartsWith("Sync Exitoso")), 30), String.Join(vbLf, Entorno.Dialogos))
                Dim informe = Entorno.Dialogos.First(Function(x) x.StartsWith("Sync Exitoso"))
                Dim filas = Subidas(api)
                ' These catalog counts hold for both flag values: 2 products, 1 insumo, the recipe
                ' line as Insumos_Asignados and the category as Grupos_Productos.
                Dim esperadas As New Dictionary(Of String, Integer) From {{"Productos", 2}, {"Insumos", 1}, {"Insumos_Asignados", 1}, {"Grupos_Productos", 1}}
                If financiero = "Si" Then
                    ' With the flag on, the server must also hold one payment, one arqueo and one
                    ' egreso; only today's egreso is uploaded, not the one from 2001.
                    esperadas.Add("venta_pagos", 1) : esperadas.Add("arqueo", 1) : esperadas.Add("egresos", 1)
                Else
                    Assert.Contains("FINANCIERO OMITIDO", informe)
                End If
                ' Both sides are ordered by key so insertion order does not matter; an extra or
                ' missing table, or a wrong count, fails the comparison.
                Assert.Equal(esperadas.OrderBy(Function(x) x.Key), filas.OrderBy(Function(x) x.Key))
                Assert.Contains("Tablas: 5", informe)
                ' The report's row total must equal what the server stored: 5 rows with the flag
                ' off and 8 with it on.
                Assert.Contains("Filas: " & filas.Values.Sum(), informe)
                Assert.Equal(12L, CLng(Escalar("SELECT cantidad_por_unidad FROM insumos WHERE sync_uuid = 'uuid-pan'")))
                frm.Dispose()
            Finally
                Entorno.Cerrar()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Each statement goes through the legacy global Instruccion and Fun_Ejecutar_Consulta against
    ''' the named base; Instruccion is overwritten on every pass.
    ''' </summary>
    Private Shared Sub Legado(base As String, ParamArray sql As String())
        For Each texto In sql
            Instruccion = texto
            Fun_Ejecutar_Consulta(base)
        Next
    End Sub

    ''' <summary>
    ''' The inner query must name its column v. group_concat joins the values with commas, and when
    ''' there are no rows the NULL result becomes an empty string through Convert.ToString.
    ''' </summary>
    Private Shared Function Lista(sql As String) As String
        Using c = Db(), cmd As New SQLiteCommand("SELECT group_concat(v, ',') FROM (" & sql & ")", c)
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    ' Catalogo del legado con ids salteados: lo que cada migracion debe conservar.
    Private Shared Sub CatalogoLegado()
        ' The ids skip numbers (5, 9, 3, 8, 4, 6), which shows whether the migration keeps the
        ' legacy ids or renumbers the rows.
        Legado("Datos",
               "INSERT INTO Productos (ID, Producto, Precio, Inventario_Directo, Inventario, Costo) VALUES (5, 'Perro', 9000, False, 0, 0)",
               "INSERT INTO Productos (ID, Producto, Precio, Inventario_Directo, Inventario, Costo) VALUES (9, 'Jugo', 4000, False, 0, 0)",
               "INSERT INTO Insumos (ID, Insumo, Inventario_Directo, Inventario, Costo) VALUES (3, 'Pan', False, 20, 500)",
               "INSERT INTO Insumos (ID, Insumo, Inventario_Directo, Inventario, Costo) VALUES (8, 'Salchicha', False, 10, 1500)",
               "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Perro', 'Pan', 1, 500, 500)",
               "INSERT INTO Grupos_Productos (ID, Grupo) VALUES (4, 'Comidas')",
               "INSERT INTO Usuarios (ID, Nombre, Contraseña, Rol, Activo) VALUES (6, 'Ana', '1234', 'Administrador', 'Si')")
    End Sub

    ''' <summary>
    ''' Uses the same shape that Catalogo builds: products as id:name, then insumos, then
    ''' categories, then recipes as product/insumo, with the sections joined by " | ".
    ''' </summary>
    Private Const CatalogoMigrado As String = "5:Perro,9:Jugo | 3:Pan,8:Salchicha | 4:Comidas | Perro/Pan"

    Private Shared Function Catalogo() As String
        ' Each Lista call returns one comma-joined section; the recipe section joins products and
        ' insumos so it shows names instead of ids.
        Return String.Join(" | ", Lista("SELECT id || ':' || nombre AS v FROM productos ORDER BY id"), Lista("SELECT id || ':' || nombre AS v FROM insumos ORDER BY id"),
            Lista("SELECT id || ':' || nombre AS v FROM categorias ORDER BY id"),
            Lista("SELECT p.nombre || '/' || i.nombre AS v FROM recetas r JOIN productos p ON p.id = r.producto_id JOIN insumos i ON i.id = r.insumo_id"))
    End Function

    <Fact>
    Public Sub Migracion_del_legado_conserva_filas_e_ids_y_repetirla_no_agrega_nada()
        ' Only the business configuration is needed here, so the returned JSON is discarded and no
        ' server is started.
        Preparar()
        CatalogoLegado()
        ' Two Ingresos rows share ID 20 and must become one sale with two detail lines, which
        ' appears as 20:2. Egresos 11 and 12, arqueo 4 and rubro 2 must keep their legacy ids.
        Legado("Registros",
               "INSERT INTO Ingresos (ID, Fecha, Producto, Cantidad, Precio, Total, Hora, Estado, Usuario) VALUES (20, #2025-03-01#, 'Perro', 2, 9000, 18000, #10:00:00#, 'Activa', 'Ana')",
               "INSERT INTO Ingresos (ID, Fecha, Producto, Cantidad, Precio, Total, Hora, Estado, Usuario) VALUES (20, #2025-03-01#, 'Jugo', 1, 4000, 4000, #10:00:00#, 'Activa', 'Ana')",
               "INSERT INTO Egresos (ID, Fecha, Concepto, Total, Metodo, Hora) VALUES (11, #2025-03-01#, 'Hielo', 3000, 'Caja', #11:00:00#)",
               "INSERT INTO Egresos (ID, Fecha, Concepto, Total, Metodo, Hora) VALUES (12, #2025-03-02#, 'Gas', 9000, 'Caja', #11:00:00#)",
               "INSERT INTO Arqueo (ID, Fecha, Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario, Hora, Caja) VALUES (4, #2025-03-01#, 100000, 22000, 3000, 119000, 0, 'Ana', #22:00:00#, 'Ana')",
               "INSERT INTO Rubros (ID, Concepto, Codigo) VALUES (2, 'Servicios', 'Gasto')")
        Entorno.RespuestaDialogos = DialogResult.Yes
        Try
            Dim frm As New FrmConfigDesarrolloV15()
            Dim estado = ""
            ' The migration runs twice, and the snapshot after the second run must equal the
            ' first, so repeating it adds no rows.
            For vez = 1 To 2
                Entorno.Dialogos.Clear()
                Llamar(frm, "BtnMigrarLegacy_Click", Nothing, EventArgs.Empty)
                Assert.True(Esperar(Function() Entorno.Dialogos.Any(Function(x) x.StartsWith("Migracion legacy completada")), 60), String.Join(vbLf, Entorno.Dialogos))
                ' Besides the catalog, the snapshot holds the users, each legacy sale id with its
                ' detail count, and the legacy ids of egresos, arqueos and rubros.
                Dim ahora = String.Join(" | ", Catalogo(), Lista("SELECT nombre AS v FROM usuarios ORDER BY id"),
                    Lista("SELECT v.legacy_access_id || ':' || COUNT(d.id) AS v FROM ventas v JOIN venta_detalle d ON d.venta_id = v.id GROUP BY v.id"),
                    Lista("SELECT legacy_access_id AS v FROM egresos ORDER BY id"), Lista("SELECT legacy_access_id AS v FROM arqueos"),
                    Lista("SELECT legacy_access_id AS v FROM rubros_egreso"))
                If vez = 2 Then Assert.Equal(estado, ahora)
                estado = ahora
            Next
            ' Expected snapshot: the catalog, the single user, sale 20 with two lines, egresos 11
            ' and 12, arqueo 4 and rubro 2.
            Assert.Equal(CatalogoMigrado & " | Ana | 20:2 | 11,12 | 4 | 2", estado)
            ' Cada producto del legado recibe su cedula (sync_uuid) en Access y la lleva igual a SQLite.
            Instruccion = "SELECT sync_uuid FROM Productos ORDER BY ID"
            ' The identifiers are read back from the Access Datos base through the legacy loader,
            ' in ID order.
            Dim cedulas = Fun_Cargar_Datos_Multiples("Datos").Rows.Cast(Of DataRow).Select(Function(r) Convert.ToString(r(0))).ToList()
            ' Every identifier must have at least 32 characters, which also rules out empty
            ' values.
            Assert.True(cedulas.All(Function(c) c.Length >= 32), String.Join(",", cedulas))
            ' Both lists are in id order, and they line up because the ids were kept.
            Assert.Equal(String.Join(",", cedulas), Lista("SELECT sync_uuid AS v FROM productos ORDER BY id"))
            ' Una cantidad con decimales (la cultura es-CO la escribe 1,5) llega igual a la venta migrada.
            Legado("Registros", "INSERT INTO Ingresos (ID, Fecha, Producto, Cantidad, Precio, Total, Hora, Estado, Usuario) VALUES (21, #2025-03-02#, 'Jugo', 1.5, 4000, 6000, #12:00:00#, 'Activa', 'Ana')")
            Entorno.Dialogos.Clear()
            Llamar(frm, "BtnMigrarLegacy_Click", Nothing, EventArgs.Empty)
            Assert.True(Esperar(Function() Entorno.Dialogos.Any(Function(x) x.StartsWith("Migracion legacy completada")), 60), String.Join(vbLf, Entorno.Dialogos))
            ' A quantity of 1.5 at 4000 gives a total of 6000; the expected text shows the
            ' quantity kept as a decimal. legacy_access_id is compared as the text '21'.
            Assert.Equal("1.5:4000:6000", Lista("SELECT d.cantidad || ':' || CAST(d.precio_unitario AS INTEGER) || ':' || CAST(v.total AS INTEGER) AS v FROM ventas v JOIN venta_detalle d ON d.venta_id = v.id WHERE v.legacy_access_id = '21'"))
            frm.Dispose()
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Migracion_basica_de_Datos_conserva_el_catalogo_y_repetirla_no_agrega_nada()
        Preparar()
        CatalogoLegado()
        ' Con registros en SQLite la migracion completa automatica no vuelve a correr detras.
        Legado("Registros", "INSERT INTO Egresos (ID, Fecha, Concepto, Total, Metodo, Hora) VALUES (11, #2025-03-01#, 'Hielo', 3000, 'Caja', #11:00:00#)")
        Entorno.RespuestaDialogos = DialogResult.Yes
        Try
            Dim frm As New FrmConfiguracionGeneral()
            For vez = 1 To 2
                Entorno.Dialogos.Clear()
                Llamar(frm, "BtnDevMigrar_Click", Nothing, EventArgs.Empty)
                Assert.True(Esperar(Function() Entorno.Dialogos.Any(Function(x) x.StartsWith("Éxito")), 60), String.Join(vbLf, Entorno.Dialogos))
                ' After each of the two runs the catalog must equal CatalogoMigrado, so the ids
                ' are kept and the second run duplicates nothing.
                Assert.Equal(CatalogoMigrado, Catalogo())
            Next
            frm.Dispose()
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Pedido_del_panel_entra_una_vez_y_avisa_una_vez()
        Dim d = Preparar()
        ' The one ordenes row is for table 4 and has one line of 2 × 9000, so the notification
        ' must report a total of 18000.
        d("sync") = JArray.Parse("[{""table"":""ordenes"",""businessId"":""biz_1"",""rowId"":""ord-1"",""data"":{""id"":""ord-1"",""mesa"":4,""usuario_panel"":""Luis"",""detalle"":[{""producto_id"":1,""nombre_producto"":""Perro"",""cantidad"":2,""precio"":9000}]}}]")
        Dim pedidos = RemoteOrderService.Instance
        Dim avisos As New List(Of String)
        ' Each notification is recorded as panel user and total, and the final list must hold
        ' exactly one entry.
        Dim alPedido As RemoteOrderService.NewOrderReceivedEventHandler = Sub(p) avisos.Add(p.UsuarioPanel & ":" & p.Total)
        AddHandler pedidos.NewOrderReceived, alPedido
        ' Polling every 300 ms gives several rounds within the extra two-second wait below.
        pedidos.PollIntervalMs = 300
        Dim shell As New VentanaPrincipalV15()
        Using api = Entorno.IniciarApi(d.ToString())
            Try
                ' El shell arranca el sondeo de pedidos remotos con la configuracion del negocio.
                shell.Show()
                Assert.True(Esperar(Function() avisos.Count > 0, 30), String.Join(vbLf, Entorno.Dialogos))
                ' A condition that never holds lets about two more seconds of polling run; if the
                ' order were delivered again, a second notification would appear.
                Esperar(Function() False, 2) ' unos sondeos mas
                Assert.Equal({"Luis:18000"}, avisos.ToArray())
                ' The order's mesa must be stored as mesa_numero and its id as sync_id.
                Assert.Equal("4:Luis:ord-1", Lista("SELECT mesa_numero || ':' || usuario_panel || ':' || sync_id AS v FROM pedidos"))
                ' The CAST turns the stored quantity into an integer so the text reads x2.
                Assert.Equal("Perro x2", Lista("SELECT nombre_producto || ' x' || CAST(cantidad AS INTEGER) AS v FROM pedido_detalle"))
            Finally
                RemoveHandler pedidos.NewOrderReceived, alPedido
                shell.Close() : shell.Dispose()
                ' RemoteOrderService is also a singleton, so stopping it keeps its polls out of
                ' later tests.
                pedidos.Stop()
                Entorno.Cerrar()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Enriquecimiento_de_clientes_completa_el_local_agrega_el_nuevo_y_no_repite()
        Preparar()
        Legado("Datos",
               "INSERT INTO Clientes (ID, Nombre, Telefono, Direccion, Correo) VALUES ('C-1', 'Rosa Diaz', '3001', 'Calle 1', 'rosa@correo')",
               "INSERT INTO Clientes (ID, Nombre, Telefono, Direccion) VALUES ('C-2', 'Pedro Paz', '', 'Calle 2')")
        V15DataServiceFactory.GetService()
        ' Any existing clientes rows are removed first. That leaves one local client whose name
        ' differs from the first legacy one but whose phone, 3001, is the same.
        Ejecutar("DELETE FROM clientes", "INSERT INTO clientes (nombre, telefono, direccion) VALUES ('Rosa', '3001', 'Cra 9')")
        Try
            For vez = 1 To 2
                Dim r = ClientesEnriquecimientoService.Enriquecer()
                Assert.True(r.Ok, r.ErrorMsg)
                ' Expected after each pass: the local client keeps its name and address and gains
                ' identification C-1 and the email; the second legacy client is added with its id
                ' and address but no phone or email. The second pass must change nothing.
                Assert.Equal("Rosa:3001:C-1:Cra 9:rosa@correo,Pedro Paz::C-2:Calle 2:",
                             Lista("SELECT nombre || ':' || telefono || ':' || identificacion || ':' || direccion || ':' || COALESCE(correo,'') AS v FROM clientes ORDER BY id"))
            Next
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Sirve una imagen PNG en el puerto dado (el logo que el negocio tiene publicado).
    Private Shared Function ServirLogo(puerto As Integer) As Net.HttpListener
        Dim servidor As New Net.HttpListener()
        servidor.Prefixes.Add($"http://127.0.0.1:{puerto}/")
        servidor.Start()
        Dim png As Byte()
        ' A blank 4 × 4 bitmap is encoded as PNG once, and every request gets these same bytes
        ' whatever path it asks for.
        Using bmp As New Bitmap(4, 4), ms As New MemoryStream()
            bmp.Save(ms, Imaging.ImageFormat.Png)
            png = ms.ToArray()
        End Using
        ' The loop runs on the thread pool until the listener stops. GetContext then throws, the
        ' empty Catch swallows the error, and the IsListening check ends the loop.
        Threading.Tasks.Task.Run(Sub()
                                     Do While servidor.IsListening
                                         Try
                                             Dim ctx = servidor.GetContext()
                                             ctx.Response.ContentType = "image/png"
                                             ctx.Response.OutputStream.Write(png, 0, png.Length)
                                             ctx.Response.Close()
                                         Catch
                                         End Try
                                     Loop
                                 End Sub)
        ' The caller owns the listener and must stop it, as this test does in Finally.
        Return servidor
    End Function

    <Fact>
    Public Sub Arranque_de_negocio_configurado_trae_el_logo_que_falta_y_deja_su_log()
        Dim d = Preparar()
        Dim logo = Path.Combine(Ruta.TrimEnd("\"c), "logo_negocio.png")
        ' The port in the logo URL must match the one passed to ServirLogo below.
        ConfigurationService.Instance.SetConfigValue("Logo_URL", "http://127.0.0.1:5261/logo.png", "String", "")
        ' This is the download target: the assertions expect the file here, with no .pendiente
        ' file left beside it.
        ConfigurationService.Instance.SetConfigValue("Logo_RutaLocal", logo, "String", "")
        Dim log = Path.Combine(Ruta.TrimEnd("\"c), "Logs", "sync_logs.log")
        Dim servidor = ServirLogo(5261)
        Try
            Using api = Entorno.IniciarApi(d.ToString())
                ' Startup runs while both the API server and the logo listener are up.
                Carga_Incial()
                ' Al negar la licencia Carga_Incial cierra con Application.Exit, que deja una salida pendiente en la
                ' cola de mensajes: un dialogo la consume para que no cierre el siguiente.
                MessageBox.Show("")
                ' The log must record BINARIO_DESCARGADO before the server is closed; the failure
                ' message lists the dialogs.
                Assert.True(Esperar(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("BINARIO_DESCARGADO"), 20), String.Join(vbLf, Entorno.Dialogos))
            End Using
            ' The startup link entry is checked after the server closes, since the wait above
            ' already guaranteed the log exists.
            Assert.Contains("VINCULACION_STARTUP", File.ReadAllText(log))
            Assert.True(File.Exists(logo))
            Assert.False(File.Exists(logo & ".pendiente"))
        Finally
            ' The listener is stopped in Finally so its port is released even when an assertion
            ' fails.
            servidor.Stop()
            Entorno.Cerrar()
        End Try
    End Sub

End Class
