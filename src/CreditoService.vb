' Records and reads customer credit payments in a SQLite database, where each row of credito_abono
' is a payment that can be linked to a sale through venta_id. The read methods build lists of
' DTOs: customers with debt come from the cliente_credito_view view, and the full payment history
' joins usuarios twice. The write methods each open their own connection and transaction.
' RegistrarAbono inserts one payment and, when it targets an invoice, checks that invoice first.
' RegistrarAbonoFIFO splits one amount across the customer's open invoices, oldest first, and
' AnularAbono flags a payment as cancelled, which removes it from every balance sum used here.
Option Strict On
Imports System.Data
Imports System.Data.SQLite

''' <summary>
''' Implementacion de ICreditoService sobre SQLite directo.
'''   - Los abonos se ligan a las ventas con la columna `venta_id` (NO `factura_id`).
''' </summary>
Public Class CreditoService
    Implements ICreditoService

    ''' <summary>
    ''' Only state the instance holds. Every method opens and disposes its own connection from this
    ''' string, so no connection or transaction is shared between calls.
    ''' </summary>
    Private ReadOnly _connectionString As String

    ' Whitelist de metodos de pago.
    Private Shared ReadOnly _metodosValidos As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "Efectivo", "Banco", "Nequi", "Daviplata"
    }

    ''' <summary>
    ''' Fails fast on a null, empty or blank connection string, so the service never exists in a
    ''' state where every later call would fail on open.
    ''' </summary>
    Public Sub New(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentNullException(NameOf(connectionString))
        _connectionString = connectionString
    End Sub

    ''' <summary>Lista publica de metodos validos (para bind UI).</summary>
    Public Shared ReadOnly Property MetodosValidos As IReadOnlyList(Of String)
        Get
            ' Builds a new list on every call with the same four names as the private whitelist.
            ' The two collections are separate, so a new payment method has to be added in both
            ' places; the error messages list this property while validation checks the set.
            Return New List(Of String) From {"Efectivo", "Banco", "Nequi", "Daviplata"}
        End Get
    End Property

    ' ================================================================
    ' LECTURA - ListarClientesConDeuda
    ' ================================================================
    ''' <summary>
    ''' Lista clientes con sus deudas leyendo de la VIEW `cliente_credito_view`.
    ''' <para>Filtros soportados:</para>
    ''' <para>- <paramref name="estado"/>: ConDeuda (saldo > 0), AlDia (saldo = 0 pero facturado), Todos.</para>
    ''' <para>- <paramref name="filtro"/>: substring LIKE sobre nombre o telefono.</para>
    ''' <para>Orden: por saldo_pendiente DESC (los que mas deben primero).</para>
    ''' </summary>
    Public Function ListarClientesConDeuda(
            filtro As String,
            estado As FiltroEstadoDeuda) As IList(Of ClienteCreditoDto) _
            Implements ICreditoService.ListarClientesConDeuda

        ' Rows are collected fully before returning, so the reader and connection are closed by
        ' the time the caller gets the list.
        Dim lista As New List(Of ClienteCreditoDto)
        ' The always-true "WHERE 1=1" lets every optional condition below be appended as "AND
        ' ...", whichever of them apply.
        Dim sql As New Text.StringBuilder(
            "SELECT cliente_id, nombre, telefono, " &
            "total_facturado, total_abonado, " &
            "       saldo_pendiente, facturas_credito, ultima_factura_fecha " &
            "FROM cliente_credito_view " &
            "WHERE 1=1 ")

        Select Case estado
            Case FiltroEstadoDeuda.ConDeuda
                sql.Append("AND saldo_pendiente > 0 ")
            Case FiltroEstadoDeuda.AlDia
                ' Requiring total_facturado > 0 leaves out customers who were never invoiced; they
                ' also have a balance of zero but are not "up to date" debtors.
                sql.Append("AND saldo_pendiente = 0 AND total_facturado > 0 ")
            Case FiltroEstadoDeuda.Todos
                ' sin filtro adicional
        End Select

        ' A null or blank filter skips both the clause and the parameter, so the @q placeholder is
        ' only ever in the SQL when it is also bound.
        Dim aplicaFiltro As Boolean = Not String.IsNullOrWhiteSpace(filtro)
        If aplicaFiltro Then
            sql.Append("AND (nombre LIKE @q OR telefono LIKE @q) ")
        End If

        ' Largest balance first; nombre breaks ties so customers with equal balances keep a stable
        ' alphabetical order.
        sql.Append("ORDER BY saldo_pendiente DESC, nombre ASC")

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLiteCommand(sql.ToString(), conn)
                If aplicaFiltro Then
                    ' Search text is trimmed and wrapped for substring matching, e.g. " ana "
                    ' becomes "%ana%", which matches any name or phone containing "ana". It is
                    ' passed as a parameter, never concatenated into the SQL.
                    cmd.Parameters.AddWithValue("@q", "%" & filtro.Trim() & "%")
                End If
                Using rd As SQLiteDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        ' Nullable text and money columns become "" and 0 through the helpers, and
                        ' a missing or unparseable last-invoice date becomes Nothing. cliente_id
                        ' and facturas_credito are converted directly, so they are expected to be
                        ' non-null in the view.
                        lista.Add(New ClienteCreditoDto With {
                            .ClienteId = Convert.ToInt32(rd("cliente_id")),
                            .Nombre = SafeStr(rd("nombre")),
                            .Telefono = SafeStr(rd("telefono")),
                            .TotalFacturado = SafeDec(rd("total_facturado")),
                            .TotalAbonado = SafeDec(rd("total_abonado")),
                            .SaldoPendiente = SafeDec(rd("saldo_pendiente")),
                            .FacturasCredito = Convert.ToInt32(rd("facturas_credito")),
                            .UltimaFacturaFecha = NullableDate(rd("ultima_factura_fecha"))
                        })
                    End While
                End Using
            End Using
        End Using

        Return lista
    End Function

    ' ================================================================
    ' LECTURA - HistorialAbonos (incluye anulados)
    ' ================================================================
    ''' <summary>
    ''' Devuelve TODOS los abonos del cliente (activos + anulados) para pintar el timeline.
    ''' Join con usuarios para el que registro y auto-join con usuarios para el anulado_usuario_id.
    ''' Orden: fecha_abono DESC, id DESC (ultimo arriba).
    ''' </summary>
    Public Function HistorialAbonos(clienteId As Integer) As IList(Of AbonoMovimientoDto) _
            Implements ICreditoService.HistorialAbonos

        Dim lista As New List(Of AbonoMovimientoDto)
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' Both joins are LEFT so payments survive a missing user row: the registering user
            ' shows as "?", and an absent cancelling user shows as "". The anulado filter is not
            ' applied, so cancelled payments are returned too.
            Using cmd As New SQLiteCommand(
                "SELECT a.id, a.cliente_id, a.venta_id, a.monto, a.metodo_pago, " &
                "       a.fecha_abono, a.observaciones, a.usuario_id, " &
                "       COALESCE(u.nombre, '?') AS usuario_nombre, " &
                "       a.anulado, a.anulado_fecha, a.anulado_usuario_id, " &
                "       COALESCE(au.nombre, '') AS anulado_usuario_nombre, " &
                "       a.anulado_motivo " &
                "FROM credito_abono a " &
                "LEFT JOIN usuarios u  ON u.id  = a.usuario_id " &
                "LEFT JOIN usuarios au ON au.id = a.anulado_usuario_id " &
                "WHERE a.cliente_id = @cid " &
                "ORDER BY a.fecha_abono DESC, a.id DESC",
                conn)

                ' Only this customer's payments are read; an id with no payments yields an empty
                ' list, not an error.
                cmd.Parameters.AddWithValue("@cid", clienteId)
                Using rd As SQLiteDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        ' venta_id is exposed as FacturaId and stays Nothing for payments that are
                        ' not tied to a sale. Anulado is True only when the column holds exactly
                        ' 1.
                        lista.Add(New AbonoMovimientoDto With {
                            .Id = Convert.ToInt32(rd("id")),
                            .ClienteId = Convert.ToInt32(rd("cliente_id")),
                            .FacturaId = NullableInt(rd("venta_id")),
                            .Monto = SafeDec(rd("monto")),
                            .MetodoPago = SafeStr(rd("metodo_pago")),
                            .FechaAbono = SafeDate(rd("fecha_abono")),
                            .Observaciones = SafeStr(rd("observaciones")),
                            .UsuarioId = Convert.ToInt32(rd("usuario_id")),
                            .UsuarioNombre = SafeStr(rd("usuario_nombre")),
                            .Anulado = (Convert.ToInt32(rd("anulado")) = 1),
                            .AnuladoFecha = NullableDate(rd("anulado_fecha")),
                            .AnuladoUsuarioId = NullableInt(rd("anulado_usuario_id")),
                            .AnuladoUsuarioNombre = SafeStr(rd("anulado_usuario_nombre")),
                            .AnuladoMotivo = SafeStr(rd("anulado_motivo"))
                        })
                    End While
                End Using
            End Using
        End Using
        Return lista
    End Function

    ' ================================================================
    ' ESCRITURA - RegistrarAbono
    ' ================================================================
    ''' <summary>
    ''' Inserta un abono en credito_abono. Si la asociacion es a factura, valida en
    ''' una SERIALIZABLE transaction que:
    '''  1) la factura exista,
    '''  2) su cliente_id coincida con req.ClienteId,
    '''  3) su estado sea 'credito' o 'pendiente_pago',
    '''  4) monto &lt;= saldo pendiente de la factura (total - SUM(abonos activos)).
    ''' Sin factura: abono libre (queda en saldo del cliente agregado).
    ''' </summary>
    Public Function RegistrarAbono(req As AbonoRequestDto, usuarioId As Integer) As Integer _
            Implements ICreditoService.RegistrarAbono

        ' Request validation runs before any connection is opened, so an invalid request throws
        ' without touching the database.
        ValidarRequestAbono(req)

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' The invoice checks and the insert share one serializable transaction, so the balance
            ' read below and the new payment row are committed together or not at all.
            Using trx As SQLiteTransaction = conn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' ----- Validacion de factura asociada -----
                    If req.FacturaId.HasValue Then
                        ' -1 stands for "no customer". ValidarRequestAbono already rejects
                        ' ClienteId <= 0, so an invoice whose cliente_id is NULL always fails the
                        ' ownership check below.
                        Dim facturaCliente As Integer = -1
                        Dim facturaTotal As Decimal = 0D
                        Dim facturaEstado As String = String.Empty

                        Using selFac As New SQLiteCommand(
                            "SELECT cliente_id, total, estado FROM ventas WHERE id = @vid",
                            conn, trx)
                            selFac.Parameters.AddWithValue("@vid", req.FacturaId.Value)
                            Using rd As SQLiteDataReader = selFac.ExecuteReader()
                                If Not rd.Read() Then
                                    Throw New InvalidOperationException(
                                        $"Factura id={req.FacturaId.Value} no existe.")
                                End If
                                facturaCliente = If(TypeOf rd("cliente_id") Is DBNull, -1,
                                                    Convert.ToInt32(rd("cliente_id")))
                                facturaTotal = SafeDec(rd("total"))
                                facturaEstado = SafeStr(rd("estado"))
                            End Using
                        End Using

                        ' Stops a payment from being booked against another customer's invoice,
                        ' even when the invoice id itself is valid.
                        If facturaCliente <> req.ClienteId Then
                            Throw New ArgumentException(
                                $"La factura id={req.FacturaId.Value} pertenece a otro cliente " &
                                $"(esperado cliente_id={req.ClienteId}, factura tiene {facturaCliente}).")
                        End If

                        ' estados validos = credito, pendiente_pago.
                        ' parcial NO existe como estado: parcialidad sale del SUM agregado de credito_abono.
                        If Not facturaEstado.Equals("credito", StringComparison.OrdinalIgnoreCase) _
                           AndAlso Not facturaEstado.Equals("pendiente_pago", StringComparison.OrdinalIgnoreCase) Then
                            Throw New InvalidOperationException(
                                $"La factura id={req.FacturaId.Value} no esta a credito " &
                                $"(estado='{facturaEstado}').")
                        End If

                        ' Saldo factura = total - SUM(abonos activos de esa venta).
                        ' Esto NO materializa una columna saldo_pendiente en ventas — se calcula
                        ' on-the-fly para que refleje exactamente el ledger inmutable.
                        Dim sumAbonosFactura As Decimal
                        ' The aggregate query always returns a single row. With no active
                        ' payments, COALESCE makes the result the full total. Example: total
                        ' 100000 with active payments of 30000 and 20000 gives 50000; a cancelled
                        ' payment of 10000 is excluded by anulado = 0 and does not count.
                        Using sumQ As New SQLiteCommand(
                            "SELECT @total - COALESCE(SUM(monto), 0) " &
                            "FROM credito_abono " &
                            "WHERE venta_id = @vid AND anulado = 0",
                            conn, trx)
                            sumQ.Parameters.AddWithValue("@total", facturaTotal)
                            sumQ.Parameters.AddWithValue("@vid", req.FacturaId.Value)
                            Dim saldoF As Object = sumQ.ExecuteScalar()
                            ' Falls back to the whole invoice total if the scalar comes back
                            ' empty, which treats the invoice as unpaid.
                            sumAbonosFactura = If(saldoF Is Nothing OrElse TypeOf saldoF Is DBNull,
                                                  facturaTotal,
                                                  Convert.ToDecimal(saldoF))
                        End Using

                        ' The check is strictly greater-than, so paying exactly the balance is
                        ' allowed. With a balance of 50000, a payment of 50000 settles the invoice
                        ' and 60000 throws.
                        If req.Monto > sumAbonosFactura Then
                            Throw New InvalidOperationException(
                                $"Monto excede el saldo de la factura ({sumAbonosFactura:C0}).")
                        End If
                    End If

                    ' ----- Insert abono -----
                    Using ins As New SQLiteCommand(
                        "INSERT INTO credito_abono " &
                        "  (cliente_id, venta_id, monto, metodo_pago, observaciones, usuario_id) " &
                        "VALUES (@cid, @vid, @monto, @met, @obs, @uid)",
                        conn, trx)
                        ins.Parameters.AddWithValue("@cid", req.ClienteId)
                        ' A payment without an invoice is stored with a NULL venta_id. Such
                        ' payments never enter the per-invoice sums, neither here nor in
                        ' RegistrarAbonoFIFO.
                        ins.Parameters.AddWithValue("@vid", If(req.FacturaId.HasValue,
                                                               CType(req.FacturaId.Value, Object),
                                                               DBNull.Value))
                        ins.Parameters.AddWithValue("@monto", req.Monto)
                        ins.Parameters.AddWithValue("@met", req.MetodoPago)
                        ' Blank observations are stored as NULL instead of an empty string; other
                        ' text is trimmed before saving.
                        ins.Parameters.AddWithValue("@obs", If(String.IsNullOrWhiteSpace(req.Observaciones),
                                                               CType(DBNull.Value, Object),
                                                               req.Observaciones.Trim()))
                        ins.Parameters.AddWithValue("@uid", usuarioId)
                        ins.ExecuteNonQuery()
                    End Using

                    Dim nuevoId As Integer
                    ' Runs on the same connection and inside the same transaction as the insert,
                    ' so the id read back belongs to the row just inserted.
                    Using lid As New SQLiteCommand("SELECT last_insert_rowid()", conn, trx)
                        nuevoId = Convert.ToInt32(lid.ExecuteScalar())
                    End Using

                    trx.Commit()
                    Return nuevoId
                Catch
                    trx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ' ================================================================
    ' ESCRITURA - RegistrarAbonoFIFO BATCH
    ' ================================================================
    ''' <summary>
    ''' Registra UN abono y lo distribuye en cascada FIFO sobre las facturas a credito
    ''' pendientes de pago del cliente. El ledger resultante son N filas en credito_abono,
    ''' una por venta tocada, todas dentro de UNA transaccion.
    ''' <para>
    ''' Estados validos considerados: credito, pendiente_pago. NO se reusa el estado
    ''' "parcial" porque la parcialidad ES el saldo > 0 en credito_abono agregado.
    ''' </para>
    ''' <para>
    ''' Si el monto excede el saldo total pendiente del cliente, el abono se rechaza.
    ''' </para>
    ''' Devuelve el numero de abonos-por-factura creados.
    ''' </summary>
    Public Function RegistrarAbonoFIFO(
            clienteId As Integer,
            montoTotal As Decimal,
            metodoPago As String,
            observaciones As String,
            usuarioId As Integer) As Integer _
            Implements ICreditoService.RegistrarAbonoFIFO

        ' These are the same checks ValidarRequestAbono applies, repeated here for plain
        ' parameters because this method takes no request object.
        If clienteId <= 0 Then Throw New ArgumentException("Cliente invalido.")
        If montoTotal <= 0D Then Throw New ArgumentException("El monto del abono debe ser mayor a 0.")
        If String.IsNullOrWhiteSpace(metodoPago) Then Throw New ArgumentException("Metodo de pago requerido.")
        If Not _metodosValidos.Contains(metodoPago) Then
            Throw New ArgumentException($"Metodo de pago no valido: '{metodoPago}'. " &
                                        $"Validos: {String.Join(", ", MetodosValidos)}.")
        End If
        If observaciones IsNot Nothing AndAlso observaciones.Length > 500 Then
            Throw New ArgumentException("Observaciones no puede exceder 500 caracteres.")
        End If

        ' Declared outside the transaction so the count can be returned after the commit. An
        ' exception is always rethrown, so a partial count never reaches the caller.
        Dim abonosCreados As Integer = 0

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' All inserts of the cascade share this transaction, so a failure partway through
            ' leaves none of the split rows in the table.
            Using trx As SQLiteTransaction = conn.BeginTransaction()
                Try
                    ' ----- 1. Reconstruir lista FIFO de facturas a credito activas -----
                    '      Solo ventas tipo credito/pendiente_pago con saldo > 0.
                    '      El orden es fecha ASC + id ASC.
                    Dim ventasFifo As New List(Of Tuple(Of Integer, Decimal))
                    ' Computes each invoice's balance as its total minus its active payments, and
                    ' compares the estado text case-insensitively, as RegistrarAbono does. Oldest
                    ' date first, with id breaking ties within the same date.
                    Using selV As New SQLiteCommand(
                        "SELECT v.id, v.total - COALESCE((SELECT SUM(ab.monto) FROM credito_abono ab " &
                        "        WHERE ab.venta_id = v.id AND ab.anulado = 0), 0) AS saldo " &
                        "FROM ventas v " &
                        "WHERE v.cliente_id = @cid " &
                        "AND LOWER(COALESCE(v.estado,'')) IN ('credito','pendiente_pago') " &
                        "ORDER BY v.fecha ASC, v.id ASC",
                        conn, trx)
                        selV.Parameters.AddWithValue("@cid", clienteId)
                        Using rd As SQLiteDataReader = selV.ExecuteReader()
                            While rd.Read()
                                Dim saldoV As Decimal = SafeDec(rd("saldo"))
                                ' Settled invoices, and any whose payments exceed the total, are
                                ' skipped, so every entry in the list has a strictly positive
                                ' balance to take money.
                                If saldoV > 0D Then
                                    ventasFifo.Add(Tuple.Create(Convert.ToInt32(rd("id")), saldoV))
                                End If
                            End While
                        End Using
                    End Using

                    ' A customer with no open credit invoice cannot receive a FIFO payment at all;
                    ' a payment without an invoice has to go through RegistrarAbono.
                    If ventasFifo.Count = 0 Then
                        Throw New InvalidOperationException(
                            "El cliente no tiene facturas de credito con saldo pendiente.")
                    End If

                    ' ----- 2. Validar que el monto NO supere el saldo total pendiente -----
                    Dim saldoTotal As Decimal = 0D
                    For Each v In ventasFifo
                        saldoTotal += v.Item2
                    Next
                    ' Rejecting overpayment up front means the cascade below always uses up the
                    ' whole amount. Example: balances of 30000 and 50000 allow at most 80000.
                    If montoTotal > saldoTotal Then
                        Throw New InvalidOperationException(
                            $"El abono ({montoTotal:C0}) excede el saldo pendiente del cliente ({saldoTotal:C0}).")
                    End If

                    ' ----- 3. Cascada FIFO: por cada venta en orden, abona lo que alcance -----
                    Dim restante As Decimal = montoTotal
                    ' Each invoice takes the smaller of the remaining amount and its own balance.
                    ' Example: balances A=30000 (older) and B=50000 with a payment of 45000 give A
                    ' 30000 and B 15000, then the remainder is 0 and the method returns 2.
                    For Each v In ventasFifo
                        ' Stops once the money runs out, so newer invoices get no zero-amount
                        ' rows.
                        If restante <= 0D Then Exit For
                        Dim aplicar As Decimal = Math.Min(restante, v.Item2)

                        Using ins As New SQLiteCommand(
                            "INSERT INTO credito_abono " &
                            "(cliente_id, venta_id, monto, metodo_pago, observaciones, usuario_id) " &
                            "VALUES (@cid, @vid, @monto, @met, @obs, @uid)",
                            conn, trx)
                            ins.Parameters.AddWithValue("@cid", clienteId)
                            ins.Parameters.AddWithValue("@vid", v.Item1)
                            ins.Parameters.AddWithValue("@monto", aplicar)
                            ins.Parameters.AddWithValue("@met", metodoPago)
                            ' Each split row gets the same method, observations and user, so the
                            ' rows of one payment differ only in venta_id and monto.
                            ins.Parameters.AddWithValue("@obs", If(String.IsNullOrWhiteSpace(observaciones),
                                                                   CType(DBNull.Value, Object),
                                                                   observaciones.Trim()))
                            ins.Parameters.AddWithValue("@uid", usuarioId)
                            ins.ExecuteNonQuery()
                        End Using

                        restante -= aplicar
                        abonosCreados += 1
                    Next

                    trx.Commit()
                Catch
                    trx.Rollback()
                    Throw
                End Try
            End Using
        End Using

        Return abonosCreados
    End Function

    ' ================================================================
    ' ESCRITURA - AnularAbono
    ' ================================================================
    ''' <summary>
    ''' Marca un abono como anulado. NUNCA borra. Idempotencia: 2da anulacion es error.
    ''' Flag anulado + audit trail. Motivo obligatorio >= 5 chars.
    ''' </summary>
    Public Sub AnularAbono(abonoId As Integer, motivo As String, usuarioId As Integer) _
            Implements ICreditoService.AnularAbono

        If abonoId <= 0 Then Throw New ArgumentException("AbonoId invalido.")
        ' The length is measured after trimming, so "  abc  " counts as 3 characters and is
        ' rejected.
        If String.IsNullOrWhiteSpace(motivo) OrElse motivo.Trim().Length < 5 Then
            Throw New ArgumentException("El motivo es obligatorio (minimo 5 caracteres).")
        End If

        ' A single UPDATE statement needs no explicit transaction. The row is kept and only
        ' flagged, so the history still shows it, while the balance sums elsewhere in this class
        ' ignore it.
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' WHERE incluye anulado = 0 → idempotencia: 2da invocacion no toca filas.
            Using cmd As New SQLiteCommand(
                "UPDATE credito_abono SET anulado = 1, " &
                "    anulado_fecha = datetime('now','localtime'), " &
                "    anulado_usuario_id = @uid, " &
                "    anulado_motivo = @motivo " &
                "WHERE id = @id AND anulado = 0",
                conn)
                cmd.Parameters.AddWithValue("@id", abonoId)
                cmd.Parameters.AddWithValue("@uid", usuarioId)
                cmd.Parameters.AddWithValue("@motivo", motivo.Trim())
                ' Zero affected rows covers both an unknown id and a payment that was already
                ' cancelled. The two cases cannot be told apart here and raise the same error.
                Dim filas As Integer = cmd.ExecuteNonQuery()
                If filas = 0 Then
                    Throw New InvalidOperationException(
                        $"El abono id={abonoId} no existe o ya estaba anulado.")
                End If
            End Using
        End Using
    End Sub

    ' ================================================================
    ' Helpers privados (defensa contra DBNull + validacion request)
    ' ================================================================
    Private Shared Sub ValidarRequestAbono(req As AbonoRequestDto)
        ' Shared by RegistrarAbono only. The payment method comparison ignores case, so "nequi"
        ' passes, and the text is stored exactly as the caller sent it.
        If req Is Nothing Then Throw New ArgumentNullException(NameOf(req))
        If req.ClienteId <= 0 Then Throw New ArgumentException("ClienteId invalido.")
        If req.Monto <= 0D Then Throw New ArgumentException("El monto debe ser mayor a 0.")
        If String.IsNullOrWhiteSpace(req.MetodoPago) Then
            Throw New ArgumentException("El metodo de pago es obligatorio.")
        End If
        If Not _metodosValidos.Contains(req.MetodoPago) Then
            Throw New ArgumentException($"Metodo de pago no valido: '{req.MetodoPago}'. " &
                                        $"Validos: {String.Join(", ", MetodosValidos)}.")
        End If
        If req.Observaciones IsNot Nothing AndAlso req.Observaciones.Length > 500 Then
            Throw New ArgumentException("Observaciones no puede exceder 500 caracteres.")
        End If
    End Sub

    ''' <summary>
    ''' DBNull and Nothing become an empty string, so callers never receive Nothing for text columns
    ''' read through this helper.
    ''' </summary>
    Private Shared Function SafeStr(o As Object) As String
        If o Is Nothing OrElse TypeOf o Is DBNull Then Return String.Empty
        Return Convert.ToString(o)
    End Function

    ''' <summary>
    ''' A NULL amount reads as 0, which for example makes a NULL invoice total count as nothing
    ''' owed.
    ''' </summary>
    Private Shared Function SafeDec(o As Object) As Decimal
        If o Is Nothing OrElse TypeOf o Is DBNull Then Return 0D
        Return Convert.ToDecimal(o)
    End Function

    Private Shared Function NullableInt(o As Object) As Integer?
        If o Is Nothing OrElse TypeOf o Is DBNull Then Return Nothing
        Return Convert.ToInt32(o)
    End Function

    ''' <summary>
    ''' Dates are parsed back from their text form with the current culture's rules. Both NULL and
    ''' unparseable values come back as Nothing rather than throwing.
    ''' </summary>
    Private Shared Function NullableDate(o As Object) As DateTime?
        If o Is Nothing OrElse TypeOf o Is DBNull Then Return Nothing
        Dim d As DateTime
        If DateTime.TryParse(Convert.ToString(o), d) Then Return d
        Return Nothing
    End Function

    ''' <summary>
    ''' Used for dates that are required. A missing or unparseable value becomes DateTime.MinValue,
    ''' so callers can detect it without handling Nothing.
    ''' </summary>
    Private Shared Function SafeDate(o As Object) As DateTime
        Dim nd = NullableDate(o)
        Return If(nd.HasValue, nd.Value, DateTime.MinValue)
    End Function
End Class
