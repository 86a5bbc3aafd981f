' Reads and writes the point-of-sale data in the local SQLite database: products and price levels,
' clients, payment methods, open orders for tables and for the counter, the kitchen ticket log,
' and final sales. Each public method opens its own connection from ConnString. Most methods catch
' every exception and return an empty list, Nothing, 0 or False, but the two open-order loaders
' rethrow. A cart is a list of LineaVenta: GuardarPedidoMesa and GuardarPedidoCaja store it as
' pedidos plus pedido_detalle rows, the Cargar methods read it back, and RegistrarVenta writes the
' sale, deducts recipe stock and frees the table in one transaction. Option Compare Text makes the
' file's VB = and <> string comparisons case-insensitive.
Option Compare Text

Imports System.Data.SQLite

''' <summary>
''' Servicio del POS de venta nuevo (v15) sobre la base LOCAL SQLite.
''' El POS de venta rapida v15 es LOCAL: consulta y escribe en SQLite.
''' </summary>
Public NotInheritable Class VentaV15Service

    ''' <summary>
    ''' The private constructor blocks instantiation because every member of the class is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ============================================================
    '  TIPOS
    ' ============================================================

    Public NotInheritable Class ProductoItem
        ''' <summary>
        ''' Filled only by LeerProducto, so the fields mirror the columns of the two product
        ''' queries.
        ''' </summary>
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Codigo As String
        ''' <summary>
        ''' Stays Nothing when productos.categoria_id is NULL.
        ''' </summary>
        Public Property CategoriaId As Integer?
        ''' <summary>
        ''' Precio1 is the base price. A Precio2 or Precio3 of 0, which also results from NULL or
        ''' unparseable values, means that level is not set, and PrecioNivel then falls back to
        ''' Precio1.
        ''' </summary>
        Public Property Precio1 As Decimal
        Public Property Precio2 As Decimal
        Public Property Precio3 As Decimal
    End Class

    ''' <summary>Una línea del carrito / recibo. Nivel = qué columna de precio se eligió (1/2/3).</summary>
    Public NotInheritable Class LineaVenta
        Public Property ProductoId As Integer          ' = pedido_detalle.producto_id (vinculo con impresora de seccion)
        Public Property Nombre As String
        ''' <summary>
        ''' Lines loaded from saved orders always get 1, because pedido_detalle does not store the
        ''' level and Precio already holds the unit price that was chosen.
        ''' </summary>
        Public Property Nivel As Integer = 1
        Public Property Cantidad As Decimal = 1D
        Public Property Precio As Decimal              ' precio unitario del nivel elegido
        ''' <summary>
        ''' Both save methods write this value back unchanged, so rewriting an order's detail keeps
        ''' the print mark of lines that were already sent.
        ''' </summary>
        Public Property ImpresoAt As String = ""       ' sello que registra la impresion de la comanda pendiente
        Public Property Nota As String = ""            ' nota de cocina (pedido_detalle.notas / venta_detalle.nota)
        Public ReadOnly Property Total As Decimal
            Get
                ' Banker's rounding to cents applies (Math.Round on Decimal rounds to even). For
                ' example, 3 × 1.335 = 4.005 becomes 4.00. Order and sale subtotals add up these
                ' rounded values, not the raw products.
                Return Math.Round(Cantidad * Precio, 2)
            End Get
        End Property
    End Class

    Public NotInheritable Class MetodoPago
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Tipo As String
        ''' <summary>
        ''' Lets a combo box show the method name directly, with "" for a null name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return If(Nombre, "")
        End Function
    End Class

    Public NotInheritable Class PagoVenta
        Public Property Medio As String   ' Nombre del metodo
        Public Property Monto As Decimal
    End Class

    Public NotInheritable Class ClienteItem
        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Telefono As String
        Public Property Direccion As String = ""
        Public Overrides Function ToString() As String
            ' With a phone, the text reads "Name (555 1234)". SepararNombreTelefonoConcatenado
            ' removes that suffix when a combo text is passed back as a name.
            Return If(String.IsNullOrWhiteSpace(Telefono), If(Nombre, ""), String.Format("{0} ({1})", Nombre, Telefono))
        End Function
    End Class

    ' ============================================================
    '  LECTURAS
    ' ============================================================

    Public Shared Function BuscarProductos(Optional texto As String = Nothing, Optional categoriaId As Integer? = Nothing, Optional limite As Integer = 60) As List(Of ProductoItem)
        ' Returns only active, sellable products ordered by name, at most limite rows (60 by
        ' default). If an error occurs, the list read so far is returned, which is normally empty.
        Dim res As New List(Of ProductoItem)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Dim sql As String = "SELECT id, nombre, codigo, categoria_id, precio, precio_2, precio_3 FROM productos WHERE activo = 1 AND es_vendible = 1"
                ' The text filter is added only for non-blank text. Both @t placeholders use the
                ' same parameter, so the text can match the name or the code.
                If Not String.IsNullOrWhiteSpace(texto) Then sql &= " AND (nombre LIKE @t OR codigo LIKE @t)"
                ' The category filter goes through the producto_categorias link table, not
                ' productos.categoria_id, so a product linked to several categories appears under
                ' each of them.
                If categoriaId.HasValue Then sql &= " AND id IN (SELECT producto_id FROM producto_categorias WHERE categoria_id = @cat)"
                sql &= " ORDER BY nombre LIMIT @lim"
                Using cmd As New SQLiteCommand(sql, cn)
                    ' Wrapping the trimmed text in % makes it a substring search, so "cafe" finds
                    ' "Cafe con leche". SQLite's LIKE ignores case for ASCII letters.
                    If Not String.IsNullOrWhiteSpace(texto) Then cmd.Parameters.AddWithValue("@t", "%" & texto.Trim() & "%")
                    If categoriaId.HasValue Then cmd.Parameters.AddWithValue("@cat", categoriaId.Value)
                    ' LIMIT is bound as a parameter. SQLite treats a negative limit as no limit.
                    cmd.Parameters.AddWithValue("@lim", limite)
                    Using r = cmd.ExecuteReader()
                        ' Each row becomes an item through LeerProducto, which reads columns by
                        ' the names selected above.
                        While r.Read() : res.Add(LeerProducto(r)) : End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' lista vacia
        End Try
        Return res
    End Function

    Public Shared Function BuscarPorCodigo(codigo As String) As ProductoItem
        ' A blank code returns Nothing without opening the database.
        If String.IsNullOrWhiteSpace(codigo) Then Return Nothing
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' The trimmed code must match exactly. Only the first matching row counts, and
                ' inactive or non-sellable products give Nothing.
                Using cmd As New SQLiteCommand("SELECT id, nombre, codigo, categoria_id, precio, precio_2, precio_3 FROM productos WHERE activo = 1 AND es_vendible = 1 AND codigo = @c LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@c", codigo.Trim())
                    Using r = cmd.ExecuteReader()
                        ' Returning inside the Using blocks still disposes the reader, the command
                        ' and the connection.
                        If r.Read() Then Return LeerProducto(r)
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        ' A code that is not found and a database error both give Nothing, so callers cannot tell
        ' them apart.
        Return Nothing
    End Function

    ''' <summary>Impresora de enrutamiento por producto (el detalle guarda producto_id). producto_id -> nombre de impresora ("" = sin).</summary>
    Public Shared Function ResolverImpresorasPorProducto(productoIds As IEnumerable(Of Integer)) As Dictionary(Of Integer, String)
        ' Maps product id to the printer of its section. Ids not found in productos are left out
        ' of the map.
        Dim mapa As New Dictionary(Of Integer, String)
        Try
            ' The null-conditional turns a null input into Nothing, which returns the empty map.
            ' Ids of 0 or below and duplicates are dropped, so {5, 5, 0, 7} queries only 5 and 7.
            Dim ids As List(Of Integer) = productoIds?.Where(Function(i) i > 0).Distinct().ToList()
            If ids Is Nothing OrElse ids.Count = 0 Then Return mapa
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' The IN list is built from Integer values, so its text is only digits and commas.
                Dim listaIds As String = String.Join(",", ids)
                ' The LEFT JOIN keeps every product. A product with no seccion_id, or whose
                ' category's rol is not 'seccion' in any letter case, maps to "" instead of being
                ' dropped.
                Using cmd As New SQLiteCommand("SELECT p.id, COALESCE(c.impresora,'') AS impresora" &
                                               " FROM productos p" &
                                               " LEFT JOIN categorias c ON c.id = p.seccion_id AND lower(COALESCE(c.rol,'')) = 'seccion'" &
                                               " WHERE p.id IN (" & listaIds & ")", cn)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            ' If an id repeats, the last row wins. The printer name is trimmed.
                            mapa(Convert.ToInt32(r("id"))) = Convert.ToString(r("impresora")).Trim()
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return mapa
    End Function

    Public Shared Function ListarCategorias() As List(Of CategoriaItem)
        ' Delegates to the repository and asks only for the categories with role Categoria, not
        ' the section categories that printer routing uses.
        Return CategoriasLocalRepository.ListarPorRol(CategoriaRol.Categoria)
    End Function

    ''' <summary>Precio del nivel pedido; si el producto no tiene ese nivel (0), cae al 1.</summary>
    Public Shared Function PrecioNivel(p As ProductoItem, nivel As Integer) As Decimal
        ' A null product is priced at 0.
        If p Is Nothing Then Return 0D
        ' Example with Precio1 10, Precio2 0 and Precio3 12: level 2 gives 10, level 3 gives 12,
        ' and level 1 or any other number (0, 4) gives 10. Only a price greater than 0 counts as
        ' set.
        Select Case nivel
            Case 2 : Return If(p.Precio2 > 0D, p.Precio2, p.Precio1)
            Case 3 : Return If(p.Precio3 > 0D, p.Precio3, p.Precio1)
            Case Else : Return p.Precio1
        End Select
    End Function

    ''' <summary>Cuantos niveles de precio se habilitan (Cantidad_Precios de la configuracion, de 1 a 3; 1 por defecto).</summary>
    Public Shared Function NivelesHabilitados() As Integer
        Try
            ' The first source applies when Mod_PreciosMultiples equals "True" in any case and
            ' Mod_CantidadPrecios parses as an integer. That value is clamped to 1..3, so "5"
            ' gives 3 and "0" gives 1. If the count does not parse, the code falls through to the
            ' table below.
            Dim n As Integer
            ' Con los precios multiples de V1.5 activos manda Mod_CantidadPrecios, como en FrmProductosV15.
            If String.Equals(ConfigurationService.Instance.GetConfigValue("Mod_PreciosMultiples", "False"), "True", StringComparison.OrdinalIgnoreCase) AndAlso
               Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_CantidadPrecios", "1"), n) Then Return Math.Max(1, Math.Min(3, n))
            ' The second source is Cantidad_Precios in the first row of the global configuration
            ' table. Here an out-of-range value is not clamped: 5 is ignored and the result is the
            ' default 1.
            If Variables_Generales.Tabla_Configuracion IsNot Nothing AndAlso
               Variables_Generales.Tabla_Configuracion.Rows.Count > 0 AndAlso
               Integer.TryParse(Variables_Generales.Tabla_Configuracion.Rows(0)("Cantidad_Precios").ToString(), n) Then
                If n >= 1 AndAlso n <= 3 Then Return n
            End If
        Catch ex As Exception
        End Try
        ' Also reached on any exception, for example a missing Cantidad_Precios column.
        Return 1
    End Function

    Public Shared Function ListarMetodosPago() As List(Of MetodoPago)
        Dim res As New List(Of MetodoPago)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Active methods are sorted by type group: efectivo, transferencia, credito,
                ' multiple, then any other type. Within each group they are sorted by name. The
                ' type is kept as text for callers.
                Using cmd As New SQLiteCommand("SELECT id, nombre, tipo FROM metodos_pago WHERE activo = 1 ORDER BY CASE tipo WHEN 'efectivo' THEN 0 WHEN 'transferencia' THEN 1 WHEN 'credito' THEN 2 WHEN 'multiple' THEN 3 ELSE 4 END, nombre", cn)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            res.Add(New MetodoPago() With {.Id = Convert.ToInt32(r("id")), .Nombre = Convert.ToString(r("nombre")), .Tipo = Convert.ToString(r("tipo"))})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return res
    End Function

    ''' <summary>Stock disponible? Nothing = se deja vender sin chequeo (sin inventario / inventario_directo=0).</summary>
    Public Shared Function StockDisponibleParaVenta(productoId As Integer, cantidadRequerida As Decimal) As Boolean?
        ' The result has three states. Nothing means no check, True means enough stock, and False
        ' means not enough. Nothing also covers an unknown product and any database error.
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand("SELECT COALESCE(inventario,0), COALESCE(inventario_directo,0) FROM productos WHERE id=@id", cn)
                    cmd.Parameters.AddWithValue("@id", productoId)
                    Using r = cmd.ExecuteReader()
                        ' An unknown product id means the sale is allowed without a check.
                        If Not r.Read() Then Return Nothing
                        ' inventario_directo of 0, or NULL through the COALESCE, turns off the
                        ' check for this product.
                        If Convert.ToInt32(r(1)) = 0 Then Return Nothing
                        ' Example with inventario 2: requesting 2 gives True and requesting 3
                        ' gives False. A NULL inventory counts as 0.
                        Return Convert.ToDecimal(r(0)) >= cantidadRequerida
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Separa el "(telefono)" que ClienteItem.ToString concatena al nombre del combo.
    Friend Shared Function SepararNombreTelefonoConcatenado(texto As String, ByRef telefono As String) As String
        ' The phone out-parameter is reset first, so it is "" on every path that returns the text
        ' unchanged.
        telefono = ""
        Dim limpio As String = If(texto, "").Trim()
        ' Only text ending in ")" can carry a phone suffix. Anything else is returned trimmed.
        If limpio.Length = 0 OrElse Not limpio.EndsWith(")") Then Return limpio
        Dim idx As Integer = limpio.LastIndexOf("("c)
        ' idx of -1 means there is no "(". idx of 0 means the text is only a parenthesis, with no
        ' name in front. Both return the text as is.
        If idx <= 0 Then Return limpio
        ' Takes the characters between the last "(" and the final ")". For "Name (555-1234)", tel
        ' becomes "555-1234".
        Dim tel As String = limpio.Substring(idx + 1, limpio.Length - idx - 2).Trim()
        If tel.Length = 0 Then Return limpio
        Dim parteDigitos As Integer = tel.Count(Function(ch As Char) Char.IsDigit(ch))
        Dim todosValidos As Boolean = tel.All(Function(ch As Char) Char.IsDigit(ch) OrElse ch = " "c OrElse ch = "-"c OrElse ch = "+"c)
        ' A suffix needs at least 7 digits and may contain only digits, spaces, "-" and "+". So
        ' "Pan (2)" and "Mesa (VIP)" stay whole, while "Name (555-1234)" returns "Name" with phone
        ' "555-1234".
        If parteDigitos < 7 OrElse Not todosValidos Then Return limpio
        telefono = tel
        Return limpio.Substring(0, idx).Trim()
    End Function

    Public Shared Function BuscarClientePorTelefono(telefono As String) As ClienteItem
        ' Matches the trimmed input against the trimmed stored phone, so "5551234" does not find
        ' "555 1234". Only active clients count (a NULL activo counts as active), and only the
        ' first match is returned.
        If String.IsNullOrWhiteSpace(telefono) Then Return Nothing
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand("SELECT id, COALESCE(nombre,''), COALESCE(telefono,''), COALESCE(direccion,'') FROM clientes WHERE TRIM(COALESCE(telefono,'')) = @t AND COALESCE(activo,1) = 1 LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@t", telefono.Trim())
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then Return New ClienteItem() With {.Id = Convert.ToInt32(r(0)), .Nombre = Convert.ToString(r(1)), .Telefono = Convert.ToString(r(2)), .Direccion = Convert.ToString(r(3))}
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function BuscarClientePorId(clienteId As Integer) As ClienteItem
        ' Ids of 0 or below return Nothing at once. The query has no activo filter, so inactive
        ' clients are found by id.
        If clienteId <= 0 Then Return Nothing
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand("SELECT id, COALESCE(nombre,''), COALESCE(telefono,''), COALESCE(direccion,'') FROM clientes WHERE id = @id LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@id", clienteId)
                    Using r = cmd.ExecuteReader()
                        If r.Read() Then Return New ClienteItem() With {.Id = Convert.ToInt32(r(0)), .Nombre = Convert.ToString(r(1)), .Telefono = Convert.ToString(r(2)), .Direccion = Convert.ToString(r(3))}
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function ListarClientes() As List(Of ClienteItem)
        ' Only active clients with a non-blank name are listed, sorted by name. Errors give the
        ' list read so far.
        Dim res As New List(Of ClienteItem)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Orden alfabetico por nombre (solo clientes activos con nombre).
                Using cmd As New SQLiteCommand("SELECT id, COALESCE(nombre,'') AS nombre, COALESCE(telefono,'') AS telefono FROM clientes WHERE COALESCE(activo,1) = 1 AND TRIM(COALESCE(nombre,'')) <> '' ORDER BY nombre", cn)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            ' The address is not selected, so Direccion keeps its default "" in
                            ' these items. BuscarClientePorId returns the full record.
                            res.Add(New ClienteItem() With {.Id = Convert.ToInt32(r("id")), .Nombre = Convert.ToString(r("nombre")), .Telefono = Convert.ToString(r("telefono"))})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return res
    End Function

    ''' <summary>Captura rapida de cliente: reusa un cliente existente por telefono (o por nombre) y rellena los datos vacios; crea uno nuevo si no existe. Devuelve el id (0 si datos minimos ausentes).</summary>
    Public Shared Function CapturaRapidaCliente(nombre As String, telefono As String, direccion As String) As Integer
        ' A phone of at least 5 characters after trimming is required. Otherwise the method
        ' returns 0 before touching the database.
        Dim tel As String = If(telefono, "").Trim()
        If tel.Length < 5 Then Return 0
        Dim telSplit As String = ""
        ' A "(phone)" suffix is removed from the name. The phone split off here is discarded, and
        ' the phone argument is used instead.
        Dim nombreLimpio As String = SepararNombreTelefonoConcatenado(nombre, telSplit)
        Dim dir As String = If(direccion, "").Trim()
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Dim id As Integer = 0
                ' The lookup runs in two steps: first an active client with the same trimmed
                ' phone, then, only if none was found and a name was given, an active client with
                ' the same name.
                Using cmd As New SQLiteCommand("SELECT id FROM clientes WHERE TRIM(COALESCE(telefono,'')) = @t AND COALESCE(activo,1) = 1 LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@t", tel)
                    Dim esc = cmd.ExecuteScalar()
                    If esc IsNot Nothing AndAlso esc IsNot DBNull.Value Then id = Convert.ToInt32(esc)
                End Using
                ' Both sides go through SQLite lower(), which folds only ASCII letters, so names
                ' that differ only in the case of accented capitals may not match.
                If id = 0 AndAlso nombreLimpio <> "" Then
                    Using cmd2 As New SQLiteCommand("SELECT id FROM clientes WHERE lower(TRIM(COALESCE(nombre,''))) = lower(@n) AND COALESCE(activo,1) = 1 LIMIT 1", cn)
                        cmd2.Parameters.AddWithValue("@n", nombreLimpio)
                        Dim esc2 = cmd2.ExecuteScalar()
                        If esc2 IsNot Nothing AndAlso esc2 IsNot DBNull.Value Then id = Convert.ToInt32(esc2)
                    End Using
                End If
                If id > 0 Then
                    ' actualizar: solo rellena lo vacio. El nombre solo si estaba vacio o era el
                    ' placeholder "Cliente <tel>" de un alta anterior minima.
                    Using cmd3 As New SQLiteCommand("UPDATE clientes SET nombre    = CASE WHEN @n <> '' AND (TRIM(COALESCE(nombre,'')) = '' OR nombre = 'Cliente ' || @t) THEN @n ELSE nombre END, telefono  = CASE WHEN TRIM(COALESCE(telefono,''))  = '' THEN @t   ELSE telefono  END, direccion = CASE WHEN TRIM(COALESCE(direccion,'')) = '' THEN @d   ELSE direccion END WHERE id = @id", cn)
                        cmd3.Parameters.AddWithValue("@n", nombreLimpio)
                        cmd3.Parameters.AddWithValue("@t", tel)
                        cmd3.Parameters.AddWithValue("@d", dir)
                        cmd3.Parameters.AddWithValue("@id", id)
                        cmd3.ExecuteNonQuery()
                    End Using
                    Return id
                End If
                ' crear cliente nuevo
                Using cmd4 As New SQLiteCommand("INSERT INTO clientes (nombre, telefono, direccion, activo) VALUES (@n, @t, @d, 1)", cn)
                    ' Without a name, the client is created as "Cliente " plus the phone. This is
                    ' exactly the placeholder that the update above may replace later.
                    cmd4.Parameters.AddWithValue("@n", If(nombreLimpio <> "", nombreLimpio, "Cliente " & tel))
                    cmd4.Parameters.AddWithValue("@t", tel)
                    cmd4.Parameters.AddWithValue("@d", dir)
                    cmd4.ExecuteNonQuery()
                End Using
                ' last_insert_rowid on the same connection returns the id of the row just
                ' inserted.
                Using cmd5 As New SQLiteCommand("SELECT last_insert_rowid()", cn)
                    Return Convert.ToInt32(cmd5.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            ' A database error gives 0, the same value as missing data.
            Return 0
        End Try
    End Function

    Public Shared Function ListarTelefonosClientes() As List(Of String)
        Dim res As New List(Of String)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Returns distinct trimmed phones of active clients, sorted as text, so "10…"
                ' comes before "9…".
                Using cmd As New SQLiteCommand("SELECT DISTINCT TRIM(telefono) FROM clientes WHERE TRIM(COALESCE(telefono,'')) <> '' AND COALESCE(activo,1) = 1 ORDER BY 1", cn)
                    Using r = cmd.ExecuteReader()
                        While r.Read() : res.Add(Convert.ToString(r(0))) : End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return res
    End Function

    Public Shared Function CrearClienteRapido(nombre As String, telefono As String) As Integer
        ' Unlike CapturaRapidaCliente, the name is required, the phone is optional, no address is
        ' stored, and an existing match is returned without updating it.
        If String.IsNullOrWhiteSpace(nombre) Then Return 0
        Dim telSplit As String = ""
        nombre = SepararNombreTelefonoConcatenado(nombre, telSplit)
        ' When the phone argument is blank, the phone taken from the name's suffix is used. "Name
        ' (555 1234)" with no phone gives the name "Name" and the phone "555 1234".
        If String.IsNullOrWhiteSpace(telefono) AndAlso Not String.IsNullOrWhiteSpace(telSplit) Then telefono = telSplit
        If String.IsNullOrWhiteSpace(nombre) Then Return 0
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                If Not String.IsNullOrWhiteSpace(telefono) Then
                    ' A phone match comes first and returns the existing id immediately.
                    Using cmd As New SQLiteCommand("SELECT id FROM clientes WHERE TRIM(COALESCE(telefono,'')) = TRIM(@t) AND TRIM(COALESCE(telefono,'')) <> '' AND COALESCE(activo,1) = 1 LIMIT 1", cn)
                        cmd.Parameters.AddWithValue("@t", telefono.Trim())
                        Dim esc = cmd.ExecuteScalar()
                        If esc IsNot Nothing AndAlso esc IsNot DBNull.Value Then Return Convert.ToInt32(esc)
                    End Using
                End If
                ' The name match trims and lowercases both sides, so a different letter case or
                ' padding still finds the client.
                Using cmd2 As New SQLiteCommand("SELECT id FROM clientes WHERE lower(TRIM(COALESCE(nombre,''))) = lower(TRIM(@n)) AND COALESCE(activo,1) = 1 LIMIT 1", cn)
                    cmd2.Parameters.AddWithValue("@n", nombre)
                    Dim esc2 = cmd2.ExecuteScalar()
                    If esc2 IsNot Nothing AndAlso esc2 IsNot DBNull.Value Then Return Convert.ToInt32(esc2)
                End Using
                ' The name is stored trimmed. A missing phone is stored as "" rather than NULL.
                Using cmd3 As New SQLiteCommand("INSERT INTO clientes (nombre, telefono, activo) VALUES (TRIM(@n), @t, 1)", cn)
                    cmd3.Parameters.AddWithValue("@n", nombre)
                    cmd3.Parameters.AddWithValue("@t", If(String.IsNullOrWhiteSpace(telefono), "", telefono.Trim()))
                    cmd3.ExecuteNonQuery()
                End Using
                Using cmd4 As New SQLiteCommand("SELECT last_insert_rowid()", cn)
                    Return Convert.ToInt32(cmd4.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function CargarPedidoDeMesa(mesaNumero As Integer, ByRef tipoServicio As String) As List(Of LineaVenta)
        ' Reads the detail of the order linked to the table through salon_mesas.pedido_id. A table
        ' with no linked order gives an empty list with tipoServicio "".
        Dim res As New List(Of LineaVenta)
        tipoServicio = ""
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' This inner Try ignores a failure while reading tipo_servicio, which then stays
                ' "", and the lines are still loaded.
                Try
                    Using cmd As New SQLiteCommand("SELECT COALESCE(p.tipo_servicio,'') FROM salon_mesas m JOIN pedidos p ON p.id = m.pedido_id WHERE m.numero = @n LIMIT 1", cn)
                        cmd.Parameters.AddWithValue("@n", mesaNumero)
                        Dim esc = cmd.ExecuteScalar()
                        If esc IsNot Nothing AndAlso Not IsDBNull(esc) Then tipoServicio = Convert.ToString(esc)
                    End Using
                Catch
                End Try
                ' Lines come back in detail-id order, which is cart order because the save methods
                ' rewrite the whole detail. Precio is the stored unit price, not a fresh lookup of
                ' the product.
                Using cmd As New SQLiteCommand("SELECT d.producto_id, d.nombre_producto, d.cantidad, d.precio, COALESCE(d.impreso_at,'') AS impreso_at, COALESCE(d.notas,'') AS notas FROM salon_mesas m JOIN pedido_detalle d ON d.pedido_id = m.pedido_id WHERE m.numero = @n AND m.pedido_id IS NOT NULL ORDER BY d.id", cn)
                    cmd.Parameters.AddWithValue("@n", mesaNumero)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            ' A NULL producto_id becomes 0, mirroring the save methods, which
                            ' store NULL for ids of 0 or below.
                            res.Add(New LineaVenta() With {
                                .ProductoId = If(IsDBNull(r("producto_id")), 0, Convert.ToInt32(r("producto_id"))),
                                .Nombre = Convert.ToString(r("nombre_producto")),
                                .Cantidad = Convert.ToDecimal(r("cantidad")),
                                .Precio = Convert.ToDecimal(r("precio")),
                                .Nivel = 1,
                                .ImpresoAt = Convert.ToString(r("impreso_at")),
                                .Nota = Convert.ToString(r("notas"))
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' The exception is rethrown so the caller sees database errors and a missing SQLite
            ' service, unlike most methods in this class.
            Throw
        End Try
        Return res
    End Function

    Public Shared Function GuardarPedidoCaja(lineas As List(Of LineaVenta), nota As String, tipoServicio As String) As Boolean
        ' An empty cart writes nothing and returns False. A counter order is a pedidos row with
        ' mesa_numero NULL, origen 'pos' and estado 'abierto'.
        If lineas Is Nothing OrElse lineas.Count = 0 Then Return False
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Header and detail change in one transaction. If anything throws before Commit,
                ' disposing the uncommitted transaction rolls it back.
                Using tx = cn.BeginTransaction()
                    Dim pid As Integer = 0
                    ' The newest open counter order is reused. Older open counter orders are not
                    ' touched here, although CerrarPedidoCaja closes all of them.
                    Using cmd As New SQLiteCommand("SELECT id FROM pedidos WHERE mesa_numero IS NULL AND origen='pos' AND estado='abierto' ORDER BY id DESC LIMIT 1", cn, tx)
                        Dim esc = cmd.ExecuteScalar()
                        If esc IsNot Nothing AndAlso Not IsDBNull(esc) Then pid = Convert.ToInt32(esc)
                    End Using
                    Dim sub_ As Decimal = 0D
                    ' Subtotal and total are both the sum of the rounded line totals, with no tip
                    ' at this stage. Lines of 2 × 3.50 and 1 × 4.25 store 11.25 in both fields.
                    For Each ln In lineas : sub_ += ln.Total : Next
                    ' A new order gets today's local date and time, plus abierta_at.
                    If pid = 0 Then
                        Using cmd As New SQLiteCommand("INSERT INTO pedidos (mesa_numero, fecha, hora, estado, notas, origen, subtotal, total, abierta_at, tipo_servicio) VALUES (NULL, date('now','localtime'), time('now','localtime'), 'abierto', @nota, 'pos', @sub, @tot, datetime('now','localtime'), @srv)", cn, tx)
                            cmd.Parameters.AddWithValue("@nota", If(nota, ""))
                            cmd.Parameters.AddWithValue("@sub", sub_)
                            cmd.Parameters.AddWithValue("@tot", sub_)
                            cmd.Parameters.AddWithValue("@srv", If(tipoServicio, ""))
                            cmd.ExecuteNonQuery()
                        End Using
                        Using cmd As New SQLiteCommand("SELECT last_insert_rowid()", cn, tx)
                            pid = Convert.ToInt32(cmd.ExecuteScalar())
                        End Using
                    Else
                        ' An existing header is overwritten, including notas and tipo_servicio,
                        ' even when the new values are "".
                        Using cmd As New SQLiteCommand("UPDATE pedidos SET subtotal=@sub, total=@tot, notas=@nota, tipo_servicio=@srv, updated_at=datetime('now','localtime') WHERE id=@p", cn, tx)
                            cmd.Parameters.AddWithValue("@sub", sub_)
                            cmd.Parameters.AddWithValue("@tot", sub_)
                            cmd.Parameters.AddWithValue("@nota", If(nota, ""))
                            cmd.Parameters.AddWithValue("@srv", If(tipoServicio, ""))
                            cmd.Parameters.AddWithValue("@p", pid)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' The old detail is deleted and rebuilt from the cart, so lines removed
                        ' from the cart disappear. Print marks survive only through each line's
                        ' ImpresoAt.
                        Using cmd As New SQLiteCommand("DELETE FROM pedido_detalle WHERE pedido_id=@p", cn, tx)
                            cmd.Parameters.AddWithValue("@p", pid)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                    ' Every line is inserted with estado_linea 'nueva' and the current time, so
                    ' any earlier per-line state and time are reset on each save.
                    For Each ln In lineas
                        Using cmd As New SQLiteCommand("INSERT INTO pedido_detalle (pedido_id, producto_id, nombre_producto, cantidad, precio, estado_linea, hora, impreso_at, notas) VALUES (@p, @pid, @nom, @cant, @pre, 'nueva', time('now','localtime'), @imp, @nota)", cn, tx)
                            cmd.Parameters.AddWithValue("@p", pid)
                            ' Product ids of 0 or below are stored as NULL.
                            cmd.Parameters.AddWithValue("@pid", If(ln.ProductoId > 0, CType(ln.ProductoId, Object), DBNull.Value))
                            cmd.Parameters.AddWithValue("@nom", If(ln.Nombre, ""))
                            cmd.Parameters.AddWithValue("@cant", ln.Cantidad)
                            cmd.Parameters.AddWithValue("@pre", ln.Precio)
                            cmd.Parameters.AddWithValue("@imp", If(ln.ImpresoAt, ""))
                            cmd.Parameters.AddWithValue("@nota", If(ln.Nota, ""))
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    tx.Commit()
                    Return True
                End Using
            End Using
        Catch ex As Exception
            ' Any error returns False, and the transaction leaves no partial write.
            Return False
        End Try
    End Function

    Public Shared Function CargarPedidoCajaAbierto(ByRef tipoServicio As String) As List(Of LineaVenta)
        Dim res As New List(Of LineaVenta)
        tipoServicio = ""
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Dim pid As Integer = 0
                ' Uses the same selection as GuardarPedidoCaja, so this reads the order that a
                ' save would update.
                Using cmd As New SQLiteCommand("SELECT id, COALESCE(tipo_servicio,'') FROM pedidos WHERE mesa_numero IS NULL AND origen='pos' AND estado='abierto' ORDER BY id DESC LIMIT 1", cn)
                    Using r = cmd.ExecuteReader()
                        ' In a single-line If, both statements after the colon belong to Then, so
                        ' the id and the service type are set only when a row exists.
                        If r.Read() Then pid = Convert.ToInt32(r(0)) : tipoServicio = Convert.ToString(r(1))
                    End Using
                End Using
                ' With no open counter order, the result is an empty list and tipoServicio "".
                If pid = 0 Then Return res
                Using cmd As New SQLiteCommand("SELECT producto_id, nombre_producto, cantidad, precio, COALESCE(impreso_at,'') AS impreso_at, COALESCE(notas,'') AS notas FROM pedido_detalle WHERE pedido_id = @p ORDER BY id", cn)
                    cmd.Parameters.AddWithValue("@p", pid)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            res.Add(New LineaVenta() With {
                                .ProductoId = If(IsDBNull(r("producto_id")), 0, Convert.ToInt32(r("producto_id"))),
                                .Nombre = Convert.ToString(r("nombre_producto")),
                                .Cantidad = Convert.ToDecimal(r("cantidad")),
                                .Precio = Convert.ToDecimal(r("precio")),
                                .Nivel = 1,
                                .ImpresoAt = Convert.ToString(r("impreso_at")),
                                .Nota = Convert.ToString(r("notas"))
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Rethrown so callers can tell a failed load from an empty order.
            Throw
        End Try
        Return res
    End Function

    Public Shared Function CerrarPedidoCaja(estadoFinal As String) As Boolean
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Closes every open counter order, not just the newest one. A blank estadoFinal
                ' stores "cobrado".
                Using cmd As New SQLiteCommand("UPDATE pedidos SET estado=@e, updated_at=datetime('now','localtime') WHERE mesa_numero IS NULL AND origen='pos' AND estado='abierto'", cn)
                    cmd.Parameters.AddWithValue("@e", If(String.IsNullOrWhiteSpace(estadoFinal), "cobrado", estadoFinal))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' True means the statement ran. It is returned even when no open order existed.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function GuardarPedidoMesa(mesaNumero As Integer, lineas As List(Of LineaVenta), nota As String, Optional tipoServicio As String = "") As Boolean
        ' An empty cart returns False. The existing order is found through salon_mesas.pedido_id,
        ' not through pedidos.mesa_numero.
        If lineas Is Nothing OrElse lineas.Count = 0 Then Return False
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using tx = cn.BeginTransaction()
                    Dim pid As Integer = 0
                    Using cmd As New SQLiteCommand("SELECT pedido_id FROM salon_mesas WHERE numero = @n AND pedido_id IS NOT NULL", cn, tx)
                        cmd.Parameters.AddWithValue("@n", mesaNumero)
                        Dim esc = cmd.ExecuteScalar()
                        If esc IsNot Nothing AndAlso Not IsDBNull(esc) Then pid = Convert.ToInt32(esc)
                    End Using
                    Dim sub_ As Decimal = 0D
                    For Each ln In lineas : sub_ += ln.Total : Next
                    If pid = 0 Then
                        ' A new table order also stores mesa_numero on the pedidos row. The rest
                        ' follows the counter save.
                        Using cmd As New SQLiteCommand("INSERT INTO pedidos (mesa_numero, fecha, hora, estado, notas, origen, subtotal, total, abierta_at, tipo_servicio) VALUES (@n, date('now','localtime'), time('now','localtime'), 'abierto', @nota, 'pos', @sub, @tot, datetime('now','localtime'), @srv)", cn, tx)
                            cmd.Parameters.AddWithValue("@n", mesaNumero)
                            cmd.Parameters.AddWithValue("@nota", If(nota, ""))
                            cmd.Parameters.AddWithValue("@sub", sub_)
                            cmd.Parameters.AddWithValue("@tot", sub_)
                            cmd.Parameters.AddWithValue("@srv", If(tipoServicio, ""))
                            cmd.ExecuteNonQuery()
                        End Using
                        Using cmd As New SQLiteCommand("SELECT last_insert_rowid()", cn, tx)
                            pid = Convert.ToInt32(cmd.ExecuteScalar())
                        End Using
                    Else
                        Using cmd As New SQLiteCommand("UPDATE pedidos SET subtotal=@sub, total=@tot, notas=@nota, tipo_servicio=@srv, updated_at=datetime('now','localtime') WHERE id=@p", cn, tx)
                            cmd.Parameters.AddWithValue("@sub", sub_)
                            cmd.Parameters.AddWithValue("@tot", sub_)
                            cmd.Parameters.AddWithValue("@nota", If(nota, ""))
                            cmd.Parameters.AddWithValue("@srv", If(tipoServicio, ""))
                            cmd.Parameters.AddWithValue("@p", pid)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' reemplazar el detalle con lo que hay en el carrito
                        Using cmd As New SQLiteCommand("DELETE FROM pedido_detalle WHERE pedido_id=@p", cn, tx)
                            cmd.Parameters.AddWithValue("@p", pid)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                    For Each ln In lineas
                        Using cmd As New SQLiteCommand("INSERT INTO pedido_detalle (pedido_id, producto_id, nombre_producto, cantidad, precio, estado_linea, hora, impreso_at, notas) VALUES (@p, @pid, @nom, @cant, @pre, 'nueva', time('now','localtime'), @imp, @nota)", cn, tx)
                            cmd.Parameters.AddWithValue("@p", pid)
                            cmd.Parameters.AddWithValue("@pid", If(ln.ProductoId > 0, CType(ln.ProductoId, Object), DBNull.Value))
                            cmd.Parameters.AddWithValue("@nom", If(ln.Nombre, ""))
                            cmd.Parameters.AddWithValue("@cant", ln.Cantidad)
                            cmd.Parameters.AddWithValue("@pre", ln.Precio)
                            cmd.Parameters.AddWithValue("@imp", If(ln.ImpresoAt, ""))
                            cmd.Parameters.AddWithValue("@nota", If(ln.Nota, ""))
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    ' Marks the table as occupied and links it to the order. abierta_at is kept if
                    ' already set, and any reservation is cleared. The WHERE requires activo = 1,
                    ' so an inactive or unknown table number changes no row here.
                    Using cmd As New SQLiteCommand("UPDATE salon_mesas SET estado='ocupada', pedido_id=@p, abierta_at=COALESCE(abierta_at, datetime('now','localtime')), reserva_hora=NULL, reserva_nombre=NULL, updated_at=datetime('now','localtime') WHERE numero=@n AND activo=1", cn, tx)
                        cmd.Parameters.AddWithValue("@p", pid)
                        cmd.Parameters.AddWithValue("@n", mesaNumero)
                        cmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                    Return True
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Inserta una fila en comanda_log cada vez que se envia un pedido a cocina.
    ''' Guarda las lineas como JSON para que se puedan reimprimir. Retorna el id creado;
    ''' 0 si no se pudo crear (best-effort: no rompe el flujo del POS).</summary>
    Public Shared Function RegistrarComandaLog(lineas As List(Of LineaVenta), totalEstimado As Decimal, usuarioId As Integer?, mesaNumero As Integer?, tipo As String, esAdicion As Boolean) As Long
        ' An empty list returns 0 without writing. Logging is best-effort, so every failure
        ' returns 0 instead of throwing.
        If lineas Is Nothing OrElse lineas.Count = 0 Then Return 0L
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Each row starts as 'abierta'. VincularComandaLogsAVenta moves it to 'cobrada'
                ' and EliminarComandaLogsAbiertas moves it to 'eliminada'.
                Using cmd As New SQLiteCommand("INSERT INTO comanda_log (estampa, lineas_json, total_estimado, usuario_id, mesa_numero, tipo, es_adicion, estado) VALUES (datetime('now','localtime'), @json, @tot, @usr, @mesa, @tipo, @adic, 'abierta')", cn)
                    cmd.Parameters.AddWithValue("@json", LineasAJson(lineas))
                    cmd.Parameters.AddWithValue("@tot", totalEstimado)
                    ' A user id that is missing or 0 or below is stored as NULL.
                    cmd.Parameters.AddWithValue("@usr", If(usuarioId.HasValue AndAlso usuarioId.Value > 0, CType(usuarioId.Value, Object), DBNull.Value))
                    ' Counter tickets pass no table and get a NULL mesa_numero.
                    cmd.Parameters.AddWithValue("@mesa", If(mesaNumero.HasValue, CType(mesaNumero.Value, Object), DBNull.Value))
                    cmd.Parameters.AddWithValue("@tipo", If(tipo, ""))
                    ' The flag is stored as 1 or 0.
                    cmd.Parameters.AddWithValue("@adic", If(esAdicion, 1, 0))
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd2 As New SQLiteCommand("SELECT last_insert_rowid()", cn)
                    ' The new row id is returned as Int64, matching the Long return type.
                    Return Convert.ToInt64(cmd2.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Return 0L
        End Try
    End Function

    ''' <summary>Marca como "cobrada" (con su venta) las comandas abiertas que coinciden
    ''' con las ids indicadas o con la mesa.</summary>
    Public Shared Sub VincularComandaLogsAVenta(ventaId As Integer, mesaNumero As Integer?, ids As List(Of Long))
        ' A sale id of 0 or below does nothing.
        If ventaId <= 0 Then Return
        Try
            ' Without ids and without a table there is no filter, and the method returns without
            ' marking anything.
            Dim filtro As String = ArmarFiltroLogsAbiertos(mesaNumero, ids)
            If filtro Is Nothing Then Return
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' Only rows still 'abierta' change, so rows already deleted or charged keep their
                ' state and sale.
                Using cmd As New SQLiteCommand("UPDATE comanda_log SET venta_id = @v, estado = 'cobrada' WHERE estado = 'abierta' AND (" & filtro & ")", cn)
                    cmd.Parameters.AddWithValue("@v", ventaId)
                    ' @mesa is bound exactly when ArmarFiltroLogsAbiertos added "mesa_numero =
                    ' @mesa", that is, when a table number was given.
                    If mesaNumero.HasValue Then cmd.Parameters.AddWithValue("@mesa", mesaNumero.Value)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Borra (logicamente, con motivo y usuario) las comandas abiertas que coinciden
    ''' con las ids indicadas o con la mesa.</summary>
    Public Shared Sub EliminarComandaLogsAbiertas(mesaNumero As Integer?, ids As List(Of Long), motivo As String, usuarioId As Integer?)
        Try
            Dim filtro As String = ArmarFiltroLogsAbiertos(mesaNumero, ids)
            If filtro Is Nothing Then Return
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' This is a soft delete. Rows stay in comanda_log with the reason, the user (NULL
                ' when 0 or below or missing) and the time.
                Using cmd As New SQLiteCommand("UPDATE comanda_log SET estado = 'eliminada', eliminado_motivo = @mot, eliminado_usuario_id = @usr, eliminado_at = datetime('now','localtime') WHERE estado = 'abierta' AND (" & filtro & ")", cn)
                    cmd.Parameters.AddWithValue("@mot", If(motivo, ""))
                    cmd.Parameters.AddWithValue("@usr", If(usuarioId.HasValue AndAlso usuarioId.Value > 0, CType(usuarioId.Value, Object), DBNull.Value))
                    If mesaNumero.HasValue Then cmd.Parameters.AddWithValue("@mesa", mesaNumero.Value)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Arma la clausula WHERE que restringe los updates del log: por id exacto
    ''' (ids positivos) y/o por numero de mesa, unidos con OR. Nothing si no hay filtro.</summary>
    Private Shared Function ArmarFiltroLogsAbiertos(mesaNumero As Integer?, ids As List(Of Long)) As String
        Dim partes As New List(Of String)
        ' Example: ids {12, 15} and table 4 give "id IN (12,15) OR mesa_numero = @mesa". If every
        ' id is 0 or below, the list is empty. SQLite accepts "id IN ()" and it matches nothing.
        If ids IsNot Nothing AndAlso ids.Count > 0 Then
            partes.Add("id IN (" & String.Join(",", ids.Where(Function(i) i > 0)) & ")")
        End If
        If mesaNumero.HasValue Then
            ' filtro por mesa
            partes.Add("mesa_numero = @mesa")
        End If
        ' Nothing tells the callers to skip the UPDATE completely.
        If partes.Count = 0 Then Return Nothing
        ' OR selects the union: every open row of the table plus the listed ids, even ids logged
        ' for other tables.
        Return String.Join(" OR ", partes)
    End Function

    ' Serializacion manual. Solo nombre, cantidad y nota son necesarios para reimprimir;
    ' el precio se incluye para auditar cuanto se mando.
    Private Shared Function LineasAJson(lineas As List(Of LineaVenta)) As String
        ' Example: a line "Cafe", quantity 2, price 3.50, note "sin azucar" gives
        ' [{"p":"Cafe","c":2,"pr":3.50,"n":"sin azucar"}]. Lines are separated by commas inside
        ' one array.
        Dim sb As New System.Text.StringBuilder("[")
        For i As Integer = 0 To lineas.Count - 1
            Dim ln = lineas(i)
            If i > 0 Then sb.Append(",")
            ' Numbers use the invariant culture, so the separator is always "." ("3.50", not
            ' "3,50"), which keeps the JSON valid on any system locale.
            sb.Append("{""p"":""").Append(JsonEsc(ln.Nombre)).Append(""",""c"":").Append(ln.Cantidad.ToString(Globalization.CultureInfo.InvariantCulture)).Append(",""pr"":").Append(ln.Precio.ToString(Globalization.CultureInfo.InvariantCulture))
            ' The "n" key is left out when the note is blank.
            If Not String.IsNullOrWhiteSpace(ln.Nota) Then sb.Append(",""n"":""").Append(JsonEsc(ln.Nota)).Append("""")
            sb.Append("}")
        Next
        Return sb.Append("]").ToString()
    End Function

    Private Shared Function JsonEsc(s As String) As String
        ' A null or empty string becomes "".
        If String.IsNullOrEmpty(s) Then Return ""
        ' Backslashes are escaped first so that the ones added for quotes are not doubled. CRLF is
        ' replaced before LF and CR so that a Windows line break becomes one \n, not two. Tabs
        ' become spaces.
        Return s.Replace("\", "\\").Replace("""", "\""").Replace(vbCrLf, "\n").Replace(vbLf, "\n").Replace(vbCr, "\n").Replace(vbTab, " ")
    End Function

    Public Shared Function EliminarPedidoMesa(mesaNumero As Integer) As Boolean
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using tx = cn.BeginTransaction()
                    ' Order matters. Detail and header are found through the table's pedido_id
                    ' subquery, so they must be updated before the table row clears pedido_id.
                    ' Otherwise the subqueries would return NULL and match nothing.
                    Using cmd As New SQLiteCommand("DELETE FROM pedido_detalle WHERE pedido_id = (SELECT pedido_id FROM salon_mesas WHERE numero=@n)", cn, tx)
                        cmd.Parameters.AddWithValue("@n", mesaNumero)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The header stays as 'cancelado' while its detail rows are physically
                    ' deleted.
                    Using cmd As New SQLiteCommand("UPDATE pedidos SET estado='cancelado', updated_at=datetime('now','localtime') WHERE id = (SELECT pedido_id FROM salon_mesas WHERE numero=@n)", cn, tx)
                        cmd.Parameters.AddWithValue("@n", mesaNumero)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The table is freed without an activo filter and also loses its client. True
                    ' is returned even when the table had no order.
                    Using cmd As New SQLiteCommand("UPDATE salon_mesas SET estado='libre', pedido_id=NULL, cliente_id=NULL, abierta_at=NULL, updated_at=datetime('now','localtime') WHERE numero=@n", cn, tx)
                        cmd.Parameters.AddWithValue("@n", mesaNumero)
                        cmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                    Return True
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Registra una venta del POS v15 en ventas/venta_detalle/venta_pagos. Retorna el id de venta (0 si fallo).</summary>
    Public Shared Function RegistrarVenta(lineas As List(Of LineaVenta), pagos As List(Of PagoVenta), propina As Decimal, nota As String, tipo As String, Optional mesaNumero As Integer? = Nothing, Optional clienteId As Integer? = Nothing, Optional usuarioId As Integer? = Nothing, Optional esCredito As Boolean = False) As Integer
        ' An empty cart gives 0. A credit sale needs a client id greater than 0 but may have no
        ' payments. Any other sale needs at least one payment. Failed checks return 0 without
        ' opening the database.
        If lineas Is Nothing OrElse lineas.Count = 0 Then Return 0
        If esCredito Then
            If Not (clienteId.HasValue AndAlso clienteId.Value > 0) Then Return 0
        Else
            If pagos Is Nothing OrElse pagos.Count = 0 Then Return 0
        End If
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using tx = cn.BeginTransaction()
                    Dim subtotal As Decimal = 0D
                    For Each ln In lineas : subtotal += ln.Total : Next
                    ' The tip is added unrounded to the rounded subtotal. A subtotal of 11.25 with
                    ' a tip of 1.00 stores a total of 12.25.
                    Dim totalFinal As Decimal = subtotal + propina
                    ' The payment summary is "Crédito" for credit, the single payment's name, or
                    ' "Múltiple". If() short-circuits, so a credit sale with pagos Nothing never
                    ' reads pagos.Count.
                    Dim medioResumen As String = If(esCredito, "Crédito", If(pagos.Count = 1, pagos(0).Medio, "Múltiple"))
                    Dim numeroFactura As Long
                    ' The next invoice number is the highest existing number plus 1, read inside
                    ' the transaction. An empty table starts at 1.
                    Using cmdNf As New SQLiteCommand("SELECT COALESCE(MAX(numero_factura), 0) + 1 FROM ventas", cn, tx)
                        numeroFactura = Convert.ToInt64(cmdNf.ExecuteScalar())
                    End Using

                    Using cmd As New SQLiteCommand("INSERT INTO ventas (fecha, hora, usuario_id, cliente_id, subtotal, propina, total, medio_pago, estado, nota, tipo, mesa_numero, numero_factura) VALUES (date('now','localtime'), time('now','localtime'), @usr, @cli, @sub, @prop, @tot, @medio, @estado, @nota, @tipo, @mesa, @numfac)", cn, tx)
                        ' The sale state is "Credito" for credit sales and "Activa" otherwise.
                        cmd.Parameters.AddWithValue("@estado", If(esCredito, "Credito", "Activa"))
                        cmd.Parameters.AddWithValue("@usr", If(usuarioId.HasValue AndAlso usuarioId.Value > 0, CType(usuarioId.Value, Object), DBNull.Value))
                        ' Unlike the user id, any client value that is present is written,
                        ' including 0. Only Nothing becomes NULL.
                        cmd.Parameters.AddWithValue("@cli", If(clienteId.HasValue, CType(clienteId.Value, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@sub", subtotal)
                        cmd.Parameters.AddWithValue("@prop", propina)
                        cmd.Parameters.AddWithValue("@tot", totalFinal)
                        cmd.Parameters.AddWithValue("@medio", medioResumen)
                        cmd.Parameters.AddWithValue("@nota", If(nota, ""))
                        cmd.Parameters.AddWithValue("@tipo", If(tipo, "local"))
                        cmd.Parameters.AddWithValue("@mesa", If(mesaNumero.HasValue, CType(mesaNumero.Value, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@numfac", numeroFactura)
                        cmd.ExecuteNonQuery()
                    End Using
                    Dim ventaId As Integer
                    Using cmd As New SQLiteCommand("SELECT last_insert_rowid()", cn, tx)
                        ventaId = Convert.ToInt32(cmd.ExecuteScalar())
                    End Using

                    ' The service gets the connection string, but the deductions below receive cn
                    ' and tx, so they commit or roll back together with the sale.
                    Dim recipeSvc As New RecipeService(ConnString())
                    ' Los envases no aplican en los modos de instalador AM/TD.
                    Dim recetasFuncionan As Boolean = (Variables_Generales.Modo_Instalador <> "AM" AndAlso Variables_Generales.Modo_Instalador <> "TD")
                    Dim tipoLib As String = If(tipo, "").Trim().ToLowerInvariant()
                    ' Packaging is deducted only when recipes apply and the trimmed, lowercased
                    ' tipo is llevar, domicilio or recoger. " Domicilio " qualifies and "local"
                    ' does not. Because of Option Compare Text, the installer-mode test above also
                    ' matches "am" or "td".
                    Dim esLlevable As Boolean = (recetasFuncionan AndAlso (tipoLib = "llevar" OrElse tipoLib = "domicilio" OrElse tipoLib = "recoger"))
                    For Each ln In lineas
                        Using cmd As New SQLiteCommand("INSERT INTO venta_detalle (venta_id, producto_id, nombre_producto, cantidad, precio_unitario, total, nota) VALUES (@v, @pid, @nom, @cant, @pre, @tot, @nota)", cn, tx)
                            cmd.Parameters.AddWithValue("@v", ventaId)
                            cmd.Parameters.AddWithValue("@pid", If(ln.ProductoId > 0, CType(ln.ProductoId, Object), DBNull.Value))
                            cmd.Parameters.AddWithValue("@nom", If(ln.Nombre, ""))
                            cmd.Parameters.AddWithValue("@cant", ln.Cantidad)
                            cmd.Parameters.AddWithValue("@pre", ln.Precio)
                            cmd.Parameters.AddWithValue("@tot", ln.Total)
                            cmd.Parameters.AddWithValue("@nota", If(ln.Nota, ""))
                            cmd.ExecuteNonQuery()
                        End Using
                        ' descuenta el stock por receta, dentro de la transaccion
                        If ln.ProductoId > 0 Then
                            ' Deductions run for each line that has a product id, with the
                            ' quantity converted to Double. An exception from either call rolls
                            ' back the whole sale, which then returns 0.
                            recipeSvc.DeductInventory(cn, tx, ventaId, CLng(ln.ProductoId), CDbl(ln.Cantidad))
                            ' Envases: solo en pedidos para llevar / domicilio / recoger.
                            If esLlevable Then
                                recipeSvc.DeductPackaging(cn, tx, ventaId, ln.ProductoId, CDbl(ln.Cantidad))
                            End If
                        End If
                    Next

                    ' Payments are recorded whenever they are given, including on credit sales.
                    ' Each row is dated today and marked with origen 'pos'.
                    If pagos IsNot Nothing Then
                        For Each p In pagos
                            Using cmd As New SQLiteCommand("INSERT INTO venta_pagos (venta_id, medio, monto, fecha, origen) VALUES (@v, @medio, @monto, date('now','localtime'), 'pos')", cn, tx)
                                cmd.Parameters.AddWithValue("@v", ventaId)
                                cmd.Parameters.AddWithValue("@medio", If(p.Medio, ""))
                                cmd.Parameters.AddWithValue("@monto", p.Monto)
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                    End If

                    ' For a table sale, the linked order is marked 'cobrado' before the table
                    ' update clears pedido_id, because the first statement finds the order through
                    ' that column.
                    If mesaNumero.HasValue Then
                        Using cmd As New SQLiteCommand("UPDATE pedidos SET estado='cobrado', updated_at=datetime('now','localtime') WHERE id = (SELECT pedido_id FROM salon_mesas WHERE numero=@n)", cn, tx)
                            cmd.Parameters.AddWithValue("@n", mesaNumero.Value)
                            cmd.ExecuteNonQuery()
                        End Using
                        Using cmd As New SQLiteCommand("UPDATE salon_mesas SET estado='libre', pedido_id=NULL, cliente_id=NULL, abierta_at=NULL, updated_at=datetime('now','localtime') WHERE numero=@n AND activo=1", cn, tx)
                            cmd.Parameters.AddWithValue("@n", mesaNumero.Value)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' Only after Commit does the new sale id reach the caller.
                    tx.Commit()
                    Return ventaId
                End Using
            End Using
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>Numero de factura legible (local) de una venta, a partir de su id interno. Si no hay
    ''' venta local con ese id cae al propio id para que algo se muestre.</summary>
    Public Shared Function NumeroFacturaDeVenta(ventaId As Integer) As Integer
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' COALESCE falls back to the internal id when numero_factura is NULL.
                Using cmd As New SQLiteCommand("SELECT COALESCE(numero_factura, id) FROM ventas WHERE id = @id", cn)
                    cmd.Parameters.AddWithValue("@id", ventaId)
                    Dim esc = cmd.ExecuteScalar()
                    ' The stored number is converted to Int32 for display.
                    If esc IsNot Nothing AndAlso Not IsDBNull(esc) Then Return Convert.ToInt32(esc)
                End Using
            End Using
        Catch ex As Exception
        End Try
        ' Reached when no row exists or on any error, so some number is always shown.
        Return ventaId
    End Function

    ' ============================================================
    '  HELPERS
    ' ============================================================

    Private Shared Function LeerProducto(r As SQLiteDataReader) As ProductoItem
        ' Expects the columns id, nombre, codigo, categoria_id, precio, precio_2 and precio_3 by
        ' name, so both product queries must select all of them. A NULL codigo becomes "".
        Dim p As New ProductoItem() With {
            .Id = Convert.ToInt32(r("id")),
            .Nombre = Convert.ToString(r("nombre")),
            .Codigo = If(IsDBNull(r("codigo")), "", Convert.ToString(r("codigo"))),
            .Precio1 = LeerDecimal(r("precio")),
            .Precio2 = LeerDecimal(r("precio_2")),
            .Precio3 = LeerDecimal(r("precio_3"))
        }
        ' categoria_id is read separately so that NULL can stay Nothing instead of becoming 0.
        If Not IsDBNull(r("categoria_id")) Then p.CategoriaId = Convert.ToInt32(r("categoria_id"))
        Return p
    End Function

    Private Shared Function LeerDecimal(v As Object) As Decimal
        ' Nothing and DBNull give 0, which PrecioNivel treats as a price level that is not set.
        If v Is Nothing OrElse IsDBNull(v) Then Return 0D
        Dim d As Decimal
        ' The value is parsed from its text form using the current culture's number format. Text
        ' that does not parse also gives 0.
        If Decimal.TryParse(v.ToString(), d) Then Return d
        Return 0D
    End Function

    Private Shared Function ConnString() As String
        ' When the factory service is not the SQLite one, this throws. Most callers' Try turns
        ' that into an empty list, Nothing, 0 or False; the open-order loaders pass it on.
        Dim svc = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
        ' The factory is asked on every call, so each operation uses whichever service is current
        ' at that moment.
        If svc IsNot Nothing Then Return svc.ConnectionString
        Throw New InvalidOperationException("La base local SQLite no esta disponible (V15DataServiceFactory).")
    End Function

End Class
