' CRUD over egreso_items rows in the SQLite database named by the constructor's connection string.
' Each call opens and closes its own connection, so calls share no connection or transaction
' state. Guardar inserts when the DTO has no Id and updates otherwise, inside a transaction, then
' rereads the row after commit so the returned DTO carries the stored subtotal, a column that
' neither the INSERT nor the UPDATE sets. Reconciliar compares an egreso's total with the sum of
' its items' subtotals.
Imports System.Data.SQLite

''' <summary>
''' Implementacion CRUD para egreso_items.
''' Patron ADO.NET puro (SQLiteConnection + Command + DataReader).
''' El caller pasa la connection string (callavia.db) y usuarioId para auditoria.
''' </summary>
Public Class EgresoItemsService
    Implements IEgresoItemsService

    Private ReadOnly _connectionString As String

    ''' <summary>
    ''' A null, empty or whitespace-only string raises ArgumentNullException here, so every later
    ''' method can open a connection without checking the string again.
    ''' </summary>
    Public Sub New(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentNullException(NameOf(connectionString))
        End If
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Returns an empty list when the egreso has no items or does not exist. Items that share an
    ''' orden value come back in id order, so the sequence is stable across calls.
    ''' </summary>
    Public Function ListarPorEgreso(egresoId As Integer) As IList(Of EgresoItemDto) Implements IEgresoItemsService.ListarPorEgreso
        Dim lista As New List(Of EgresoItemDto)()
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLiteCommand("SELECT id, egreso_id, orden, concepto, cantidad, valor_unitario, subtotal " &
                                            "FROM egreso_items " &
                                            "WHERE egreso_id = @egresoId " &
                                            "ORDER BY orden ASC, id ASC", conn)
                cmd.Parameters.AddWithValue("@egresoId", egresoId)
                Using rd As SQLiteDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        ' Convert.ToInt32 and Convert.ToDecimal throw on DBNull, so a NULL in any
                        ' of these columns makes the whole listing fail rather than skipping that
                        ' row.
                        lista.Add(New EgresoItemDto() With {
                            .Id = Convert.ToInt32(rd("id")),
                            .EgresoId = Convert.ToInt32(rd("egreso_id")),
                            .Orden = Convert.ToInt32(rd("orden")),
                            .Concepto = Convert.ToString(rd("concepto")),
                            .Cantidad = Convert.ToDecimal(rd("cantidad")),
                            .ValorUnitario = Convert.ToDecimal(rd("valor_unitario")),
                            .Subtotal = Convert.ToDecimal(rd("subtotal"))
                        })
                    End While
                End Using
            End Using
        End Using
        Return lista
    End Function

    Public Function Guardar(dto As EgresoItemDto, usuarioId As Integer) As EgresoItemDto Implements IEgresoItemsService.Guardar
        ' Validation runs before any connection is opened, so a rejected DTO never touches the
        ' database.
        ValidarDto(dto)

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using trans As SQLiteTransaction = conn.BeginTransaction()
                ' Marks whether Commit has already run. If the reread below fails after commit,
                ' the Catch must not roll back a transaction that has already completed.
                Dim confirmado As Boolean = False
                Try
                    Dim idGuardado As Integer
                    ' A missing Id means a new item. Any present Id, including 0, takes the UPDATE
                    ' path, and an Id that matches no row fails there with rows = 0.
                    If Not dto.Id.HasValue Then
                        ' INSERT
                        Using cmd As New SQLiteCommand(
                                "INSERT INTO egreso_items (egreso_id, orden, concepto, cantidad, valor_unitario, usuario_id) " &
                                "VALUES (@egresoId, @orden, @concepto, @cantidad, @valor, @usuarioId)",
                                conn, trans)
                            ' EgresoId is only checked to be positive in ValidarDto. Whether that
                            ' egreso exists is left to the database.
                            cmd.Parameters.AddWithValue("@egresoId", dto.EgresoId)
                            cmd.Parameters.AddWithValue("@orden", dto.Orden)
                            cmd.Parameters.AddWithValue("@concepto", dto.Concepto.Trim())
                            cmd.Parameters.AddWithValue("@cantidad", dto.Cantidad)
                            cmd.Parameters.AddWithValue("@valor", dto.ValorUnitario)
                            cmd.Parameters.AddWithValue("@usuarioId", usuarioId)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' last_insert_rowid() is per connection. It has to run on this same
                        ' connection, right after the INSERT, to return the new item's id.
                        Using cmd2 As New SQLiteCommand("SELECT last_insert_rowid()", conn, trans)
                            idGuardado = Convert.ToInt32(cmd2.ExecuteScalar())
                        End Using
                    Else
                        ' UPDATE
                        idGuardado = dto.Id.Value
                        ' The UPDATE changes only concepto, cantidad, valor_unitario and orden. An
                        ' item cannot move to another egreso here, and usuario_id keeps its insert
                        ' value.
                        Using cmd As New SQLiteCommand(
                                "UPDATE egreso_items " &
                                "SET concepto = @concepto, cantidad = @cantidad, valor_unitario = @valor, orden = @orden " &
                                "WHERE id = @id",
                                conn, trans)
                            cmd.Parameters.AddWithValue("@concepto", dto.Concepto.Trim())
                            cmd.Parameters.AddWithValue("@cantidad", dto.Cantidad)
                            cmd.Parameters.AddWithValue("@valor", dto.ValorUnitario)
                            cmd.Parameters.AddWithValue("@orden", dto.Orden)
                            cmd.Parameters.AddWithValue("@id", idGuardado)
                            Dim rows = cmd.ExecuteNonQuery()
                            ' Zero affected rows means the id is gone. Throwing inside the Try
                            ' sends control to the Catch, which rolls back while confirmado is
                            ' still False.
                            If rows = 0 Then
                                Throw New InvalidOperationException($"El item id={idGuardado} no existe o fue eliminado por otro usuario.")
                            End If
                        End Using
                    End If
                    trans.Commit()
                    confirmado = True

                    ' Releer el item confirmado.
                    Using cmd As New SQLiteCommand("SELECT id, egreso_id, orden, concepto, cantidad, valor_unitario, subtotal FROM egreso_items WHERE id = @id", conn)
                        ' The reread runs after commit and without the transaction, so it sees the
                        ' committed row, including the subtotal the statements above never set.
                        cmd.Parameters.AddWithValue("@id", idGuardado)
                        Using rd As SQLiteDataReader = cmd.ExecuteReader()
                            If rd.Read() Then
                                Return New EgresoItemDto() With {
                                    .Id = Convert.ToInt32(rd("id")),
                                    .EgresoId = Convert.ToInt32(rd("egreso_id")),
                                    .Orden = Convert.ToInt32(rd("orden")),
                                    .Concepto = Convert.ToString(rd("concepto")),
                                    .Cantidad = Convert.ToDecimal(rd("cantidad")),
                                    .ValorUnitario = Convert.ToDecimal(rd("valor_unitario")),
                                    .Subtotal = Convert.ToDecimal(rd("subtotal"))
                                }
                            End If
                            ' Reached only when the committed row cannot be found. Because
                            ' confirmado is True, the Catch rethrows this without attempting a
                            ' rollback.
                            Throw New InvalidOperationException($"El item id={idGuardado} no se pudo releer tras Guardar.")
                        End Using
                    End Using
                Catch
                    If Not confirmado Then trans.Rollback()
                    ' A bare Throw rethrows the original exception with its stack trace, after the
                    ' rollback when one applies.
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs as a single DELETE in autocommit mode, so there is no explicit transaction to manage.
    ''' </summary>
    Public Sub Eliminar(itemId As Integer, usuarioId As Integer) Implements IEgresoItemsService.Eliminar
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLiteCommand("DELETE FROM egreso_items WHERE id = @id", conn)
                cmd.Parameters.AddWithValue("@id", itemId)
                Dim rows = cmd.ExecuteNonQuery()
                ' Deleting an id that no longer exists throws instead of silently succeeding.
                ' Calling Eliminar twice on the same id therefore fails the second time.
                If rows = 0 Then
                    Throw New InvalidOperationException($"El item id={itemId} ya no existe o fue eliminado por otro usuario.")
                End If
            End Using
        End Using
    End Sub

    Public Function Reconciliar(egresoId As Integer) As ReconciliacionDto Implements IEgresoItemsService.Reconciliar
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' The LEFT JOIN keeps the egreso row even when it has no items. COUNT(i.id) counts
            ' only matched items, so it is 0 exactly when no items exist. Example: total 100 with
            ' items of 40 and 60 gives suma_items 100 and sin_items 0. With no items, COALESCE
            ' turns the NULL sum into 0 and sin_items is 1.
            Using cmd As New SQLiteCommand(
                    "SELECT e.total                              AS total_egreso, " &
                    "       COALESCE(SUM(i.subtotal), 0)         AS suma_items, " &
                    "       CASE WHEN COUNT(i.id) = 0 THEN 1 ELSE 0 END AS sin_items " &
                    "FROM egresos e " &
                    "LEFT JOIN egreso_items i ON i.egreso_id = e.id " &
                    "WHERE e.id = @egresoId " &
                    "GROUP BY e.total", conn)
                cmd.Parameters.AddWithValue("@egresoId", egresoId)
                Using rd As SQLiteDataReader = cmd.ExecuteReader()
                    If rd.Read() Then
                        Return New ReconciliacionDto() With {
                            .TotalEgreso = Convert.ToDecimal(rd("total_egreso")),
                            .SumaItems = Convert.ToDecimal(rd("suma_items")),
                            .SinItems = (Convert.ToInt32(rd("sin_items")) = 1)
                        }
                    End If
                    ' No row means the egreso id was not found. The result is then the same as for
                    ' an egreso with total 0 and no items.
                    Return New ReconciliacionDto() With {.TotalEgreso = 0D, .SumaItems = 0D, .SinItems = True}
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Quantities must be above zero, but a unit value of exactly 0 is accepted.
    ''' </summary>
    Private Shared Sub ValidarDto(dto As EgresoItemDto)
        If dto Is Nothing Then Throw New ArgumentNullException(NameOf(dto))
        If String.IsNullOrWhiteSpace(dto.Concepto) Then Throw New ArgumentException("El concepto es obligatorio.")
        ' Concepto is measured after trimming, the same way it is stored. For example, "  abc  "
        ' counts as 3 characters against the 250 limit.
        If dto.Concepto.Trim().Length > 250 Then Throw New ArgumentException("El concepto no puede exceder 250 caracteres.")
        If dto.Cantidad <= 0 Then Throw New ArgumentException("La cantidad debe ser mayor a 0.")
        If dto.ValorUnitario < 0 Then Throw New ArgumentException("El valor unitario no puede ser negativo.")
        If dto.EgresoId <= 0 Then Throw New ArgumentException("EgresoId invalido.")
    End Sub
End Class
