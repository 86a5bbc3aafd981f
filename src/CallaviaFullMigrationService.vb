Option Compare Text

Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.IO

Public Class CallaviaFullMigrationService

    ''' Orden de tablas para la migración. Se migra en bloques especializados contra el correcto .accdb.
    ''' Datos.accdb contiene infraestructura; Registros.accdb contiene operación financiera/análisis.
    Private ReadOnly _datosTablas As String() = {
        "Principal", "Grupos_Productos", "Productos", "Insumos", "Insumos_Asignados",
        "Usuarios", "Configuracion_Inventario", "Configuracion_Sistema",
        "Mesa", "Domicilios",
        "Stock_Disponible", "Stock_Alquilado", "Stock_Movimientos"
    }
    Private ReadOnly _registrosTablas As String() = {
        "Ingresos", "Egresos", "Creditos", "Arqueo", "Fidelizacion",
        "Notificaciones", "Verificacion_Inventario", "Movimientos_Inventario", "Rubros"
    }

    ''' <summary>
    ''' The flag is read only between tables, so a table being copied runs to the end. Tables
    ''' skipped by cancellation never count, and progress stays below 100.
    ''' </summary>
    Private _cancelRequested As Boolean = False
    Private _tablesCompleted As Integer = 0
    ''' <summary>
    ''' _totalTables is 22 (13 + 9) once MigrateAll starts. Every table adds one to
    ''' _tablesCompleted, so after 11 tables progress reads 50%.
    ''' </summary>
    Private _totalTables As Integer = 0

    ' Cada N filas migradas dentro de una tabla se dispara RowBatchProgress para que
    ' el usuario vea que el proceso está vivo en tablas grandes (ej. Ingresos/Egresos
    ' con miles de registros).
    Private Const ROW_BATCH_PROGRESS_EVERY As Integer = 2000

    Public Event ProgressChanged(tableName As String, percent As Double)
    Public Event RowBatchProgress(tableName As String, rowsDone As Integer, totalRows As Integer, overallPercent As Double)
    Public Event TableMigrated(tableName As String, rowCount As Integer)
    Public Event TableError(tableName As String, errorMessage As String)

    ''' <summary>
    ''' Migra todas las tablas de Access a SQLite en segundo plano.
    ''' Las tablas se copian completas con sus IDs originales.
    ''' </summary>
    Public Function MigrateAll(datosAccdbPath As String, registrosAccdbPath As String, sqlitePath As String) As Task(Of Boolean)
        ' This runs on a thread-pool thread, and every event is raised there. Windows Forms
        ' handlers must marshal to the UI thread before touching controls.
        Return Task.Run(Function()
                            Try
                                _cancelRequested = False
                                _tablesCompleted = 0
                                ' The total counts both files even when one .accdb is missing.
                                ' That file's tables are then never counted, and progress cannot
                                ' reach 100.
                                _totalTables = _datosTablas.Length + _registrosTablas.Length

                                ' sqlitePath must include a folder. For a bare file name
                                ' GetDirectoryName gives an empty string, CreateDirectory throws,
                                ' and the outer Catch returns False.
                                Dim dirPath = Path.GetDirectoryName(sqlitePath)
                                If Not Directory.Exists(dirPath) Then
                                    Directory.CreateDirectory(dirPath)
                                End If

                                ' Antes de leer la BD origen, asegura que cada usuario en
                                ' Access tenga su cédula (fila espejo en la tabla "Cedula").
                                Try
                                    ' Seeding failures are ignored, and the migration continues
                                    ' with the Access file as it is.
                                    CedulaAccessSeedService.AsegurarCedulasEnAccess(datosAccdbPath)
                                Catch ex As Exception
                                End Try

                                Dim sqliteConnStr = $"Data Source={sqlitePath};Version=3;"

                                ' Paso 1: Crear BD SQLite con esquema completo
                                Using conn = New SQLiteConnection(sqliteConnStr)
                                    conn.Open()
                                    ' The schema comes first, then the extra columns. MigrateTable
                                    ' copies only columns that already exist in SQLite, so
                                    ' legacy_access_id and _temp_insumo_nombre must be added
                                    ' before step 2, or their values are dropped without notice.
                                    CallaviaSQLiteSchema.ApplySchema(conn)
                                    ' Agregar columna legacy_access_id si no existe
                                    EnsureLegacyAccessIdColumn(conn, "ventas")
                                    EnsureLegacyAccessIdColumn(conn, "egresos")
                                    EnsureLegacyAccessIdColumn(conn, "arqueos")
                                    EnsureLegacyAccessIdColumn(conn, "creditos")
                                    EnsureLegacyAccessIdColumn(conn, "movimientos_inventario")
                                    ' Columna temporal para movimientos -> insumos (se usa en ResolveReferences)
                                    EnsureColumn(conn, "movimientos_inventario", "_temp_insumo_nombre", "TEXT")
                                    ' Snapshot del mapeo insumo -> categoria (grupo_id) del esquema SQLite
                                    ' ANTES de la migracion, porque la migracion de Insumos lo sobreescribe
                                    ' con los grupos de conteo legacy. Se restaura al final.
                                    SnapshotInsumoGrupoId(conn)
                                    conn.Close()
                                End Using

                                ' Paso 2: Migrar tablas de Datos.accdb a través del esquema SQLite explícito
                                If File.Exists(datosAccdbPath) Then
                                    Dim accessConnStrDatos = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={datosAccdbPath};Persist Security Info=False;"
                                    ' The Boolean result is not used. Per-table failures reach the
                                    ' caller only through TableError, and MigrateAll still returns
                                    ' True.
                                    MigrateFromAccessFile(accessConnStrDatos, sqliteConnStr, _datosTablas)
                                End If

                                ' Paso 3: Migrar tablas de Registros.accdb a través del esquema SQLite explícito
                                If File.Exists(registrosAccdbPath) Then
                                    Dim accessConnStrRegistros = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={registrosAccdbPath};Persist Security Info=False;"
                                    MigrateFromAccessFile(accessConnStrRegistros, sqliteConnStr, _registrosTablas)
                                End If
                                ' Restaura la asignación insumo->grupo correcta perdida por
                                ' el overwrite de grupo_id en la fase de inserción de insumos.
                                Try
                                    ' This runs after both files because MigrateTable clears and
                                    ' refills insumos in step 2; a restore done earlier would be
                                    ' overwritten. Failures are ignored and do not change the
                                    ' result. Its count is reported through ResolveProgress even
                                    ' though this is MigrateAll.
                                    Using sqlConnR As New SQLiteConnection(sqliteConnStr)
                                        sqlConnR.Open()
                                        RestoreInsumoGrupoId(sqlConnR)
                                    End Using
                                Catch ex As Exception
                                End Try

                                ' This is returned after cancellation and after table errors as
                                ' well. False comes only from failures outside the per-table
                                ' handlers, such as the schema step.
                                Return True
                            Catch
                                Return False
                            End Try
                        End Function)
    End Function

    ''' Abre el archivo Access UNA sola vez y migra todas las tablas que correspondan a ese archivo.
    Private Function MigrateFromAccessFile(accessConnStr As String, sqliteConnStr As String, tables As String()) As Boolean
        Dim allOk As Boolean = True
        Using oleConn As New OleDbConnection(accessConnStr)
            Try
                ' When the file cannot be opened, none of its tables raise an event or add to
                ' _tablesCompleted.
                oleConn.Open()
            Catch ex As Exception
                Return False
            End Try

            Using sqlConn As New SQLiteConnection(sqliteConnStr)
                sqlConn.Open()
                For Each tableName In tables
                    If _cancelRequested Then Exit For
                    Try
                        ' Chequea que la tabla exista en Access antes de intentar migrarla
                        If Not TableExistsInAccess(oleConn, tableName) Then
                            ' Tabla ausente en el archivo: se cuenta como saltada pero no es error
                            _tablesCompleted += 1
                            ' TableExistsInAccess treats any query error as a missing table. Such
                            ' a table is counted here with neither TableError nor TableMigrated.
                            RaiseEvent ProgressChanged(tableName, CDbl(_tablesCompleted) / _totalTables * 100.0)
                            Continue For
                        End If

                        Dim rowCount As Integer
                        ' Insumos_Asignados -> recetas: requiere resolución de IDs por nombre
                        If tableName.Equals("Insumos_Asignados", StringComparison.OrdinalIgnoreCase) Then
                            rowCount = MigrateInsumoAsignados(oleConn, sqlConn)
                        ElseIf tableName.Equals("Ingresos", StringComparison.OrdinalIgnoreCase) Then
                            ' Ingresos -> ventas + venta_detalle agrupando por ID legacy
                            rowCount = MigrateIngresosAgrupado(oleConn, sqlConn)
                        Else
                            rowCount = MigrateTable(oleConn, sqlConn, tableName)
                        End If
                        _tablesCompleted += 1
                        RaiseEvent ProgressChanged(tableName, CDbl(_tablesCompleted) / _totalTables * 100.0)
                        ' rowCount means inserted rows, except for Ingresos, where it counts
                        ' ventas (groups of lines). A table may raise TableError inside
                        ' MigrateTable and TableMigrated here in the same run.
                        RaiseEvent TableMigrated(tableName, rowCount)
                    Catch ex As Exception
                        ' The exception does not stop the loop. The next table still runs, and the
                        ' failed table counts toward progress like a finished one.
                        allOk = False
                        _tablesCompleted += 1
                        RaiseEvent ProgressChanged(tableName, CDbl(_tablesCompleted) / _totalTables * 100.0)
                        RaiseEvent TableError(tableName, ex.Message)
                    End Try
                Next
            End Using
        End Using
        Return allOk
    End Function

    ''' <summary>
    ''' Una tabla de Access con el mismo mapeo que MigrateFromAccessFile (AccessToSQLiteMigrationService).
    ''' </summary>
    Friend Function MigrarTabla(oleConn As OleDbConnection, sqlConn As SQLiteConnection, tableName As String) As Integer
        If tableName.Equals("Insumos_Asignados", StringComparison.OrdinalIgnoreCase) Then Return MigrateInsumoAsignados(oleConn, sqlConn)
        Return MigrateTable(oleConn, sqlConn, tableName)
    End Function

    ''' <summary>
    ''' Migra una tabla usando mapeo explícito de columnas según el esquema SQLite.
    ''' Resuelve nombres legacy de Access a nombres nuevos de SQLite.
    ''' </summary>
    Private Function MigrateTable(oleConn As OleDbConnection, sqlConn As SQLiteConnection, accessTableName As String) As Integer
        ' Resolver nombre de tabla: buscar en mapeo estático o usar el original
        Dim sqliteTableName = accessTableName
        Dim tableMap = CallaviaSQLiteSchema.GetAccessToSQLiteTableMap()
        If tableMap.ContainsKey(accessTableName) Then
            sqliteTableName = tableMap(accessTableName)
        End If

        ' Leer datos de Access
        Dim dt As New DataTable()
        Using adapter As New OleDbDataAdapter($"SELECT * FROM [{accessTableName}]", oleConn)
            adapter.Fill(dt)
        End Using

        ' An empty Access table returns before the DELETE, so existing SQLite rows in the target
        ' are kept, not cleared.
        If dt.Rows.Count = 0 Then Return 0

        ' Obtener columnas existentes en SQLite con esta tabla
        Dim sqliteColumns = GetSQLiteColumns(sqlConn, sqliteTableName)
        ' This also returns 0 when the SQLite table does not exist, since GetSQLiteColumns gives
        ' an empty set on any error.
        If sqliteColumns.Count = 0 Then Return 0

        ' Construir mapeo Access colName -> SQLite colName
        Dim colMap = GetColumnMap(accessTableName)

        ' Filtrar: solo columnas que existen en SQLite
        Dim validColumns As New List(Of Tuple(Of String, String)) ' (AccessCol, SQLiteCol)
        ' The Access ID is kept as the SQLite id unless the column map renames it, to
        ' legacy_access_id for Egresos, Creditos, Arqueo, Rubros and Movimientos_Inventario.
        For Each col As DataColumn In dt.Columns
            Dim sqliteColName = col.ColumnName
            If colMap.ContainsKey(col.ColumnName) Then sqliteColName = colMap(col.ColumnName)

            ' Columns with no counterpart in SQLite are dropped without notice.
            If sqliteColumns.Contains(sqliteColName.ToLower()) Then
                validColumns.Add(New Tuple(Of String, String)(col.ColumnName, sqliteColName))
            End If
        Next

        ' As with an empty table, nothing is deleted when no column matches.
        If validColumns.Count = 0 Then Return 0

        Dim migratedCount As Integer = 0
        Dim skippedCount As Integer = 0

        ' The DELETE and all inserts share one transaction. If anything outside the per-row Catch
        ' throws, the rollback restores the rows that were there before.
        Using tx = sqlConn.BeginTransaction()
            Try
                ' Limpiar tabla SQLite
                Using deleteCmd As New SQLiteCommand($"DELETE FROM [{sqliteTableName}]", sqlConn, tx)
                    deleteCmd.ExecuteNonQuery()
                End Using

                Dim columnNames As String = String.Join(",", validColumns.Select(Function(v) $"[{v.Item2}]"))
                ' Parameter names come from SQLite column names, so each target column may appear
                ' only once among the mapped columns.
                Dim paramNames As String = String.Join(",", validColumns.Select(Function(v) $"@p_{v.Item2}"))
                Dim sql As String = $"INSERT INTO [{sqliteTableName}] ({columnNames}) VALUES ({paramNames})"

                Using cmd As New SQLiteCommand(sql, sqlConn, tx)
                    For Each v In validColumns
                        cmd.Parameters.Add(New SQLiteParameter($"@p_{v.Item2}", DbType.String))
                    Next

                    For Each dr As DataRow In dt.Rows
                        Dim p As Integer = 0
                        For Each v In validColumns
                            Dim val = dr(v.Item1)
                            Dim srcCol = dt.Columns(v.Item1)
                            cmd.Parameters(p).Value = ConvertValue(val, srcCol.DataType)
                            p += 1
                        Next
                        ' A failing row is counted and skipped instead of aborting the table. The
                        ' transaction still commits the rows that went in.
                        Try
                            cmd.ExecuteNonQuery()
                            migratedCount += 1
                        Catch rowEx As Exception
                            skippedCount += 1
                        End Try

                        Dim rowsProcessed = migratedCount + skippedCount
                        ' Only tables over 2000 rows report, once every 2000 rows. Example: 5000
                        ' rows with 3 tables done gives events at 2000 and 4000; the second reads
                        ' (3 + 0.8) / 22 * 100 ≈ 17.3%. Math.Max keeps the division off zero.
                        If dt.Rows.Count > ROW_BATCH_PROGRESS_EVERY AndAlso rowsProcessed Mod ROW_BATCH_PROGRESS_EVERY = 0 Then
                            Dim innerPercent As Double = CDbl(rowsProcessed) / CDbl(dt.Rows.Count)
                            Dim overallPercent As Double = (_tablesCompleted + innerPercent) / Math.Max(1, _totalTables) * 100.0
                            RaiseEvent RowBatchProgress(accessTableName, rowsProcessed, dt.Rows.Count, overallPercent)
                        End If
                    Next
                End Using

                tx.Commit()
            Catch ex As Exception
                tx.Rollback()
                Throw
            End Try
        End Using

        ' This is reported as TableError even though the table then also raises TableMigrated in
        ' the caller.
        If migratedCount < dt.Rows.Count Then
            RaiseEvent TableError(accessTableName, $"leidas={dt.Rows.Count}, insertadas={migratedCount}, omitidas={skippedCount}")
        End If

        Return migratedCount
    End Function

    ''' <summary>
    ''' Migra Insumos_Asignados -> recetas resolviendo nombres a IDs numéricos.
    ''' La tabla vieja usaba nombres (Producto, Insumo); la nueva usa IDs FK.
    ''' </summary>
    Private Function MigrateInsumoAsignados(oleConn As OleDbConnection, sqlConn As SQLiteConnection) As Integer
        Dim dt As New DataTable()
        Using adapter As New OleDbDataAdapter("SELECT * FROM [Insumos_Asignados]", oleConn)
            adapter.Fill(dt)
        End Using
        If dt.Rows.Count = 0 Then Return 0

        ' Construir índice nombre->ID para productos e insumos desde SQLite ya migrado
        Dim productoIndex = BuildNameToIdMap(sqlConn, "productos", "nombre")
        Dim insumoIndex = BuildNameToIdMap(sqlConn, "insumos", "nombre")

        Dim migratedCount As Integer = 0
        Dim skippedCount As Integer = 0
        Using tx = sqlConn.BeginTransaction()
            Try
                ' Limpiar recetas previas
                Using deleteCmd As New SQLiteCommand("DELETE FROM [recetas]", sqlConn, tx)
                    deleteCmd.ExecuteNonQuery()
                End Using

                Dim sql = "INSERT INTO recetas (producto_id, insumo_id, cantidad, notas) VALUES (@pid, @iid, @cantidad, @notas)"
                Using cmd As New SQLiteCommand(sql, sqlConn, tx)
                    cmd.Parameters.Add(New SQLiteParameter("@pid", DbType.Int64))
                    cmd.Parameters.Add(New SQLiteParameter("@iid", DbType.Int64))
                    cmd.Parameters.Add(New SQLiteParameter("@cantidad", DbType.Double))
                    cmd.Parameters.Add(New SQLiteParameter("@notas", DbType.String))

                    For Each dr As DataRow In dt.Rows
                        ' A missing Producto, Insumo or Cantidad column throws, as does a
                        ' non-numeric Cantidad in CDbl. Either way recetas are rolled back and the
                        ' table reports TableError.
                        Dim productoName As String = If(dr("Producto")?.ToString(), "").Trim
                        Dim insumoName As String = If(dr("Insumo")?.ToString(), "").Trim
                        Dim legacyCant As Double = If(Not IsDBNull(dr("Cantidad")), CDbl(dr("Cantidad")), 0)

                        Dim pid As Long = 0
                        Dim iid As Long = 0
                        Dim hasP = productoIndex.TryGetValue(productoName, pid)
                        Dim hasI = insumoIndex.TryGetValue(insumoName, iid)

                        ' Rows whose product or supply has no match are dropped. skippedCount is
                        ' kept but not reported.
                        If Not hasP OrElse Not hasI Then
                            skippedCount += 1
                            Continue For
                        End If

                        cmd.Parameters(0).Value = pid
                        cmd.Parameters(1).Value = iid
                        cmd.Parameters(2).Value = legacyCant
                        ' ResolveRecetaReferences splits this on "|" and takes the first two
                        ' parts. A name that itself contains "|" is split in the wrong place.
                        cmd.Parameters(3).Value = $"{productoName}|{insumoName}" ' nombres originales
                        ' There is no per-row Catch here, unlike MigrateTable: one failing insert
                        ' rolls back every receta.
                        cmd.ExecuteNonQuery()
                        migratedCount += 1
                    Next
                End Using

                tx.Commit()
            Catch
                tx.Rollback()
                Throw
            End Try
        End Using

        Return migratedCount
    End Function


    ''' <summary>
    ''' Migra ventas y venta_detalle desde la tabla legacy Access Ingresos.
    ''' Ingresos es una tabla plana por producto: Fecha, Hora, Producto, Cantidad, Total, Estado, Medio_Pago, Nota.
    ''' La migración agrupa filas de Ingresos por la columna ID de Access (legacy_access_id en ventas) y crea
    ''' una venta + detalles con totales calculados en SQLite.
    ''' </summary>
    Private Function MigrateIngresosAgrupado(oleConn As OleDbConnection, sqlConn As SQLiteConnection) As Integer
        Dim dt As New DataTable()
        Using adapter As New OleDbDataAdapter("SELECT * FROM [Ingresos]", oleConn)
            adapter.Fill(dt)
        End Using
        If dt.Rows.Count = 0 Then Return 0

        ' Resolver posibles nombres de columna (ACE puede variar case y nombres)
        Dim colId = ResolverColumna(dt, "ID")
        Dim colProducto = ResolverColumna(dt, "Producto")
        Dim colCantidad = ResolverColumna(dt, "Cantidad")
        Dim colTotal = ResolverColumna(dt, "Total")
        Dim colFecha = ResolverColumna(dt, "Fecha")
        Dim colHora = ResolverColumna(dt, "Hora")
        Dim colEstado = ResolverColumna(dt, "Estado")
        Dim colMedioPago = ResolverColumna(dt, "Medio_Pago")
        Dim colNota = ResolverColumna(dt, "Nota")

        ' Without an ID column the lines cannot be grouped, so each Ingresos row is copied as is
        ' through the column map.
        If colId Is Nothing Then
            ' Fallback: migración legacy lineal sin agrupación (compatibilidad hacia atrás)
            Return MigrateTable(oleConn, sqlConn, "Ingresos")
        End If

        Dim productoIndex = BuildNameToIdMap(sqlConn, "productos", "nombre")

        ' Agrupar filas por legacy ID, preservando orden original
        Dim ordenIds As New List(Of String)()
        Dim filasPorId As New Dictionary(Of String, List(Of DataRow))()
        For Each dr As DataRow In dt.Rows
            ' Lines with a null or blank ID never reach ventas and are not counted.
            If IsDBNull(dr(colId)) Then Continue For
            Dim legId As String = dr(colId).ToString().Trim()
            If legId = "" Then Continue For
            ' ordenIds keeps the order of first appearance in the read. Ventas get new ids in that
            ' order, and lines with the same ID need not be adjacent.
            If Not filasPorId.ContainsKey(legId) Then
                filasPorId(legId) = New List(Of DataRow)()
                ordenIds.Add(legId)
            End If
            filasPorId(legId).Add(dr)
        Next

        Dim migradas As Integer = 0

        Using tx = sqlConn.BeginTransaction()
            Try
                ' Limpiar ventas previas y su venta_detalle
                Using cmd As New SQLiteCommand("DELETE FROM [venta_detalle]", sqlConn, tx)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New SQLiteCommand("DELETE FROM [ventas]", sqlConn, tx)
                    cmd.ExecuteNonQuery()
                End Using

                Dim sqlVenta = "INSERT INTO ventas (legacy_access_id, numero_factura, fecha, hora, subtotal, total, medio_pago, estado, nota, tipo) " &
                    "VALUES (@leg, @num, @fecha, @hora, @sub, @tot, @medio, @estado, @nota, 'local'); SELECT last_insert_rowid();"
                Dim sqlDet = "INSERT INTO venta_detalle (venta_id, producto_id, nombre_producto, cantidad, precio_unitario, total) " &
                    "VALUES (@vid, @pid, @nom, @cant, @pu, @tot)"

                For Each legId As String In ordenIds
                    Dim filas As List(Of DataRow) = filasPorId(legId)
                    ' Se usan solo las líneas no anuladas; si todas están anuladas se usan todas
                    Dim activas As List(Of DataRow) = filas.Where(Function(linea) Not EsLineaAnulada(linea, colEstado)).ToList()
                    Dim todasAnuladas As Boolean = activas.Count = 0
                    Dim filasVenta As List(Of DataRow) = If(todasAnuladas, filas, activas)

                    ' Estado de la venta: "Activa" si no hay columna Estado; si no, el de la primera línea usada
                    Dim estadoVenta As String
                    If colEstado Is Nothing Then
                        estadoVenta = "Activa"
                    ElseIf todasAnuladas Then
                        estadoVenta = LeerTexto(filas(0), colEstado)
                    Else
                        estadoVenta = LeerTexto(activas(0), colEstado)
                    End If

                    ' Subtotal / total: suma de columna Total
                    Dim subtotal As Double = 0.0
                    Dim notas As New List(Of String)()
                    For Each dr As DataRow In filasVenta
                        If colTotal IsNot Nothing AndAlso Not IsDBNull(dr(colTotal)) Then subtotal += ToDoubleSafe(dr(colTotal))
                        If colNota IsNot Nothing AndAlso Not IsDBNull(dr(colNota)) Then
                            Dim nota As String = dr(colNota).ToString().Trim()
                            ' List.Contains is ordinal, so notes that differ only in case are both
                            ' kept before being joined with " | ".
                            If nota <> "" AndAlso Not notas.Contains(nota) Then notas.Add(nota)
                        End If
                    Next

                    ' Número de factura = el ID legacy (si es numérico)
                    Dim numFactura As Long
                    ' Example: "00123" becomes 123. A non-numeric ID, or one that parses to zero
                    ' or less, stores NULL in numero_factura, while legacy_access_id keeps the
                    ' text.
                    If Not Long.TryParse(legId, numFactura) Then numFactura = 0

                    Dim vid As Long
                    Using cmd As New SQLiteCommand(sqlVenta, sqlConn, tx)
                        cmd.Parameters.AddWithValue("@leg", legId)
                        cmd.Parameters.AddWithValue("@num", If(numFactura > 0, CObj(numFactura), DBNull.Value))
                        ' Date, hour and medio_pago come from the first line used, not the
                        ' earliest one.
                        cmd.Parameters.AddWithValue("@fecha", LeerIso(filasVenta(0), colFecha))
                        cmd.Parameters.AddWithValue("@hora", LeerIso(filasVenta(0), colHora))
                        cmd.Parameters.AddWithValue("@sub", subtotal)
                        cmd.Parameters.AddWithValue("@tot", subtotal)
                        cmd.Parameters.AddWithValue("@medio", LeerTexto(filasVenta(0), colMedioPago))
                        cmd.Parameters.AddWithValue("@estado", estadoVenta)
                        cmd.Parameters.AddWithValue("@nota", String.Join(" | ", notas))
                        ' The command ends with last_insert_rowid(), so ExecuteScalar returns the
                        ' new venta id used by its detail rows.
                        vid = Convert.ToInt64(cmd.ExecuteScalar())
                    End Using

                    ' Insertar detalles
                    For Each dr As DataRow In filasVenta
                        Dim nombreProd As String = LeerTexto(dr, colProducto)
                        Dim cant As Double = If(colCantidad IsNot Nothing AndAlso Not IsDBNull(dr(colCantidad)), ToDoubleSafe(dr(colCantidad)), 0.0)
                        Dim tot As Double = If(colTotal IsNot Nothing AndAlso Not IsDBNull(dr(colTotal)), ToDoubleSafe(dr(colTotal)), 0.0)
                        ' Example: a Total of 9000 for Cantidad 3 gives 3000. Cantidad 0 gives 0
                        ' instead of dividing by zero.
                        Dim pu As Double = If(cant <> 0, tot / cant, 0.0)

                        Dim pid As Long = 0
                        ' An unknown product name keeps nombre_producto and leaves producto_id
                        ' NULL, so the line is not lost.
                        Dim hasP = (nombreProd <> "") AndAlso productoIndex.TryGetValue(nombreProd.Trim(), pid)

                        Using cmd As New SQLiteCommand(sqlDet, sqlConn, tx)
                            cmd.Parameters.AddWithValue("@vid", vid)
                            cmd.Parameters.AddWithValue("@pid", If(hasP, CObj(pid), DBNull.Value))
                            cmd.Parameters.AddWithValue("@nom", nombreProd)
                            cmd.Parameters.AddWithValue("@cant", cant)
                            cmd.Parameters.AddWithValue("@pu", pu)
                            cmd.Parameters.AddWithValue("@tot", tot)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next

                    migradas += 1
                Next

                tx.Commit()
            Catch
                tx.Rollback()
                Throw
            End Try
        End Using

        ' This counts ventas, not Access lines.
        Return migradas
    End Function

    ''' <summary>
    ''' It returns the column name with its real casing, or Nothing; callers check for Nothing
    ''' before reading.
    ''' </summary>
    Private Shared Function ResolverColumna(dt As DataTable, nombre As String) As String
        For Each col As DataColumn In dt.Columns
            If String.Equals(col.ColumnName, nombre, StringComparison.OrdinalIgnoreCase) Then Return col.ColumnName
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A missing column and a null value both give "".
    ''' </summary>
    Private Shared Function LeerTexto(row As DataRow, col As String) As String
        If col Is Nothing OrElse IsDBNull(row(col)) Then Return ""
        Return row(col).ToString().Trim()
    End Function

    ''' <summary>
    ''' DateTime values become "yyyy-MM-dd HH:mm:ss". Anything else is passed on as trimmed text.
    ''' </summary>
    Private Shared Function LeerIso(row As DataRow, col As String) As String
        If col Is Nothing OrElse IsDBNull(row(col)) Then Return ""
        Dim v = row(col)
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
        Return v.ToString().Trim()
    End Function

    ''' <summary>
    ''' Decide si una fila de Ingresos fue anulada en origen (Estado = "Anulada").
    ''' Las líneas anuladas no aportan al total de la venta, salvo que todas lo estén.
    ''' </summary>
    Private Shared Function EsLineaAnulada(row As DataRow, colEstado As String) As Boolean
        ' Only "Anulada" (trimmed, any case) counts. "Anulado" does not, unlike in the credit
        ' conversion.
        If colEstado Is Nothing OrElse IsDBNull(row(colEstado)) Then Return False
        Return String.Equals(row(colEstado).ToString().Trim(), "Anulada", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Convierte un valor a Double tolerando DBNull, strings vacíos y formatos con coma/punto.
    ''' </summary>
    Private Shared Function ToDoubleSafe(v As Object) As Double
        ' This never throws. Null gives 0, and a value that neither parses under invariant culture
        ' nor converts also gives 0.
        If v Is Nothing OrElse IsDBNull(v) Then Return 0.0
        Dim d As Double
        If Double.TryParse(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Try
            Return Convert.ToDouble(v)
        Catch
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' Mapeo legacy Access column name -> SQLite column name específico por tabla.
    ''' ESTE MAPEO DEBE MANTENERSE SINCRONIZADO CON CallaviaSQLiteSchema.
    ''' </summary>
    Private Function GetColumnMap(accessTableName As String) As Dictionary(Of String, String)
        ' Keys are case-insensitive. A table with no Case keeps every column under its Access
        ' name.
        Dim map As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Select Case accessTableName.ToUpper()
            Case "PRINCIPAL"
                map("Nombre_Empresa") = "nombre"
                map("Nit_Empresa") = "nit"
                map("Telefono") = "telefono"
                map("Ciudad_Empresa") = "ciudad"
                map("Direccion_Empresa") = "direccion"
                map("Business_Id") = "business_id"

            Case "PRODUCTOS"
                map("Producto") = "nombre"
                map("Codigo") = "codigo"

            Case "INSUMOS"
                map("Insumo") = "nombre"
                map("Grupo") = "grupo"

            Case "INSUMOS_ASIGNADOS"
                map("Cantidad") = "cantidad"
                ' Producto/Insumo se resuelven en MigrateInsumoAsignados

            Case "GRUPOS_PRODUCTOS"
                map("Grupo") = "nombre"

            Case "MESA"
                map("Producto") = "nombre_producto"
                map("ID") = "producto_id"

            Case "USUARIOS"
                map("Nombre") = "nombre"
                map("Rol") = "rol"
                map("Permisos") = "permisos"
                map("Activo") = "activo"

            Case "CONFIGURACION_INVENTARIO"
                map("Item") = "producto_id"
                map("Insumo") = "insumo_id"

            Case "CONFIGURACION_SISTEMA"
                map("Clave") = "clave"
                map("Valor") = "valor"
                map("Tipo") = "tipo"
                map("Descripcion") = "descripcion"

            Case "INGRESOS"
                ' Solo se usa en la migración lineal cuando Ingresos no tiene columna ID
                map("ID") = "legacy_access_id"
                map("Fecha") = "fecha"
                map("Hora") = "hora"
                map("Total") = "total"
                map("Estado") = "estado"
                map("Medio_Pago") = "medio_pago"
                map("Nota") = "nota"

            Case "EGRESOS"
                map("ID") = "legacy_access_id"
                map("Concepto") = "concepto"
                map("Fecha") = "fecha"
                map("Hora") = "hora"
                map("Total") = "total"
                map("Metodo") = "metodo_pago"

            Case "RUBROS"
                map("ID") = "legacy_access_id"
                map("Concepto") = "nombre"
                map("Codigo") = "tipo"

            Case "CREDITOS"
                map("ID") = "legacy_access_id"
                map("Fecha") = "fecha"
                map("Total") = "monto"
                map("Estado") = "estado"
                ' Cliente se resuelve en ResolveClienteReferences

            Case "ARQUEO"
                map("ID") = "legacy_access_id"
                map("Fecha") = "fecha"
                map("Hora") = "hora"
                map("Saldo_Inicial") = "saldo_inicial"
                map("Ingresos") = "total_ingresos"
                map("Egresos") = "total_egresos"
                map("Saldo") = "saldo_final"
                map("Diferencia") = "diferencia"
                ' caja keeps the legacy user name that ResolveUsuarioReferences matches against
                ' usuarios.nombre.
                map("Caja") = "caja"
                ' Usuario se resuelve en ResolveUsuarioReferences

            Case "FRECUENCIA_CLIENTES"
                map("Telefono") = "telefono"
                map("Direccion") = "direccion"
                map("Nota") = "nota"
                map("Ultima_Venta") = "ultima_compra"
                map("Primer_Venta") = "primera_compra"
                map("Frecuencia") = "total_compras"
                map("Estado") = "activo"
                ' Nombre/Documento se mapean directamente

            Case "VERIFICACION_INVENTARIO"
                map("Insumo") = "nombre_insumo"
                map("Inventario") = "inventario_sistema"
                map("Verificacion") = "inventario_fisico"
                map("Ajuste_Entrada") = "ajuste_entrada"
                map("Ajuste_Daño") = "ajuste_dano"

            Case "MOVIMIENTOS_INVENTARIO"
                map("ID") = "legacy_access_id"
                map("Producto") = "nota"
                map("Tipo_Movimiento") = "tipo"
                ' This needs the column added by EnsureColumn in MigrateAll. Without it,
                ' MigrateTable drops the value and ResolveMovimientosInsumoId skips.
                map("Insumo") = "_temp_insumo_nombre"

        End Select
        Return map
    End Function

    ''' <summary>Obtener las columnas reales de una tabla SQLite.</summary>
    Private Function GetSQLiteColumns(conn As SQLiteConnection, tableName As String) As HashSet(Of String)
        ' Names are lowercased and compared case-insensitively. An error or a missing table gives
        ' an empty set, which callers read as nothing to migrate or as a reason to skip.
        Dim cols As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            Using cmd As New SQLiteCommand($"PRAGMA table_info([{tableName}])", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        cols.Add(reader("name").ToString().ToLower())
                    End While
                End Using
            End Using
        Catch
        End Try
        Return cols
    End Function

    ''' <summary>
    ''' Convierte un valor de Access (System.Object) a un tipo compatible con SQLite.
    ''' </summary>
    Private Shared Function ConvertValue(val As Object, sourceType As Type) As Object
        If val Is Nothing OrElse IsDBNull(val) Then Return DBNull.Value

        If sourceType Is GetType(Boolean) Then
            ' True becomes 1 and False 0. A Date becomes fixed-width text, so text order matches
            ' date order. Decimal becomes Double.
            Return If(CBool(val), 1, 0)
        ElseIf sourceType Is GetType(Date) Then
            Return CDate(val).ToString("yyyy-MM-dd HH:mm:ss")
        ElseIf sourceType Is GetType(Decimal) Then
            Return CDbl(val)
        End If

        Return val
    End Function

    ''' <summary>Verifica si una tabla existe en el archivo accdb.</summary>
    Private Function TableExistsInAccess(oleConn As OleDbConnection, tableName As String) As Boolean
        ' Any failure counts as missing, not only an absent table; a locked or unreadable table is
        ' reported the same way.
        Try
            Using cmd As New OleDbCommand($"SELECT TOP 1 * FROM [{tableName}]", oleConn)
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Solicitar cancelación de la migración en curso.</summary>
    Public Sub CancelMigration()
        ' This takes effect at the next table boundary in MigrateFromAccessFile. ResolveReferences
        ' ignores it.
        _cancelRequested = True
    End Sub

    ''' <summary>Progreso actual (0-100).</summary>
    Public ReadOnly Property Progress As Double
        Get
            ' Progress is 0 until MigrateAll sets the total.
            If _totalTables = 0 Then Return 0
            Return CDbl(_tablesCompleted) / _totalTables * 100.0
        End Get
    End Property

    ' ===== FASE 2: Resolución de Referencias Cruzadas =====

    Public Event ResolveProgress(message As String)

    ''' <summary>
    ''' Resuelve las referencias por nombre en la BD SQLite ya migrada, en orden por nivel,
    ''' y crea los registros faltantes a partir de Registros.accdb si se indica.
    ''' </summary>
    Public Function ResolveReferences(sqlitePath As String, Optional registrosAccdbPath As String = Nothing, Optional datosAccdbPath As String = Nothing) As Task(Of Boolean)
        ' As in MigrateAll, ResolveProgress is raised on a thread-pool thread.
        Return Task.Run(Function()
                            Try
                                Dim sqliteConnStr = $"Data Source={sqlitePath};Version=3;"
                                Using sqlConn As New SQLiteConnection(sqliteConnStr)
                                    sqlConn.Open()

                                    ' ===== ORDEN POR NIVEL =====

                                    ' 1) Recetas: producto|insumo -> IDs
                                    RaiseEvent ResolveProgress("ResolveRecetaReferences inicio")
                                    ' Order matters because each step fills only references that
                                    ' are still NULL, so earlier steps win. Step 3 sets
                                    ' arqueos.usuario_id from caja before step 5 reads the Access
                                    ' Usuario column. Step 4 sets creditos.cliente_id before step
                                    ' 5 reads Cliente.
                                    ResolveRecetaReferences(sqlConn)
                                    RaiseEvent ResolveProgress("ResolveRecetaReferences fin")

                                    ' 2) Empaque
                                    RaiseEvent ResolveProgress("ResolveEmpaqueReferences inicio")
                                    CallaviaSQLiteSchema.ResolveEmpaqueReferences(sqlConn)
                                    RaiseEvent ResolveProgress("ResolveEmpaqueReferences fin")

                                    ' 3) Arqueos: `caja` (nombre de usuario legacy) -> usuario_id.
                                    RaiseEvent ResolveProgress("ResolveUsuarioReferences (legacy arqueos.caja) inicio")
                                    ResolveUsuarioReferences(sqlConn)
                                    RaiseEvent ResolveProgress("ResolveUsuarioReferences fin")

                                    ' 4) Créditos: creditos.estado es el NOMBRE del cliente (legacy) -> cliente_id.
                                    RaiseEvent ResolveProgress("ResolveClienteReferences (legacy creditos.estado) inicio")
                                    ' Clients read from Access Ingresos are created only in step
                                    ' 5. On a fresh file this step therefore sees only clients
                                    ' already in SQLite, and it returns at once if there are none.
                                    ResolveClienteReferences(sqlConn)
                                    RaiseEvent ResolveProgress("ResolveClienteReferences fin")

                                    ' 5) Resuelve nombres legacy -> FKs leyendo Registros.accdb
                                    If Not String.IsNullOrEmpty(registrosAccdbPath) AndAlso File.Exists(registrosAccdbPath) Then
                                        Try
                                            RaiseEvent ResolveProgress("ResolveLegacyNamesFromAccess inicio (bulk staging)")
                                            ' Failures here are reported and swallowed;
                                            ' ResolveReferences still returns True.
                                            ResolveLegacyNamesFromAccess(sqlConn, registrosAccdbPath)
                                            RaiseEvent ResolveProgress("ResolveLegacyNamesFromAccess fin")
                                        Catch ex2 As Exception
                                            RaiseEvent ResolveProgress($"ResolveLegacyNamesFromAccess EXCEPCION: {ex2.Message}")
                                        End Try
                                    Else
                                        RaiseEvent ResolveProgress("ResolveLegacyNamesFromAccess skip (Registros.accdb no provisto)")
                                    End If

                                    sqlConn.Close()
                                End Using
                                Return True
                            Catch ex As Exception
                                RaiseEvent ResolveProgress($"ResolveReferences EXCEPCION: {ex.Message}")
                                ' False comes only when opening the SQLite file or a step without
                                ' its own handler throws.
                                Return False
                            End Try
                        End Function)
    End Function

    ''' <summary>
    ''' Agrega una columna a una tabla SQLite si no existe.
    ''' </summary>
    Private Sub EnsureLegacyAccessIdColumn(conn As SQLiteConnection, tableName As String)
        ' The column is nullable, so existing rows and rows without a legacy ID stay valid.
        EnsureColumn(conn, tableName, "legacy_access_id", "INTEGER NULL")
    End Sub

    Private Sub EnsureColumn(conn As SQLiteConnection, tableName As String, columnName As String, columnType As String)
        Try
            Dim exists As Boolean = False
            Using cmd As New SQLiteCommand($"PRAGMA table_info([{tableName}])", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        If reader("name").ToString().Equals(columnName, StringComparison.OrdinalIgnoreCase) Then
                            exists = True
                            Exit While
                        End If
                    End While
                End Using
            End Using
            If Not exists Then
                ' Table and column names are put into the SQL text, so only fixed names from this
                ' class are passed. Errors, such as a missing table, are swallowed, and the column
                ' is simply not added.
                Using cmd As New SQLiteCommand($"ALTER TABLE [{tableName}] ADD COLUMN {columnName} {columnType}", conn)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Para cada tabla que referencia usuarios/clientes por NOMBRE, escribe los nombres legacy
    ''' en una tabla staging temporal (_stage_resolve) con parámetros preparados y una sola
    ''' transacción, y luego resuelve todo con un UPDATE por FK y tabla objetivo.
    '''
    ''' Tablas cubiertas:
    '''   - Ingresos -> ventas (usuario + cliente)
    '''   - Egresos -> egresos (usuario)
    '''   - Arqueo -> arqueos (usuario)
    '''   - Creditos -> creditos (usuario + cliente)
    ''' Después convierte los créditos legacy a credito_abono, resuelve
    ''' movimientos_inventario.insumo_id y aplica el grupo por defecto a insumos.
    ''' </summary>
    Private Sub ResolveLegacyNamesFromAccess(conn As SQLiteConnection, registrosAccdbPath As String)
        ' The steps below run in this order for a reason. Clients are created before Ingresos and
        ' Creditos resolve cliente_id by name. Credits need cliente_id before the conversion to
        ' credito_abono, which skips rows without it. The 'General' default runs after
        ' RestoreInsumoGrupoId has already run in MigrateAll.
        Dim accessConnStr = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={registrosAccdbPath};Persist Security Info=False;"
        Using accessConn As New OleDbConnection(accessConnStr)
            Try
                ' If Registros cannot be opened, none of the steps below run, including the credit
                ' conversion.
                accessConn.Open()
            Catch exOpen As Exception
                RaiseEvent ResolveProgress($"  Access OPEN FAIL: {exOpen.Message}")
                Return
            End Try

            ' ===== Pre-fase: Poblar tabla clientes SQLite desde Access Ingresos =====
            PopulateClientesFromAccessIngresos(conn, accessConn)

            ' ===== FASE STAGING: una tabla temporal para todos los registros legacy =====
            CreateOrTruncateStagingTable(conn)

            ' ===== FASE RESOLVE: un bulk UPDATE por tabla objetivo =====
            ' Ingresos: usuario + cliente
            ResolveBulkOneTable(conn, accessConn, "Ingresos", "ventas", resolveUsuario:=True, resolveCliente:=True)
            ' Egresos
            ResolveBulkOneTable(conn, accessConn, "Egresos", "egresos", resolveUsuario:=True, resolveCliente:=False)
            ' Arqueo -> arqueos (único resolve contra el usuario)
            ResolveBulkOneTable(conn, accessConn, "Arqueo", "arqueos", resolveUsuario:=True, resolveCliente:=False)
            ' Créditos: usuario + cliente
            ResolveBulkOneTable(conn, accessConn, "Creditos", "creditos", resolveUsuario:=True, resolveCliente:=True)

            ' Créditos legacy -> abono histórico.
            '   Cada crédito legacy con {cliente_id, monto, estado} de pago se convierte en una fila en
            '   credito_abono. Anuladas se conservan con anulado=1 para mantener trazabilidad.
            MigrateCreditosLegacyToCreditoAbono(conn)

            ' Resolvemos Movimientos_Inventario.insumo_id con la columna _temp_insumo_nombre
            ResolveMovimientosInsumoId(conn)

            ' Se aplica 'General' cuando insumos.grupo quede vacio o null.
            ResolveGrupoDefault(conn)

            ' Limpieza final de la tabla staging
            Try
                ' The table is dropped even if some steps failed; each ResolveBulkOneTable has
                ' already removed its own rows.
                Using cmd As New SQLiteCommand("DROP TABLE IF EXISTS _stage_resolve", conn)
                    cmd.ExecuteNonQuery()
                End Using
            Catch
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' El campo legacy `Movimientos_Inventario.Insumo` se migró a la columna
    ''' `_temp_insumo_nombre`; aquí se llena insumo_id por nombre con un UPDATE
    ''' contra insumos.nombre.
    ''' </summary>
    Private Sub ResolveMovimientosInsumoId(sqlConn As SQLiteConnection)
        Try
            ' Verificar que la columna staging existe (creada por EnsureColumn al inicio)
            Dim hasStaging As Boolean = False
            Using cmd As New SQLiteCommand("PRAGMA table_info(movimientos_inventario)", sqlConn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        If reader("name").ToString().Equals("_temp_insumo_nombre", StringComparison.OrdinalIgnoreCase) Then
                            hasStaging = True
                            Exit While
                        End If
                    End While
                End Using
            End Using

            If Not hasStaging Then
                RaiseEvent ResolveProgress("  Movimientos.insumo_id: skip (staging column missing)")
                Return
            End If

            ' Un solo UPDATE sin SELECT N+1.
            ' Match exacto por nombre contra insumos.nombre.
            Using upd As New SQLiteCommand(
                "UPDATE movimientos_inventario " &
                "SET insumo_id = ( " &
                "    SELECT i.id FROM insumos i " &
                "    WHERE i.nombre = movimientos_inventario._temp_insumo_nombre " &
                "LIMIT 1) " &
                "WHERE insumo_id IS NULL " &
                "  AND _temp_insumo_nombre IS NOT NULL " &
                "  AND _temp_insumo_nombre <> ''",
                sqlConn)
                ' Only rows still NULL with a non-empty name are touched, so a rerun leaves
                ' resolved rows alone.
                Dim resolvedNow = upd.ExecuteNonQuery()
                RaiseEvent ResolveProgress($"  Movimientos.insumo_id resueltos: {resolvedNow}")
            End Using

            ' Diagnostico de huerfanos: insumos legacy sin match por nombre
            Try
                Using diag As New SQLiteCommand(
                    "SELECT COUNT(*) FROM movimientos_inventario " &
                    "WHERE insumo_id IS NULL " &
                    "AND _temp_insumo_nombre IS NOT NULL " &
                    "AND _temp_insumo_nombre <> ''",
                    sqlConn)
                    Dim rawOrphans = diag.ExecuteScalar()
                    If rawOrphans IsNot Nothing AndAlso Not IsDBNull(rawOrphans) Then
                        Dim orphanCount As Integer = Convert.ToInt32(rawOrphans)
                        If orphanCount > 0 Then
                            RaiseEvent ResolveProgress($"  Huerfanos sin match nombre insumo: {orphanCount}")
                        End If
                    End If
                End Using
            Catch
            End Try
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  Movimientos.insumo_id FAIL: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Aplica el respaldo "General" a insumos cuyo grupo sigue vacio o null
    ''' despues de todos los resolvers de la migracion.
    ''' </summary>
    Private Sub ResolveGrupoDefault(sqlConn As SQLiteConnection)
        Try
            ' TRIM(COALESCE(...)) already covers NULL. Groups made only of spaces also become
            ' 'General'.
            Using upd As New SQLiteCommand(
                "UPDATE insumos SET grupo = 'General' " &
                "WHERE grupo IS NULL " &
                "OR TRIM(COALESCE(grupo, '')) = ''",
                sqlConn)
                Dim n As Integer = upd.ExecuteNonQuery()
                RaiseEvent ResolveProgress($"  Insumos.grupo default aplicado: {n}")
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Snapshot del mapeo insumo->grupo_id del esquema SQLite, tomado antes de migrar
    ''' los datos de Access. Usa sync_uuid como clave estable. No-op silencioso si la
    ''' columna grupo_id no existe en insumos.
    ''' </summary>
    Private Sub SnapshotInsumoGrupoId(sqlConn As SQLiteConnection)
        Try
            Using chk As New SQLiteCommand(
                "SELECT COUNT(*) FROM pragma_table_info('insumos') WHERE name='grupo_id'",
                sqlConn)
                ' Without grupo_id nothing is captured, and RestoreInsumoGrupoId then finds no
                ' snapshot table.
                Dim hasCol As Integer = Convert.ToInt32(chk.ExecuteScalar())
                If hasCol = 0 Then Return
            End Using
            ' The snapshot is rebuilt on each run, so values from an earlier run are never
            ' restored.
            Using drop As New SQLiteCommand("DROP TABLE IF EXISTS _insumo_grupo_snapshot", sqlConn)
                drop.ExecuteNonQuery()
            End Using
            Using ct As New SQLiteCommand(
                "CREATE TABLE _insumo_grupo_snapshot (" &
                "sync_uuid TEXT PRIMARY KEY, grupo_id INTEGER)",
                sqlConn)
                ct.ExecuteNonQuery()
            End Using
            ' INSERT OR IGNORE keeps the first row when two insumos share a sync_uuid. Rows
            ' without sync_uuid or grupo_id are not captured and cannot be restored.
            Using ins As New SQLiteCommand(
                "INSERT OR IGNORE INTO _insumo_grupo_snapshot (sync_uuid, grupo_id) " &
                "SELECT sync_uuid, grupo_id FROM insumos " &
                "WHERE sync_uuid IS NOT NULL AND TRIM(sync_uuid) <> '' " &
                "AND grupo_id IS NOT NULL",
                sqlConn)
                ins.ExecuteNonQuery()
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Restaura el mapeo insumo->categoria (grupo_id) capturado por SnapshotInsumoGrupoId
    ''' antes de la migracion. La migracion de insumos sobreescribe grupo_id; este paso
    ''' recupera el grupo_id correcto usando sync_uuid como clave. No-op silencioso si el
    ''' snapshot no existe.
    ''' </summary>
    Private Sub RestoreInsumoGrupoId(sqlConn As SQLiteConnection)
        Try
            Dim snapExistsObj As Object
            Using chk As New SQLiteCommand(
                "SELECT 1 FROM sqlite_master WHERE type='table' AND name='_insumo_grupo_snapshot'",
                sqlConn)
                snapExistsObj = chk.ExecuteScalar()
                ' ExecuteScalar gives Nothing when no row matches, meaning there is no snapshot.
                If snapExistsObj Is Nothing Then Return
            End Using
            Dim updated As Integer
            ' Only insumos whose sync_uuid is in the snapshot change; others keep the grupo_id
            ' written by the migration.
            Using restore As New SQLiteCommand(
                "UPDATE insumos SET grupo_id = ( " &
                "    SELECT s.grupo_id FROM _insumo_grupo_snapshot s " &
                "WHERE s.sync_uuid = insumos.sync_uuid) " &
                "WHERE sync_uuid IS NOT NULL " &
                "  AND sync_uuid IN (SELECT sync_uuid FROM _insumo_grupo_snapshot)",
                sqlConn)
                updated = restore.ExecuteNonQuery()
            End Using
            ' The snapshot is dropped after use, so a second call does nothing.
            Using drop As New SQLiteCommand("DROP TABLE IF EXISTS _insumo_grupo_snapshot", sqlConn)
                drop.ExecuteNonQuery()
            End Using
            RaiseEvent ResolveProgress($"  Insumos grupo_id de conteo restaurado por sync_uuid: {updated}")
        Catch
        End Try
    End Sub

    Private Sub PopulateClientesFromAccessIngresos(sqlConn As SQLiteConnection, oleConn As OleDbConnection)
        ' Lee todos los clientes únicos de la tabla Access Ingresos y los inserta en SQLite clientes
        ' usando NOT EXISTS para evitar duplicados (la tabla clientes no tiene UNIQUE en nombre).

        Dim dt As New DataTable()
        Dim existeTelefono As Boolean

        Try
            ' Verificación: ¿Access Ingresos tiene columna Telefono?
            existeTelefono = False
            ' The probe only reads the schema. If it fails, the table is treated as having no
            ' Telefono, and the query below selects '' instead.
            Try
                Using cmdSchema As New OleDbCommand("SELECT TOP 1 * FROM [Ingresos]", oleConn)
                    Using rd = cmdSchema.ExecuteReader()
                        Dim tableSchema = rd.GetSchemaTable()
                        If tableSchema IsNot Nothing Then
                            For Each col As DataRow In tableSchema.Rows
                                If col("ColumnName").ToString().Equals("Telefono", StringComparison.OrdinalIgnoreCase) Then
                                    existeTelefono = True
                                    Exit For
                                End If
                            Next
                        End If
                    End Using
                End Using
            Catch
                existeTelefono = False
            End Try

            ' SELECT Access clientes distintos (con teléfono si Access tiene columna)
            Dim sql As String
            If existeTelefono Then
                ' Grouping by name and phone gives one row per phone for a client who has several.
                ' The NOT EXISTS below keeps only the first one inserted, so the first phone read
                ' wins.
                sql = "SELECT [Cliente], [Telefono] " &
                      "FROM [Ingresos] " &
                      "WHERE [Cliente] IS NOT NULL AND [Cliente] <> '' " &
                      "GROUP BY [Cliente], [Telefono]"
            Else
                ' The constant '' column keeps drow("Telefono") valid in both queries.
                sql = "SELECT [Cliente], '' AS [Telefono] " &
                      "FROM [Ingresos] " &
                      "WHERE [Cliente] IS NOT NULL AND [Cliente] <> '' " &
                      "GROUP BY [Cliente]"
            End If

            Using adapter As New OleDbDataAdapter(sql, oleConn)
                adapter.Fill(dt)
            End Using
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  PopulateClientes FAIL read: {ex.Message}")
            Return
        End Try

        Dim totalLeidos As Integer = dt.Rows.Count
        RaiseEvent ResolveProgress($"  PopulateClientes: {totalLeidos} clientes distintos en Access Ingresos")

        Dim insertados As Integer = 0
        Try
            Using tx = sqlConn.BeginTransaction()
                Using cmd As New SQLiteCommand("INSERT INTO clientes (nombre, telefono) " &
                                               "SELECT @nombre, @telefono " &
                                               "WHERE NOT EXISTS (" &
                                               "SELECT 1 FROM clientes WHERE nombre = @nombre" &
                                               ")", sqlConn, tx)
                    cmd.Parameters.Add(New SQLiteParameter("@nombre", DbType.String))
                    cmd.Parameters.Add(New SQLiteParameter("@telefono", DbType.String))
                    cmd.Prepare()

                    For Each drow As DataRow In dt.Rows
                        Dim nombre As String = If(drow("Cliente")?.ToString(), "").Trim()
                        Dim telefono As String = If(drow("Telefono")?.ToString(), "").Trim()
                        If nombre.Length = 0 Then Continue For

                        cmd.Parameters("@nombre").Value = nombre
                        cmd.Parameters("@telefono").Value = If(telefono.Length > 0, CObj(telefono), DBNull.Value)
                        ' ExecuteNonQuery returns 0 when the name already exists, so insertados
                        ' counts only new clients and a rerun adds nothing.
                        insertados += cmd.ExecuteNonQuery()
                    Next
                End Using
                ' If an insert throws, the transaction is disposed without Commit, so no client
                ' from this batch is kept.
                tx.Commit()
            End Using
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  PopulateClientes FAIL insert: {ex.Message}")
            Return
        End Try

        RaiseEvent ResolveProgress($"  PopulateClientes: {insertados} nuevos clientes insertados (NOT EXISTS evita duplicados)")
    End Sub

    ''' <summary>
    ''' Convierte los créditos legacy a filas en credito_abono, preservando el histórico.
    '''
    ''' Estados considerados: 'Efectivo-Parcial', 'Transferencia-Parcial', 'Abono-Transferencia',
    ''' 'Abono' = pagos reales; 'Anulada'/'Anulado' = credito dado de baja.
    '''
    ''' La migración conserva:
    '''   1) Cada pago real -> nueva fila en credito_abono con monto, metodo_pago
    '''      clasificado por el estado, fecha y usuario_id. venta_id se asocia a la
    '''      primera venta a credito/pendiente/pagada del cliente; si no hay, queda NULL.
    '''   2) Cada credito anulado -> abono con anulado=1 (preserva historia).
    '''
    ''' Idempotente: borra primero todas las filas previas con observaciones LIKE
    ''' 'migracion-legacy-creditos%' antes de re-insertar.
    ''' </summary>
    Private Sub MigrateCreditosLegacyToCreditoAbono(conn As SQLiteConnection)
        Try
            ' Limpieza idempotente: borra filas previas de migracion creditos legacy.
            Dim limpiadas As Integer = 0
            ' LIKE removes every row whose observaciones start with this prefix, not only rows
            ' from the last run.
            Using delCmd As New SQLiteCommand("DELETE FROM credito_abono WHERE observaciones LIKE 'migracion-legacy-creditos%'", conn)
                limpiadas = delCmd.ExecuteNonQuery()
            End Using
            If limpiadas > 0 Then
                RaiseEvent ResolveProgress($"  MigrateCreditosLegacy: limpieza {limpiadas} filas previas (idempotencia)")
            End If

            ' Usuario de respaldo para usuario_id cuando el crédito no lo tiene.
            '    Trata de usar un usuario activo; si no hay, el de menor id; si no hay ninguno, skip.
            Dim usuarioFallbackId As Integer = 0
            ' A NULL activo counts as active. The lowest matching id is taken.
            Using cmd As New SQLiteCommand("SELECT id FROM usuarios WHERE COALESCE(activo, 'Si') IN ('Si', '1') ORDER BY id LIMIT 1", conn)
                Dim raw = cmd.ExecuteScalar()
                If raw IsNot Nothing AndAlso Not IsDBNull(raw) Then usuarioFallbackId = Convert.ToInt32(raw)
            End Using
            If usuarioFallbackId = 0 Then
                Using cmd As New SQLiteCommand("SELECT id FROM usuarios ORDER BY id LIMIT 1", conn)
                    Dim raw = cmd.ExecuteScalar()
                    If raw IsNot Nothing AndAlso Not IsDBNull(raw) Then usuarioFallbackId = Convert.ToInt32(raw)
                End Using
            End If
            ' With no users at all, the whole conversion is skipped. The delete above has already
            ' run by then, so earlier migrated abonos are gone and nothing replaces them.
            If usuarioFallbackId = 0 Then
                RaiseEvent ResolveProgress("  MigrateCreditosLegacy: SKIP (no hay usuarios para fallback usuario_id)")
                Return
            End If

            ' Paso principal: inserta pagos reales y anulados (con anulado=1) como credito_abono.
            Dim sqlInsertAbonoPagos As String =
                "INSERT INTO credito_abono (" &
                "cliente_id, venta_id, monto, metodo_pago, fecha_abono, " &
                " observaciones, usuario_id, anulado, anulado_fecha, " &
                " anulado_usuario_id, anulado_motivo" &
                ") " &
                "SELECT " &
                "  cr.cliente_id, " &
                "  (SELECT v.id FROM ventas v " &
                "     WHERE v.cliente_id = cr.cliente_id " &
                "       AND LOWER(COALESCE(v.estado,'')) IN ('credito','pendiente_pago','pagada') " &
                "     ORDER BY v.fecha ASC, v.id ASC LIMIT 1) AS venta_id, " &
                "  cr.monto, " &
                "  CASE " &
                "    WHEN cr.estado IN ('Transferencia-Parcial','Abono-Transferencia') THEN 'transferencia' " &
                "    ELSE 'efectivo' " &
                "  END AS metodo_pago, " &
                "  COALESCE(cr.fecha, datetime('now','localtime')) AS fecha_abono, " &
                "  'migracion-legacy-creditos: estado=' || COALESCE(cr.estado,'?') || " &
                "    ', legacy_id=' || COALESCE(cr.legacy_access_id,0) AS observaciones, " &
                "  COALESCE(cr.usuario_id, " & usuarioFallbackId & ") AS usuario_id, " &
                "  CASE WHEN cr.estado IN ('Anulada','Anulado') THEN 1 ELSE 0 END AS anulado, " &
                "  CASE WHEN cr.estado IN ('Anulada','Anulado') " &
                "       THEN COALESCE(cr.fecha, datetime('now','localtime')) END AS anulado_fecha, " &
                "  CASE WHEN cr.estado IN ('Anulada','Anulado') " &
                "       THEN COALESCE(cr.usuario_id, " & usuarioFallbackId & ") END AS anulado_usuario_id, " &
                "  CASE WHEN cr.estado IN ('Anulada','Anulado') " &
                "       THEN 'Migracion legacy: estado original ' || cr.estado END AS anulado_motivo " &
                "FROM creditos cr " &
                "WHERE cr.cliente_id IS NOT NULL " &
                "  AND cr.monto IS NOT NULL " &
                "  AND cr.monto > 0 " &
                "  AND cr.estado IN ('Abono','Efectivo-Parcial','Transferencia-Parcial', " &
                "                     'Abono-Transferencia','Anulada','Anulado')"
            Dim migrados As Integer = 0
            ' Only credits with a cliente_id, a positive monto and one of the listed estados are
            ' converted; IN compares exactly, so other spellings are left out.
            ' Transferencia-Parcial and Abono-Transferencia become 'transferencia'. Everything
            ' else, anuladas included, becomes 'efectivo'. venta_id is the client's earliest venta
            ' by fecha, then id, with estado credito, pendiente_pago or pagada in any case.
            ' Example observaciones: 'migracion-legacy-creditos: estado=Abono, legacy_id=42'. A
            ' NULL fecha becomes the local time of the run.
            Using ins As New SQLiteCommand(sqlInsertAbonoPagos, conn)
                migrados = ins.ExecuteNonQuery()
            End Using

            ' Contabiliza cuántos abonos quedaron HUERFANOS (sin venta_id porque el
            ' cliente no tiene venta inferible en SQLite).
            Dim huerfanos As Integer = 0
            ' The count covers all migrated rows, anulado ones included.
            Using chk As New SQLiteCommand(
                "SELECT COUNT(*) FROM credito_abono " &
                "WHERE observaciones LIKE 'migracion-legacy-creditos%' " &
                "  AND venta_id IS NULL",
                conn)
                Dim qObj = chk.ExecuteScalar()
                If qObj IsNot Nothing AndAlso Not IsDBNull(qObj) Then
                    huerfanos = Convert.ToInt32(qObj)
                End If
            End Using

            RaiseEvent ResolveProgress($"  MigrateCreditosLegacy: OK insertados={migrados} en credito_abono " &
                                       $"(huerfanos sin venta_id={huerfanos} - cliente sin venta a credito en SQLite)")
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  MigrateCreditosLegacy FAIL: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Crea (o trunca) la tabla de staging temporal donde persisten los nombres legacy.
    ''' La columna source_table permite reutilizar la staging table para múltiples
    ''' tablas objetivo en una misma corrida.
    ''' </summary>
    Private Sub CreateOrTruncateStagingTable(conn As SQLiteConnection)
        Try
            ' One table holds every source; source_table keeps each source's rows apart. If this
            ' setup fails, each ResolveBulkOneTable reports stage INSERT FAIL.
            Using cmd As New SQLiteCommand(
                "CREATE TABLE IF NOT EXISTS _stage_resolve (" &
                "  source_table TEXT NOT NULL, " &
                "  legacy_id INTEGER NOT NULL, " &
                "  usuario_nombre TEXT, " &
                "  cliente_nombre TEXT" &
                ")", conn)
                cmd.ExecuteNonQuery()
            End Using
            ' The index on (source_table, legacy_id) serves the correlated lookups in each bulk
            ' UPDATE, which run once per target row.
            Using cmd As New SQLiteCommand(
                "CREATE INDEX IF NOT EXISTS ix_stage_resolve_legacy_id " &
                "ON _stage_resolve(source_table, legacy_id)", conn)
                cmd.ExecuteNonQuery()
            End Using
            ' The table is cleared at the start, so rows left by an interrupted run cannot match.
            Using cmd As New SQLiteCommand("DELETE FROM _stage_resolve", conn)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resuelve una tabla de Access a SQLite mediante staging table + bulk UPDATE:
    '''  1. Lee el schema Access UNA vez (no asume columnas)
    '''  2. Inserta TODAS las filas Access en la staging table (parametrizado, transacción única)
    '''  3. Un UPDATE por FK (usuario y cliente) sobre la tabla destino SQLite,
    '''     solo en filas cuyo legacy_access_id está en la staging table y cuyo nombre
    '''     tiene match en SQLite.
    ''' </summary>
    Private Sub ResolveBulkOneTable(sqlConn As SQLiteConnection, oleConn As OleDbConnection, accessTable As String, sqliteTable As String, resolveUsuario As Boolean, resolveCliente As Boolean)
        ' Salta la tabla si la tabla destino no tiene legacy_access_id.
        Dim existingCols = GetSQLiteColumns(sqlConn, sqliteTable)
        ' This also skips the table when EnsureLegacyAccessIdColumn could not add the column.
        If Not existingCols.Contains("legacy_access_id") Then
            RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: skip (sin legacy_access_id)")
            Return
        End If

        ' Descubre el schema real Access y elige qué columnas leer
        Dim colsToRead As New List(Of String)() From {"ID"}
        Dim hasUsuario As Boolean = False
        Dim hasCliente As Boolean = False
        Try
            Using probeCmd As New OleDbCommand($"SELECT TOP 1 * FROM [{accessTable}]", oleConn)
                Using rd = probeCmd.ExecuteReader()
                    Dim tableSchema = rd.GetSchemaTable()
                    If tableSchema IsNot Nothing Then
                        For Each col As DataRow In tableSchema.Rows
                            Dim name As String = col("ColumnName").ToString()
                            If resolveUsuario AndAlso name.Equals("Usuario", StringComparison.OrdinalIgnoreCase) Then
                                hasUsuario = True : colsToRead.Add("Usuario")
                            ElseIf resolveCliente AndAlso name.Equals("Cliente", StringComparison.OrdinalIgnoreCase) Then
                                hasCliente = True : colsToRead.Add("Cliente")
                            End If
                        Next
                    End If
                End Using
            End Using
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: probe FAIL {ex.Message}")
            Return
        End Try

        If Not hasUsuario AndAlso Not hasCliente Then
            RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: skip (Access sin Usuario/Cliente)")
            Return
        End If

        ' Lee las filas actuales de Access de una vez (sin conexiones por fila)
        Dim dt As New DataTable()
        Try
            Using adapter As New OleDbDataAdapter(
                "SELECT [" & String.Join("],[", colsToRead) & "] FROM [" & accessTable & "]",
                oleConn)
                adapter.Fill(dt)
            End Using
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: read FAIL {ex.Message}")
            Return
        End Try

        Dim totalRows As Integer = dt.Rows.Count
        RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: leidas {totalRows} filas Access, bulk staging...")

        ' Inserta TODAS las filas Access en la staging table con parámetros preparados
        ' dentro de una transacción única.
        Dim staged As Integer = 0
        Try
            Using tx As SQLiteTransaction = sqlConn.BeginTransaction()
                Using cmdIns As New SQLiteCommand(
                    "INSERT INTO _stage_resolve (source_table, legacy_id, usuario_nombre, cliente_nombre) " &
                    "VALUES (@src, @id, @usr, @cli)",
                    sqlConn, tx)
                    cmdIns.Parameters.Add(New SQLiteParameter("@src", DbType.String))
                    cmdIns.Parameters.Add(New SQLiteParameter("@id", DbType.Int64))
                    cmdIns.Parameters.Add(New SQLiteParameter("@usr", DbType.String))
                    cmdIns.Parameters.Add(New SQLiteParameter("@cli", DbType.String))
                    cmdIns.Prepare()

                    For Each drow As DataRow In dt.Rows
                        Dim rawId As Long = 0
                        ' Only IDs that parse as Long are staged. Ventas whose legacy ID is not
                        ' numeric therefore never receive a usuario or cliente here.
                        If Not Long.TryParse(drow("ID").ToString(), rawId) Then Continue For
                        cmdIns.Parameters("@src").Value = accessTable
                        cmdIns.Parameters("@id").Value = rawId
                        Dim uName As String = ""
                        If hasUsuario AndAlso drow("Usuario") IsNot Nothing AndAlso Not IsDBNull(drow("Usuario")) Then
                            uName = drow("Usuario").ToString().Trim()
                        End If
                        ' Blank names are staged as NULL, so they never join a user or client.
                        cmdIns.Parameters("@usr").Value = If(uName.Length > 0, CObj(uName), DBNull.Value)
                        Dim cName As String = ""
                        If hasCliente AndAlso drow("Cliente") IsNot Nothing AndAlso Not IsDBNull(drow("Cliente")) Then
                            cName = drow("Cliente").ToString().Trim()
                        End If
                        cmdIns.Parameters("@cli").Value = If(cName.Length > 0, CObj(cName), DBNull.Value)
                        cmdIns.ExecuteNonQuery()
                        staged += 1
                    Next
                End Using
                ' All rows go in one transaction. A failure stages nothing, and the table is
                ' reported and skipped.
                tx.Commit()
            End Using
        Catch ex As Exception
            RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: stage INSERT FAIL {ex.Message}")
            Return
        End Try

        RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: staged {staged}, bulk UPDATE...")

        ' Un solo UPDATE por FK. El WHERE EXISTS garantiza que solo se asignan FKs a filas
        ' cuyo par (legacy_id, nombre) coincide con algún registro actualmente en SQLite.
        Dim migratedUsr As Integer = 0
        If hasUsuario Then
            Try
                ' The EXISTS repeats the subquery's match, so only rows with a real match are
                ' updated. Without it, every row with usuario_id NULL would be set to NULL again
                ' and counted in migratedUsr. Ingresos stages one row per line, so one venta can
                ' have several staged rows. LIMIT 1 with no ORDER BY takes whichever match SQLite
                ' finds first. Only NULL usuario_id is filled, so values set earlier (arqueos from
                ' caja in step 3) are kept.
                Dim sqlUsr As String =
                    "UPDATE [" & sqliteTable & "] SET usuario_id = (" &
                    "  SELECT u.id FROM usuarios u " &
                    "  INNER JOIN _stage_resolve s ON s.usuario_nombre = u.nombre " &
                    "  WHERE s.source_table = '" & accessTable.Replace("'", "''") & "' " &
                    "    AND s.legacy_id = [" & sqliteTable & "].legacy_access_id " &
                    "    AND u.nombre IS NOT NULL AND u.nombre <> '' " &
                    "  LIMIT 1) " &
                    "WHERE EXISTS (" &
                    "  SELECT 1 FROM _stage_resolve s2 " &
                    "  INNER JOIN usuarios u2 ON u2.nombre = s2.usuario_nombre " &
                    "  WHERE s2.source_table = '" & accessTable.Replace("'", "''") & "' " &
                    "    AND s2.legacy_id = [" & sqliteTable & "].legacy_access_id " &
                    "    AND s2.usuario_nombre IS NOT NULL AND s2.usuario_nombre <> '' " &
                    "    AND u2.nombre IS NOT NULL AND u2.nombre <> '') " &
                    "  AND usuario_id IS NULL"
                Using updUsr As New SQLiteCommand(sqlUsr, sqlConn)
                    migratedUsr = updUsr.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: UPDATE usr FAIL {ex.Message}")
            End Try
        End If

        Dim migratedCli As Integer = 0
        If hasCliente Then
            Try
                ' Same pattern as the usuario UPDATE. The clients must already exist in SQLite,
                ' which is why PopulateClientesFromAccessIngresos runs before any
                ' ResolveBulkOneTable call.
                Dim sqlCli As String =
                    "UPDATE [" & sqliteTable & "] SET cliente_id = (" &
                    "  SELECT c.id FROM clientes c " &
                    "  INNER JOIN _stage_resolve s ON s.cliente_nombre = c.nombre " &
                    "  WHERE s.source_table = '" & accessTable.Replace("'", "''") & "' " &
                    "    AND s.legacy_id = [" & sqliteTable & "].legacy_access_id " &
                    "    AND c.nombre IS NOT NULL AND c.nombre <> '' " &
                    "  LIMIT 1) " &
                    "WHERE EXISTS (" &
                    "  SELECT 1 FROM _stage_resolve s2 " &
                    "  INNER JOIN clientes c2 ON c2.nombre = s2.cliente_nombre " &
                    "  WHERE s2.source_table = '" & accessTable.Replace("'", "''") & "' " &
                    "    AND s2.legacy_id = [" & sqliteTable & "].legacy_access_id " &
                    "    AND s2.cliente_nombre IS NOT NULL AND s2.cliente_nombre <> '' " &
                    "    AND c2.nombre IS NOT NULL AND c2.nombre <> '') " &
                    "  AND cliente_id IS NULL"
                Using updCli As New SQLiteCommand(sqlCli, sqlConn)
                    migratedCli = updCli.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: UPDATE cli FAIL {ex.Message}")
            End Try
        End If

        ' Limpia esta tabla fuente de la staging para mantener la staging pequeña
        Try
            ' Rows are removed per source, so the next table starts with an empty staging set.
            Using cmdDel As New SQLiteCommand(
                "DELETE FROM _stage_resolve WHERE source_table = '" & accessTable.Replace("'", "''") & "'",
                sqlConn)
                cmdDel.ExecuteNonQuery()
            End Using
        Catch
        End Try

        RaiseEvent ResolveProgress($"  {accessTable}->{sqliteTable}: OK stage={staged} usr={migratedUsr} cli={migratedCli}")
    End Sub

    ''' <summary>
    ''' Construye un diccionario nombre -> ID para una tabla SQLite.
    ''' </summary>
    Private Function BuildNameToIdMap(conn As SQLiteConnection, tableName As String, nameColumn As String) As Dictionary(Of String, Long)
        ' Keys are case-insensitive on trimmed names, and the first row read wins for a repeated
        ' name. Errors, such as a missing table, give an empty map.
        Dim map As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        Try
            Using cmd As New SQLiteCommand($"SELECT id, [{nameColumn}] FROM [{tableName}] WHERE [{nameColumn}] IS NOT NULL", conn)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim name As String = reader(nameColumn).ToString().Trim()
                        If name.Length > 0 AndAlso Not map.ContainsKey(name) Then
                            map(name) = CLng(reader("id"))
                        End If
                    End While
                End Using
            End Using
        Catch
        End Try
        Return map
    End Function

    ''' <summary>
    ''' Resuelve las recetas migradas de "producto|insumo" (nombres) a IDs numéricos.
    ''' </summary>
    Private Sub ResolveRecetaReferences(conn As SQLiteConnection)
        Try
            ' Construir índices nombre->ID
            Dim productoIndex = BuildNameToIdMap(conn, "productos", "nombre")
            Dim insumoIndex = BuildNameToIdMap(conn, "insumos", "nombre")

            ' If either map is empty, nothing is resolved. Because this returns before the DELETE
            ' below, unresolved recetas are kept in that case.
            If productoIndex.Count = 0 OrElse insumoIndex.Count = 0 Then Return

            ' Leer recetas con notas "producto|insumo"
            Dim recetasSinFK = New DataTable()
            Try
                ' Only recetas with no FK at all are candidates. Rows that already have
                ' producto_id, insumo_id or subproducto_id are left alone.
                Using cmd As New SQLiteCommand("SELECT id, notas, cantidad FROM recetas WHERE producto_id IS NULL AND insumo_id IS NULL AND subproducto_id IS NULL", conn)
                    Using reader = cmd.ExecuteReader()
                        recetasSinFK.Load(reader)
                    End Using
                End Using
            Catch
            End Try

            If recetasSinFK.Rows.Count = 0 Then Return

            Dim resolved As Integer = 0
            Dim unresolved As Integer = 0

            Using tx = conn.BeginTransaction()
                Try
                    For Each dr As DataRow In recetasSinFK.Rows
                        Dim notas As String = If(dr("notas")?.ToString(), "")
                        ' Notes without "|" are skipped here but are still deleted below.
                        If Not notas.Contains("|") Then Continue For

                        Dim parts = notas.Split("|"c)
                        Dim productoName = parts(0).Trim()
                        Dim insumoName = parts(1).Trim()
                        Dim legacyCant As Double = If(dr("cantidad") IsNot Nothing AndAlso Not IsDBNull(dr("cantidad")), CDbl(dr("cantidad")), 0)
                        Dim recetaId As Long = CLng(dr("id"))

                        Dim pid As Long = 0
                        Dim iid As Long = 0
                        Dim hasP = productoIndex.TryGetValue(productoName, pid)
                        Dim hasI = insumoIndex.TryGetValue(insumoName, iid)

                        If hasP AndAlso hasI AndAlso pid > 0 AndAlso iid > 0 Then
                            Using cmd As New SQLiteCommand("UPDATE recetas SET producto_id = @pid, insumo_id = @iid, notas = @nota WHERE id = @id", conn, tx)
                                cmd.Parameters.AddWithValue("@pid", pid)
                                cmd.Parameters.AddWithValue("@iid", iid)
                                cmd.Parameters.AddWithValue("@nota", $"Migrado: {productoName} -> {insumoName}")
                                cmd.Parameters.AddWithValue("@id", recetaId)
                                cmd.ExecuteNonQuery()
                            End Using
                            resolved += 1
                        Else
                            unresolved += 1
                        End If
                    Next
                    tx.Commit()
                Catch
                    tx.Rollback()
                    Throw
                End Try
            End Using

            ' Eliminar recetas que no se pudieron resolver
            Using cmd As New SQLiteCommand("DELETE FROM recetas WHERE producto_id IS NULL AND insumo_id IS NULL AND subproducto_id IS NULL", conn)
                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Resuelve la asignación de usuarios en arqueos.
    ''' El campo 'caja' de SQLite arqueos contiene el nombre del usuario (legacy).
    ''' </summary>
    Private Sub ResolveUsuarioReferences(conn As SQLiteConnection)
        Try
            Dim usuarioIndex = BuildNameToIdMap(conn, "usuarios", "nombre")
            If usuarioIndex.Count = 0 Then Return

            Dim resolved As Integer = 0
            For Each kvp In usuarioIndex
                ' There is one UPDATE per user name. Only arqueos still without usuario_id are
                ' touched, and caja must equal the trimmed name as stored in the index.
                Using cmd As New SQLiteCommand("UPDATE arqueos SET usuario_id = @uid WHERE usuario_id IS NULL AND caja = @nombre", conn)
                    cmd.Parameters.AddWithValue("@uid", kvp.Value)
                    cmd.Parameters.AddWithValue("@nombre", kvp.Key)
                    resolved += cmd.ExecuteNonQuery()
                End Using
            Next

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Resuelve la asignación de clientes en créditos.
    ''' El campo 'estado' de SQLite creditos contiene el nombre del cliente (legacy).
    ''' </summary>
    Private Sub ResolveClienteReferences(conn As SQLiteConnection)
        Try
            Dim clienteIndex = BuildNameToIdMap(conn, "clientes", "nombre")
            Dim telefonoIndex = BuildNameToIdMap(conn, "clientes", "telefono")

            If clienteIndex.Count = 0 AndAlso telefonoIndex.Count = 0 Then Return

            ' Créditos: cliente_id por nombre
            Dim resolved As Integer = 0
            For Each kvp In clienteIndex
                ' creditos.estado is compared with each client name, and only rows still without
                ' cliente_id are filled.
                Using cmd As New SQLiteCommand("UPDATE creditos SET cliente_id = @cid WHERE cliente_id IS NULL AND estado = @nombre", conn)
                    cmd.Parameters.AddWithValue("@cid", kvp.Value)
                    cmd.Parameters.AddWithValue("@nombre", kvp.Key)
                    resolved += cmd.ExecuteNonQuery()
                End Using
            Next

        Catch ex As Exception
        End Try
    End Sub

End Class
