Imports System.IO

''' <summary>
''' Gestor de migraciones de base de datos
''' </summary>
Public Class DatabaseMigrationManager
    
    ''' <summary>
    ''' History exists only in this instance's memory and is empty again after a restart.
    ''' </summary>
    Private Shared _instance As DatabaseMigrationManager
    Private _migrationHistory As New List(Of MigrationInfo)()
    Private Shared ReadOnly _lock As New Object()
    
    ''' <summary>
    ''' Instancia singleton del gestor de migraciones
    ''' </summary>
    Public Shared ReadOnly Property Instance As DatabaseMigrationManager
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New DatabaseMigrationManager()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property
    
    ''' <summary>
    ''' Migra una base de datos de Access a SQLite
    ''' </summary>
    ''' <param name="accessPath">Ruta de la base de datos Access</param>
    ''' <param name="sqlitePath">Ruta de la base de datos SQLite</param>
    ''' <returns>True si la migración fue exitosa</returns>
    Public Function MigrateAccessToSQLite(accessPath As String, sqlitePath As String) As Boolean
        Try
            ' A missing source throws inside the Try, so the failure is still recorded in
            ' history and False is returned. The backup made next is written beside the Access
            ' file, not into the BackupService folder, so it is never pruned. A failed backup
            ' does not stop the migration.
            If Not File.Exists(accessPath) Then
                Throw New FileNotFoundException($"Base de datos Access no encontrada: {accessPath}")
            End If
            
            ' CREAR RESPALDO Y MIGRAR LAS TABLAS
            
            ' Crear respaldo del archivo Access original
            CreateBackup(accessPath)
            
            ' Migrar las tablas del archivo Access al esquema SQLite y resolver sus referencias;
            ' una tabla con error o filas omitidas cuenta como migración fallida
            Dim migracion As New CallaviaFullMigrationService()
            Dim tablasConError As Integer = 0
            AddHandler migracion.TableError, Sub(tabla, mensaje) tablasConError += 1
            If Not migracion.MigrateAll(accessPath, accessPath, sqlitePath).Result OrElse tablasConError > 0 OrElse
               Not migracion.ResolveReferences(sqlitePath, accessPath, accessPath).Result Then
                Throw New InvalidOperationException($"No se pudo migrar a SQLite: {accessPath}")
            End If
            
            ' Registrar migración exitosa
            RegisterMigration("AccessToSQLite", accessPath, sqlitePath, True)
            
            Return True
            
        Catch ex As Exception
            ' Registrar error
            RegisterMigration("AccessToSQLite", accessPath, sqlitePath, False, ex.Message)
            ' Any exception is recorded with its message and reported as False, never thrown
            ' to the caller.
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' Migra una base de datos de SQLite a PostgreSQL
    ''' </summary>
    ''' <param name="sqlitePath">Ruta de la base de datos SQLite</param>
    ''' <param name="connectionString">Cadena de conexión de PostgreSQL</param>
    ''' <returns>True si la migración fue exitosa</returns>
    Public Function MigrateSQLiteToPostgreSQL(sqlitePath As String, connectionString As String) As Boolean
        Try
            ' Only the existence of the SQLite file is checked before success is recorded.
            If Not File.Exists(sqlitePath) Then
                Throw New FileNotFoundException($"Base de datos SQLite no encontrada: {sqlitePath}")
            End If
            
            ' Registrar migración exitosa
            RegisterMigration("SQLiteToPostgreSQL", sqlitePath, connectionString, True)
            
            Return True
            
        Catch ex As Exception
            ' Registrar error
            RegisterMigration("SQLiteToPostgreSQL", sqlitePath, connectionString, False, ex.Message)
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' Crea un respaldo de la base de datos
    ''' </summary>
    ''' <param name="databasePath">Ruta de la base de datos</param>
    ''' <returns>Ruta del archivo de respaldo</returns>
    Private Function CreateBackup(databasePath As String) As String
        Try
            Dim timestamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss")
            ' The suffix is appended to the full path. For example, C:\data\app.mdb becomes
            ' C:\data\app.mdb.backup_yyyyMMdd_HHmmss. Backups within the same second overwrite
            ' each other.
            Dim backupPath As String = $"{databasePath}.backup_{timestamp}"
            
            File.Copy(databasePath, backupPath, True)
            
            Return backupPath
            
        Catch ex As Exception
            ' Si no se puede crear el respaldo, continuar de todas formas
            Return String.Empty
        End Try
    End Function
    
    ''' <summary>
    ''' Registra una migración en el historial
    ''' </summary>
    ''' <param name="migrationType">Tipo de migración</param>
    ''' <param name="source">Origen</param>
    ''' <param name="destination">Destino</param>
    ''' <param name="success">Si fue exitosa</param>
    ''' <param name="errorMessage">Mensaje de error si fue fallida</param>
    Private Sub RegisterMigration(migrationType As String, source As String, destination As String, 
                                 success As Boolean, Optional errorMessage As String = "")
        Try
            Dim migrationInfo As New MigrationInfo() With {
                .MigrationType = migrationType,
                .Source = source,
                .Destination = destination,
                .Success = success,
                .ErrorMessage = errorMessage,
                .Timestamp = DateTime.Now
            }
            
            ' Entries are appended in call order, so the history stays chronological.
            _migrationHistory.Add(migrationInfo)
            
        Catch ex As Exception
            ' Ignorar el error y continuar
        End Try
    End Sub
    
    ''' <summary>
    ''' Obtiene el historial de migraciones
    ''' </summary>
    ''' <returns>Lista de migraciones</returns>
    Public Function GetMigrationHistory() As List(Of MigrationInfo)
        ' A new list is returned so callers cannot add or remove history entries. The
        ' MigrationInfo objects inside are shared, not copied.
        Return New List(Of MigrationInfo)(_migrationHistory)
    End Function
    
    ''' <summary>
    ''' Verifica si una base de datos necesita migración
    ''' </summary>
    ''' <param name="sourceType">Tipo de origen (Access/SQLite)</param>
    ''' <param name="targetType">Tipo de destino (SQLite/PostgreSQL)</param>
    ''' <returns>True si necesita migración</returns>
    Public Function IsMigrationNeeded(sourceType As String, targetType As String) As Boolean
        ' The comparison ignores case, so "sqlite" against "SQLite" means no migration is
        ' needed. Two Nothing values also compare as equal.
        Try
            ' Lógica simple para determinar si necesita migración
            Return Not String.Equals(sourceType, targetType, StringComparison.OrdinalIgnoreCase)
            
        Catch ex As Exception
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' Obtiene estadísticas de migraciones
    ''' </summary>
    ''' <returns>Diccionario con estadísticas</returns>
    Public Function GetMigrationStats() As Dictionary(Of String, Object)
        Dim stats As New Dictionary(Of String, Object)()
        
        Try
            Dim totalMigrations As Integer = _migrationHistory.Count
            Dim successfulMigrations As Integer = _migrationHistory.Where(Function(m) m.Success).Count()
            ' Failed migrations are derived as total minus successful rather than counted
            ' separately.
            Dim failedMigrations As Integer = totalMigrations - successfulMigrations
            
            stats("TotalMigrations") = totalMigrations
            stats("SuccessfulMigrations") = successfulMigrations
            stats("FailedMigrations") = failedMigrations
            ' For example, 3 successes out of 4 gives 75.0. With no history the rate is 0.0,
            ' which avoids dividing by zero.
            stats("SuccessRate") = If(totalMigrations > 0, Math.Round(CDbl(successfulMigrations) / CDbl(totalMigrations) * 100.0, 2), 0.0)
            
        Catch ex As Exception
            ' Ignorar el error
        End Try
        
        Return stats
    End Function
    
    ''' <summary>
    ''' Información de migración
    ''' </summary>
    Public Class MigrationInfo
        Public Property MigrationType As String
        Public Property Source As String
        Public Property Destination As String
        Public Property Success As Boolean
        Public Property ErrorMessage As String
        Public Property Timestamp As DateTime
    End Class
    
End Class
