Option Compare Text

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Linq
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms

''' <summary>
''' A SQLite-backed IV15DataService. The constructor finds or creates the database file, applies the
''' schema and, unless suppressed, seeds empty tables from Access. Each Execute method opens its own
''' short-lived connection and first passes the SQL through AdaptAccessSQL.
''' </summary>
Public Class SQLiteV15DataService
    Implements IV15DataService
    ''' <summary>
    ''' Set once in the constructor; each Execute call opens a fresh connection from it, so no
    ''' connection is held between calls.
    ''' </summary>
    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Becomes True only when schema setup and seeding return without throwing; callers check
    ''' IsAvailable instead of catching constructor errors.
    ''' </summary>
    Private _isAvailable As Boolean = False
    ''' <summary>
    ''' Holds the full exception text, stack trace included, from a failed constructor; stays empty
    ''' on success.
    ''' </summary>
    Private _lastError As String = ""

    ' When SuppressAutoMigrationOnce is True the next SQLiteV15DataService.New()
    ' skips AutoPopulateFromAccess() once and resets the flag.
    Public Shared Property SuppressAutoMigrationOnce As Boolean = False

    ''' <summary>
    ''' The constructor never throws: a failure in path handling, opening or schema setup is caught,
    ''' recorded in _lastError, and leaves _isAvailable False. AutoPopulateFromAccess swallows its
    ''' own errors, so a failed seeding still leaves the service available.
    ''' </summary>
    Public Sub New()
        Try
            ' Use Variables_Generales.Ruta for the path if configured (strip trailing backslash/slash)
            Dim folder As String = Variables_Generales.Ruta
            Dim baseDir As String
            If Not String.IsNullOrEmpty(folder) Then
                ' Trailing separators are trimmed; Path.Combine below adds the separator itself.
                baseDir = folder.TrimEnd("\"c, "/"c)
            Else
                ' Without a configured folder, the database lives next to the application.
                baseDir = AppDomain.CurrentDomain.BaseDirectory
            End If

            Dim dbPath As String = Path.Combine(baseDir, "callavia.db")
            ' Version=3 is the System.Data.SQLite connection-string key for the SQLite 3 file
            ' format.
            _connectionString = $"Data Source={dbPath};Version=3;"

            ' Ensure directory exists
            If Not Directory.Exists(baseDir) Then Directory.CreateDirectory(baseDir)

            ' Create DB and schema if not exists
            Using conn As New System.Data.SQLite.SQLiteConnection(_connectionString)
                conn.Open()
                ' The schema must exist before seeding, because AutoPopulateFromAccess counts rows
                ' in configuracion, productos and the other tables.
                Callavia.CallaviaSQLiteSchema.ApplySchema(conn)

                ' Respect one-shot suppression flag
                If SQLiteV15DataService.SuppressAutoMigrationOnce Then
                    ' The flag is cleared here, so only this one construction skips seeding.
                    ' MigrateRegistrosAccdbIfEmpty sets it around the full migration.
                    SQLiteV15DataService.SuppressAutoMigrationOnce = False
                Else
                    AutoPopulateFromAccess(conn)
                End If
            End Using

            ' Reached only after schema and seeding have returned.
            _isAvailable = True
        Catch ex As Exception
            _lastError = ex.ToString()
            _isAvailable = False
        End Try
    End Sub

    ''' <summary>
    ''' Not part of the interface; read it after IsAvailable reports False.
    ''' </summary>
    Public ReadOnly Property LastError As String
        Get
            Return _lastError
        End Get
    End Property

    Public ReadOnly Property DatabaseType As String Implements IV15DataService.DatabaseType
        Get
            Return "SQLite"
        End Get
    End Property

    Public ReadOnly Property IsAvailable As Boolean Implements IV15DataService.IsAvailable
        Get
            Return _isAvailable
        End Get
    End Property

    ''' <summary>
    ''' The whole result is loaded into the DataTable before the connection closes, so the returned
    ''' table stays usable. Unlike the constructor, errors here propagate to the caller.
    ''' </summary>
    Public Function ExecuteQuery(sql As String) As DataTable Implements IV15DataService.ExecuteQuery
        Dim dt As New DataTable()
        ' Access-style TOP and column names are translated before execution.
        Dim adaptedSql As String = AdaptAccessSQL(sql)
        Using conn As New System.Data.SQLite.SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand(adaptedSql, conn)
                Using reader = cmd.ExecuteReader()
                    dt.Load(reader)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns the affected-row count that SQLite reports for the adapted statement.
    ''' </summary>
    Public Function ExecuteNonQuery(sql As String) As Integer Implements IV15DataService.ExecuteNonQuery
        Dim adaptedSql As String = AdaptAccessSQL(sql)
        Using conn As New System.Data.SQLite.SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand(adaptedSql, conn)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows.
    ''' </summary>
    Public Function ExecuteScalar(sql As String) As Object Implements IV15DataService.ExecuteScalar
        Dim adaptedSql As String = AdaptAccessSQL(sql)
        Using conn As New System.Data.SQLite.SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand(adaptedSql, conn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' grid must be a DataGridView; any other object makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Sub FillGrid(grid As Object, sql As String) Implements IV15DataService.FillGrid
        Dim dt = ExecuteQuery(sql)
        Dim dgv = DirectCast(grid, System.Windows.Forms.DataGridView)
        ' Detaching the old table first makes the grid bind the new one afresh.
        dgv.DataSource = Nothing
        dgv.DataSource = dt
    End Sub

    ''' <summary>
    ''' Friend, so other code in the assembly can open its own connections to the same file.
    ''' </summary>
    Friend ReadOnly Property ConnectionString As String
        Get
            Return _connectionString
        End Get
    End Property

    ' Populates empty SQLite tables by reading data from the open Access connection
    ' (Variables_Generales.Conexion_Datos). Safe to call on every startup: it does nothing
    ' when the sentinel tables already have rows.
    Private Sub AutoPopulateFromAccess(conn As System.Data.SQLite.SQLiteConnection)
        ' Migracion legacy completa ya marcada (VentanaPrincipalV15.MarcarMigracionLegacyHecha): nada que poblar.
        Try
            ' When configuracion holds the 'migracion_legacy_completa' key, seeding is skipped
            ' entirely, including the fact-table migration at the end. If this check fails, for
            ' example because the table is missing, the error is ignored and seeding goes on.
            Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM configuracion WHERE clave = 'migracion_legacy_completa'", conn)
                If CInt(cmd.ExecuteScalar()) > 0 Then Return
            End Using
        Catch
        End Try
        Try
            ' Check sentinels: if already populated, skip.
            ' Use productos/Usuarios/clientes as sentinels.
            Dim productosCount As Integer = 0
            ' This count has no inner Try. If it fails, the outer Catch skips all master-data
            ' seeding, but the fact-table migration below still runs.
            Using cmd = New System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM productos", conn)
                productosCount = CInt(cmd.ExecuteScalar())
            End Using

            Dim usuariosCount As Integer = 0
            Try
                ' Usuarios and Clientes are probed in their own Try blocks, so a missing table
                ' counts as empty instead of aborting.
                Using cmd = New System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM Usuarios", conn)
                    usuariosCount = CInt(cmd.ExecuteScalar())
                End Using
            Catch
                usuariosCount = 0
            End Try

            Dim clientesCount As Integer = 0
            Try
                Using cmd = New System.Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM Clientes", conn)
                    clientesCount = CInt(cmd.ExecuteScalar())
                End Using
            Catch
                clientesCount = 0
            End Try

            ' Skip if ALL sentinels are present (productos, usuarios, clientes migrated)
            ' or if the Access connection is not open
            If (productosCount <= 0 OrElse usuariosCount <= 0 OrElse clientesCount <= 0) AndAlso Variables_Generales.Conexion_Datos IsNot Nothing AndAlso Variables_Generales.Conexion_Datos.State = ConnectionState.Open Then

                ' Only migrate stock tables if productos is completely empty
                If productosCount = 0 Then
                    ' Migrate stock tables (Access column names → SQLite column names)
                    MigrateAccessTable(conn, Variables_Generales.Conexion_Datos,
                        "Grupos_Productos", "categorias",
                        New System.ValueTuple(Of String, String)() {
                            ("ID", "id"),
                            ("Grupo", "nombre")}
                    )
                    ' The enclosing block runs only when some sentinel is empty and the Access
                    ' connection is open; each step then has its own gate. Example: counts 0/5/3
                    ' migrate the stock tables, recetas if it is empty, and Mesa, but skip
                    ' Usuarios.
                    MigrateAccessTable(conn, Variables_Generales.Conexion_Datos,
                        "Productos", "productos",
                        New System.ValueTuple(Of String, String)() {
                            ("ID", "id"), ("Producto", "nombre"),
                            ("Precio", "precio"), ("Precio_2", "precio_2"), ("Precio_3", "precio_3"),
                            ("Inventario_Directo", "inventario_directo"), ("Inventario", "inventario"),
                            ("Costo", "costo"), ("Codigo", "codigo")}
                    )
                    ' Access Inventario_Directo lands in insumos.inventariable, the same rename
                    ' AdaptAccessSQL applies to later insumos queries.
                    MigrateAccessTable(conn, Variables_Generales.Conexion_Datos,
                        "Insumos", "insumos",
                        New System.ValueTuple(Of String, String)() {
                            ("ID", "id"), ("Insumo", "nombre"),
                            ("Fecha_Ingreso", "fecha_ingreso"), ("Inventario_Directo", "inventariable"),
                            ("Inventario", "inventario"),
                            ("Costo", "costo"), ("Grupo", "grupo")}
                    )
                End If

                ' Unlike the mapped tables, Usuarios is dropped and recreated with Access's own
                ' columns: all TEXT, with an integer ID key.
                If usuariosCount = 0 Then
                    ' Migrate ALL columns directly from Access schema (auto-detected by DumpAccessTableToSQLite)
                    DumpAccessTableToSQLite(conn, Variables_Generales.Conexion_Datos, "Usuarios", True)
                End If

                ' Runs whenever this block runs, even if clientes has rows. It only rebuilds the
                ' table when its columns look like the Access layout; no client rows are copied
                ' here.
                EnsureClientesSchema(conn)

                ' Migrate recipe bridge and table tables (Access column names → SQLite column names)
                ' Insumos_Asignados Access columns: ID, Producto, Insumo, Cantidad (text values, no FK IDs)
                ' recetas has no unique key, so the bridge only fills an empty table.
                If SafeCount(conn, "recetas") = 0 Then
                    ' Must come after the productos and insumos migration, because recipe rows are
                    ' linked by matching names to ids in those tables. A non-empty customSql sends
                    ' MigrateAccessTable down its per-row name-lookup path.
                    MigrateAccessTable(conn, Variables_Generales.Conexion_Datos,
                        "Insumos_Asignados", "recetas",
                        New System.ValueTuple(Of String, String)() {("ID", "id")},
                        customSql:="INSERT INTO recetas (producto_id, insumo_id, cantidad) " &
                                   "SELECT p.id, i.id, CAST(a.[Cantidad] AS REAL) " &
                                   "FROM [{ACCESS_TABLE}] a " &
                                   "LEFT JOIN productos p ON p.nombre = a.[Producto] " &
                                   "LEFT JOIN insumos i ON i.nombre = a.[Insumo]")
                End If
                ' Mesa has no row-count guard of its own. It relies on the INSERT OR IGNORE in
                ' MigrateAccessTable to skip rows that clash with an existing key.
                MigrateAccessTable(conn, Variables_Generales.Conexion_Datos,
                    "Mesa", "mesas",
                    New System.ValueTuple(Of String, String)() {
                        ("ID", "id"),
                        ("Producto", "nombre_producto"),
                        ("Precio", "precio"),
                        ("Cantidad", "cantidad")})
            End If

        Catch ex As Exception
            ' Silently ignore population errors; SQLite will show empty data
        End Try

        ' Also migrate fact data (ventas, egresos, arqueos) from Registros.accdb
        Try
            ' Runs even when the Access connection is closed or the block above was skipped,
            ' because it locates the .accdb files by path.
            MigrateRegistrosAccdbIfEmpty(conn)
        Catch ex As Exception
        End Try
    End Sub

    ' If ventas/egresos/arqueos are empty in SQLite, run the full migration from
    ' Datos.accdb and Registros.accdb into callavia.db.
    Private Sub MigrateRegistrosAccdbIfEmpty(conn As System.Data.SQLite.SQLiteConnection)
        ' A row in any of the three fact tables counts as already migrated; SafeCount turns a
        ' missing table into 0.
        Dim vc = SafeCount(conn, "ventas")
        Dim ec = SafeCount(conn, "egresos")
        Dim ar = SafeCount(conn, "arqueos")
        If vc > 0 OrElse ec > 0 OrElse ar > 0 Then Return

        ' If() guards against a Nothing Ruta. Without a configured folder the Access files cannot
        ' be located, so nothing runs.
        Dim baseDirFolder = If(Variables_Generales.Ruta, "").TrimEnd("\"c, "/"c)
        If String.IsNullOrEmpty(baseDirFolder) Then Return
        Dim datosAccdb = IO.Path.Combine(baseDirFolder, "Datos.accdb")
        Dim registrosAccdb = IO.Path.Combine(baseDirFolder, "Registros.accdb")
        ' The SQLite path is read back out of the live connection string, so the migration writes
        ' into the same file this service opened.
        Dim sqlitePath = New System.Data.SQLite.SQLiteConnectionStringBuilder(conn.ConnectionString).DataSource

        ' Only Registros.accdb must exist; Datos.accdb is passed along unchecked.
        If Not IO.File.Exists(registrosAccdb) Then Return

        Dim migration As New Callavia.CallaviaFullMigrationService()

        ' Full table-by-table migration reading from Datos.accdb (master data) and Registros.accdb (facts)
        ' into callavia.db.
        Dim migOk As Boolean = False
        ' MigrateAll asks the factory for a service (CedulaAccessSeedService) while this one is
        ' still being built; that inner service must not start the migration again.
        SQLiteV15DataService.SuppressAutoMigrationOnce = True
        Try
            ' Blocks on the async task with GetAwaiter().GetResult(), so an exception surfaces as
            ' itself rather than as an AggregateException. Any failure returns before the
            ' reference pass.
            migOk = migration.MigrateAll(datosAccdb, registrosAccdb, sqlitePath).GetAwaiter().GetResult()
        Catch ex As Exception
            Return
        Finally
            ' Finally clears the flag even when no nested constructor consumed it, so the next
            ' ordinary construction seeds as usual.
            SQLiteV15DataService.SuppressAutoMigrationOnce = False
        End Try

        ' Second pass: resolve string-based references back to integer IDs in callavia.db.
        Try
            ' Runs only when MigrateAll completed without throwing; its own errors are ignored.
            migration.ResolveReferences(sqlitePath, registrosAccdb, datosAccdb).GetAwaiter().GetResult()
        Catch ex As Exception
        End Try

        SafeCount(conn, "ventas")
        SafeCount(conn, "egresos")
        SafeCount(conn, "arqueos")
    End Sub

    ''' <summary>
    ''' Returns 0 both for an empty table and for a missing one or any other error, so callers
    ''' cannot tell them apart. The name is bracket-quoted.
    ''' </summary>
    Private Function SafeCount(conn As System.Data.SQLite.SQLiteConnection, tableName As String) As Integer
        Try
            Using cmd As New System.Data.SQLite.SQLiteCommand($"SELECT COUNT(*) FROM [{tableName}]", conn)
                Return CInt(cmd.ExecuteScalar())
            End Using
        Catch
            Return 0
        End Try
    End Function

    ' Generic Access -> SQLite table migration auto-detecting schema
    Private Sub DumpAccessTableToSQLite(conn As System.Data.SQLite.SQLiteConnection, oleConn As System.Data.OleDb.OleDbConnection, tableName As String, Optional isPrimaryKeyInt As Boolean = True)
        ' The whole Access table is read into memory first. A table with no columns or no rows
        ' returns before the SQLite table is dropped, so existing data survives.
        Try
            Dim accessData As New System.Data.DataTable()
            Using adapter As New System.Data.OleDb.OleDbDataAdapter($"SELECT * FROM [{tableName}]", oleConn)
                adapter.Fill(accessData)
            End Using

            If accessData.Columns.Count = 0 OrElse accessData.Rows.Count = 0 Then Return

            ' Find primary key column ("ID")
            Dim pkName As String = Nothing
            ' The first column named ID, in any case, becomes the key. Without one, every column
            ' is plain TEXT and the table has no key.
            For Each c As DataColumn In accessData.Columns
                If String.Equals(c.ColumnName, "ID", StringComparison.OrdinalIgnoreCase) Then
                    pkName = c.ColumnName
                    Exit For
                End If
            Next

            ' Drop target to mirror Access (overwrites existing data)
            Using cmd As New System.Data.SQLite.SQLiteCommand($"DROP TABLE IF EXISTS [{tableName}]", conn)
                ' Any existing SQLite table of the same name is dropped with its rows and schema.
                ' This is why the caller invokes it only when Usuarios is empty.
                cmd.ExecuteNonQuery()
            End Using

            ' Generate SQLite CREATE TABLE dynamically
            Dim colsDef As New System.Collections.Generic.List(Of String)
            For Each c As DataColumn In accessData.Columns
                Dim defStr As String
                ' Option Compare Text makes this = case-insensitive.
                If pkName IsNot Nothing AndAlso c.ColumnName = pkName AndAlso isPrimaryKeyInt Then
                    defStr = $"[{c.ColumnName}] INTEGER PRIMARY KEY"
                ElseIf pkName IsNot Nothing AndAlso c.ColumnName = pkName Then
                    defStr = $"[{c.ColumnName}] TEXT PRIMARY KEY"
                Else
                    ' Non-key columns are TEXT, so numbers and dates are stored in their string
                    ' forms.
                    defStr = $"[{c.ColumnName}] TEXT"
                End If
                colsDef.Add(defStr)
            Next
            Dim createSql As String = $"CREATE TABLE [{tableName}] ({String.Join(", ", colsDef)})"
            Using cmd As New System.Data.SQLite.SQLiteCommand(createSql, conn)
                cmd.ExecuteNonQuery()
            End Using

            ' Insert rows with dynamic columns
            Dim colNames As String = String.Join(",", accessData.Columns.Cast(Of DataColumn).Select(Function(c) $"[{c.ColumnName}]"))
            ' Parameters are named by column position (@p0, @p1…), so they stay valid whatever
            ' characters the Access column names contain.
            Dim colParams As String = String.Join(",", accessData.Columns.Cast(Of DataColumn).Select(Function(c) $"@p{accessData.Columns.IndexOf(c)}"))
            Dim insertSql As String = $"INSERT INTO [{tableName}] ({colNames}) VALUES ({colParams})"

            Dim inserted As Integer = 0
            ' One transaction wraps all inserts. A row that fails on its own is skipped, and the
            ' remaining rows are still committed together.
            Using tx = conn.BeginTransaction()
                Using insertCmd As New System.Data.SQLite.SQLiteCommand(insertSql, conn, tx)
                    ' Add placeholder parameters (we will set them in loop)
                    For ci As Integer = 0 To accessData.Columns.Count - 1
                        ' Declared as strings to match the TEXT columns; each value is assigned by
                        ' index, which equals the column index.
                        insertCmd.Parameters.Add(New System.Data.SQLite.SQLiteParameter($"@p{ci}", System.Data.DbType.String))
                    Next

                    For Each row As DataRow In accessData.Rows
                        For ci As Integer = 0 To accessData.Columns.Count - 1
                            Dim val = row(ci)
                            If val Is Nothing OrElse Microsoft.VisualBasic.IsDBNull(val) Then
                                insertCmd.Parameters(ci).Value = System.DBNull.Value
                            ElseIf TypeOf val Is Boolean Then
                                ' Booleans are stored as "Si"/"No" text here, whereas
                                ' MigrateAccessTable stores 1/0.
                                insertCmd.Parameters(ci).Value = If(CBool(val), "Si", "No")
                            ElseIf TypeOf val Is Date Then
                                ' Dates are written as yyyy-MM-dd HH:mm:ss, so lexical order
                                ' matches time order.
                                insertCmd.Parameters(ci).Value = CDate(val).ToString("yyyy-MM-dd HH:mm:ss")
                            Else
                                insertCmd.Parameters(ci).Value = val.ToString()
                            End If
                        Next
                        Try
                            ' A failing row, such as a duplicate ID breaking the key, is dropped
                            ' silently and the loop continues.
                            insertCmd.ExecuteNonQuery()
                            inserted += 1
                        Catch ex_insert As Exception
                        End Try
                    Next
                End Using
                tx.Commit()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps clientes only if it has both created_at and activo and lacks the Access column
    ''' Fecha_Nacimiento; otherwise both spellings are dropped and the schema is re-applied. A
    ''' missing table reports no columns, so it also goes through drop and re-apply.
    ''' </summary>
    Private Sub EnsureClientesSchema(conn As System.Data.SQLite.SQLiteConnection)
        Try
            Dim cols As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New System.Data.SQLite.SQLiteCommand("PRAGMA table_info(clientes)", conn)
                Using reader As System.Data.SQLite.SQLiteDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        cols.Add(reader("name").ToString())
                    End While
                End Using
            End Using

            Dim hasRequiredSqlite As Boolean = cols.Contains("created_at") AndAlso cols.Contains("activo")
            Dim hasLegacyAccess As Boolean = cols.Contains("Fecha_Nacimiento")

            If hasRequiredSqlite AndAlso Not hasLegacyAccess Then
                Return
            End If

            Try
                ' SQLite table names are case-insensitive, so both drops target the same table;
                ' each sits in its own Try so one failure doesn't stop the other.
                Using cmdDrop As New System.Data.SQLite.SQLiteCommand("DROP TABLE IF EXISTS [Clientes]", conn)
                    cmdDrop.ExecuteNonQuery()
                End Using
            Catch
            End Try
            Try
                Using cmdDrop2 As New System.Data.SQLite.SQLiteCommand("DROP TABLE IF EXISTS clientes", conn)
                    cmdDrop2.ExecuteNonQuery()
                End Using
            Catch
            End Try

            ' Re-applied right after the drops so that clientes is recreated in the layout the
            ' schema defines.
            CallaviaSQLiteSchema.ApplySchema(conn)
        Catch ex As Exception
        End Try
    End Sub

    ' Generic Access -> SQLite table migration with column name mapping.
    ' Access columns that don't exist in the Access data are silently skipped.
    Private Sub MigrateAccessTable(conn As System.Data.SQLite.SQLiteConnection, oleConn As System.Data.OleDb.OleDbConnection, accessTable As String, sqliteTable As String, columnMap As System.ValueTuple(Of String, String)(), Optional customSql As String = Nothing)
        Try
            Dim accessData As New System.Data.DataTable()
            ' The whole Access table is loaded; zero rows returns before any SQLite write.
            Using adapter As New System.Data.OleDb.OleDbDataAdapter($"SELECT * FROM [{accessTable}]", oleConn)
                adapter.Fill(accessData)
            End Using
            If accessData.Rows.Count = 0 Then
                Return
            End If

            ' Handle custom SQL for Insumos_Asignados where names must be resolved to IDs
            If Not String.IsNullOrEmpty(customSql) Then
                ' Runs one insert per recipe row that looks up both ids by name. The cross join
                ' with WHERE inserts nothing when either name is missing from productos or
                ' insumos, so unmatched lines are not stored.
                Dim insertedCustom As Integer = 0
                Using tx = conn.BeginTransaction()
                    For Each row As DataRow In accessData.Rows
                        Try
                            ' A missing column yields "", which matches no name; a DBNull cell
                            ' also becomes "" through ToString.
                            Dim prodName As String = If(accessData.Columns.Contains("Producto"), row("Producto")?.ToString(), "")
                            Dim insName As String = If(accessData.Columns.Contains("Insumo"), row("Insumo")?.ToString(), "")
                            Dim cant As Double = 0.0
                            ' An unparsable quantity leaves cant at 0. TryParse uses the current
                            ' culture, so whether "1,5" or "1.5" parses depends on the machine's
                            ' locale.
                            If accessData.Columns.Contains("Cantidad") Then Double.TryParse(row("Cantidad")?.ToString(), cant)

                            Using cmd As New System.Data.SQLite.SQLiteCommand("INSERT OR IGNORE INTO recetas (producto_id, insumo_id, cantidad) SELECT p.id, i.id, @cant FROM productos p, insumos i WHERE p.nombre = @prod AND i.nombre = @insu", conn, tx)
                                cmd.Parameters.AddWithValue("@prod", prodName)
                                cmd.Parameters.AddWithValue("@insu", insName)
                                cmd.Parameters.AddWithValue("@cant", cant)
                                ' Adds 0 for unmatched names, 1 for a single match, and more when
                                ' a name occurs in several productos or insumos rows.
                                insertedCustom += cmd.ExecuteNonQuery()
                            End Using
                        Catch
                        End Try
                    Next
                    tx.Commit()
                End Using
                Return
            End If

            ' Filter columnMap to only columns present in Access data
            Dim validCols = columnMap.Where(Function(m) accessData.Columns.Contains(m.Item1)).ToArray()
            If validCols.Length = 0 Then Return

            ' Build parameterized INSERT OR IGNORE for the mapped columns
            Dim colsList = String.Join(",", validCols.Select(Function(m) $"[{m.Item2}]"))
            ' Parameters are named after the SQLite columns (for example @precio_2). Values are
            ' later set by position ci, which follows validCols order.
            Dim paramsList = String.Join(",", validCols.Select(Function(m) $"@{m.Item2}"))
            ' INSERT OR IGNORE skips a row that violates a unique or primary-key constraint
            ' instead of failing, so keyed rows are not duplicated when this runs again.
            Dim insertSql = $"INSERT OR IGNORE INTO [{sqliteTable}] ({colsList}) VALUES ({paramsList})"

            Dim inserted As Integer = 0
            Using tx = conn.BeginTransaction()
                Using insertCmd As New System.Data.SQLite.SQLiteCommand(insertSql, conn, tx)
                    ' Pre-add parameters
                    For Each vc In validCols
                        insertCmd.Parameters.Add(New System.Data.SQLite.SQLiteParameter($"@{vc.Item2}", System.Data.DbType.String))
                    Next
                    ' Map rows
                    For Each row As DataRow In accessData.Rows
                        For ci As Integer = 0 To validCols.Length - 1
                            Dim val = row(validCols(ci).Item1)
                            If val Is Nothing OrElse Microsoft.VisualBasic.IsDBNull(val) Then
                                insertCmd.Parameters(ci).Value = System.DBNull.Value
                            ElseIf TypeOf val Is Boolean Then
                                ' Booleans become 1/0 here, unlike the Si/No text written by
                                ' DumpAccessTableToSQLite.
                                insertCmd.Parameters(ci).Value = If(CBool(val), 1, 0)
                            ElseIf TypeOf val Is Date Then
                                insertCmd.Parameters(ci).Value = CDate(val).ToString("yyyy-MM-dd HH:mm:ss")
                            Else
                                ' Other values are passed as they are, without the ToString
                                ' conversion DumpAccessTableToSQLite applies.
                                insertCmd.Parameters(ci).Value = val
                            End If
                        Next
                        Try
                            insertCmd.ExecuteNonQuery()
                            inserted += 1
                        Catch ex_insert As Exception
                        End Try
                    Next
                End Using
                tx.Commit()
            End Using
        Catch ex As Exception
            ' Ignore migration errors silently
        End Try
    End Sub

    ''' <summary>
    ''' Converts Access dialect for SQLite. A leading TOP n becomes LIMIT n. For statements on
    ''' productos or insumos, the Access column names Producto, Insumo and Inventario_Directo are
    ''' mapped to the SQLite names. SQL for any other table gets only the TOP rewrite.
    ''' </summary>
    Private Shared Function AdaptAccessSQL(sql As String) As String
        If String.IsNullOrEmpty(sql) Then Return sql

        ' Access "SELECT TOP n" becomes SQLite "LIMIT n"
        Dim topMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sql, "^\s*SELECT\s+TOP\s+(\d+)\s+", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If topMatch.Success Then
            Dim topCount As String = topMatch.Groups(1).Value
            sql = Text.RegularExpressions.Regex.Replace(sql, "^\s*SELECT\s+TOP\s+\d+\s+", "SELECT ", Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Example: "SELECT TOP 5 * FROM productos;" becomes "SELECT * FROM productos LIMIT 5".
            ' Trimming semicolons and spaces puts LIMIT at the end of the statement. A TOP that is
            ' not at the very start is left alone.
            sql = sql.TrimEnd(";"c, " "c) & " LIMIT " & topCount
        End If

        ' Only queries on productos or insumos need column renaming
        Dim tableMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sql, "\b(?:INSERT\s+INTO|UPDATE|DELETE\s+FROM|FROM)\s+\[?(\w+)\]?", Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' Only the first table after FROM, INTO, UPDATE or DELETE FROM decides. For "UPDATE
        ' [insumos] SET …" this is insumos; a later joined table is not considered.
        If Not tableMatch.Success Then Return sql

        Dim tableName As String = tableMatch.Groups(1).Value
        Dim isProductos As Boolean = String.Equals(tableName, "productos", StringComparison.OrdinalIgnoreCase)
        Dim isInsumos As Boolean = String.Equals(tableName, "insumos", StringComparison.OrdinalIgnoreCase)
        If Not isProductos AndAlso Not isInsumos Then Return sql

        ' Quick exit when none of the three Access names appears. "Productos" also passes this
        ' test, but the \b patterns below do not rename it.
        If sql.IndexOf("Producto", StringComparison.OrdinalIgnoreCase) < 0 AndAlso sql.IndexOf("Insumo", StringComparison.OrdinalIgnoreCase) < 0 AndAlso sql.IndexOf("Inventario_Directo", StringComparison.OrdinalIgnoreCase) < 0 Then Return sql

        ' 1. Extraer cualquier contenido dentro de comillas simples (literales), 
        ' para evitar reemplazar columnas en los valores de búsqueda (Ej: buscar Producto = 'Insumo X')
        Dim literals As New List(Of String)
        ' Each quoted literal becomes {L0}, {L1}, … so the renames cannot change values such as
        ' 'Producto X'; they are put back in order at the end.
        Dim sqlSinLiterales = Text.RegularExpressions.Regex.Replace(sql, "'[^']*'", Function(lit As Text.RegularExpressions.Match)
            literals.Add(lit.Value)
            Return "{L" & (literals.Count - 1) & "}"
        End Function)

        ' For a SELECT, the column list keeps the Access name as an alias, so callers reading a
        ' "Producto" or "Insumo" column still find it.
        If sqlSinLiterales.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
            ' In the column list keep the Access name as alias; elsewhere use the SQLite column name
            Dim fromMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sqlSinLiterales, "\bFROM\b", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If fromMatch.Success Then
                Dim selectPart As String = sqlSinLiterales.Substring(0, fromMatch.Index)
                Dim restPart As String = sqlSinLiterales.Substring(fromMatch.Index)
                If isProductos Then
                    ' Example: "SELECT Producto, Precio FROM productos WHERE Producto = 'x'"
                    ' becomes "SELECT nombre AS Producto, Precio FROM productos WHERE nombre =
                    ' 'x'". These patterns are case-sensitive, so a lowercase "producto" is not
                    ' renamed.
                    selectPart = Text.RegularExpressions.Regex.Replace(selectPart, "\bProducto\b", "nombre AS Producto")
                End If
                If isInsumos Then
                    ' (?!s) stops the pattern from matching the table name "Insumos".
                    selectPart = Text.RegularExpressions.Regex.Replace(selectPart, "\bInsumo\b(?!s)", "nombre AS Insumo")
                End If
                ' After FROM, both names are renamed whichever table was detected, so a productos
                ' query that mentions Insumo also gets nombre there.
                restPart = Text.RegularExpressions.Regex.Replace(restPart, "\bProducto\b(?!s)", "nombre")
                restPart = Text.RegularExpressions.Regex.Replace(restPart, "\bInsumo\b(?!s)", "nombre")
                sqlSinLiterales = selectPart & restPart
            End If
        Else
            ' For non-SELECT statements every bare name is renamed: "UPDATE productos SET Producto
            ' = 'y'" becomes "UPDATE productos SET nombre = 'y'".
            sqlSinLiterales = Text.RegularExpressions.Regex.Replace(sqlSinLiterales, "\bProducto\b(?!s)", "nombre")
            sqlSinLiterales = Text.RegularExpressions.Regex.Replace(sqlSinLiterales, "\bInsumo\b(?!s)", "nombre")
        End If

        ' En Access es Inventario_Directo, en SQLite la columna de insumos es inventariable
        If isInsumos Then
            ' Case-insensitive, unlike the renames above. It applies only to insumos, because in
            ' productos the column keeps the name inventario_directo, as the migration map shows.
            sqlSinLiterales = Text.RegularExpressions.Regex.Replace(sqlSinLiterales, "\bInventario_Directo\b", "inventariable", Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If

        For i = 0 To literals.Count - 1
            ' Placeholders are restored in index order, putting each original literal back where
            ' it was.
            sqlSinLiterales = sqlSinLiterales.Replace("{L" & i & "}", literals(i))
        Next

        Return sqlSinLiterales
    End Function

End Class
