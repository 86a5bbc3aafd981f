Imports System.Data.SQLite
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Servicio de escritura dual Access → SQLite.
''' Cuando se ejecuta una sentencia INSERT/UPDATE contra Access,
''' automáticamente replica la operación en callavia.db con los datos
''' normalizados del nuevo esquema.
''' 
''' Flag de activación: Si Enabled = False, este servicio
''' no hace nada. Se activa manualmente cuando se quiere validar
''' la consistencia entre ambas bases.
''' </summary>
Public Class DualWriteService
    ''' <summary>
    ''' Singleton thread-safe.
    ''' </summary>
    Private Shared _instance As DualWriteService
    Private Shared ReadOnly _lock As New Object()

    ''' <summary>
    ''' Si es True, las escrituras se replican a SQLite. Default: False.
    ''' Se controla desde Configuracion o programáticamente.
    ''' </summary>
    Public Property Enabled As Boolean = False

    ''' <summary>
    ''' The outer check skips the lock once the instance exists. The inner check stops two threads
    ''' that both saw Nothing from each building an instance.
    ''' </summary>
    Public Shared ReadOnly Property Instance As DualWriteService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New DualWriteService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Private _sqliteConnectionString As String
    Private _isAvailable As Boolean = False

    ''' <summary>
    ''' The constructor only checks whether callavia.db exists. It never creates the file or the schema,
    ''' so on a first run IsAvailable stays False until Initialize succeeds.
    ''' </summary>
    Private Sub New()
        Try
            Dim BaseDatos As String = Variables_Generales.Ruta
            Dim BaseDatosDir As String
            If Not String.IsNullOrEmpty(BaseDatos) Then
                ' Trailing separators are trimmed before combining, so "C:\Datos\" and "C:\Datos"
                ' both give "C:\Datos\callavia.db".
                BaseDatosDir = BaseDatos.TrimEnd("\"c, "/"c)
            Else
                ' An empty or Nothing Ruta falls back to the executable's folder.
                BaseDatosDir = AppDomain.CurrentDomain.BaseDirectory
            End If

            Dim sqlitePath As String = Path.Combine(BaseDatosDir, "callavia.db")
            _sqliteConnectionString = $"Data Source={sqlitePath};Version=3;"

            ' Availability here means only that the file exists. No connection or schema is
            ' tested.
            If File.Exists(sqlitePath) Then
                _isAvailable = True
            End If
        Catch ex As Exception
            _isAvailable = False
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa el servicio creando/aplicando el esquema SQLite.
    ''' Llamar UNA vez al iniciar la aplicación ANTES de usar ReplicateToSQLite.
    ''' </summary>
    Public Sub Initialize()
        Try
            ' The path is rebuilt from the current Ruta only when the constructor did not find the
            ' file. A Ruta assigned after the singleton was created is therefore used here.
            If Not _isAvailable Then
                Dim BaseDatos As String = Variables_Generales.Ruta
                Dim BaseDatosDir As String
                If Not String.IsNullOrEmpty(BaseDatos) Then
                    BaseDatosDir = BaseDatos.TrimEnd("\"c, "/"c)
                Else
                    BaseDatosDir = AppDomain.CurrentDomain.BaseDirectory
                End If
                Dim sqlitePath As String = Path.Combine(BaseDatosDir, "callavia.db")

                ' Asegurar que el directorio existe
                If Not Directory.Exists(BaseDatosDir) Then
                    Directory.CreateDirectory(BaseDatosDir)
                End If

                _sqliteConnectionString = $"Data Source={sqlitePath};Version=3;"
            End If

            ' Aplicar esquema (CREATE IF NOT EXISTS — idempotente)
            Using conn As New SQLiteConnection(_sqliteConnectionString)
                conn.Open()
                CallaviaSQLiteSchema.ApplySchema(conn)
                conn.Close()
            End Using

            ' This is set only after the schema was applied. Any failure leaves it False, so
            ' ReplicateToSQLite skips every call.
            _isAvailable = True
        Catch ex As Exception
            _isAvailable = False
        End Try
    End Sub

    ''' <summary>
    ''' Intenta replicar una sentencia SQL de Access a SQLite.
    ''' Fire-and-forget: si falla, NO afecta la operación de Access.
    ''' </summary>
    ''' <param name="accessSql">Sentencia SQL ($Query) que se ejecutó en Access</param>
    ''' <param name="connectionType">"Registros", "Datos", "Configuracion"</param>
    Public Sub ReplicateToSQLite(accessSql As String, connectionType As String)
        ' Every call made while disabled or unavailable is counted as skipped.
        If Not Enabled OrElse Not _isAvailable Then
            _statsSkipped += 1
            Exit Sub
        End If
        ' Blank SQL returns without touching any counter.
        If String.IsNullOrWhiteSpace(accessSql) Then Exit Sub

        Try
            ' Solo replicamos INSERT y UPDATE (no SELECT, no TRUNCATE, no DELETE)
            Dim trimmed As String = accessSql.TrimStart().ToUpper()
            If Not trimmed.StartsWith("INSERT") AndAlso Not trimmed.StartsWith("UPDATE") Then
                _statsSkipped += 1
                Exit Sub
            End If

            ' Transformar la sentencia de Access al esquema SQLite según la tabla
            Dim sqliteStatements As List(Of String) = TransformToSQLite(accessSql, connectionType)

            If sqliteStatements IsNot Nothing AndAlso sqliteStatements.Count > 0 Then
                ExecuteInSQLite(sqliteStatements)
                ' One call counts as one success even when a single transformed string holds
                ' several statements.
                _statsSuccess += 1
            Else
                ' No hay transformación para esta tabla → skip
                _statsSkipped += 1
            End If

        Catch ex As Exception
            ' Fire-and-forget: NO propagar
            _statsFailed += 1
        End Try
    End Sub

    ''' <summary>
    ''' Transforma una sentencia SQL de Access al formato SQLite normalizado.
    ''' Retorna una lista vacía si la tabla no necesita replicación.
    ''' </summary>
    Private Function TransformToSQLite(accessSql As String, connectionType As String) As List(Of String)
        Dim results As New List(Of String)
        Dim trimmed As String = accessSql.TrimStart().ToUpper()

        ' A Nothing connectionType throws here. The caller catches it and counts a failure.
        If connectionType.Equals("Registros", StringComparison.OrdinalIgnoreCase) Then
            ' ── Tabla Ingresos → ventas ──
            If trimmed.Contains("INSERT INTO INGRESOS") Then
                results.Add(TransformIngresoToVenta(accessSql))

                ' ── Tabla Egresos ──
            ElseIf trimmed.Contains("INSERT INTO EGRESOS") Then
                results.Add(TransformEgreso(accessSql))

                ' ── Tabla Creditos ──
            ElseIf trimmed.Contains("INSERT INTO CREDITOS") Then
                results.Add(TransformCredito(accessSql))

                ' ── Tabla Arqueo ──
            ElseIf trimmed.Contains("INSERT INTO ARQUEO") Then
                results.Add(TransformArqueo(accessSql))

                ' ── UPDATE de estado en Ingresos ──
            ElseIf trimmed.Contains("UPDATE INGRESOS") Then
                results.Add(TransformUpdateIngresos(accessSql))

                ' ── UPDATE en Egresos ──
            ElseIf trimmed.Contains("UPDATE EGRESOS") Then
                results.Add(TransformUpdateEgresos(accessSql))
            End If

        ElseIf connectionType.Equals("Datos", StringComparison.OrdinalIgnoreCase) Then
            ' ── Descuento de inventario ──
            If trimmed.Contains("UPDATE INSUMOS") AndAlso trimmed.Contains("INVENTARIO") Then
                results.Add(TransformInventarioUpdate(accessSql))
            End If
        End If

        ' Transforms return Nothing when they cannot parse the statement. Removing those entries
        ' makes the caller count a skip instead of executing an empty command.
        results.RemoveAll(Function(s) String.IsNullOrWhiteSpace(s))
        Return results
    End Function

    ''' <summary>
    ''' INSERT INTO Ingresos → INSERT INTO ventas
    ''' Access: INSERT INTO Ingresos(IDArqueo, Fecha, Hora, Detalles, Cantidad, Subtotal, Total, Descuento, Efectivo, [Estado del Pedido], Domicilio, Local, CostoDomi, DomiP)
    '''         VALUES (...)
    ''' SQLite: INSERT INTO ventas (fecha, hora, nota, subtotal, total, medio_pago, estado, tipo, sync_id)
    '''         VALUES (...)
    ''' </summary>
    Private Function TransformIngresoToVenta(sql As String) As String
        Try
            ' The greedy ".+" runs from the first "VALUES (" to the last ")". Parentheses inside
            ' the values therefore stay in the group.
            Dim valuesMatch = Regex.Match(sql, "VALUES\s*\((.+)\)", RegexOptions.IgnoreCase)
            If Not valuesMatch.Success Then Return Nothing

            Dim valuesList As List(Of String) = SplitSqlValues(valuesMatch.Groups(1).Value)
            ' Fewer than 11 values gives Nothing, which becomes a skip. The 12th value is
            ' optional.
            If valuesList.Count < 11 Then Return Nothing

            Dim idArqueo = CleanValue(valuesList(0))
            Dim fecha = CleanValue(valuesList(1))
            Dim hora = CleanValue(valuesList(2))
            Dim detalles = CleanValue(valuesList(3))
            Dim cantidad = CleanValue(valuesList(4))
            Dim subtotal = CleanValue(valuesList(5))
            Dim total = CleanValue(valuesList(6))
            Dim estado = CleanValue(valuesList(7))
            Dim descuento = CleanValue(valuesList(8))
            Dim efectivo = CleanValue(valuesList(10))
            Dim domicilioNotas = If(valuesList.Count > 11, CleanValue(valuesList(11)), "")

            ' The "access-ingreso-" prefix must stay identical to the one built in
            ' TransformUpdateIngresos, or state updates stop finding the row.
            Dim syncId As String = $"access-ingreso-{idArqueo}"

            Dim medioPago As String = "efectivo"
            ' CREDITO is tested after TRANSFERENCIA, so an estado containing both words becomes
            ' "credito". One containing neither stays "efectivo".
            If estado.ToUpper().Contains("TRANSFERENCIA") Then medioPago = "transferencia"
            If estado.ToUpper().Contains("CREDITO") Then medioPago = "credito"

            Dim tipoVenta As String = "local"
            ' Any non-empty 12th value marks the sale as domicilio.
            If Not String.IsNullOrEmpty(domicilioNotas) Then tipoVenta = "domicilio"

            ' Numero throws FormatException on a non-numeric value. The Catch turns that into
            ' Nothing, so the caller counts a skip.
            Return $"INSERT OR IGNORE INTO ventas (fecha, hora, nota, subtotal, total, medio_pago, estado, tipo, sync_id) " &
                   $"VALUES ('{Escape(fecha)}', '{Escape(total)}', '{Escape(hora)} x{Escape(detalles)} - {Escape(domicilioNotas)}', {Numero(subtotal)}, {Numero(subtotal)}, '{medioPago}', '{Escape(estado)}', '{tipoVenta}', '{Escape(syncId)}')"
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' INSERT INTO Egresos → INSERT INTO egresos
    ''' Access: INSERT INTO Egresos (ID, Pago, Fecha, Total, Metodo)
    ''' SQLite: INSERT INTO egresos (fecha, total, concepto, legacy_access_id) VALUES (...)
    ''' </summary>
    Private Function TransformEgreso(sql As String) As String
        Try
            Dim valuesMatch = Regex.Match(sql, "VALUES\s*\((.+)\)", RegexOptions.IgnoreCase)
            If Not valuesMatch.Success Then Return Nothing
            Dim list As List(Of String) = SplitSqlValues(valuesMatch.Groups(1).Value)
            ' Five values are required even though only positions 0, 2 and 3 are read.
            If list.Count < 5 Then Return Nothing

            Dim idArqueo = CleanValue(list(0))
            Dim fecha = CleanValue(list(2))
            Dim total = CleanValue(list(3))

            Return $"INSERT OR IGNORE INTO egresos (fecha, total, concepto, legacy_access_id) " &
                   $"VALUES ('{Escape(fecha)}', {Numero(total)}, 'Egreso migrado #{Escape(idArqueo)}', '{Escape(idArqueo)}')"
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' INSERT INTO Creditos → INSERT INTO creditos
    ''' Access: INSERT INTO Creditos(IDArqueo, Fecha, Hora, Total, Detallado, FechaPago, FechaRealPago, Estado)
    ''' SQLite: INSERT INTO creditos (fecha, monto, estado) VALUES (...)
    ''' </summary>
    Private Function TransformCredito(sql As String) As String
        Try
            Dim valuesMatch = Regex.Match(sql, "VALUES\s*\((.+)\)", RegexOptions.IgnoreCase)
            If Not valuesMatch.Success Then Return Nothing
            Dim list As List(Of String) = SplitSqlValues(valuesMatch.Groups(1).Value)
            If list.Count < 7 Then Return Nothing

            Dim fechaCreacion = CleanValue(list(1))
            Dim total = CleanValue(list(3))
            Dim estadoAccess = CleanValue(list(4))
            Dim fechaRealPago = CleanValue(list(6))

            ' Setear estado según lo que tenga Access.
            Return $"INSERT INTO creditos (fecha, monto, estado) " &
                   $"VALUES ('{Escape(fechaCreacion)}', {Numero(total)}, '{Escape(estadoAccess)}')"
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' INSERT INTO Arqueo → INSERT INTO arqueos
    ''' Access: INSERT INTO Arqueo(Fecha, SaldoInicial, TotalIngresos, TotalEgresos, Caja, Sobrante, [Fecha de Creacion], [Hora de Creacion])
    ''' SQLite: INSERT INTO arqueos (fecha, hora, saldo_inicial, total_ingresos, total_egresos, saldo_final, diferencia, caja, sync_id) VALUES (...)
    ''' </summary>
    Private Function TransformArqueo(sql As String) As String
        Try
            Dim valuesMatch = Regex.Match(sql, "VALUES\s*\((.+)\)", RegexOptions.IgnoreCase)
            If Not valuesMatch.Success Then Return Nothing
            Dim list As List(Of String) = SplitSqlValues(valuesMatch.Groups(1).Value)
            If list.Count < 8 Then Return Nothing

            Dim fechaArqueo = CleanValue(list(0))
            Dim saldoInicial = CleanValue(list(1))
            Dim ingresos = CleanValue(list(2))
            Dim egresos = CleanValue(list(3))
            Dim saldoFinal = CleanValue(list(4))
            Dim sobrante = CleanValue(list(5))
            Dim fechaCreacion = CleanValue(list(6))
            Dim horaCreacion = CleanValue(list(7))
            ' Caja is read from position 9 only when at least 10 values exist. Otherwise it is
            ' "1".
            Dim caja = If(list.Count > 9, CleanValue(list(9)), "1")

            ' Spaces, colons and slashes are removed. For example, fecha "1/2/3" and hora "9:05"
            ' give "access-arqueo-123-905".
            Dim syncId As String = $"access-arqueo-{fechaArqueo}-{horaCreacion}".Replace(" ", "").Replace(":", "").Replace("/", "")

            Return $"INSERT OR IGNORE INTO arqueos (fecha, hora, saldo_inicial, total_ingresos, total_egresos, saldo_final, diferencia, caja, sync_id) " &
                   $"VALUES ('{Escape(fechaArqueo)}', '{Escape(horaCreacion)}', {Numero(saldoInicial)}, {Numero(ingresos)}, {Numero(egresos)}, {Numero(saldoFinal)}, {Numero(sobrante)}, '{Escape(caja)}', '{Escape(syncId)}')"
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' UPDATE Ingresos SET Estado = ... WHERE ID = X
    ''' Estados Access: 'Esperando aceptar' | 'Aceptado' | 'Rechazado'
    ''' Solo se actualiza el estado de la venta en SQLite.
    ''' </summary>
    Private Function TransformUpdateIngresos(sql As String) As String
        Try
            ' Statements that do not mention ESTADO are skipped without running the regexes.
            If sql.ToUpper().Contains("ESTADO") Then
                Dim estadoMatch = Regex.Match(sql, "Estado\s*=\s*'([^']*)'", RegexOptions.IgnoreCase)
                ' Only a numeric ID after WHERE is accepted. The first Estado = '...' literal is
                ' taken.
                Dim idMatch = Regex.Match(sql, "WHERE\s+ID\s*=\s*(\d+)", RegexOptions.IgnoreCase)
                If estadoMatch.Success AndAlso idMatch.Success Then
                    Dim estado = estadoMatch.Groups(1).Value
                    Dim accessId = idMatch.Groups(1).Value
                    Return $"UPDATE ventas SET estado = '{Escape(estado)}' WHERE sync_id = 'access-ingreso-{accessId}'"
                End If
            End If
            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' UPDATE Egresos SET Total = X, Concepto = 'Y' WHERE ID = Z
    ''' Updates the egresos row whose legacy_access_id is Z, as TransformEgreso stores it.
    ''' </summary>
    Private Function TransformUpdateEgresos(sql As String) As String
        Try
            Dim idMatch = Regex.Match(sql, "WHERE\s+ID\s*=\s*(\d+)", RegexOptions.IgnoreCase)
            If Not idMatch.Success Then Return Nothing

            Dim accessId = idMatch.Groups(1).Value
            Dim detalladoMatch = Regex.Match(sql, "Concepto\s*=\s*'([^']*)'", RegexOptions.IgnoreCase)
            ' Quotes around the number are optional. Only digits, dots and commas are captured.
            Dim totalMatch = Regex.Match(sql, "Total\s*=\s*'?([0-9.,]+)'?", RegexOptions.IgnoreCase)

            Dim sets As New List(Of String)
            If detalladoMatch.Success Then sets.Add($"concepto = '{Escape(detalladoMatch.Groups(1).Value)}'")
            If totalMatch.Success Then sets.Add($"total = {totalMatch.Groups(1).Value}")

            ' When neither concepto nor total is found, no statement is produced, and the caller
            ' counts a skip.
            If sets.Count = 0 Then Return Nothing
            Return $"UPDATE egresos SET {String.Join(", ", sets)} WHERE legacy_access_id = {accessId}"
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' UPDATE Insumos SET Inventario = Inventario - X WHERE Insumo = 'Y'
    ''' </summary>
    Private Function TransformInventarioUpdate(sql As String) As String
        Try
            Dim cantidadMatch = Regex.Match(sql, "Inventario\s*-\s*'?([0-9.,]+)'?", RegexOptions.IgnoreCase)
            Dim nombreMatch = Regex.Match(sql, "WHERE\s+Insumo\s*=\s*'([^']*)'", RegexOptions.IgnoreCase)

            If cantidadMatch.Success AndAlso nombreMatch.Success Then
                ' A decimal comma becomes a dot, so "2,5" is emitted as 2.5.
                Dim cant = cantidadMatch.Groups(1).Value.Replace(",", ".")
                Dim nombre = nombreMatch.Groups(1).Value

                ' Both statements travel in one string and run inside the same transaction. If no
                ' insumo has that name, the UPDATE touches nothing and the INSERT ... SELECT adds
                ' no row. The movement stores the negative quantity, for example -2.5.
                Return $"UPDATE insumos SET inventario = inventario - {cant} WHERE nombre = '{Escape(nombre)}'; " &
                       "INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, fecha, hora, nota, stock_aplicado) " &
                       $"SELECT id, 'Venta', -{cant}, date('now','localtime'), time('now','localtime'), " &
                       $"'Descuento por venta (ruta V1.0)', 0 FROM insumos WHERE nombre = '{Escape(nombre)}'"
            End If
            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' All statements share one transaction. Any error rolls back everything and is rethrown, so
    ''' the caller counts a failure.
    ''' </summary>
    Private Sub ExecuteInSQLite(statements As List(Of String))
        Using conn As New SQLiteConnection(_sqliteConnectionString)
            conn.Open()
            Using trans As SQLiteTransaction = conn.BeginTransaction()
                Try
                    For Each sql As String In statements
                        If Not String.IsNullOrWhiteSpace(sql) Then
                            Using cmd As New SQLiteCommand(sql, conn, trans)
                                cmd.ExecuteNonQuery()
                            End Using
                        End If
                    Next
                    trans.Commit()
                Catch ex As Exception
                    trans.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Divide los valores de un INSERT respetando strings entre comillas.
    ''' Maneja casos como 'valor, con coma' y nested parentheses.
    ''' </summary>
    Private Shared Function SplitSqlValues(valuesString As String) As List(Of String)
        ' A comma splits only when outside quotes and at depth 0. "'a, b', 3, F(x, y)" gives three
        ' values. A trailing comma adds no empty entry.
        Dim result As New List(Of String)
        Dim current As New System.Text.StringBuilder()
        Dim inQuotes As Boolean = False
        Dim depth As Integer = 0

        For Each c In valuesString
            ' A doubled quote ('') toggles twice, so quoting state stays balanced.
            If c = "'"c Then
                inQuotes = Not inQuotes
                current.Append(c)
            ElseIf c = "("c AndAlso Not inQuotes Then
                depth += 1
                current.Append(c)
            ElseIf c = ")"c AndAlso Not inQuotes Then
                depth -= 1
                current.Append(c)
            ElseIf c = ","c AndAlso Not inQuotes AndAlso depth = 0 Then
                result.Add(current.ToString().Trim())
                current.Clear()
            Else
                current.Append(c)
            End If
        Next

        If current.Length > 0 Then result.Add(current.ToString().Trim())
        Return result
    End Function

    ''' <summary>
    ''' Only one outer pair of quotes is removed. Inner doubled quotes stay as they are. A lone "'"
    ''' makes Substring throw, and the calling transform's Catch returns Nothing.
    ''' </summary>
    Private Shared Function CleanValue(val As String) As String
        If val Is Nothing Then Return ""
        val = val.Trim()
        If val.StartsWith("'") AndAlso val.EndsWith("'") Then
            val = val.Substring(1, val.Length - 2)
        End If
        Return val
    End Function

    ''' <summary>
    ''' Single quotes are doubled so the value can sit inside a SQL string literal.
    ''' </summary>
    Private Shared Function Escape(val As String) As String
        If val Is Nothing Then Return ""
        Return val.Replace("'", "''")
    End Function

    Private Shared Function Numero(val As String) As String
        ' Accepts "12", "-3.5", ".5" and "1e3". Rejects "", "1,5" and thousands separators by
        ' throwing FormatException.
        If val Is Nothing OrElse Not Regex.IsMatch(val, "^\s*[-+]?(\d+(\.\d*)?|\.\d+)([eE][-+]?\d+)?\s*$") Then
            Throw New FormatException("Valor numérico inválido.")
        End If
        Return val.Trim()
    End Function

    ' ── Estadísticas ──
    Private _statsSuccess As Long = 0
    Private _statsFailed As Long = 0
    Private _statsSkipped As Long = 0

    Public ReadOnly Property StatsSuccess As Long
        Get
            Return _statsSuccess
        End Get
    End Property
    Public ReadOnly Property StatsFailed As Long
        Get
            Return _statsFailed
        End Get
    End Property
    Public ReadOnly Property StatsSkipped As Long
        Get
            Return _statsSkipped
        End Get
    End Property

    Public Function GetStatsReport() As String
        Return $"DualWrite: OK={_statsSuccess}, Failed={_statsFailed}, Skipped={_statsSkipped}, Enabled={Enabled}, Available={_isAvailable}"
    End Function

    Public ReadOnly Property IsAvailable As Boolean
        Get
            Return _isAvailable
        End Get
    End Property
End Class
