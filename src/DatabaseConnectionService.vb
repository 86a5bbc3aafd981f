' Hands out connections to a local SQLite file or an Access (OleDb) database and runs queries and
' commands against whichever one `_activeDatabaseType` names. The constructor chooses the primary
' engine by test-opening an in-memory SQLite database, keeps Access as the backup, and then starts
' a background status check that raises `ConnectionStatusChanged`. The query and command entry
' points read `_activeDatabaseType` on every call. When SQLite was chosen and fails, they retry
' the same SQL and parameters on Access. Every Access connection is built from
' `_backupConnectionString`, and building one also sets `_activeDatabaseType` to Access, so any
' Access use, including the status check, routes later calls to Access.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports Callavia.TypeDefinitions
Imports Callavia.Utils


''' <summary>
''' Holds no open connections between calls: each query or command opens its own connection and
''' disposes it before returning.
''' </summary>
Public Class DatabaseConnectionService

    ''' <summary>
    ''' SQLite string when the constructor's availability test passes, otherwise the Access string;
    ''' only `CreateSQLiteConnection` reads it.
    ''' </summary>
    Private _primaryConnectionString As String
    ''' <summary>
    ''' Access string used by `GetAccessConnection`, and therefore by every Access query, command,
    ''' status check and backup connection.
    ''' </summary>
    Private _backupConnectionString As String
    ''' <summary>
    ''' Starts as Offline so the first status computed by `CheckInitialConnectivity` (Online or
    ''' ErrorState) always differs and raises the event.
    ''' </summary>
    Private _currentStatus As ConnectionStatus = ConnectionStatus.Offline
    ''' <summary>
    ''' Routing switch read by `GetPrimaryConnection` and both fallback entry points;
    ''' `GetAccessConnection`, `CheckConnectionStatus` and the constructor's error path can each set
    ''' it to Access.
    ''' </summary>
    Private _activeDatabaseType As DatabaseType = DatabaseType.Access
    ''' <summary>
    ''' Filled only through `QueueForSync` and drained by `SyncDataWhenOnline`; a plain `Queue` with
    ''' no locking.
    ''' </summary>
    Private _syncQueue As New Queue(Of SyncOperation)()
    ''' <summary>
    ''' Kept equal to `_currentStatus = Online` by `SetConnectionStatus`, and gates whether
    ''' `SyncDataWhenOnline` drains the queue.
    ''' </summary>
    Private _isOnline As Boolean = False

    ''' <summary>
    ''' Raised only by `SetConnectionStatus`, and only on a real change; when it comes from
    ''' `CheckInitialConnectivity` it fires on a thread-pool thread.
    ''' </summary>
    Public Event ConnectionStatusChanged As EventHandler(Of ConnectionStatusChangedEventArgs)

    ''' <summary>
    ''' Returns before connectivity is known, because the status check runs in the background and
    ''' `_currentStatus` stays Offline until it finishes.
    ''' </summary>
    Public Sub New()
        ConfigureDefaultConnections()
    End Sub

    ''' <summary>
    ''' Chooses the primary engine, points the backup at Access, then starts the asynchronous status
    ''' check, in that order.
    ''' </summary>
    Private Sub ConfigureDefaultConnections()
        Try
            ' The SQLite test only proves that the provider can open an in-memory database; it
            ' does not touch the `callavia.db` file.
            Console.WriteLine("DatabaseConnectionService: Configurando conexiones multi-database...")

            ' Verificar disponibilidad de SQLite
            If CheckSQLiteAvailability() Then
                ' The file path comes from `Variables_Generales.Ruta`, so that value must be set
                ' before this class is constructed.
                _primaryConnectionString = GetSQLiteConnectionString()
                _activeDatabaseType = DatabaseType.SQLite
                Console.WriteLine("DatabaseConnectionService: SQLite configurado como principal")
            Else
                ' Fallback a Access si SQLite no funciona
                _primaryConnectionString = GetAccessConnectionString()
                ' Primary and backup strings are then the same Access string.
                _activeDatabaseType = DatabaseType.Access
                Console.WriteLine("DatabaseConnectionService: Access configurado como principal (SQLite no disponible)")
            End If

            ' Access como backup
            _backupConnectionString = GetAccessConnectionString()

            ' Verificar conectividad inicial
            CheckInitialConnectivity()

        Catch ex As Exception
            ' Fallback a Access en caso de error
            _activeDatabaseType = DatabaseType.Access
            ' Only the routing and status are set here; whichever connection strings were assigned
            ' before the exception stay as they were.
            SetConnectionStatus(ConnectionStatus.ErrorState)
        End Try
    End Sub

    ' ===== POSTGRESQL CONFIGURACION =====
    ' PostgreSQL desactivado: no hay cadena de conexión
    Private Function GetPostgreSQLConnectionString() As String
        ' Not called anywhere in this class.
        Return String.Empty
    End Function

    ' ===== ACCESS CONFIGURACION =====
    Private Function GetAccessConnectionString() As String
        ' `Ruta` is concatenated directly before `Datos.accdb`, so it must end with a separator:
        ' for example, `C:\App\` gives `C:\App\Datos.accdb`. If reading `Ruta` throws, an empty
        ' string is returned instead.
        Try
            ' Usar el patrón existente de la aplicación
            Return $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={Variables_Generales.Ruta}Datos.accdb;Persist Security Info=False;"
        Catch
            ' An empty string makes the later `OleDbConnection` unusable, so the failure surfaces
            ' when the connection is opened.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when the status is unchanged. For example, Offline to Online sets `_isOnline`
    ''' to True and raises the event with Offline, Online and the current type name, such as
    ''' "Access".
    ''' </summary>
    Private Sub SetConnectionStatus(newStatus As ConnectionStatus)
        If _currentStatus <> newStatus Then
            Dim previousStatus As ConnectionStatus = _currentStatus
            _currentStatus = newStatus
            _isOnline = (newStatus = ConnectionStatus.Online)

            ' Raise event with database type info
            RaiseEvent ConnectionStatusChanged(Me, New ConnectionStatusChangedEventArgs(previousStatus, newStatus, _activeDatabaseType.ToString()))
        End If
    End Sub

    ' ===== GET PRIMARY CONNECTION =====
    Public Function GetPrimaryConnection() As IDbConnection
        ' Returns an unopened connection; the caller must open and dispose it.
        Try
            ' The SQLite branch uses `_primaryConnectionString`, so this branch expects that
            ' string to be a SQLite one.
            If _activeDatabaseType = DatabaseType.SQLite Then Return CreateSQLiteConnection()
            Return GetAccessConnection()
        Catch ex As Exception
            Console.WriteLine($"Error obteniendo conexión principal: {ex.Message}")
            ' Rethrows with the original stack after logging, so callers see the wrapped exception
            ' from the helper unchanged.
            Throw
        End Try
    End Function

    ' ===== GET BACKUP CONNECTION =====
    Public Function GetBackupConnection() As IDbConnection
        ' Uses the same `_backupConnectionString` as every other Access path, and also switches
        ' `_activeDatabaseType` to Access.
        Return GetAccessConnection()
    End Function

    ''' <summary>
    ''' Every Access path in this class goes through here, so each one leaves `_activeDatabaseType`
    ''' set to Access, even when the connection later fails to open.
    ''' </summary>
    Private Function GetAccessConnection() As IDbConnection
        Try
            Dim connection As New OleDbConnection(_backupConnectionString)
            ' Setting the type before returning means even a connection that never opens switches
            ' routing to Access.
            _activeDatabaseType = DatabaseType.Access
            Return connection

        Catch ex As Exception
            ' Wraps constructor failures, such as a malformed connection string, and keeps the
            ' original as the inner exception.
            Throw New Exception($"Error al crear conexión Access: {ex.Message}", ex)
        End Try
    End Function

    ' ===== STATUS CHECKING =====
    Public Function CheckConnectionStatusAsync() As Task(Of ConnectionStatus)
        ' The check runs synchronously on the caller's thread; the returned task is already
        ' complete.
        Return Task.FromResult(CheckConnectionStatus())
    End Function

    ''' <summary>
    ''' Tests only the Access database. The result is Online when `Open` succeeds and ErrorState on
    ''' any exception; Offline is never returned.
    ''' </summary>
    Private Function CheckConnectionStatus() As ConnectionStatus
        Try
            ' Verificar conexión Access
            Using connection = CType(GetAccessConnection(), OleDbConnection)
                ' Disposing the connection at `End Using` closes it even on the early `Return`.
                connection.Open()
                Console.WriteLine("✅ Conexión Access establecida")
                _activeDatabaseType = DatabaseType.Access
                Return ConnectionStatus.Online
            End Using
        Catch ex As Exception
            Console.WriteLine($"❌ Access no disponible: {ex.Message}")
            Return ConnectionStatus.ErrorState
        End Try
    End Function


    ' ===== PARAMETER VALIDATION =====
    Private Function ValidateQueryParameters(ByVal query As String, ByVal parameters As Dictionary(Of String, Object)) As Boolean
        ' Returns True when the query has no recognised placeholders, False for a blank query,
        ' null or empty parameters while placeholders exist, or a missing key, and also False on
        ' any exception.
        Try
            If String.IsNullOrWhiteSpace(query) Then
                Return False
            End If

            ' Expresión regular para encontrar parámetros Access (@parametro)
            Dim pattern As String = "@(\w+)(?=\s|$|,|\)|;|\s+WHERE|\s+AND|\s+OR|\s+SET|\s+VALUES)"
            ' The lookahead counts `@name` only when it is followed by whitespace, a comma, `)`,
            ' `;` or the end of the text. For example, `WHERE id=@id)` yields `id`, but `@id=` is
            ' skipped.
            Dim matches As MatchCollection = Regex.Matches(query, pattern, RegexOptions.IgnoreCase)

            If matches.Count = 0 Then
                Return True
            End If

            ' Placeholders exist here, so an empty dictionary cannot satisfy them.
            If parameters Is Nothing OrElse parameters.Count = 0 Then
                Return False
            End If

            ' Verificar que cada parámetro en el query exista en el diccionario
            For Each match As Match In matches
                If match.Value.StartsWith("@") Then
                    ' Dictionary keys are looked up without the leading `@`.
                    Dim paramName As String = match.Value.Substring(1) ' Quitar el @
                    If Not parameters.ContainsKey(paramName) Then
                        Return False
                    End If
                End If
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Convertir diccionario de parámetros a formato posicional
    Private Function ConvertNamedParametersToPositional(ByVal query As String, ByVal parameters As Dictionary(Of String, Object)) As Tuple(Of String, List(Of Object))
        ' With no parameters the query is returned untouched, `@name` tokens included, with an
        ' empty value list.
        If parameters Is Nothing OrElse parameters.Count = 0 Then
            Return New Tuple(Of String, List(Of Object))(query, New List(Of Object)())
        End If

        ' Extraer nombres de parámetros del query en orden de aparición
        Dim paramNames As New List(Of String)()
        ' Matches every `@word` regardless of what follows, unlike the lookahead pattern in
        ' `ValidateQueryParameters`.
        Dim paramRegex As New Regex("@(\w+)")
        Dim matches As MatchCollection = paramRegex.Matches(query)

        ' Names are listed once per occurrence, in order of appearance. "SET a=@b WHERE c=@a"
        ' gives ["@b", "@a"], and paramValues follows that same order.
        For Each match As Match In matches
            ' Keys here keep the leading `@`, so dictionary entries must be written as `@name`.
            Dim paramName As String = "@" & match.Groups(1).Value
            paramNames.Add(paramName)
        Next

        ' Reemplazar parámetros con signos de interrogación para OleDb
        ' (los nombres más largos primero, para no cortar nombres que comparten prefijo)
        Dim positionalQuery As String = query
        ' With `@id` and `@idCliente`, replacing `@idCliente` first gives `?`; the other order
        ' would leave `?Cliente`. A repeated name is replaced everywhere on its first pass, and
        ' later passes find nothing.
        For Each paramName In paramNames.OrderByDescending(Function(n) n.Length)
            ' `String.Replace` is ordinal and case-sensitive, and it also rewrites matching text
            ' inside string literals.
            positionalQuery = positionalQuery.Replace(paramName, "?")
        Next

        ' Crear lista de valores en el orden correcto
        Dim paramValues As New List(Of Object)()
        ' One value per occurrence, so `@a ... @a` yields two values for the two `?` marks.
        For Each paramName In paramNames
            If parameters.ContainsKey(paramName) Then
                Dim value As Object = parameters(paramName)
                ' Null values become `DBNull.Value` so that OleDb sends SQL NULL.
                paramValues.Add(If(value Is Nothing, DBNull.Value, CObj(value)))
            Else
                ' Parámetro ausente en el diccionario: se usa DBNull.Value
                paramValues.Add(DBNull.Value)
            End If
        Next

        ' Item1 is the `?` query and Item2 the values in placeholder order; `ExecuteAccessCommand`
        ' binds them by index.
        Return New Tuple(Of String, List(Of Object))(positionalQuery, paramValues)
    End Function

    ' ===== SYNC OPERATIONS =====
    Public Function SyncDataWhenOnlineAsync() As Task(Of Integer)
        ' Runs synchronously; the returned task is already complete.
        Return Task.FromResult(SyncDataWhenOnline())
    End Function

    ''' <summary>
    ''' Returns 0 unless the last status was Online and the queue is non-empty; otherwise it
    ''' dequeues every item and returns how many were removed.
    ''' </summary>
    Private Function SyncDataWhenOnline() As Integer
        Dim itemsSynced As Integer = 0

        Try
            If _isOnline AndAlso _syncQueue.Count > 0 Then
                ' Process sync queue
                While _syncQueue.Count > 0
                    ' Each dequeued operation is counted and then dropped; nothing is re-queued.
                    Dim operation As SyncOperation = _syncQueue.Dequeue()
                    itemsSynced += 1
                End While
            End If

            Return itemsSynced

        Catch ex As Exception
            ' Wraps any failure, keeping the original as the inner exception.
            Throw New Exception($"Error en sincronización: {ex.Message}", ex)
        End Try
    End Function

    ' ===== CONFIGURATION METHODS =====
    Public Sub ConfigureConnections(primaryConnectionString As String, backupConnectionString As String)
        ' Replaces both strings but leaves `_activeDatabaseType` as it is, so the primary string
        ' must match the engine already chosen.
        _primaryConnectionString = primaryConnectionString
        _backupConnectionString = backupConnectionString
        ' Starts a new background status check, which routes to Access through
        ' `GetAccessConnection`.
        CheckInitialConnectivity()
    End Sub

    ''' <summary>
    ''' Reads the current routing, which can change after any Access connection is built.
    ''' </summary>
    Public Function GetActiveDatabaseType() As DatabaseType
        Return _activeDatabaseType
    End Function

    ' ===== UTILITY METHODS =====
    Private Sub QueueForSync(operation As SyncOperation)
        ' Private, and called nowhere in this class.
        _syncQueue.Enqueue(operation)
    End Sub

    ''' <summary>
    ''' True if the SQLite provider can open and close an in-memory database; any exception, such as
    ''' a missing native library, gives False.
    ''' </summary>
    Private Function CheckSQLiteAvailability() As Boolean
        ' VALIDACION DISPONIBILIDAD SQLITE
        Try
            ' Test básico de creación de conexión SQLite
            Using testConnection As New SQLiteConnection("Data Source=:memory:")
                ' `:memory:` needs no file, so this tests the provider only, not the path or its
                ' permissions.
                testConnection.Open()
                testConnection.Close()
            End Using
            Console.WriteLine("DatabaseConnectionService: SQLite disponible")
            Return True
        Catch ex As Exception
            Console.WriteLine($"DatabaseConnectionService: SQLite no disponible - {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Trims one kind of trailing separator and lets `Path.Combine` add it back: for example,
    ''' `C:\App\` gives `C:\App\callavia.db`.
    ''' </summary>
    Private Function GetSQLiteConnectionString() As String
        ' La callavia.db de Ruta, la misma que usan V1.5 y los servicios de sincronizacion
        Dim dbPath As String = IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")
        ' `Version=3` selects the SQLite 3 file format for the provider.
        Return $"Data Source={dbPath};Version=3;"
    End Function

    ''' <summary>
    ''' Manual diagnostic that opens the real `callavia.db` file, runs the schema setup and writes
    ''' progress to the console; errors are only printed.
    ''' </summary>
    Public Sub TestSQLiteConnection()
        Try
            Console.WriteLine("=== PROBANDO CONEXIÓN SQLITE ===")

            Dim sqliteConnString As String = GetSQLiteConnectionString()
            Console.WriteLine($"Connection String: {sqliteConnString}")

            ' Crear conexión SQLite
            Using sqliteConnection As New SQLiteConnection(sqliteConnString)
                ' The provider creates the file when it is missing, so this can produce an empty
                ' database that `InitializeSQLiteDatabase` then fills.
                sqliteConnection.Open()
                Console.WriteLine("✅ SQLite conexión exitosa")

                ' Inicializar base de datos si es necesario
                InitializeSQLiteDatabase(sqliteConnection)

                sqliteConnection.Close()
                Console.WriteLine("✅ SQLite conexión cerrada correctamente")
            End Using

            Console.WriteLine("=== PRUEBA SQLITE COMPLETADA ===")

        Catch ex As Exception
            Console.WriteLine($"❌ SQLite error: {ex.Message}")
            Console.WriteLine($"❌ StackTrace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Safe to run repeatedly: tables use `CREATE TABLE IF NOT EXISTS` and columns are added only
    ''' when absent. The first failing step stops the rest and is only logged.
    ''' </summary>
    Private Sub InitializeSQLiteDatabase(connection As SQLiteConnection)
        Try
            Console.WriteLine("=== INICIALIZANDO BASE DE DATOS SQLITE ===")

            ' Crear tabla de usuarios
            Dim createUsersTable As String = "CREATE TABLE IF NOT EXISTS usuarios (" &
                                           "id INTEGER PRIMARY KEY AUTOINCREMENT, " &
                                           "nombre TEXT NOT NULL UNIQUE, " &
                                           "contraseña TEXT NOT NULL, " &
                                           "rol TEXT NOT NULL, " &
                                           "permisos TEXT, " &
                                           "activo INTEGER DEFAULT 1, " &
                                           "fecha_creacion DATETIME DEFAULT CURRENT_TIMESTAMP, " &
                                           "ultimo_acceso DATETIME" &
                                           ")"

            ' The UNIQUE constraint on `nombre` is what lets `INSERT OR REPLACE` in
            ' `InsertTestUsers` overwrite rows by name.
            Using createCmd As New SQLiteCommand(createUsersTable, connection)
                createCmd.ExecuteNonQuery()
                Console.WriteLine("✅ Tabla 'usuarios' creada/verificada")
            End Using

            ' Verificar si ya hay usuarios
            Using checkCmd As New SQLiteCommand("SELECT COUNT(*) FROM usuarios WHERE activo = 1", connection)
                ' Counts active rows only, so a table that holds only inactive users still
                ' triggers seeding.
                Dim userCount As Integer = Convert.ToInt32(checkCmd.ExecuteScalar())
                Console.WriteLine($"✅ Usuarios existentes: {userCount}")

                ' Si no hay usuarios, insertar usuarios de prueba
                If userCount = 0 Then
                    Console.WriteLine("=== INSERTANDO USUARIOS DE PRUEBA ===")
                    ' Seeding replaces any existing rows that share a seeded name, including
                    ' inactive ones.
                    InsertTestUsers(connection)
                End If
            End Using

            ' ── Tabla configuracion ──
            Dim createConfigTable As String = "CREATE TABLE IF NOT EXISTS configuracion (" &
                                               "id INTEGER PRIMARY KEY AUTOINCREMENT, " &
                                               "Version_BD TEXT, " &
                                               "normatividad TEXT DEFAULT '', " &
                                               "activacion TEXT DEFAULT 'XX-0000-0000', " &
                                               "fecha_ultima_conexion TEXT DEFAULT '')"

            ' Creates the full shape for new databases; the `EnsureColumnSQLite` calls below bring
            ' older tables up to the same columns.
            Using configCmd As New SQLiteCommand(createConfigTable, connection)
                configCmd.ExecuteNonQuery()
                Console.WriteLine("✅ Tabla 'configuracion' creada/verificada")
            End Using

            ' Migración: agregar columnas si no existen
            EnsureColumnSQLite(connection, "configuracion", "normatividad", "TEXT DEFAULT ''")
            ' Each call is independent; one failure is logged and the next column is still
            ' checked.
            EnsureColumnSQLite(connection, "configuracion", "activacion", "TEXT DEFAULT 'XX-0000-0000'")
            EnsureColumnSQLite(connection, "configuracion", "fecha_ultima_conexion", "TEXT DEFAULT ''")

            ' Reached only when every step above succeeded, because any exception jumps to the
            ' `Catch`.
            Console.WriteLine("=== INICIALIZACIÓN SQLITE COMPLETADA ===")

        Catch ex As Exception
            Console.WriteLine($"❌ Error inicializando SQLite: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Migración SQLite: agrega columna si no existe.
    ''' </summary>
    Private Shared Sub EnsureColumnSQLite(connection As SQLiteConnection, tableName As String, columnName As String, columnDef As String)
        Try
            ' Verificar si la columna ya existe
            Using checkCmd As New SQLiteCommand($"PRAGMA table_info({tableName})", connection)
                Using reader As SQLiteDataReader = checkCmd.ExecuteReader()
                    While reader.Read()
                        If String.Equals(reader("name").ToString(), columnName, StringComparison.OrdinalIgnoreCase) Then
                            Return ' Ya existe, no hacer nada
                        End If
                    End While
                End Using
            End Using

            ' No existe, agregarla
            Using alterCmd As New SQLiteCommand($"ALTER TABLE {tableName} ADD COLUMN {columnName} {columnDef}", connection)
                ' `ADD COLUMN` with a DEFAULT fills existing rows with that default. The table and
                ' column names are interpolated into the SQL, so they must be fixed identifiers,
                ' as in every call here.
                alterCmd.ExecuteNonQuery()
                Console.WriteLine($"✅ Columna '{columnName}' agregada a '{tableName}'")
            End Using
        Catch ex As Exception
            ' Failures are only written to the console, so a missing column stays missing.
            Console.WriteLine($"⚠️ EnsureColumnSQLite({tableName}.{columnName}): {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Writes seven fixed rows and prints every active user afterwards; errors are only logged.
    ''' </summary>
    Private Sub InsertTestUsers(connection As SQLiteConnection)
        Try
            ' `OR REPLACE` resolves a `nombre` clash by deleting the old row and inserting a new
            ' one, which gets a new `id`.
            Dim insertUsers As String = "INSERT OR REPLACE INTO usuarios (nombre, contraseña, rol, permisos, activo) VALUES " &
                                      "('admin', '123456', 'Administrador', 'todos', 1), " &
                                      "('Ana Torres', '123456', 'Empleado', 'ventas,inventario', 1), " &
                                      "('Carlos Ruiz', '123456', 'Empleado', 'ventas', 1), " &
                                      "('Mario Vega', '123456', 'Propietario', 'todos', 1), " &
                                      "('Pedro Salas', '123456', 'Empleado', 'ventas,inventario', 1), " &
                                      "('Laura Rios', '123456', 'Empleado', 'ventas', 1), " &
                                      "('Diego Mora', '123456', 'Empleado', 'ventas,inventario', 1)"

            Using insertCmd As New SQLiteCommand(insertUsers, connection)
                ' The count reports one row per inserted value tuple, so seven on success.
                Dim affectedRows As Integer = insertCmd.ExecuteNonQuery()
                Console.WriteLine($"✅ {affectedRows} usuarios insertados")
            End Using

            ' Verificar usuarios insertados
            Using verifyCmd As New SQLiteCommand("SELECT nombre, rol FROM usuarios WHERE activo = 1 ORDER BY nombre", connection)
                ' Output only; nothing is returned to the caller.
                Using reader As SQLiteDataReader = verifyCmd.ExecuteReader()
                    Console.WriteLine("=== USUARIOS EN SQLITE ===")
                    While reader.Read()
                        Dim nombre As String = reader("nombre").ToString()
                        Dim rol As String = reader("rol").ToString()
                        Console.WriteLine($"Usuario: {nombre} | Rol: {rol}")
                    End While
                    Console.WriteLine("=== FIN USUARIOS SQLITE ===")
                End Using
            End Using

        Catch ex As Exception
            Console.WriteLine($"❌ Error insertando usuarios: {ex.Message}")
        End Try
    End Sub

    ' ===== QUERY EXECUTION WITH FALLBACK =====
    Public Async Function ExecuteQueryWithFallbackAsync(query As String, parameters As Dictionary(Of String, Object)) As Task(Of DataTable)
        ' Routing is read once at entry; if another call switches the type to Access mid-flight,
        ' the next call follows it.
        Try

            '  SQLite si está disponible
            If _activeDatabaseType = DatabaseType.SQLite Then
                ' Only the SQLite path can reach the fallback below, because `ExecuteSQLiteQuery`
                ' leaves the type unchanged.
                Return Await ExecuteSQLiteQuery(query, parameters)
            Else
                Return Await ExecuteAccessQuery(query, parameters)
            End If

        Catch ex As Exception
            ' Logged for both engines before deciding whether to fall back.
            Console.WriteLine($"Error ejecutando consulta: {ex.Message}")

            ' Si SQLite falla, usar Access como fallback
            If _activeDatabaseType = DatabaseType.SQLite Then
                Console.WriteLine("Fallback a Access...")
                ' VB does not allow `Await` inside `Catch`, so this blocks on `.Result`. Access
                ' failures then arrive wrapped in an `AggregateException`. The same SQL text goes
                ' to Access, so it must be valid for both engines.
                Return Task.Run(Async Function() Await ExecuteAccessQuery(query, parameters)).Result
            End If

            ' Access-routed failures, and any SQLite failure after routing has changed to Access,
            ' propagate unchanged.
            Throw
        End Try
    End Function

    ' ===== COMMAND EXECUTION WITH FALLBACK =====
    Public Async Function ExecuteCommandWithFallbackAsync(command As String, parameters As Dictionary(Of String, Object)) As Task(Of Integer)
        ' Same routing and fallback shape as `ExecuteQueryWithFallbackAsync`, but returns affected
        ' rows.
        Try

            ' Usar SQLite si está disponible
            If _activeDatabaseType = DatabaseType.SQLite Then
                ' On SQLite the named parameters are bound by name as given.
                Return Await ExecuteSQLiteCommand(command, parameters)
            Else
                ' On Access the `@name` tokens are rewritten to `?` before execution.
                Return Await ExecuteAccessCommand(command, parameters)
            End If

        Catch ex As Exception
            ' Logged before deciding whether to fall back.
            Console.WriteLine($"Error ejecutando comando: {ex.Message}")

            ' If SQLite fails, switch to Access
            If _activeDatabaseType = DatabaseType.SQLite Then
                Console.WriteLine("Fallback a Access...")

                ' Blocks on `.Result` for the same `Catch` restriction; the Access command
                ' receives the original text and converts it to positional parameters.
                Return Task.Run(Async Function() Await ExecuteAccessCommand(command, parameters)).Result
            End If

            ' Without SQLite routing there is nothing to fall back to.
            Throw
        End Try
    End Function

    ' ===== ACCESS QUERY EXECUTION =====
    Private Async Function ExecuteAccessQuery(query As String, parameters As Dictionary(Of String, Object)) As Task(Of DataTable)
        ' Runs the whole open, bind and fill sequence on a pool thread so the caller's thread is
        ' free.
        Return Await Task.Run(Function()
                                  Using connection = CType(GetAccessConnection(), OleDbConnection)
                                      connection.Open()

                                      Using command As New OleDbCommand(query, connection)
                                          ' Add parameters if provided
                                          If parameters IsNot Nothing AndAlso parameters.Count > 0 Then
                                              ' OleDb binds parameters by position and ignores
                                              ' their names, so the dictionary's enumeration order
                                              ' must match the order of the placeholders in
                                              ' `query`. Unlike `ExecuteAccessCommand`, there is
                                              ' no `@name` to `?` rewrite here.
                                              For Each param In parameters
                                                  If param.Value IsNot Nothing Then
                                                      command.Parameters.AddWithValue(param.Key, param.Value)
                                                  Else
                                                      command.Parameters.AddWithValue(param.Key, DBNull.Value)
                                                  End If
                                              Next
                                          End If

                                          Using adapter As New OleDbDataAdapter(command)
                                              Dim dataTable As New DataTable()

                                              Try
                                                  ' Only `OleDbException` is rewrapped; other
                                                  ' exceptions from `Fill` propagate as they are.
                                                  adapter.Fill(dataTable)
                                              Catch ex As OleDbException
                                                  Throw New Exception($"Error ejecutando consulta Access: {ex.Message}", ex)
                                              End Try

                                              Return dataTable
                                          End Using
                                      End Using
                                  End Using
                              End Function)
    End Function

    ' ===== ACCESS COMMAND EXECUTION =====
    Private Async Function ExecuteAccessCommand(command As String, parameters As Dictionary(Of String, Object)) As Task(Of Integer)
        ' Converts the named parameters before connecting, so the dictionary order does not matter
        ' here: values follow placeholder order.
        Return Await Task.Run(Function()
                                  ' Convertir parámetros a formato posicional
                                  Dim conversionResult As Tuple(Of String, List(Of Object)) = ConvertNamedParametersToPositional(command, parameters)
                                  ' The `?` text that is executed; the original `command` is kept
                                  ' for the log details.
                                  Dim positionalQuery As String = conversionResult.Item1
                                  Dim paramValues As List(Of Object) = conversionResult.Item2

                                  Using connection = CType(GetAccessConnection(), OleDbConnection)
                                      ' Opening happens inside the pool thread; an open failure is
                                      ' not an `OleDbException` handled by the logging block
                                      ' below.
                                      connection.Open()

                                      Using cmd As New OleDbCommand(positionalQuery, connection)
                                          Dim isCreateTableOrInsertErrorLog As Boolean =
                                              command.Contains("CREATE TABLE ErrorLog") OrElse
                                              command.Contains("INSERT INTO ErrorLog")

                                          ' Agregar parámetros en el orden correcto con manejo NULL
                                          If paramValues.Count > 0 Then
                                              ' Names are irrelevant to OleDb, so every parameter
                                              ' is called `?` and only the index matters.
                                              For i As Integer = 0 To paramValues.Count - 1
                                                  Dim value As Object = paramValues(i)
                                                  cmd.Parameters.AddWithValue("?", value)
                                              Next
                                          Else

                                          End If

                                          Try
                                              ' Returns the provider's affected-row count.
                                              Return cmd.ExecuteNonQuery()

                                          Catch ex As OleDbException

                                              ' Intentar registrar en ErrorLog si es posible (delegación dinámica)
                                              Try
                                                  ' Buscar la clase de logger dinámicamente para evitar dependencia cruzada
                                                  Dim loggerType As Type = Nothing
                                                  ' Looks up the logger by its full type name through
                                                  ' reflection, in every loaded assembly, so this
                                                  ' class needs no compile-time reference to it.
                                                  Try
                                                      ' Only already-loaded assemblies are searched; if
                                                      ' the logger's assembly is not loaded yet, nothing
                                                      ' is logged.
                                                      Dim assemblies() As System.Reflection.Assembly = AppDomain.CurrentDomain.GetAssemblies()
                                                      For Each asm In assemblies
                                                          Try
                                                              loggerType = asm.GetType("Infrastructure.Services.DatabaseErrorLogger")
                                                              ' Stops at the first assembly that defines the type.
                                                              If loggerType IsNot Nothing Then Exit For
                                                          Catch
                                                              ' Ignorar assemblies problemáticos
                                                          End Try
                                                      Next

                                                      If loggerType IsNot Nothing Then
                                                          ' Crear una instancia del logger
                                                          Dim instance = Activator.CreateInstance(loggerType)
                                                          ' Requires a public parameterless constructor and a
                                                          ' public `IsAvailable` method returning Boolean;
                                                          ' anything else throws into the silent `Catch`.
                                                          Dim methodInfo = loggerType.GetMethod("IsAvailable")

                                                          ' If `IsAvailable` is missing or False, nothing is
                                                          ' logged.
                                                          If methodInfo IsNot Nothing AndAlso CBool(methodInfo.Invoke(instance, Nothing)) Then
                                                              ' Llamar al método LogErrorAsync usando reflexión
                                                              Try
                                                                  ' Crear descripción técnica
                                                                  Dim technicalDetails = $"Command: {command}"
                                                                  ' The parameter values are written verbatim into the
                                                                  ' log details.
                                                                  If parameters IsNot Nothing AndAlso parameters.Count > 0 Then
                                                                      ' For example, `{"@id": 5}` gives `, Parameters:
                                                                      ' @id=5`.
                                                                      technicalDetails &= $", Parameters: {String.Join(", ", parameters.Select(Function(p) $"{p.Key}={p.Value}"))}"
                                                                  End If

                                                                  ' Llamar al método LogErrorAsync de forma síncrona usando reflexión
                                                                  Dim logMethod = loggerType.GetMethod("LogErrorAsync")
                                                                  ' The five arguments must match the order of
                                                                  ' `LogErrorAsync`'s parameters (category, message,
                                                                  ' stack trace, details, exception), or `Invoke`
                                                                  ' throws and logging is silently skipped.
                                                                  If logMethod IsNot Nothing Then
                                                                      ' Invocar el método y obtener el Task<Boolean>
                                                                      Dim logTask = logMethod.Invoke(instance, New Object() {
                                                                          "DatabaseError",
                                                                          $"Error ejecutando comando Access: {ex.Message}",
                                                                          If(ex.StackTrace, ""),
                                                                          technicalDetails,
                                                                          ex
                                                                      })

                                                                      ' Esperar el resultado de forma síncrona si es posible
                                                                      If logTask IsNot Nothing Then
                                                                          ' Convertir el Task a un valor síncrono usando reflexión
                                                                          Dim taskType = logTask.GetType()
                                                                          ' `GetAwaiter().GetResult()` through reflection
                                                                          ' blocks this pool thread until logging finishes,
                                                                          ' and rethrows any logging failure, which the
                                                                          ' `Catch` below absorbs.
                                                                          Dim getAwaiterMethod = taskType.GetMethod("GetAwaiter")
                                                                          If getAwaiterMethod IsNot Nothing Then
                                                                              Dim awaiter = getAwaiterMethod.Invoke(logTask, Nothing)
                                                                              Dim getResultMethod = awaiter.GetType().GetMethod("GetResult")
                                                                              If getResultMethod IsNot Nothing Then
                                                                                  ' The Boolean result is discarded; only completion
                                                                                  ' matters.
                                                                                  getResultMethod.Invoke(awaiter, Nothing)
                                                                              End If
                                                                          End If
                                                                      End If
                                                                  End If
                                                              Catch
                                                                  ' Ignorar errores para evitar bucles recursivos
                                                              End Try
                                                          End If
                                                      End If
                                                  Catch
                                                  End Try
                                              Catch
                                                  ' Ignorar errores de logging para evitar recursión
                                              End Try

                                              ' Re-lanzar la excepción original
                                              Throw New Exception($"Error ejecutando comando Access: {ex.Message}", ex)
                                          End Try
                                      End Using
                                  End Using
                              End Function)

    End Function

    ' ===== SQLITE QUERY EXECUTION =====
    Private Async Function ExecuteSQLiteQuery(query As String, parameters As Dictionary(Of String, Object)) As Task(Of DataTable)
        ' Built before the `Try` so that `Load` can fill it inside the using blocks.
        Dim dataTable As New DataTable()

        ' Every failure, including connection setup, is logged and rewrapped with the original as
        ' the inner exception.
        Try
            ' Crear conexión SQLite
            Using connection As SQLiteConnection = CreateSQLiteConnection()
                ' Uses `_primaryConnectionString`, so this runs against whatever file that string
                ' names.
                Await connection.OpenAsync()

                Using command As New SQLiteCommand(query, connection)
                    ' Add parameters if provided
                    If parameters IsNot Nothing Then
                        ' Names are passed as given, and null values are added without conversion
                        ' to `DBNull`.
                        For Each param In parameters
                            command.Parameters.AddWithValue(param.Key, param.Value)
                        Next
                    End If

                    ' `Load` reads every row and builds the columns from the reader's schema.
                    Using reader As SQLiteDataReader = CType(Await command.ExecuteReaderAsync(), SQLiteDataReader)
                        ' Cargar el DataReader en el DataTable
                        dataTable.Load(reader)
                    End Using
                End Using
            End Using

            ' Returned only after the reader and connection are disposed; the table keeps its
            ' data.
            Return dataTable

        Catch ex As Exception
            Console.WriteLine($"Error en ExecuteSQLiteQuery: {ex.Message}")
            ' This wrapped exception is what triggers the Access fallback in
            ' `ExecuteQueryWithFallbackAsync`.
            Throw New Exception($"Error ejecutando consulta SQLite: {ex.Message}", ex)
        End Try
    End Function

    ' ===== SQLITE COMMAND EXECUTION =====
    Private Async Function ExecuteSQLiteCommand(commandText As String, parameters As Dictionary(Of String, Object)) As Task(Of Integer)
        ' Mirrors `ExecuteSQLiteQuery`: same connection source, same parameter binding, same error
        ' wrapping.
        Try
            ' Crear conexión SQLite
            Using connection As SQLiteConnection = CreateSQLiteConnection()
                ' Opens a fresh connection per command, so there is no transaction across calls.
                Await connection.OpenAsync()

                Using command As New SQLiteCommand(commandText, connection)
                    ' Add parameters if provided
                    If parameters IsNot Nothing Then
                        For Each param In parameters
                            command.Parameters.AddWithValue(param.Key, param.Value)
                        Next
                    End If

                    ' Returns the provider's affected-row count.
                    Return Await command.ExecuteNonQueryAsync()
                End Using
            End Using

        Catch ex As Exception
            ' Logged here, and again by the fallback entry point.
            Console.WriteLine($"Error en ExecuteSQLiteCommand: {ex.Message}")
            ' This wrapped exception is what sends the caller's fallback to Access.
            Throw New Exception($"Error ejecutando comando SQLite: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns an unopened connection built from `_primaryConnectionString`; callers open and
    ''' dispose it.
    ''' </summary>
    Private Function CreateSQLiteConnection() As SQLiteConnection
        Try
            Return New SQLiteConnection(_primaryConnectionString)
        Catch ex As Exception
            ' Keeps the original exception as the inner one.
            Throw New Exception($"Error al crear conexión SQLite: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Fire-and-forget: the task is not stored or awaited, so the caller continues at once and any
    ''' exception inside it goes unobserved.
    ''' </summary>
    Private Sub CheckInitialConnectivity()
        Task.Run(Async Function()
                     ' Runs `CheckConnectionStatus`, which always goes through
                     ' `GetAccessConnection` and so leaves `_activeDatabaseType` set to Access.
                     Dim status As ConnectionStatus = Await CheckConnectionStatusAsync()
                     ' Raises `ConnectionStatusChanged` on the pool thread, so a handler that
                     ' updates the UI must marshal back to the UI thread.
                     SetConnectionStatus(status)
                 End Function)
    End Sub

End Class
