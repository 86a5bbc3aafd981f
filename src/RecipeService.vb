' Expands a product's recipe from SQLite tables into a flat list of raw ingredients, walking
' nested sub-recipes and scaling each quantity by the amount requested. That expansion drives cost
' calculation, stock checks and inventory deduction. The deduction and packaging methods that
' accept a connection and transaction write both the stock change and a 'Venta' row in
' movimientos_inventario inside the caller's transaction, leaving commit and rollback to the
' caller. RevertirOReaplicarDescuento later reads those 'Venta' rows back to undo or redo a sale's
' deduction.
Imports System.Data.SQLite

Public Class RecipeService

    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' One raw ingredient with its quantity already multiplied through every recipe level, together
    ''' with the unit cost and stock flag read from insumos.
    ''' </summary>
    Public Class FlatIngredient
        Public Property InsumoId As Long
        Public Property Nombre As String
        Public Property CantidadTotal As Double
        Public Property CostoUnitario As Double
        Public Property Inventariable As Boolean
        Public ReadOnly Property CostoTotal As Double
            Get
                Return CantidadTotal * CostoUnitario
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Depth 0 is the product itself, and any level above 10 is ignored, so at most 11 levels are
    ''' expanded.
    ''' </summary>
    Private Const MAX_DEPTH As Integer = 10

    Public Function ExpandRecipe(productoId As Long, Optional multiplicador As Double = 1.0) As List(Of FlatIngredient)
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Return ExpandRecipeConConexion(conn, productoId, multiplicador)
        End Using
    End Function

    ''' <summary>
    ''' Shares the caller's connection so the transactional DeductInventory can expand a recipe
    ''' without opening a second connection.
    ''' </summary>
    Private Function ExpandRecipeConConexion(conn As SQLiteConnection, productoId As Long, multiplicador As Double) As List(Of FlatIngredient)
        Dim result As New List(Of FlatIngredient)
        Dim visited As New HashSet(Of Long)
        ExpandRecursive(conn, productoId, multiplicador, result, visited, 0)
        Return AgruparPorInsumo(result)
    End Function

    ''' <summary>
    ''' Rows with neither insumo_id nor subproducto_id add nothing. An insumo_id with no matching
    ''' insumos row still yields an ingredient named "", costing 0 and counted as inventariable.
    ''' </summary>
    Private Sub ExpandRecursive(conn As SQLiteConnection, productoId As Long, multiplicador As Double,
                                 result As List(Of FlatIngredient), visited As HashSet(Of Long), depth As Integer)
        If depth > MAX_DEPTH Then Exit Sub
        ' visited only holds the chain of products currently being expanded, so this stops cycles
        ' such as A→B→A without blocking a sub-recipe that legitimately appears under two
        ' different parents.
        If visited.Contains(productoId) Then Exit Sub

        visited.Add(productoId)

        Using cmd As New SQLiteCommand("SELECT r.insumo_id, r.subproducto_id, r.cantidad, i.nombre AS insumo_nombre, i.costo AS insumo_costo, i.inventariable FROM recetas r LEFT JOIN insumos i ON r.insumo_id = i.id WHERE r.producto_id = @pid", conn)
            cmd.Parameters.AddWithValue("@pid", productoId)
            Using r As SQLiteDataReader = cmd.ExecuteReader()
                While r.Read()
                    ' The row quantity is scaled by the running multiplier. For example,
                    ' ExpandRecipe(P, 3) where P uses 2 of sub-recipe S gives 6, and S using 0.5
                    ' of flour then yields 0.5 × 6 = 3 of flour.
                    Dim cantidad As Double = If(IsDBNull(r("cantidad")), 0.0, CDbl(r("cantidad"))) * multiplicador

                    If Not IsDBNull(r("insumo_id")) Then
                        ' Direct ingredient
                        result.Add(New FlatIngredient With {
                            .InsumoId = CLng(r("insumo_id")),
                            .Nombre = If(IsDBNull(r("insumo_nombre")), "", r("insumo_nombre").ToString()),
                            .CantidadTotal = cantidad,
                            .CostoUnitario = If(IsDBNull(r("insumo_costo")), 0.0, CDbl(r("insumo_costo"))),
                            .Inventariable = If(IsDBNull(r("inventariable")), True, CInt(r("inventariable")) = 1)
                        })
                    ElseIf Not IsDBNull(r("subproducto_id")) Then
                        ' Sub-recipe: expand recursively
                        Dim subId As Long = CLng(r("subproducto_id"))
                        ' The scaled quantity becomes the child's multiplier, which is how
                        ' quantities compound down through the levels.
                        ExpandRecursive(conn, subId, cantidad, result, visited, depth + 1)
                    End If
                End While
            End Using
        End Using

        ' Removing the product after its rows are read is what turns visited into path tracking
        ' rather than a global "seen" set.
        visited.Remove(productoId)
    End Sub

    ''' <summary>
    ''' Sums quantities per InsumoId into new objects, leaving the input list untouched. Name, unit
    ''' cost and Inventariable come from the first occurrence; later duplicates contribute only
    ''' their quantity.
    ''' </summary>
    Private Function AgruparPorInsumo(ingredients As List(Of FlatIngredient)) As List(Of FlatIngredient)
        Dim dict As New Dictionary(Of Long, FlatIngredient)
        For Each ing In ingredients
            If dict.ContainsKey(ing.InsumoId) Then
                dict(ing.InsumoId).CantidadTotal += ing.CantidadTotal
            Else
                dict(ing.InsumoId) = New FlatIngredient With {
                    .InsumoId = ing.InsumoId,
                    .Nombre = ing.Nombre,
                    .CantidadTotal = ing.CantidadTotal,
                    .CostoUnitario = ing.CostoUnitario,
                    .Inventariable = ing.Inventariable
                }
            End If
        Next
        Return dict.Values.ToList()
    End Function

    ''' <summary>
    ''' The total cost for one unit is the sum of CantidadTotal × CostoUnitario over the grouped
    ''' ingredients, so an empty recipe costs 0.
    ''' </summary>
    Public Function CalculateCost(productoId As Long) As Double
        Dim ingredients = ExpandRecipe(productoId, 1.0)
        Dim total As Double = 0
        For Each ing In ingredients
            total += ing.CostoTotal
        Next
        Return total
    End Function

    Public Sub UpdateProductCost(productoId As Long)
        ' On any failure productos.costo keeps its previous value and the error goes to the caller.
        Try
            ' The cost is computed on its own connection before the update connection is opened.
            Dim costo = CalculateCost(productoId)
            Using conn As New SQLiteConnection(_connectionString)
                conn.Open()
                Using cmd As New SQLiteCommand("UPDATE productos SET costo = @costo, updated_at = datetime('now','localtime') WHERE id = @id", conn)
                    cmd.Parameters.AddWithValue("@costo", costo)
                    cmd.Parameters.AddWithValue("@id", productoId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The recipe is expanded on a separate connection before the transaction starts. Every update
    ''' then runs in one transaction, so either all deductions apply or none do. The returned list
    ''' holds only inventariable ingredients with a positive quantity.
    ''' </summary>
    Public Function DeductInventory(productoId As Long, cantidadVendida As Double) As List(Of FlatIngredient)
        Dim ingredients = ExpandRecipe(productoId, cantidadVendida)
        Dim deducted As New List(Of FlatIngredient)

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using trans = conn.BeginTransaction()
                Try
                    For Each ing In ingredients
                        If ing.Inventariable AndAlso ing.CantidadTotal > 0 Then
                            ' inventariable = 1 is checked again in SQL, so the row is not changed
                            ' if the stock flag in the table says otherwise. The ingredient is
                            ' still added to the result whatever the affected row count.
                            Using cmd As New SQLiteCommand("UPDATE insumos SET inventario = inventario - @cant, updated_at = datetime('now','localtime') WHERE id = @id AND inventariable = 1", conn, trans)
                                cmd.Parameters.AddWithValue("@cant", ing.CantidadTotal)
                                cmd.Parameters.AddWithValue("@id", ing.InsumoId)
                                cmd.ExecuteNonQuery()
                            End Using
                            deducted.Add(ing)
                        End If
                    Next
                    trans.Commit()
                Catch
                    ' Any failure undoes deductions already made in this loop, and the exception
                    ' still reaches the caller.
                    trans.Rollback()
                    Throw
                End Try
            End Using
        End Using

        Return deducted
    End Function

    Private Function UsuarioIdActualODbNull() As Object
        Return MovimientoInventarioService.UsuarioIdActivoODbNull(_connectionString)
    End Function

    ' Variante transaccional para el flujo de venta.
    ' Inserta tambien un movimiento en movimientos_inventario para trazabilidad
    ' (el usado para revertir al anular la venta).
    Public Function DeductInventory(conn As SQLiteConnection, tx As SQLiteTransaction,
                                     ventaId As Integer, productoId As Long,
                                     cantidadVendida As Double) As List(Of FlatIngredient)
        ' Nothing is committed or rolled back here, so every write joins whatever the caller later
        ' does with tx.
        Dim ingredients = ExpandRecipeConConexion(conn, productoId, cantidadVendida)
        Dim deducted As New List(Of FlatIngredient)

        For Each ing In ingredients
            If ing.Inventariable AndAlso ing.CantidadTotal > 0 Then
                Using cmd As New SQLiteCommand("UPDATE insumos SET inventario = inventario - @cant, updated_at = datetime('now','localtime') WHERE id = @id AND inventariable = 1", conn, tx)
                    cmd.Parameters.AddWithValue("@cant", ing.CantidadTotal)
                    cmd.Parameters.AddWithValue("@id", ing.InsumoId)
                    cmd.ExecuteNonQuery()
                End Using
                Using insMov As New SQLiteCommand("INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, venta_id, fecha, hora, usuario_id, nota) VALUES (@insumo, 'Venta', @cant, @venta, date('now','localtime'), time('now','localtime'), @usuario, 'Descuento por venta')", conn, tx)
                    insMov.Parameters.AddWithValue("@insumo", ing.InsumoId)
                    ' The movement is stored as a negative amount. RevertirOReaplicarDescuento
                    ' takes its absolute value, so the sign is what marks it as a deduction.
                    insMov.Parameters.AddWithValue("@cant", -ing.CantidadTotal)
                    insMov.Parameters.AddWithValue("@venta", ventaId)
                    insMov.Parameters.AddWithValue("@usuario", UsuarioIdActualODbNull())
                    insMov.ExecuteNonQuery()
                End Using
                deducted.Add(ing)
            End If
        Next

        Return deducted
    End Function

    ' Descuenta del inventario los insumos de empaque configurados para el
    ' producto vendido (tabla configuracion_empaque). La cantidad
    ' descontada es la configurada multiplicada por la cantidad vendida.
    ' Devuelve el numero de insumos de empaque descontados.
    Public Function DeductPackaging(conn As SQLiteConnection, tx As SQLiteTransaction,
                                     ventaId As Integer, productoId As Long,
                                     cantidadVendida As Double) As Integer
        ' 1) Leer la configuracion primero, cerrando el reader antes de
        '    escribir sobre la misma conexion.
        Dim consumo As New List(Of Tuple(Of Long, Double))
        ' A NULL inventariable counts as inventariable, matching the True default used during
        ' recipe expansion. Rows with NULL or non-positive quantities are dropped here.
        Using cmd As New SQLiteCommand(
            "SELECT ce.insumo_id, ce.cantidad FROM configuracion_empaque ce " &
            "JOIN insumos i ON i.id = ce.insumo_id AND COALESCE(i.inventariable, 1) = 1 " &
            "WHERE ce.producto_id = @p AND COALESCE(ce.cantidad, 0) > 0", conn, tx)
            cmd.Parameters.AddWithValue("@p", productoId)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    consumo.Add(Tuple.Create(
                        Convert.ToInt64(r("insumo_id")),
                        Convert.ToDouble(r("cantidad"))))
                End While
            End Using
        End Using

        ' 2) Escribir: solo con el reader ya cerrado.
        For Each item In consumo
            ' For example, 2 bags configured and 3 units sold gives 6 deducted and a movement of
            ' -6.
            Dim cantDescontar As Double = item.Item2 * cantidadVendida

            ' Unlike the recipe deduction, this UPDATE has no inventariable condition in SQL,
            ' because the SELECT already filtered on it.
            Using upd As New SQLiteCommand(
                "UPDATE insumos SET inventario = inventario - @cant, " &
                "updated_at = datetime('now','localtime') WHERE id = @id", conn, tx)
                upd.Parameters.AddWithValue("@cant", cantDescontar)
                upd.Parameters.AddWithValue("@id", item.Item1)
                upd.ExecuteNonQuery()
            End Using

            Using insMov As New SQLiteCommand(
                "INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, venta_id, " &
                "fecha, hora, usuario_id, nota) VALUES (@insumo, 'Venta', @cant, @venta, " &
                "date('now','localtime'), time('now','localtime'), @usuario, " &
                "'Descuento empaque por venta')", conn, tx)
                insMov.Parameters.AddWithValue("@insumo", item.Item1)
                insMov.Parameters.AddWithValue("@cant", -cantDescontar)
                insMov.Parameters.AddWithValue("@venta", ventaId)
                insMov.Parameters.AddWithValue("@usuario", UsuarioIdActualODbNull())
                insMov.ExecuteNonQuery()
            End Using
        Next

        ' This counts the configuration rows read, which equals the number of UPDATE and INSERT
        ' pairs executed.
        Return consumo.Count
    End Function

    ' Revierte o re-aplica el descuento de inventario de una venta en base a
    ' los movimientos existentes de tipo 'Venta' para ese venta_id:
    '   signo = +1 (anulacion): sumamos el inventario de vuelta.
    '   signo = -1 (reactivacion): restauramos el descuento original.
    Public Function RevertirOReaplicarDescuento(conn As SQLiteConnection,
                                                  tx As SQLiteTransaction,
                                                  ventaId As Integer,
                                                  signo As Integer) As Integer
        Dim movs As New List(Of Tuple(Of Long, Double))
        ' Only 'Venta' rows are read, and the adjustment rows written below use different tipo
        ' values. Repeated cancellations and reactivations therefore always work from the original
        ' sale amounts and never from earlier adjustments. Recipe and packaging deductions are
        ' both included.
        Using cmd As New SQLiteCommand("SELECT insumo_id, cantidad FROM movimientos_inventario WHERE venta_id = @v AND tipo = 'Venta'", conn, tx)
            cmd.Parameters.AddWithValue("@v", ventaId)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    movs.Add(Tuple.Create(Convert.ToInt64(r("insumo_id")), Convert.ToDouble(r("cantidad"))))
                End While
            End Using
        End Using
        ' A sale with no recorded movements writes nothing and returns 0.
        If movs.Count = 0 Then Return 0

        ' Any positive signo is treated as a cancellation, and zero or negative as a reactivation.
        Dim tipoMov As String = If(signo > 0, "Ajuste-Anulacion", "Ajuste-Reactivacion")
        Dim nota As String = If(signo > 0,
                                $"Reversion venta #{ventaId} anulada",
                                $"Re-aplicacion venta #{ventaId} reactivada")
        For Each m In movs
            ' m.Item2 es negativo (descuento); se usa su valor absoluto con el signo indicado.
            Dim delta As Double = Math.Abs(m.Item2) * signo
            Using cmd As New SQLiteCommand("UPDATE insumos SET inventario = inventario + @cant, updated_at = datetime('now','localtime') WHERE id = @id", conn, tx)
                cmd.Parameters.AddWithValue("@cant", delta)
                cmd.Parameters.AddWithValue("@id", m.Item1)
                cmd.ExecuteNonQuery()
            End Using
            Using insMov As New SQLiteCommand("INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, venta_id, fecha, hora, usuario_id, nota) VALUES (@insumo, @tipo, @cant, @venta, date('now','localtime'), time('now','localtime'), @usuario, @nota)", conn, tx)
                insMov.Parameters.AddWithValue("@insumo", m.Item1)
                insMov.Parameters.AddWithValue("@tipo", tipoMov)
                ' The adjustment movement records the signed delta itself, so it is positive for a
                ' cancellation and negative for a reactivation.
                insMov.Parameters.AddWithValue("@cant", delta)
                insMov.Parameters.AddWithValue("@venta", ventaId)
                insMov.Parameters.AddWithValue("@usuario", UsuarioIdActualODbNull())
                insMov.Parameters.AddWithValue("@nota", nota)
                insMov.ExecuteNonQuery()
            End Using
        Next
        Return movs.Count
    End Function

    ''' <summary>
    ''' Returns the expanded ingredients whose current stock is below the scaled requirement. Only
    ''' recipe ingredients are checked, and packaging from configuracion_empaque is not. Nothing is
    ''' written.
    ''' </summary>
    Public Function CheckInventory(productoId As Long, cantidadAVender As Double) As List(Of FlatIngredient)
        Dim ingredients = ExpandRecipe(productoId, cantidadAVender)
        Dim underStock As New List(Of FlatIngredient)

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            For Each ing In ingredients
                If ing.Inventariable Then
                    Using cmd As New SQLiteCommand("SELECT inventario FROM insumos WHERE id = @id", conn)
                        cmd.Parameters.AddWithValue("@id", ing.InsumoId)
                        Dim inv = cmd.ExecuteScalar()
                        ' A missing insumos row or a NULL inventario is never reported as under
                        ' stock. A non-positive requirement cannot be flagged as long as stock is
                        ' zero or more.
                        If inv IsNot Nothing AndAlso Not IsDBNull(inv) AndAlso CDbl(inv) < ing.CantidadTotal Then
                            underStock.Add(ing)
                        End If
                    End Using
                End If
            Next
        End Using

        Return underStock
    End Function

End Class
