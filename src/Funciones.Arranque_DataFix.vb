Option Compare Text

Partial Module Funciones
    ''' <summary>
    ''' Resuelve la ruta del ejecutable AyudaRemota.exe del instalador vigente.
    ''' Evalua primero una ruta configurada en Configuracion (AyudaRemota_RutaLocal)
    ''' para permitir override manual sin tocar codigo. En caso contrario deriva la
    ''' ruta a partir de Variables_Generales.Ruta.
    ''' Estructura esperada:
    '''     Ruta_Install
    '''     -> parent
    '''     -> parent (solo en PC auxiliar)
    '''     -> Instalador-{Modo_Instalador}\AyudaRemota.exe
    ''' Retorna String.Empty si no se puede resolver.
    ''' </summary>
    Private Function ObtenerRutaAyudaRemota() As String
        Try
            ' A configured path wins only if the file exists; a stale setting falls through to the
            ' derived path.
            Dim rutaConfigurada As String = ConfigurationService.Instance.GetConfigValue("AyudaRemota_RutaLocal", "")
            If Not String.IsNullOrEmpty(rutaConfigurada) AndAlso System.IO.File.Exists(rutaConfigurada) Then
                Return rutaConfigurada
            End If

            If String.IsNullOrEmpty(Variables_Generales.Ruta) Then Return String.Empty

            ' Parent is Nothing when Ruta is a drive root; the NullReferenceException lands in the
            ' Catch and the function returns String.Empty.
            Dim carpetaCallavia As String = New System.IO.DirectoryInfo(Variables_Generales.Ruta).Parent.FullName
            ' Option Compare Text makes this test case-insensitive, so "si" and "SI" also climb
            ' the extra level.
            If Variables_Generales.Pc_Auxiliar = "Si" Then
                carpetaCallavia = New System.IO.DirectoryInfo(carpetaCallavia).Parent.FullName
            End If

            ' The derived path is returned without a File.Exists check, so callers must verify it.
            ' For example, Ruta "C:\Callavia\App" gives
            ' "C:\Callavia\Instalador-{Modo_Instalador}\AyudaRemota.exe", or one level higher when
            ' Pc_Auxiliar is "Si".
            Return System.IO.Path.Combine(
                carpetaCallavia,
                "Instalador-" & Variables_Generales.Modo_Instalador,
                "AyudaRemota.exe")
        Catch
            Return String.Empty
        End Try
    End Function

    Private Tarea_Arranque As Task

    ''' <summary>
    ''' Cierra las conexiones OLE abiertas y fuerza un cierre total de todos los forms
    ''' de la aplicacion, incluido Ventana_Principal. Itera sobre una copia de la
    ''' coleccion de forms abiertos.
    ''' </summary>
    Private Sub CerrarConexionesYSalir()
        ' The startup task of Carga_Incial uses these connections and reopens them, so it must
        ' finish before they are closed.
        Try : Tarea_Arranque?.Wait() : Catch : End Try
        Try
            Variables_Generales.Conexion_Datos.Close()
        Catch
        End Try
        Try
            Variables_Generales.Conexion_Registros.Close()
        Catch
        End Try
        Try
            Variables_Generales.Conexion_Configuracion.Close()
        Catch
        End Try

        Try
            ' ToList takes a snapshot first because each Close removes the form from OpenForms,
            ' and enumerating the live collection would fail. Each Close has its own Try, so one
            ' failing form does not stop the others.
            For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                Try : f.Close() : Catch : End Try
            Next
        Catch
        End Try

        ' Ventana_Principal may already be closed by the loop above; any error here is ignored so
        ' Application.Exit always runs.
        Try : Ventana_Principal.Close() : Catch : End Try
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Copia las plantillas de BD templates a la ruta destino si no existen los archivos finales.
    ''' Solo se ejecuta cuando hay una ruta de BD configurada.
    ''' </summary>
    Public Sub EnsureBDTemplates(ByVal rutaDestino As String)
        If String.IsNullOrEmpty(rutaDestino) Then Return

        Try
            If Not System.IO.Directory.Exists(rutaDestino) Then
                System.IO.Directory.CreateDirectory(rutaDestino)
            End If
        Catch ex As Exception
            Return
        End Try

        Dim origenTemplates As String = System.IO.Path.Combine(
            System.AppDomain.CurrentDomain.BaseDirectory,
            "Resources", "BDTemplates")

        ' Without the template folder nothing is copied and no error is raised.
        If Not System.IO.Directory.Exists(origenTemplates) Then
            Return
        End If

        Dim plantillas() As String = {"Datos.accdb", "Registros.accdb", "Config.accdb"}

        For Each nombreArchivo As String In plantillas
            Dim rutaPlantilla As String = System.IO.Path.Combine(origenTemplates, nombreArchivo)
            Dim rutaTempDestino As String = System.IO.Path.Combine(rutaDestino, nombreArchivo)

            If Not System.IO.File.Exists(rutaTempDestino) AndAlso System.IO.File.Exists(rutaPlantilla) Then
                Try
                    ' overwrite is False, so an existing database is never replaced. A file
                    ' created between the Exists check and the copy makes Copy throw, and that
                    ' error is ignored.
                    System.IO.File.Copy(rutaPlantilla, rutaTempDestino, False)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-hidrata en memoria los datos de empresa desde el reader de principal
    ''' hacia las variables globales Nombre_Empresa / Nit_Empresa / etc.
    ''' Indices 4..8 = Nombre_Empresa, NIT_Empresa, Telefono, Ciudad, Direccion_Empresa.
    ''' IDEMPOTENTE: solo asigna si la global actual esta vacia; nunca pisa datos
    ''' existentes.
    ''' Ademas, para cada dato que falta en memoria lo persiste a la tabla
    ''' Configuracion via ConfigurationService.
    ''' </summary>
    Private Sub HidratarDesdePrincipalSiFaltante(lec As OleDb.OleDbDataReader)
        Try
            ' All five values are read before any global is touched. A reader not positioned on a
            ' row, or one with fewer than nine columns, throws here and leaves every global
            ' unchanged.
            Dim nombreP As String = If(IsDBNull(lec.GetValue(4)), "", lec.GetValue(4).ToString()).Trim()
            Dim nitP As String = If(IsDBNull(lec.GetValue(5)), "", lec.GetValue(5).ToString()).Trim()
            Dim telP As String = If(IsDBNull(lec.GetValue(6)), "", lec.GetValue(6).ToString()).Trim()
            Dim ciuP As String = If(IsDBNull(lec.GetValue(7)), "", lec.GetValue(7).ToString()).Trim()
            Dim dirP As String = If(IsDBNull(lec.GetValue(8)), "", lec.GetValue(8).ToString()).Trim()

            If String.IsNullOrEmpty(Variables_Generales.Nombre_Empresa) AndAlso Not String.IsNullOrEmpty(nombreP) Then
                ' Memory is assigned before persisting, so a failed SelfHealConfig still leaves
                ' the value usable for this session.
                Variables_Generales.Nombre_Empresa = nombreP
                SelfHealConfig("Nombre_Comercial", nombreP, "Razon social / nombre legal del negocio")
            End If
            If String.IsNullOrEmpty(Variables_Generales.Nit_Empresa) AndAlso Not String.IsNullOrEmpty(nitP) Then
                Variables_Generales.Nit_Empresa = nitP
                SelfHealConfig("NIT_Empresa", nitP, "NIT del negocio")
            End If
            If String.IsNullOrEmpty(Variables_Generales.Telefono) AndAlso Not String.IsNullOrEmpty(telP) Then
                Variables_Generales.Telefono = telP
                SelfHealConfig("Telefono_Empresa", telP, "Telefono del negocio")
            End If
            If String.IsNullOrEmpty(Variables_Generales.Ciudad_Empresa) AndAlso Not String.IsNullOrEmpty(ciuP) Then
                Variables_Generales.Ciudad_Empresa = ciuP
                SelfHealConfig("Ciudad_Empresa", ciuP, "Ciudad del negocio")
            End If
            If String.IsNullOrEmpty(Variables_Generales.Direccion_Empresa) AndAlso Not String.IsNullOrEmpty(dirP) Then
                Variables_Generales.Direccion_Empresa = dirP
                SelfHealConfig("Direccion_Empresa", dirP, "Direccion del negocio")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Guarda una clave:valor en la tabla Configuracion via ConfigurationService.
    ''' Silenciosa: si el guardado falla, la hidratacion en memoria ya quedo aplicada.
    ''' </summary>
    Private Sub SelfHealConfig(ByVal clave As String, ByVal valor As String, ByVal descripcion As String)
        Try
            ConfigurationService.Instance.SetConfigValue(clave, valor, "String", descripcion)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Normaliza columnas Precio_2/Precio_3 NULL en Datos.Productos
    ''' (Precio_2 = Precio, Precio_3 = Precio). Idempotente.
    ''' </summary>
    Public Sub DataFixPreciosNull()
        If Variables_Generales.Conexion_Datos Is Nothing Then Return

        Dim log As New Callavia.Infrastructure.Services.FileLogger("DataFixPreciosNull")
        ' The flag is True when the connection was already open. The method opens it only when it
        ' was not, and the Finally closes it only in that case, so a caller's open connection
        ' stays open.
        Dim estabaAbierta As Boolean = (Variables_Generales.Conexion_Datos.State = ConnectionState.Open)
        Try
            If Not estabaAbierta Then Variables_Generales.Conexion_Datos.Open()
            Using cmdP2 As New OleDb.OleDbCommand("UPDATE Productos SET Precio_2 = Precio WHERE Precio_2 IS NULL", Variables_Generales.Conexion_Datos)
                Dim a As Integer = cmdP2.ExecuteNonQuery()
                ' A log entry is written only when rows changed. A second run updates zero rows
                ' and logs nothing.
                If a > 0 Then log.Warn("Access", a & " productos Precio_2 NULL -> Precio")
            End Using
            Using cmdP3 As New OleDb.OleDbCommand("UPDATE Productos SET Precio_3 = Precio WHERE Precio_3 IS NULL", Variables_Generales.Conexion_Datos)
                Dim b As Integer = cmdP3.ExecuteNonQuery()
                If b > 0 Then log.Warn("Access", b & " productos Precio_3 NULL -> Precio")
            End Using
        Finally
            If Not estabaAbierta AndAlso Variables_Generales.Conexion_Datos.State = ConnectionState.Open Then
                Variables_Generales.Conexion_Datos.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Repuebla 'metodo_pago' en la tabla egresos (SQLite) desde el campo legacy
    ''' 'Egresos.Metodo' (Access) cuando llego vacio/NULL. Cruza via legacy_access_id.
    ''' Solo rellena donde metodo_pago esta vacio. Idempotente; skip silencioso si el
    ''' .accdb no se puede leer o no hay filas que rellenar.
    ''' </summary>
    Public Sub DataFixEgresosMetodo()
        If Variables_Generales.Conexion_Registros Is Nothing Then Return

        Dim sqliteOptDf As New SQLiteV15DataService()
        If Not sqliteOptDf.IsAvailable Then Return

        Dim pendientesDf As DataTable = sqliteOptDf.ExecuteQuery("SELECT legacy_access_id FROM egresos WHERE legacy_access_id IS NOT NULL AND (metodo_pago IS NULL OR TRIM(metodo_pago) = '')")
        If pendientesDf Is Nothing OrElse pendientesDf.Rows.Count = 0 Then Return

        Dim logEp As New Callavia.Infrastructure.Services.FileLogger("DataFixEgresosMetodo")
        ' The flag has the same meaning as in DataFixPreciosNull: the Finally closes
        ' Conexion_Registros only if this method opened it.
        Dim estabaAbiertaEp As Boolean = (Variables_Generales.Conexion_Registros.State = ConnectionState.Open)
        Try
            If Not estabaAbiertaEp Then Variables_Generales.Conexion_Registros.Open()

            Dim mapaMetodo As New Dictionary(Of String, String)()
            Try
                Using cmdLeer As New OleDb.OleDbCommand("SELECT ID, Metodo FROM Egresos", Variables_Generales.Conexion_Registros)
                    Using lec As OleDb.OleDbDataReader = cmdLeer.ExecuteReader()
                        While lec.Read()
                            If IsDBNull(lec(0)) Then Continue While
                            Dim val As String = If(IsDBNull(lec(1)), "", lec(1).ToString().Trim())
                            ' The key is the ID's string form and must equal
                            ' legacy_access_id.ToString() on the SQLite side. For a repeated ID,
                            ' the last non-empty Metodo wins.
                            If val <> "" Then mapaMetodo(lec(0).ToString()) = val
                        End While
                    End Using
                End Using
            Catch exLeer As Exception
                logEp.Warn("Access", "no se pudo leer Registros.Egresos.Metodo (skip): " & exLeer.Message)
                Return
            End Try
            If mapaMetodo.Count = 0 Then Return

            Dim rellenadas As Integer = 0
            Using connSqEp As New System.Data.SQLite.SQLiteConnection(sqliteOptDf.ConnectionString)
                connSqEp.Open()
                Using trxEp As System.Data.SQLite.SQLiteTransaction = connSqEp.BeginTransaction()
                    ' The UPDATE repeats the empty-value condition, so a row filled after the
                    ' pending query is never overwritten. Rows sharing one legacy id are filled by
                    ' the first matching UPDATE.
                    Using cmdUpd As New System.Data.SQLite.SQLiteCommand("UPDATE egresos SET metodo_pago = @met WHERE legacy_access_id = @lid AND (metodo_pago IS NULL OR TRIM(metodo_pago) = '')", connSqEp, trxEp)
                        Dim pM As System.Data.SQLite.SQLiteParameter = cmdUpd.Parameters.Add("@met", DbType.String)
                        Dim pL As System.Data.SQLite.SQLiteParameter = cmdUpd.Parameters.Add("@lid", DbType.String)
                        For Each rowEp As DataRow In pendientesDf.Rows
                            Dim lid As String = If(rowEp("legacy_access_id")?.ToString(), "")
                            If lid = "" Then Continue For
                            Dim met As String = ""
                            If mapaMetodo.TryGetValue(lid, met) Then
                                pM.Value = met
                                pL.Value = lid
                                rellenadas += cmdUpd.ExecuteNonQuery()
                            End If
                        Next
                    End Using
                    ' An exception before Commit skips it, and the transaction is rolled back on
                    ' dispose. It then propagates to the caller, because only the Access read is
                    ' caught.
                    trxEp.Commit()
                End Using
            End Using
            If rellenadas > 0 Then
                logEp.Warn("SQLite", rellenadas & " egresos legacy repoblados metodo_pago desde Registros.accdb por legacy_access_id")
            End If
        Finally
            If Not estabaAbiertaEp AndAlso Variables_Generales.Conexion_Registros.State = ConnectionState.Open Then
                Variables_Generales.Conexion_Registros.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Repuebla el catalogo 'Rubros' (Access) en la tabla 'rubros_egreso' (SQLite)
    ''' cuando esta vacia. Idempotente: solo actua si "rubros_egreso" existe y esta
    ''' vacia, y hace skip silencioso si el .accdb no se puede leer o la tabla no existe.
    ''' </summary>
    Public Sub DataFixRubros()
        If Variables_Generales.Conexion_Registros Is Nothing Then Return

        Dim sqliteOpt As New SQLiteV15DataService()
        If Not sqliteOpt.IsAvailable Then Return

        Try
            Dim countSq As Object = sqliteOpt.ExecuteScalar("SELECT COUNT(*) FROM rubros_egreso")
            ' A NULL or DBNull count falls through and is treated as an empty table.
            If countSq IsNot Nothing AndAlso Not IsDBNull(countSq) AndAlso Convert.ToInt32(countSq) > 0 Then
                Return ' SQLite ya tiene datos
            End If
        Catch
            Return ' tabla no existe o SQLite no listo
        End Try

        Dim log As New Callavia.Infrastructure.Services.FileLogger("DataFixRubros")
        Dim estabaAbierta As Boolean = (Variables_Generales.Conexion_Registros.State = ConnectionState.Open)
        Try
            If Not estabaAbierta Then Variables_Generales.Conexion_Registros.Open()

            Dim rubrosAcc As New List(Of Tuple(Of String, String, String))() ' (Concepto, Codigo, ID-Access)
            Try
                Using cmdR As New OleDb.OleDbCommand("SELECT ID, Concepto, Codigo FROM Rubros", Variables_Generales.Conexion_Registros)
                    Using rR As OleDb.OleDbDataReader = cmdR.ExecuteReader()
                        While rR.Read()
                            Dim conc As String = If(IsDBNull(rR(1)), "", rR(1).ToString().Trim())
                            ' Rows without a Concepto are dropped because nombre carries the
                            ' rubro's identity.
                            If conc = "" Then Continue While
                            Dim legId As String = If(IsDBNull(rR(0)), "", rR(0).ToString())
                            Dim cod As String = If(IsDBNull(rR(2)), "", rR(2).ToString().Trim())
                            rubrosAcc.Add(Tuple.Create(conc, cod, legId))
                        End While
                    End Using
                End Using
            Catch exLeer As Exception
                log.Warn("Access", "no se pudo leer Rubros (skip): " & exLeer.Message)
                Return
            End Try
            ' Nothing is inserted for an empty catalog, so every later startup reads Access again.
            If rubrosAcc.Count = 0 Then Return ' catalogo legitimamente vacio

            Dim insertados As Integer = 0
            Using connSq As New System.Data.SQLite.SQLiteConnection(sqliteOpt.ConnectionString)
                connSq.Open()
                Using trx As System.Data.SQLite.SQLiteTransaction = connSq.BeginTransaction()
                    Using cmdSqR As New System.Data.SQLite.SQLiteCommand("INSERT INTO rubros_egreso (nombre, tipo, legacy_access_id, activo) VALUES (@n, @t, @l, 1)", connSq, trx)
                        Dim pN As System.Data.SQLite.SQLiteParameter = cmdSqR.Parameters.Add("@n", DbType.String)
                        Dim pT As System.Data.SQLite.SQLiteParameter = cmdSqR.Parameters.Add("@t", DbType.String)
                        Dim pL As System.Data.SQLite.SQLiteParameter = cmdSqR.Parameters.Add("@l", DbType.String)
                        For Each r As Tuple(Of String, String, String) In rubrosAcc
                            pN.Value = r.Item1
                            ' An empty Codigo or ID is stored as NULL, never "".
                            pT.Value = If(Not String.IsNullOrEmpty(r.Item2), CObj(r.Item2), DBNull.Value)
                            pL.Value = If(Not String.IsNullOrEmpty(r.Item3), CObj(r.Item3), DBNull.Value)
                            insertados += cmdSqR.ExecuteNonQuery()
                        Next
                    End Using
                    trx.Commit()
                End Using
            End Using
            If insertados > 0 Then
                log.Warn("SQLite", insertados & " rubros poblados en rubros_egreso desde Access Rubros")
            End If
        Finally
            If Not estabaAbierta AndAlso Variables_Generales.Conexion_Registros.State = ConnectionState.Open Then
                Variables_Generales.Conexion_Registros.Close()
            End If
        End Try
    End Sub

End Module
