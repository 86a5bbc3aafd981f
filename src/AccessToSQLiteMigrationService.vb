Imports System.Data.OleDb
Imports System.Data.SQLite

''' <summary>
''' Servicio básico para migración de Access a SQLite
''' Para mantener compatibilidad con el sistema de modos de operación
''' </summary>
Public Class AccessToSQLiteMigrationService

    Private ReadOnly _tablesToMigrate As String() = {
        "Productos",
        "Insumos",
        "Insumos_Asignados",
        "Grupos_Productos",
        "Mesa"
    }

    Public Event ProgressChanged(tableName As String, percent As Double)

    ''' <summary>
    ''' Migra la base de datos completa
    ''' </summary>
    Public Function MigrateDatabase(sourcePath As String, targetPath As String) As Task(Of Boolean)
        Return Task.Run(Function() As Boolean
                            Try
                                Try
                                    CedulaAccessSeedService.AsegurarCedulasEnAccess(sourcePath)
                                Catch ex As Exception
                                End Try
                                Dim sourceConnStr As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sourcePath & ";Persist Security Info=False;"
                                Dim targetConnStr As String = $"Data Source={targetPath};Version=3;"
                                Dim allTablesMigrated As Boolean = True

                                Using oleConn As New OleDbConnection(sourceConnStr)
                                    oleConn.Open()

                                    Using sqlConn As New SQLiteConnection(targetConnStr)
                                        sqlConn.Open()

                                        For i As Integer = 0 To _tablesToMigrate.Length - 1
                                            Dim tableName As String = _tablesToMigrate(i)
                                            Try
                                                MigrateTable(tableName, oleConn, sqlConn)
                                                RaiseEvent ProgressChanged(tableName, (i + 1) / _tablesToMigrate.Length * 100)
                                            Catch ex As Exception
                                                allTablesMigrated = False
                                            End Try
                                        Next
                                    End Using
                                End Using
                                Return allTablesMigrated
                            Catch ex As Exception
                                Return False
                            End Try
                        End Function)
    End Function

    ' Las tablas de Datos.accdb tienen otro nombre y otras columnas en callavia.db: se copian con el
    ' mapeo de CallaviaFullMigrationService, que conserva los IDs y resuelve las recetas por nombre.
    Private Sub MigrateTable(tableName As String, oleConn As OleDbConnection, sqlConn As SQLiteConnection)
        Call New CallaviaFullMigrationService().MigrarTabla(oleConn, sqlConn, tableName)
    End Sub

    ''' <summary>
    ''' Valida el esquema de la base
    ''' </summary>
    Public Function ValidateSchema(sourcePath As String) As Task(Of Boolean)
        Return Task.Run(Function() As Boolean
                            Try

                                Dim connectionString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sourcePath & ";Persist Security Info=False;"

                                Using connection = New OleDbConnection(connectionString)
                                    connection.Open()

                                    For Each tableName As String In _tablesToMigrate
                                        Try
                                            Using command = New OleDbCommand($"SELECT TOP 1 * FROM [{tableName}]", connection)
                                                ' Just test if we can query the table
                                                command.ExecuteNonQuery()
                                            End Using
                                        Catch ex As Exception
                                            Return False
                                        End Try
                                    Next
                                End Using

                                Return True
                            Catch ex As Exception
                                Return False
                            End Try
                        End Function)
    End Function

    ''' <summary>
    ''' Obtiene el progreso de la migración
    ''' </summary>
    Public Function GetMigrationProgress() As Task(Of Double)
        ' Para compatibilidad con el sistema de modos
        Return Task.FromResult(0.0)
    End Function

    ''' <summary>
    ''' Cancela la migración
    ''' </summary>
    Public Function CancelMigration() As Task
        ' Para compatibilidad con el sistema de modos
        Return Task.CompletedTask
    End Function

End Class
