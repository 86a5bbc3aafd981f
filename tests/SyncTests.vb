Imports System.Data.SQLite
Imports System.IO
Imports Newtonsoft.Json.Linq

' Servicios de sincronizacion con el API (sustituto en stubs/ApiServer) y migracion de Access a SQLite.
Public Class SyncTests

    Private Const Url As String = "http://127.0.0.1:5258"

    ' Negocio configurado como lo deja el primer arranque (FrmPrimerArranque) y datos del sustituto del API.
    Private Shared Function Preparar(Optional datos As String = "{}") As JObject
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        For Each kv In {({"Business_Id", "biz_1"}), ({"Webhook_Token", "tok_1"}), ({"API_Url_Produccion", Url})}
            ConfigurationService.Instance.SetConfigValue(kv(0), kv(1), "String", "")
        Next
        Business_Id = "biz_1"
        Dim d = JObject.Parse(datos)
        d("businesses") = JArray.Parse("[{""businessId"":""biz_1"",""webToken"":""tok_1"",""displayName"":""Negocio Uno""}]")
        Return d
    End Function

    Private Shared Function Db() As SQLiteConnection
        Dim c As New SQLiteConnection("Data Source=" & Path.Combine(Ruta.TrimEnd("\"c), "callavia.db") & ";Version=3;")
        c.Open()
        Return c
    End Function

    Private Shared Function Escalar(sql As String) As Object
        Using c = Db(), cmd As New SQLiteCommand(sql, c)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 10) As Boolean
        Dim limite = DateTime.Now.AddSeconds(segundos)
        Do Until condicion()
            If DateTime.Now > limite Then Return False
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    ' La lista de cada pantalla V1.5 (ListaItems de FrmBaseListadoVisual).
    Private Shared Function Grilla(f As Form) As DataGridView
        Return CType(GetType(FrmBaseListadoVisual).GetField("ListaItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), DataGridView)
    End Function

    Private Shared Function Textos(g As DataGridView) As String
        Return String.Join("|", g.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).Select(Function(c) Convert.ToString(c.Value)))
    End Function

    Private Shared Function Llamar(obj As Object, metodo As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(obj, args)
    End Function

    Private Shared Function Embebido(Of T As Form)(shell As Control) As T
        Dim frm As T = Nothing
        Esperar(Function()
                    frm = shell.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)).OfType(Of T).FirstOrDefault(Function(f) Not f.IsDisposed)
                    Return frm IsNot Nothing
                End Function, 30)
        Return frm
    End Function

    <Fact>
    Public Sub Inbox_trae_egreso_con_items_y_movimiento_una_vez_los_confirma_y_los_muestra()
        Dim hoy = DateTime.Today.ToString("yyyy-MM-dd")
        Dim d = Preparar()
        d("inbox") = JArray.Parse("[" &
            "{""businessId"":""biz_1"",""entidad"":""egreso"",""sync_id"":""eg-1"",""created_at"":""2025-01-01T10:00:00Z"",""payload"":{""sync_id"":""eg-1"",""concepto"":""Compra plaza remota"",""total"":35000,""fecha_operativa"":""" & hoy & """}}," &
            "{""businessId"":""biz_1"",""entidad"":""egreso_item"",""sync_id"":""it-1"",""created_at"":""2025-01-01T10:00:01Z"",""payload"":{""egreso_sync_id"":""eg-1"",""orden"":1,""concepto"":""Tomate"",""cantidad"":2,""valor_unitario"":10000}}," &
            "{""businessId"":""biz_1"",""entidad"":""egreso_item"",""sync_id"":""it-2"",""created_at"":""2025-01-01T10:00:02Z"",""payload"":{""egreso_sync_id"":""eg-1"",""orden"":2,""concepto"":""Cebolla"",""cantidad"":3,""valor_unitario"":5000}}," &
            "{""businessId"":""biz_1"",""entidad"":""movimiento_inventario"",""sync_id"":""mv-1"",""created_at"":""2025-01-01T10:00:03Z"",""payload"":{""egreso_sync_id"":""eg-1"",""insumo_nombre"":""Tomate Chonto"",""insumo_sync_id"":""ins-uuid-1"",""tipo"":""ENTRADA"",""cantidad"":2,""fecha"":""" & hoy & """}}]")
        Dim sync = RemoteInboxSyncService.Instance
        Dim recibidos As New List(Of String)
        Dim alEgreso As RemoteInboxSyncService.EgresoRecibidoEventHandler = Sub(e) recibidos.Add(e.SyncId)
        Dim alMov As RemoteInboxSyncService.MovInventarioRecibidoEventHandler = Sub(m) recibidos.Add(m.SyncId)
        AddHandler sync.EgresoRecibido, alEgreso
        AddHandler sync.MovInventarioRecibido, alMov
        sync.PollIntervalMs = 500
        Dim shell As New VentanaPrincipalV15()
        Using api = Entorno.IniciarApi(d.ToString())
            Try
                ' El shell arranca el sondeo del inbox con la configuracion del negocio.
                shell.Show()
                Llamar(shell, "BtnFinEgresos_Click", Nothing, EventArgs.Empty)
                Dim egresos = Embebido(Of FrmEgresosV15)(shell)
                Dim acusados = Function() JObject.Parse(File.ReadAllText(api.Archivo))("inbox").All(Function(x) x("acked_at") IsNot Nothing)
                Assert.True(Esperar(acusados), sync.LastError & String.Join(vbLf, Entorno.Dialogos))
                Assert.True(Esperar(Function() Textos(Grilla(egresos)).Contains("Compra plaza remota")), Textos(Grilla(egresos)))
                ' El siguiente sondeo no duplica nada aunque el servidor vuelva a servir lo mismo.
                Dim otra = JObject.Parse(File.ReadAllText(api.Archivo))
                For Each x In otra("inbox") : x("acked_at").Parent.Remove() : x("created_at") = "2030-01-01T00:00:00Z" : Next
                File.WriteAllText(api.Archivo, otra.ToString())
                Assert.True(Esperar(acusados))
                Assert.Equal(1L, Escalar("SELECT COUNT(*) FROM egresos WHERE sync_id = 'eg-1'"))
                Assert.Equal(2L, Escalar("SELECT COUNT(*) FROM egreso_items i JOIN egresos e ON e.id = i.egreso_id WHERE e.sync_id = 'eg-1'"))
                Assert.Equal(1L, Escalar("SELECT COUNT(*) FROM movimientos_inventario WHERE sync_id = 'mv-1'"))
                Assert.Equal({"eg-1", "mv-1", "eg-1", "mv-1"}, recibidos.ToArray())
                Llamar(shell, "BtnInvMovimientos_Click", Nothing, EventArgs.Empty)
                Dim movs = Embebido(Of FrmMovInventarioV15)(shell)
                Assert.True(Esperar(Function() Textos(Grilla(movs)).Contains("Tomate Chonto")), Textos(Grilla(movs)))
            Finally
                RemoveHandler sync.EgresoRecibido, alEgreso
                RemoveHandler sync.MovInventarioRecibido, alMov
                shell.Close() : shell.Dispose()
                sync.Stop()
                Entorno.Cerrar()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Inbox_sin_servidor_espacia_los_sondeos_y_se_pone_al_dia_al_volver()
        Dim d = Preparar()
        d("inbox") = JArray.Parse("[{""businessId"":""biz_1"",""entidad"":""egreso"",""sync_id"":""eg-9"",""created_at"":""2025-01-01T10:00:00Z"",""payload"":{""concepto"":""Gas"",""total"":9000}}]")
        Dim sync = RemoteInboxSyncService.Instance
        sync.PollIntervalMs = 300
        Try
            sync.Configure(Url, "biz_1", "tok_1")
            sync.Start()
            Dim intervalo = Function() CType(GetType(RemoteInboxSyncService).GetField("_timer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(sync), Timers.Timer).Interval
            Assert.True(Esperar(Function() intervalo() >= 1200, 5))
            Using api = Entorno.IniciarApi(d.ToString())
                Assert.True(Esperar(Function() CLng(Escalar("SELECT COUNT(*) FROM egresos WHERE sync_id = 'eg-9'")) = 1, 15))
                Assert.True(Esperar(Function() intervalo() = 300, 5))
            End Using
        Finally
            sync.Stop()
            Entorno.Cerrar()
        End Try
    End Sub

End Class
