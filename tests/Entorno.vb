Imports System.IO

' Puesta en marcha de cada prueba detras de las compuertas de licencia: fija lo que la lista de PCs de
' Restricciones fija para un PC conocido (Ruta a una carpeta de datos propia, Modo_App, Modo_Instalador,
' Cantidad_Mesas...) y desde ahi llama al codigo del programa.
Public Module Entorno

    Public ReadOnly Dialogos As New List(Of String)
    Public RespuestaDialogos As DialogResult = DialogResult.OK
    ' Por nombre de formulario: la proxima vez que se muestre modal, la prueba lo maneja con esta accion
    ' (llenar y pulsar sus botones; debe cerrarlo) en vez de responderlo con RespuestaDialogos.
    Public ReadOnly AlMostrar As New Dictionary(Of String, Action(Of Form))
    Private ReadOnly _manejados As New HashSet(Of Form)
    <ThreadStatic> Private _vigia As Timer

    Public Function Preparar(Optional mesas As Integer = 21) As String
        ' Como en el programa, el hilo tiene el contexto de WinForms desde el comienzo: lo asincrono que el codigo empiece
        ' vuelve a este hilo, y xunit no lleva la prueba ni las siguientes a otro hilo.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "callavia-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        Ruta = carpeta & "\"
        Nombre_Pc = "PRUEBAS"
        Modo_App = 0
        Modo_Instalador = "CM"
        Limite_Impresion = 21
        Cantidad_Mesas = mesas
        Fecha_Inventario = "01/01/2025"
        Decimales = "No"
        ' El dia de trabajo empieza a medianoche en las pruebas (el corte del programa, Hora_Arqueo, es a las 5 am).
        Hora_Arqueo = Date.MinValue
        Business_Id = Nothing
        API_MODE = "Development"
        ' config.json (junto al ejecutable) se rehace en cada prueba para que ninguna herede lo de otra.
        File.Delete(Path.Combine(System.Windows.Forms.Application.StartupPath, "config.json"))
        LocalConfigurationService.Instance.LoadConfig()
        LocalConfigurationService.Instance.SetValue("HostVerificacionInternet", "127.0.0.1")
        VigilarDialogos()
        ' El programa se usa con la cultura de Colombia (fechas dd/MM, miles con punto).
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("es-CO")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture

        ' Como un arranque nuevo: los servicios del contenedor (datos de la Ruta anterior, intentos fallidos de
        ' sesion que bloquean una cuenta) no pasan de una prueba a otra.
        DependencyContainer.Instance.Clear()
        EnsureBDTemplates(Ruta)
        Conexion_Datos = Conexion("Datos")
        Conexion_Registros = Conexion("Registros")
        Conexion_Configuracion = Conexion("Config")
        Conectarse()
        Return carpeta
    End Function

    ' El tipo OleDbConnection del programa (el sustituto de stubs/) choca aqui con el de System.Data.
    Private Function Conexion(base As String) As Object
        Dim tipo As Type = GetType(Variables_Generales).GetField("Conexion_Datos").FieldType
        Return Activator.CreateInstance(tipo, "Provider = Microsoft.ACE.OLEDB.12.0;Data Source=" & Ruta & base & ".accdb;Persist Security Info=False;")
    End Function

    Public Sub Cerrar()
        For Each c In {Conexion_Datos, Conexion_Registros, Conexion_Configuracion}
            Try : c.Close() : Catch : End Try
        Next
    End Sub

    ' Arranca el sustituto del API (stubs/ApiServer) en 5258/3000 con su archivo de datos en la carpeta de la
    ' prueba (se relee en cada peticion: la prueba puede editarlo). Detenerlo con Dispose (Using).
    Public Function IniciarApi(datosJson As String) As ApiLocal
        Dim archivo As String = Path.Combine(Path.GetTempPath(), "callavia-api-" & Guid.NewGuid().ToString("N") & ".json")
        If Ruta IsNot Nothing Then archivo = Path.Combine(Ruta.TrimEnd("\"c), "api.json")
        File.WriteAllText(archivo, datosJson)
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until dir Is Nothing OrElse Directory.Exists(Path.Combine(dir.FullName, "stubs", "ApiServer", "bin"))
            dir = dir.Parent
        Loop
        Dim exe = Directory.GetFiles(Path.Combine(dir.FullName, "stubs", "ApiServer", "bin"), "ApiServer.exe", SearchOption.AllDirectories).
            OrderByDescending(Function(f) File.GetLastWriteTimeUtc(f)).First()
        Dim inicio As New ProcessStartInfo("mono", $"""{exe}"" ""{archivo}"" 5258 3000") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        Dim api As New ApiLocal With {.Archivo = archivo, .Proceso = Process.Start(inicio)}
        api.Proceso.BeginOutputReadLine()
        api.Proceso.BeginErrorReadLine()
        Dim limite = DateTime.Now.AddSeconds(15)
        Using cliente As New Net.WebClient()
            Do
                Try
                    cliente.DownloadString("http://127.0.0.1:5258/health")
                    Return api
                Catch ex As Net.WebException
                    If api.Proceso.HasExited OrElse DateTime.Now > limite Then api.Dispose() : Throw New InvalidOperationException("El sustituto del API no arranco", ex)
                    Threading.Thread.Sleep(200)
                End Try
            Loop
        End Using
    End Function

    Public Class ApiLocal
        Implements IDisposable
        Public Archivo As String
        Public Proceso As Process

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If Not Proceso.HasExited Then Proceso.Kill() : Proceso.WaitForExit(5000)
            Catch
            End Try
        End Sub
    End Class

    ' Los dialogos modales (MsgBox, formularios con ShowDialog) se responden solos para que ninguna prueba
    ' se quede esperando; su texto queda en Dialogos.
    Public Sub VigilarDialogos()
        Dialogos.Clear()
        AlMostrar.Clear()
        _manejados.Clear()
        RespuestaDialogos = DialogResult.OK
        If _vigia IsNot Nothing Then Return
        ' Como My.Application (UnhandledException) en el programa: un error en un mensaje de ventana no cierra
        ' la aplicacion; queda anotado.
        AddHandler System.Windows.Forms.Application.ThreadException, Sub(s, e) Dialogos.Add("Error: " & e.Exception.ToString())
        _vigia = New Timer With {.Interval = 300}
        AddHandler _vigia.Tick, Sub()
                                    ' Un dialogo con accion espera a que no haya otro modal sobre el: cerrado desde el bucle de otro,
                                    ' Mono deja el suyo esperando para siempre.
                                    Dim encima = System.Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                    For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                                        If f.Modal AndAlso Not _manejados.Contains(f) AndAlso (f Is encima OrElse Not AlMostrar.ContainsKey(f.Name)) Then
                                            Dialogos.Add(f.Text & ": " & TextoDe(f))
                                            Dim accion As Action(Of Form) = Nothing
                                            If AlMostrar.TryGetValue(f.Name, accion) Then
                                                ' La accion corre fuera del Tick (que no se repite mientras corre); si deja
                                                ' el formulario abierto, el Tick siguiente lo responde.
                                                AlMostrar.Remove(f.Name)
                                                _manejados.Add(f)
                                                f.BeginInvoke(New Action(Sub()
                                                                             Try : accion(f) : Catch ex As Exception : Dialogos.Add("Error: " & ex.ToString()) : Finally : _manejados.Remove(f) : End Try
                                                                         End Sub))
                                            Else
                                                f.DialogResult = RespuestaDialogos
                                            End If
                                        End If
                                    Next
                                End Sub
        _vigia.Start()
    End Sub

    ' Impresora de las pruebas: la cola de CUPS "Callavia_PDF" (cups-pdf) deja cada trabajo como un PDF en la
    ' carpeta PDF del usuario (Out ${HOME}/PDF de cups-pdf.conf). Impresos espera (acotado) a que las colas queden
    ' vacias con al menos "cuantos" PDF escritos desde "desde", y devuelve su texto (pdftotext), en orden.
    Public Const ImpresoraPdf As String = "Callavia_PDF"

    Public Function Impresos(desde As DateTime, Optional cuantos As Integer = 1, Optional segundos As Integer = 20) As List(Of String)
        Dim carpeta As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF"))
        Dim limite = DateTime.Now.AddSeconds(segundos)
        Dim nuevos As New List(Of System.IO.FileInfo)
        Do
            If carpeta.Exists Then nuevos = carpeta.GetFiles("*.pdf").Where(Function(f) f.LastWriteTime >= desde).OrderBy(Function(f) f.LastWriteTime).ToList()
            If nuevos.Count >= cuantos AndAlso Salida("lpstat", "-o").Trim() = "" Then Exit Do
            If DateTime.Now > limite Then Exit Do
            Threading.Thread.Sleep(250)
            carpeta.Refresh()
        Loop
        Return nuevos.Select(Function(f) Salida("pdftotext", $"-layout ""{f.FullName}"" -")).ToList()
    End Function

    Public Function Salida(programa As String, argumentos As String) As String
        Dim inicio As New ProcessStartInfo(programa, argumentos) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8, .CreateNoWindow = True}
        Using p = Process.Start(inicio)
            Dim texto = p.StandardOutput.ReadToEnd()
            p.WaitForExit(10000)
            Return texto
        End Using
    End Function

    ' El MessageBox de Mono dibuja su texto sin controles: se lee de sus campos.
    Private Function Textos(c As Control) As IEnumerable(Of String)
        Return c.Controls.Cast(Of Control).SelectMany(Function(h) {h.Text}.Concat(Textos(h)))
    End Function

    Private Function TextoDe(f As Form) As String
        Dim campos = f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Where(Function(c) c.FieldType Is GetType(String)).Select(Function(c) CStr(c.GetValue(f)))
        Return String.Join(" ", campos.Concat(Textos(f)))
    End Function

    ' Ayudas comunes de las pruebas.
    Public Sub Limpiar()
        For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        ' Tambien las instancias por defecto (My.Forms) que no se mostraron: la prueba siguiente crea las suyas.
        Dim formas = Global.Callavia.My.MyProject.Forms
        For Each c In formas.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) GetType(Form).IsAssignableFrom(x.FieldType))
            Dim f = CType(c.GetValue(formas), Form)
            If f IsNot Nothing Then f.Dispose() : c.SetValue(formas, Nothing)
        Next
        ' Lo que la prueba mando a imprimir sale de la cola antes de la siguiente.
        Impresos(DateTime.Now, 0)
        Cerrar()
    End Sub

    ' Bombea mensajes hasta que se cumpla la condicion (acotado).
    Public Function Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 20) As Boolean
        Dim limite = DateTime.Now.AddSeconds(segundos)
        Do Until condicion()
            If DateTime.Now > limite Then Return False
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Campo privado por reflexion, en el tipo o sus bases; los campos WithEvents de VB guardan el control en "_Nombre".
    Public Function Campo(Of T)(obj As Object, nombre As String) As T
        Dim tipo = obj.GetType()
        Do Until tipo Is Nothing
            Dim f = If(tipo.GetField(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly),
                       tipo.GetField("_" & nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly))
            If f IsNot Nothing Then Return CType(f.GetValue(obj), T)
            tipo = tipo.BaseType
        Loop
        Throw New MissingFieldException(nombre)
    End Function

    Public Function Llamar(obj As Object, metodo As String, ParamArray args As Object()) As Object
        Dim tipo = obj.GetType()
        Do Until tipo Is Nothing
            Dim m = tipo.GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return m.Invoke(obj, args)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMethodException(metodo)
    End Function

    Public Sub Clic(frm As Object, manejador As String)
        Llamar(frm, manejador, Nothing, EventArgs.Empty)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Function Forma(Of T As Form)(f As T) As T
        f.Show()
        System.Windows.Forms.Application.DoEvents()
        Return f
    End Function

    Public Function Controles(raiz As Control) As IEnumerable(Of Control)
        Return raiz.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Controles(c)))
    End Function

    Public Function Boton(raiz As Control, texto As String) As Button
        Return Controles(raiz).OfType(Of Button).First(Function(b) b.Text = texto)
    End Function

    ' La lista de cada pantalla V1.5 (ListaItems de FrmBaseListadoVisual).
    Public Function Grilla(f As Form) As DataGridView
        Return Campo(Of DataGridView)(f, "ListaItems")
    End Function

    Public Sub Seleccionar(f As Form, columna As String, valor As String)
        Dim g = Grilla(f)
        Dim fila = g.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) Convert.ToString(r.Cells(columna).Value) = valor)
        Assert.True(fila IsNot Nothing, $"{valor} no esta en {columna}: " & String.Join(",", g.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name)) & " / " &
                    String.Join("|", g.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).Select(Function(c) Convert.ToString(c.Value))) &
                    " / " & String.Join(vbLf, Dialogos))
        g.CurrentCell = fila.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' Escribe en la celda como el usuario: entra a editarla, teclea el texto y sale.
    Public Function Editar(grid As DataGridView, fila As Integer, columna As String, texto As String) As Boolean
        grid.CurrentCell = grid.Rows(fila).Cells(columna)
        grid.BeginEdit(True)
        grid.EditingControl.Text = texto
        Return grid.EndEdit()
    End Function

    ' Base SQLite (callavia.db) de la carpeta de la prueba.
    Public Function Sql(consulta As String) As DataTable
        Using c As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(Ruta.TrimEnd("\"c), "callavia.db") & ";Version=3;")
            c.Open()
            Dim t As New DataTable()
            Using cmd As New System.Data.SQLite.SQLiteCommand(consulta, c), r = cmd.ExecuteReader()
                t.Load(r)
            End Using
            Return t
        End Using
    End Function

    Public Function Valor(consulta As String) As Object
        Dim t = Sql(consulta)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ' Access (Datos, Registros, Config) por las funciones del programa.
    Public Function Consulta(base As String, sql As String) As DataTable
        Instruccion = sql
        Return Fun_Cargar_Datos_Multiples(base)
    End Function

    Public Function Valor(base As String, sql As String) As Object
        Dim t = Consulta(base, sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Public Sub Ejecutar(base As String, sql As String)
        Instruccion = sql
        Fun_Ejecutar_Consulta(base)
    End Sub

    ' Lanza el evento como lo haria el usuario (OnLeave, OnKeyPress, OnClick...), con todos sus manejadores.
    Public Sub Disparar(control As Control, metodo As String, e As EventArgs)
        control.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    Public Sub Disparar(control As Control, evento As String)
        Disparar(control, "On" & evento, EventArgs.Empty)
    End Sub

    ' El formulario de tipo T que el shell (V1.0 o V1.5) tiene embebido.
    Public Function Embebido(Of T As Form)(shell As Control) As T
        Dim frm As T = Nothing
        Assert.True(Esperar(Function()
                                frm = Controles(shell).OfType(Of T).FirstOrDefault(Function(f) Not f.IsDisposed)
                                Return frm IsNot Nothing
                            End Function, 30), String.Join(vbLf, Dialogos))
        Return frm
    End Function

    ' Responde los modales que aparezcan: cada uno con caja de texto (InputBox) recibe el siguiente texto y OK;
    ' los demas (MessageBox) Si. Detenerlo con Stop.
    Public Function Responder(ParamArray textos As String()) As Timer
        RespuestaDialogos = DialogResult.None
        Dim cola As New Queue(Of String)(textos)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                   Dim caja = Controles(f).OfType(Of TextBox).FirstOrDefault()
                                   Dialogos.Add(f.Text)
                                   If caja IsNot Nothing AndAlso cola.Count > 0 Then
                                       caja.Text = cola.Dequeue()
                                       f.DialogResult = DialogResult.OK
                                   Else
                                       f.DialogResult = If(caja Is Nothing, DialogResult.Yes, DialogResult.Cancel)
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

End Module
