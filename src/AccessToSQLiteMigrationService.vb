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
                                            End Try
                                        Next
                                    End Using
                                End Using
                                Return True
                            Catch ex As Exception
                                Return False
                            End Try
                        End Function)
    End Function

    Private Sub MigrateTable(tableName As String, oleConn As OleDbConnection, sqlConn As SQLiteConnection)
        Dim targetColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmdInfo As New SQLiteCommand($"PRAGMA table_info([{tableName}])", sqlConn)
            Using r = cmdInfo.ExecuteReader()
                While r.Read() : targetColumns.Add(r("name").ToString()) : End While
            End Using
        End Using
        If targetColumns.Count = 0 Then Return

        Dim dtSource As New DataTable()
        Using da As New OleDbDataAdapter($"SELECT * FROM [{tableName}]", oleConn)
            da.Fill(dtSource)
        End Using
        If dtSource.Rows.Count = 0 Then Return

        Dim commonCols As New List(Of String)()
        For Each col As DataColumn In dtSource.Columns
            If Not col.ColumnName.Equals("ID", StringComparison.OrdinalIgnoreCase) AndAlso
               targetColumns.Contains(col.ColumnName) Then commonCols.Add(col.ColumnName)
        Next
        If commonCols.Count = 0 Then Return

        Using tx = sqlConn.BeginTransaction()
            Try
                Using cmdDel As New SQLiteCommand($"DELETE FROM [{tableName}]", sqlConn, tx)
                    cmdDel.ExecuteNonQuery()
                End Using

                Dim columnsListString = String.Join(",", commonCols.Select(Function(c) $"[{c}]"))
                Dim parameterNames = String.Join(",", commonCols.Select(Function(c) $"@p_{c}"))
                Dim insertSql = $"INSERT INTO [{tableName}] ({columnsListString}) VALUES ({parameterNames})"

                Using cmdIns As New SQLiteCommand(insertSql, sqlConn, tx)
                    For Each colName In commonCols
                        cmdIns.Parameters.Add(New SQLiteParameter($"@p_{colName}", DbType.String))
                    Next

                    Dim recordsCopied As Integer = 0
                    For Each row As DataRow In dtSource.Rows
                        For i = 0 To commonCols.Count - 1
                            Dim colName = commonCols(i)
                            Dim sourceColumn As DataColumn = dtSource.Columns(colName)
                            Dim val = row(sourceColumn)
                            cmdIns.Parameters(i).Value = ConvertAccessValueToSQLite(val, sourceColumn.DataType)
                        Next
                        cmdIns.ExecuteNonQuery()
                        recordsCopied += 1
                    Next
                    tx.Commit()
                End Using
            Catch ex As Exception
                tx.Rollback()
                Throw
            End Try
        End Using
    End Sub

    Private Shared Function ConvertAccessValueToSQLite(val As Object, sourceType As Type) As Object
        If val Is Nothing OrElse IsDBNull(val) Then Return DBNull.Value
        If sourceType Is GetType(Boolean) Then Return If(CBool(val), 1, 0)
        If sourceType Is GetType(Date) Then Return CDate(val).ToString("yyyy-MM-dd HH:mm:ss")
        Return val
    End Function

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
