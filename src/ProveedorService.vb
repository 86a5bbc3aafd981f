' Stores suppliers and their purchases in SQLite, and derives what is still owed from each
' purchase's detail lines and payments. Each public method opens its own connection from the
' stored connection string and closes it before returning. A purchase's total is recomputed from
' compra_detalle whenever a line is added. A payment recomputes the paid sum and the estado. The
' accounts-payable queries and the summary read only purchases whose estado is 'pendiente' or
' 'parcial', so a purchase leaves them once it becomes 'pagada' or is moved to 'vencida'.
Imports System.Data.SQLite

Public Class ProveedorService

    Private ReadOnly _connectionString As String

    ''' <summary>
    ''' The connection string is only stored here, and every method below opens a fresh connection
    ''' with it, so no connection is held between calls.
    ''' </summary>
    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ' ═══════════════════════════════════════════
    ' CRUD PROVEEDORES
    ' ═══════════════════════════════════════════

    Public Function CrearProveedor(nombre As String, Optional contacto As String = "",
                                   Optional telefono As String = "", Optional email As String = "",
                                   Optional direccion As String = "", Optional nit As String = "",
                                   Optional notas As String = "") As Long
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' Optional text fields default to empty strings, not DBNull, so an omitted contact or
            ' email is saved as ''.
            Using cmd As New SQLiteCommand("INSERT INTO proveedores (nombre, contacto, telefono, email, direccion, nit, notas) VALUES (@nombre, @contacto, @tel, @email, @dir, @nit, @notas)", conn)
                cmd.Parameters.AddWithValue("@nombre", nombre)
                cmd.Parameters.AddWithValue("@contacto", contacto)
                cmd.Parameters.AddWithValue("@tel", telefono)
                cmd.Parameters.AddWithValue("@email", email)
                cmd.Parameters.AddWithValue("@dir", direccion)
                cmd.Parameters.AddWithValue("@nit", nit)
                cmd.Parameters.AddWithValue("@notas", notas)
                cmd.ExecuteNonQuery()
            End Using
            ' last_insert_rowid() is tracked per connection in SQLite, so it must run on the same
            ' open connection as the INSERT to return this supplier's id.
            Using cmd As New SQLiteCommand("SELECT last_insert_rowid()", conn)
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Sub ActualizarProveedor(id As Long, nombre As String, Optional contacto As String = "",
                                   Optional telefono As String = "", Optional email As String = "",
                                   Optional direccion As String = "", Optional nit As String = "",
                                   Optional notas As String = "")
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' Every column is overwritten, so omitted optional arguments blank existing values
            ' rather than keeping them. An id that matches no row updates nothing and raises no
            ' error.
            Using cmd As New SQLiteCommand("UPDATE proveedores SET nombre=@nombre, contacto=@contacto, telefono=@tel, email=@email, direccion=@dir, nit=@nit, notas=@notas, updated_at=datetime('now','localtime') WHERE id=@id", conn)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.Parameters.AddWithValue("@nombre", nombre)
                cmd.Parameters.AddWithValue("@contacto", contacto)
                cmd.Parameters.AddWithValue("@tel", telefono)
                cmd.Parameters.AddWithValue("@email", email)
                cmd.Parameters.AddWithValue("@dir", direccion)
                cmd.Parameters.AddWithValue("@nit", nit)
                cmd.Parameters.AddWithValue("@notas", notas)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub DesactivarProveedor(id As Long)
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' This is a soft delete that clears the activo flag. The row and its purchases stay,
            ' and ListarProveedores(False) still returns it.
            Using cmd As New SQLiteCommand("UPDATE proveedores SET activo=0, updated_at=datetime('now','localtime') WHERE id=@id", conn)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function ListarProveedores(Optional soloActivos As Boolean = True) As DataTable
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' direccion and notas are not selected, so the returned table omits them.
            Dim sql As String = "SELECT id, nombre, contacto, telefono, email, nit, activo FROM proveedores"
            If soloActivos Then sql &= " WHERE activo = 1"
            sql &= " ORDER BY nombre ASC"
            Using cmd As New SQLiteCommand(sql, conn)
                Dim dt As New DataTable()
                Using reader = cmd.ExecuteReader()
                    dt.Load(reader)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ' ═══════════════════════════════════════════
    ' COMPRAS
    ' ═══════════════════════════════════════════

    Public Function CrearCompra(proveedorId As Long, fecha As String, Optional fechaVencimiento As String = "",
                                Optional total As Double = 0, Optional numeroFactura As String = "",
                                Optional notas As String = "", Optional usuarioId As Long = 0) As Long
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' Every purchase starts as 'pendiente'. The total given here is replaced by the sum of
            ' detail lines as soon as AgregarDetalleCompra adds one.
            Using cmd As New SQLiteCommand("INSERT INTO compras (proveedor_id, fecha, fecha_vencimiento, total, estado, numero_factura, notas, usuario_id) VALUES (@prov, @fecha, @venc, @total, 'pendiente', @factura, @notas, @uid)", conn)
                cmd.Parameters.AddWithValue("@prov", proveedorId)
                cmd.Parameters.AddWithValue("@fecha", fecha)
                ' An empty due date is stored as NULL. The overdue checks then skip the purchase,
                ' because they require fecha_vencimiento IS NOT NULL.
                cmd.Parameters.AddWithValue("@venc", If(Not String.IsNullOrEmpty(fechaVencimiento), fechaVencimiento, DBNull.Value))
                cmd.Parameters.AddWithValue("@total", total)
                cmd.Parameters.AddWithValue("@factura", numeroFactura)
                cmd.Parameters.AddWithValue("@notas", notas)
                ' A usuarioId of zero or less is treated as "no user" and stored as NULL.
                cmd.Parameters.AddWithValue("@uid", If(usuarioId > 0, CType(usuarioId, Object), DBNull.Value))
                cmd.ExecuteNonQuery()
            End Using
            Using cmd As New SQLiteCommand("SELECT last_insert_rowid()", conn)
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Sub AgregarDetalleCompra(compraId As Long, Optional insumoId As Long = 0,
                                     Optional descripcion As String = "", Optional cantidad As Double = 0,
                                     Optional precioUnitario As Double = 0)
        ' The line total is computed here rather than in SQL. For example, cantidad 3 at 2.5 gives
        ' 7.5. With the default zeros, a line totals 0.
        Dim totalLinea As Double = cantidad * precioUnitario

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            ' Insertar detalle
            Using cmd As New SQLiteCommand("INSERT INTO compra_detalle (compra_id, insumo_id, descripcion, cantidad, precio_unitario, total) VALUES (@cid, @iid, @desc, @cant, @precio, @total)", conn)
                ' A line without an insumo (insumoId 0) is stored with a NULL insumo_id and only
                ' affects the purchase total, not inventory.
                cmd.Parameters.AddWithValue("@cid", compraId)
                cmd.Parameters.AddWithValue("@iid", If(insumoId > 0, CType(insumoId, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@desc", descripcion)
                cmd.Parameters.AddWithValue("@cant", cantidad)
                cmd.Parameters.AddWithValue("@precio", precioUnitario)
                cmd.Parameters.AddWithValue("@total", totalLinea)
                cmd.ExecuteNonQuery()
            End Using

            ' Recalcular total de la compra
            RecalcularTotalCompra(conn, compraId)

            ' Actualizar inventario del insumo (entra stock)
            If insumoId > 0 Then
                ' Stock is increased by the raw cantidad on every line added. This step, the total
                ' recalculation and the movement insert each run as separate statements on the
                ' same connection.
                Using cmd As New SQLiteCommand("UPDATE insumos SET inventario = inventario + @cant, updated_at = datetime('now','localtime') WHERE id = @id", conn)
                    cmd.Parameters.AddWithValue("@cant", cantidad)
                    cmd.Parameters.AddWithValue("@id", insumoId)
                    cmd.ExecuteNonQuery()
                End Using

                ' Registrar movimiento de inventario
                Using cmd As New SQLiteCommand("INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, compra_id, fecha, hora, usuario_id) VALUES (@iid, 'compra', @cant, @cid, date('now','localtime'), time('now','localtime'), @usuario)", conn)
                    ' The user recorded on the movement comes from MovimientoInventarioService,
                    ' not from the usuarioId stored on the purchase. The two can differ.
                    cmd.Parameters.AddWithValue("@iid", insumoId)
                    cmd.Parameters.AddWithValue("@cant", cantidad)
                    cmd.Parameters.AddWithValue("@cid", compraId)
                    cmd.Parameters.AddWithValue("@usuario", UsuarioIdActualODbNullCompra())
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Using
    End Sub

    Private Function UsuarioIdActualODbNullCompra() As Object
        ' The lookup gets this service's connection string and opens its own access. It does not
        ' reuse the connection held by AgregarDetalleCompra.
        Return MovimientoInventarioService.UsuarioIdActivoODbNull(_connectionString)
    End Function

    ' ═══════════════════════════════════════════
    ' PAGOS
    ' ═══════════════════════════════════════════

    Public Sub RegistrarPago(compraId As Long, monto As Double, Optional metodo As String = "efectivo",
                             Optional referencia As String = "", Optional notas As String = "")
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' Inserting the payment, re-summing and updating the purchase run in one transaction.
            ' Any failure rolls all of them back, so monto_pagado stays equal to the sum of the
            ' stored payments.
            Using trans As SQLiteTransaction = conn.BeginTransaction()
                Try
                    ' Insertar pago
                    Dim fechaActual As String = DateTime.Now.ToString("yyyy-MM-dd")
                    ' The payment date is the local machine date in yyyy-MM-dd form, matching the
                    ' text dates used by the overdue comparisons.
                    Using cmd As New SQLiteCommand("INSERT INTO compra_pagos (compra_id, fecha, monto, metodo, referencia, notas) VALUES (@cid, @fecha, @monto, @metodo, @ref, @notas)", conn, trans)
                        cmd.Parameters.AddWithValue("@cid", compraId)
                        cmd.Parameters.AddWithValue("@fecha", fechaActual)
                        cmd.Parameters.AddWithValue("@monto", monto)
                        cmd.Parameters.AddWithValue("@metodo", metodo)
                        cmd.Parameters.AddWithValue("@ref", referencia)
                        cmd.Parameters.AddWithValue("@notas", notas)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' Obtener total pagado (suma de todos los pagos registrados)
                    Dim totalPagado As Double = 0
                    ' The paid amount is re-summed from every stored payment, including the one
                    ' just inserted, instead of being added to the previous monto_pagado.
                    Using cmd As New SQLiteCommand("SELECT COALESCE(SUM(monto), 0) FROM compra_pagos WHERE compra_id = @cid", conn, trans)
                        cmd.Parameters.AddWithValue("@cid", compraId)
                        totalPagado = CDbl(cmd.ExecuteScalar())
                    End Using

                    ' Obtener el total de la compra para determinar si ya se cubrió
                    Dim totalCompra As Double = 0
                    ' An id with no purchase row makes ExecuteScalar return Nothing. CDbl turns
                    ' that into 0, so the code below picks 'pagada', and the UPDATE then matches
                    ' no row.
                    Using cmd As New SQLiteCommand("SELECT COALESCE(total, 0) FROM compras WHERE id = @cid", conn, trans)
                        cmd.Parameters.AddWithValue("@cid", compraId)
                        totalCompra = CDbl(cmd.ExecuteScalar())
                    End Using

                    ' Determinar estado
                    Dim nuevoEstado As String
                    ' For example, with a total of 100, a first payment of 40 gives 'parcial', and
                    ' a second of 60 reaches 100 and gives 'pagada'. A purchase with no detail
                    ' lines has total 0, so any payment sum of 0 or more marks it 'pagada'.
                    ' Because the estado is always recomputed, a 'vencida' purchase becomes
                    ' 'parcial' or 'pagada' after a payment.
                    If totalPagado >= totalCompra Then
                        nuevoEstado = "pagada"
                    ElseIf totalPagado > 0 Then
                        nuevoEstado = "parcial"
                    Else
                        nuevoEstado = "pendiente"
                    End If

                    ' Actualizar monto_pagado y estado
                    Using cmd As New SQLiteCommand("UPDATE compras SET monto_pagado = @pagado, estado = @estado, metodo_pago = @metodo, updated_at = datetime('now','localtime') WHERE id = @cid", conn, trans)
                        ' metodo_pago keeps only the method of the latest payment, while each
                        ' payment row keeps its own.
                        cmd.Parameters.AddWithValue("@pagado", totalPagado)
                        cmd.Parameters.AddWithValue("@estado", nuevoEstado)
                        cmd.Parameters.AddWithValue("@metodo", metodo)
                        cmd.Parameters.AddWithValue("@cid", compraId)
                        cmd.ExecuteNonQuery()
                    End Using

                    trans.Commit()
                Catch
                    ' The exception is rethrown after rollback, so callers still see the failure.
                    trans.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ' ═══════════════════════════════════════════
    ' CUENTAS POR PAGAR
    ' ═══════════════════════════════════════════

    Private Sub RecalcularTotalCompra(conn As SQLiteConnection, compraId As Long)
        ' This runs on the caller's already-open connection and overwrites total with the sum of
        ' the detail lines. That sum is 0 when there are none.
        Using cmd As New SQLiteCommand("UPDATE compras SET total = (SELECT COALESCE(SUM(total), 0) FROM compra_detalle WHERE compra_id = @cid), updated_at = datetime('now','localtime') WHERE id = @cid", conn)
            cmd.Parameters.AddWithValue("@cid", compraId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function ObtenerCuentasPorPagar() As DataTable
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' vencida is 1 as soon as the due date is before today, independent of the five-day
            ' grace used by ActualizarComprasVencidas. The date comparison is textual, so it
            ' orders correctly only for dates stored in the YYYY-MM-DD form that date() returns.
            ' In SQLite, NULL due dates sort first under ASC.
            Using cmd As New SQLiteCommand("SELECT " &
                "c.id, p.nombre AS proveedor, c.fecha, c.fecha_vencimiento, c.total, c.monto_pagado, " &
                "(c.total - c.monto_pagado) AS saldo_pendiente, c.estado, c.numero_factura, c.notas, " &
                "CASE WHEN c.fecha_vencimiento IS NOT NULL AND c.fecha_vencimiento < date('now','localtime') " &
                "  THEN 1 ELSE 0 END AS vencida " &
                "FROM compras c " &
                "INNER JOIN proveedores p ON c.proveedor_id = p.id " &
                "WHERE c.estado IN ('pendiente', 'parcial') " &
                "ORDER BY c.fecha_vencimiento ASC, c.fecha DESC", conn)

                Dim dt As New DataTable()
                Using reader = cmd.ExecuteReader()
                    dt.Load(reader)
                End Using
                Return dt
            End Using
        End Using
    End Function

    Public Function ObtenerResumenCuentasPorPagar() As ResumenCuentas
        ' Each figure comes from its own query on one connection, and there is no transaction.
        ' Properties stay 0 when nothing matches, because SUM is wrapped in COALESCE.
        Dim resumen As New ResumenCuentas()
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()

            ' The outstanding balance is total minus monto_pagado, summed over 'pendiente' and
            ' 'parcial' purchases only. Purchases already moved to 'vencida' are excluded.
            Using cmd As New SQLiteCommand("SELECT COALESCE(SUM(total - monto_pagado), 0) FROM compras WHERE estado IN ('pendiente', 'parcial')", conn)
                resumen.TotalPendiente = CDbl(cmd.ExecuteScalar())
            End Using

            Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM compras WHERE estado IN ('pendiente', 'parcial')", conn)
                resumen.CantidadPendientes = CInt(cmd.ExecuteScalar())
            End Using

            ' This is the same overdue test as the vencida column in ObtenerCuentasPorPagar, so
            ' the count matches the rows flagged 1 there.
            Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM compras WHERE estado IN ('pendiente', 'parcial') AND fecha_vencimiento IS NOT NULL AND fecha_vencimiento < date('now','localtime')", conn)
                resumen.CantidadVencidas = CInt(cmd.ExecuteScalar())
            End Using

            Using cmd As New SQLiteCommand("SELECT COALESCE(SUM(total - monto_pagado), 0) FROM compras WHERE estado IN ('pendiente', 'parcial') AND fecha_vencimiento IS NOT NULL AND fecha_vencimiento < date('now','localtime')", conn)
                resumen.TotalVencido = CDbl(cmd.ExecuteScalar())
            End Using
        End Using
        Return resumen
    End Function

    Public Function ObtenerComprasPorProveedor(proveedorId As Long) As DataTable
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' Unlike the accounts-payable queries, all estados are returned here, including
            ' 'pagada' and 'vencida', newest first.
            Using cmd As New SQLiteCommand("SELECT id, fecha, fecha_vencimiento, total, monto_pagado, (total - monto_pagado) AS saldo, estado, numero_factura " &
                "FROM compras WHERE proveedor_id = @pid ORDER BY fecha DESC", conn)
                cmd.Parameters.AddWithValue("@pid", proveedorId)
                Dim dt As New DataTable()
                Using reader = cmd.ExecuteReader()
                    dt.Load(reader)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Only 'pendiente' purchases are moved. 'parcial' purchases keep their estado however late
    ''' they are. Once moved, a purchase drops out of ObtenerCuentasPorPagar and the summary, which
    ''' filter on 'pendiente' and 'parcial'.
    ''' </summary>
    Public Sub ActualizarComprasVencidas()
        ' Las que pasaron fecha_vencimiento + 5 días → estado "vencida"
        Try
            ' Any exception, including a failure to open the database, is caught and discarded, so
            ' callers get no signal that nothing was updated.
            Using conn As New SQLiteConnection(_connectionString)
                conn.Open()
                ' The cutoff is today minus five days, with a strict less-than. A due date six
                ' days back is moved, while one exactly five days back is not.
                Using cmd As New SQLiteCommand("UPDATE compras SET estado = 'vencida' WHERE estado = 'pendiente' AND fecha_vencimiento IS NOT NULL AND fecha_vencimiento < date('now','localtime','-5 days')", conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' No bloquear por error de migración
        End Try
    End Sub

    ''' <summary>
    ''' Holds the four results of ObtenerResumenCuentasPorPagar. Each starts at 0 and is overwritten
    ''' by its own query.
    ''' </summary>
    Public Class ResumenCuentas
        Public Property TotalPendiente As Double = 0
        Public Property TotalVencido As Double = 0
        Public Property CantidadPendientes As Integer = 0
        Public Property CantidadVencidas As Integer = 0
    End Class

End Class
