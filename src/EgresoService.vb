Option Compare Text

Imports System.Data.SQLite
Imports System.Text

Public Class EgresoService
    Implements IEgresoService

    ''' <summary>
    ''' The only instance state; no connection is kept between calls, so each method opens, uses and
    ''' disposes its own.
    ''' </summary>
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        ' A whitespace-only string is rejected here too, even though the exception type is
        ' ArgumentNullException.
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentNullException(NameOf(connectionString))
        End If
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Returns expense headers matching the filter, newest first, capped at the filter's limit or
    ''' 200 rows.
    ''' </summary>
    Public Function Listar(filtro As FiltroEgresosV15) As IList(Of EgresoCabeceraDto) Implements IEgresoService.Listar
        ' A null filter is replaced with a newly constructed one, so the code below can read its
        ' properties without null checks.
        If filtro Is Nothing Then filtro = New FiltroEgresosV15()

        Dim fechaIni As DateTime? = Nothing
        Dim fechaFin As DateTime? = Nothing
        ' A null bound means that side of the date range is open and its SQL condition is left
        ' out.
        ResolverRangoFechas(filtro, fechaIni, fechaFin)

        ' WHERE 1=1 lets every optional condition below start with AND. The LEFT JOINs keep
        ' expenses whose user ids match no row, and COALESCE turns those missing names into ''.
        Dim sql As New StringBuilder(
            "SELECT e.id, e.fecha, e.hora, e.concepto, e.total, e.metodo_pago AS metodo, " &
            "       e.usuario_id, COALESCE(u.nombre, '') AS usuario_nombre, " &
            "       e.anulado, e.anulado_fecha, e.anulado_usuario_id, " &
            "       COALESCE(au.nombre, '') AS anulado_usuario_nombre, " &
            "       e.anulado_motivo " &
            "FROM egresos e " &
            "LEFT JOIN usuarios u  ON u.id  = e.usuario_id " &
            "LEFT JOIN usuarios au ON au.id = e.anulado_usuario_id " &
            "WHERE 1=1 ")

        ' Any Estado other than Activa or Anulada adds no condition, so both active and annulled
        ' rows come back.
        Select Case filtro.Estado
            Case EstadoFiltroEgreso.Activa
                sql.Append("AND e.anulado = 0 ")
            Case EstadoFiltroEgreso.Anulada
                sql.Append("AND e.anulado = 1 ")
        End Select

        ' date(e.fecha) compares the stored value as yyyy-MM-dd text, matching how the parameters
        ' are formatted below. Both ends are inclusive.
        If fechaIni.HasValue Then sql.Append("AND date(e.fecha) >= @ini ")
        If fechaFin.HasValue Then sql.Append("AND date(e.fecha) <= @fin ")

        ' Each condition here must use the same test as its parameter binding further down; if
        ' they diverge, the SQL refers to a parameter that is never bound.
        If Not String.IsNullOrWhiteSpace(filtro.Concepto) Then
            sql.Append("AND e.concepto LIKE @con ")
        End If

        If Not String.IsNullOrWhiteSpace(filtro.Metodo) AndAlso
           filtro.Metodo <> "Todos" Then
            sql.Append("AND e.metodo_pago = @met ")
        End If

        ' The id is the final tie-breaker, because hora holds only hours and minutes and several
        ' rows can share the same minute.
        sql.Append("ORDER BY date(e.fecha) DESC, e.hora DESC, e.id DESC ")
        sql.Append("LIMIT @lim")

        Dim lista As New List(Of EgresoCabeceraDto)()
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLiteCommand(sql.ToString(), conn)
                If fechaIni.HasValue Then cmd.Parameters.AddWithValue("@ini", fechaIni.Value.ToString("yyyy-MM-dd"))
                If fechaFin.HasValue Then cmd.Parameters.AddWithValue("@fin", fechaFin.Value.ToString("yyyy-MM-dd"))
                If Not String.IsNullOrWhiteSpace(filtro.Concepto) Then
                    ' Wrapping the trimmed text in % makes this a substring match, so "luz"
                    ' matches "Pago luz mes". Any % or _ the user types also act as LIKE
                    ' wildcards.
                    cmd.Parameters.AddWithValue("@con", "%" & filtro.Concepto.Trim() & "%")
                End If
                If Not String.IsNullOrWhiteSpace(filtro.Metodo) AndAlso
                   filtro.Metodo <> "Todos" Then
                    cmd.Parameters.AddWithValue("@met", filtro.Metodo)
                End If
                ' A limit of zero or below falls back to 200 rows.
                cmd.Parameters.AddWithValue("@lim", If(filtro.Limite > 0, filtro.Limite, 200))

                Using r As SQLiteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        lista.Add(MapearReader(r))
                    End While
                End Using
            End Using
        End Using

        Return lista
    End Function

    ''' <summary>
    ''' Validates the input, inserts an active expense, and returns the new row id.
    ''' </summary>
    Public Function Crear(fecha As DateTime,
                          concepto As String,
                          total As Decimal,
                          metodo As String,
                          usuarioId As Integer) As Integer Implements IEgresoService.Crear

        If String.IsNullOrWhiteSpace(concepto) Then
            Throw New ArgumentException("El concepto es obligatorio.")
        End If
        ' Zero and negative totals are both rejected; a total of 0 throws.
        If total <= 0 Then
            Throw New ArgumentException("El total debe ser mayor a 0.")
        End If
        If String.IsNullOrWhiteSpace(metodo) Then
            Throw New ArgumentException("El metodo es obligatorio.")
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLiteCommand(
                "INSERT INTO egresos (fecha, hora, concepto, total, metodo_pago, usuario_id, anulado) " &
                "VALUES (@fecha, @hora, @concepto, @total, @metodo, @uid, 0)", conn)
                ' The DateTime is split into date text and HH:mm text, so seconds are dropped:
                ' 14:35:50 is stored as 14:35.
                cmd.Parameters.AddWithValue("@fecha", fecha.ToString("yyyy-MM-dd"))
                cmd.Parameters.AddWithValue("@hora", fecha.ToString("HH:mm"))
                cmd.Parameters.AddWithValue("@concepto", concepto.Trim())
                cmd.Parameters.AddWithValue("@total", total)
                ' The method is stored as given; unlike concepto, it is not trimmed.
                cmd.Parameters.AddWithValue("@metodo", metodo)
                cmd.Parameters.AddWithValue("@uid", usuarioId)
                cmd.ExecuteNonQuery()
            End Using

            ' last_insert_rowid() is per connection, so it must run on this same connection right
            ' after the INSERT to return the new row's id.
            Using cmd2 As New SQLiteCommand("SELECT last_insert_rowid()", conn)
                Return Convert.ToInt32(cmd2.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Marks an active expense as annulled, recording who did it, why, and when.
    ''' </summary>
    Public Sub Anular(egresoId As Integer, motivo As String, usuarioId As Integer) Implements IEgresoService.Anular
        If egresoId <= 0 Then
            Throw New ArgumentException("EgresoId invalido.")
        End If
        ' The length is checked after trimming: "  abc  " fails, while "abcde" passes.
        If String.IsNullOrWhiteSpace(motivo) OrElse motivo.Trim().Length < 5 Then
            Throw New ArgumentException("El motivo es obligatorio (minimo 5 caracteres).")
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' The anulado = 0 guard means an already annulled row is never overwritten. The
            ' timestamp comes from SQLite's local clock, not from the application.
            Using cmd As New SQLiteCommand(
                "UPDATE egresos SET anulado = 1, anulado_fecha = datetime('now','localtime'), " &
                "    anulado_usuario_id = @uid, anulado_motivo = @motivo " &
                "WHERE id = @id AND anulado = 0", conn)
                cmd.Parameters.AddWithValue("@id", egresoId)
                cmd.Parameters.AddWithValue("@uid", usuarioId)
                cmd.Parameters.AddWithValue("@motivo", motivo.Trim())
                Dim rows = cmd.ExecuteNonQuery()
                ' Zero affected rows covers both a missing id and a row already annulled; the
                ' query cannot tell the two apart, so one message names both cases.
                If rows = 0 Then
                    Throw New InvalidOperationException(String.Format(
                        "El egreso id={0} no existe o ya estaba anulado.", egresoId))
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reverses Anular: the row goes back to active and all annulment fields are cleared to NULL,
    ''' but only if the row is currently annulled.
    ''' </summary>
    Public Sub Activar(egresoId As Integer, usuarioId As Integer) Implements IEgresoService.Activar
        If egresoId <= 0 Then
            Throw New ArgumentException("EgresoId invalido.")
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLiteCommand(
                "UPDATE egresos SET anulado = 0, anulado_fecha = NULL, " &
                "    anulado_usuario_id = NULL, anulado_motivo = NULL " &
                "WHERE id = @id AND anulado = 1", conn)
                cmd.Parameters.AddWithValue("@id", egresoId)
                Dim rows = cmd.ExecuteNonQuery()
                If rows = 0 Then
                    Throw New InvalidOperationException(String.Format(
                        "El egreso id={0} no existe o ya estaba activo.", egresoId))
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reads one expense with the same columns and joins as Listar. It returns Nothing when no row
    ''' has that id.
    ''' </summary>
    Public Function ObtenerPorId(egresoId As Integer) As EgresoCabeceraDto Implements IEgresoService.ObtenerPorId
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            ' These column names and aliases must stay in step with Listar's query and with the
            ' names read in MapearReader.
            Dim sql = "SELECT e.id, e.fecha, e.hora, e.concepto, e.total, e.metodo_pago AS metodo, " &
                      "       e.usuario_id, COALESCE(u.nombre, '') AS usuario_nombre, " &
                      "       e.anulado, e.anulado_fecha, e.anulado_usuario_id, " &
                      "       COALESCE(au.nombre, '') AS anulado_usuario_nombre, " &
                      "       e.anulado_motivo " &
                      "FROM egresos e " &
                      "LEFT JOIN usuarios u  ON u.id  = e.usuario_id " &
                      "LEFT JOIN usuarios au ON au.id = e.anulado_usuario_id " &
                      "WHERE e.id = @id"
            Using cmd As New SQLiteCommand(sql, conn)
                cmd.Parameters.AddWithValue("@id", egresoId)
                Using r As SQLiteDataReader = cmd.ExecuteReader()
                    If r.Read() Then Return MapearReader(r)
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts or updates an expense coming from synchronization and returns its local id.
    ''' Repeating the call with the same SyncId updates the existing row instead of duplicating it.
    ''' </summary>
    Public Function UpsertFromSync(p As EgresoSyncDto) As Integer Implements IEgresoService.UpsertFromSync
        If p Is Nothing Then Throw New ArgumentNullException("p")
        ' sync_id is the conflict key of the upsert, so an empty one is refused.
        If String.IsNullOrWhiteSpace(p.SyncId) Then
            Throw New ArgumentException("EgresoSyncDto.SyncId obligatorio para idempotencia.")
        End If

        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using tx = conn.BeginTransaction()
                Try
                    ' The supplier lookup runs inside the same transaction. An unknown or empty
                    ' supplier sync id yields DBNull, which stores a NULL proveedor_id.
                    Dim proveedorIdLocal As Object = ResolveProveedorIdBySyncId(conn, tx, p.ProveedorSyncId)

                    ' ON CONFLICT(sync_id) requires a unique index on egresos.sync_id. The update
                    ' branch leaves usuario_id, sync_source and anulado alone, so a re-sync keeps
                    ' an existing row's annulment state and original user. RETURNING id yields the
                    ' row id on both the insert and the update path.
                    Using cmd As New SQLiteCommand(
                        "INSERT INTO egresos (sync_id, business_id, fecha, hora, concepto, " &
                        "    subtotal, impuesto, total, metodo_pago, proveedor_id, factura_id, " &
                        "    fecha_operativa, numero_factura, raw_json, confianza_ocr, " &
                        "    usuario_id, sync_source, synced_at, anulado) " &
                        "VALUES (@sid, @bid, @fecha, @hora, @con, @sub, @imp, @tot, @met, " &
                        "        @pid, @fid, @fop, @nf, @raw, @conf, @uid, 'api_workflow', " &
                        "        datetime('now','localtime'), 0) " &
                        "ON CONFLICT(sync_id) DO UPDATE SET " &
                        "    business_id     = excluded.business_id, " &
                        "    fecha           = excluded.fecha, " &
                        "    hora            = excluded.hora, " &
                        "    concepto        = excluded.concepto, " &
                        "    subtotal        = excluded.subtotal, " &
                        "    impuesto        = excluded.impuesto, " &
                        "    total           = excluded.total, " &
                        "    metodo_pago     = excluded.metodo_pago, " &
                        "    proveedor_id    = excluded.proveedor_id, " &
                        "    factura_id      = excluded.factura_id, " &
                        "    fecha_operativa = excluded.fecha_operativa, " &
                        "    numero_factura  = excluded.numero_factura, " &
                        "    raw_json        = excluded.raw_json, " &
                        "    confianza_ocr   = excluded.confianza_ocr, " &
                        "    synced_at       = datetime('now','localtime') " &
                        "RETURNING id", conn, tx)
                        cmd.Parameters.AddWithValue("@sid", p.SyncId)
                        cmd.Parameters.AddWithValue("@bid", If(p.BusinessId, ""))
                        ' fecha, hora and fecha_operativa are all derived from FechaOperativa.
                        cmd.Parameters.AddWithValue("@fecha", p.FechaOperativa.ToString("yyyy-MM-dd"))
                        cmd.Parameters.AddWithValue("@hora", p.FechaOperativa.ToString("HH:mm"))
                        cmd.Parameters.AddWithValue("@con", If(p.Concepto, ""))
                        cmd.Parameters.AddWithValue("@sub", p.Subtotal)
                        cmd.Parameters.AddWithValue("@imp", p.Impuesto)
                        cmd.Parameters.AddWithValue("@tot", p.Total)
                        ' A null or empty payment method is stored as "Caja".
                        cmd.Parameters.AddWithValue("@met", If(String.IsNullOrEmpty(p.MetodoPago), "Caja", p.MetodoPago))
                        cmd.Parameters.AddWithValue("@pid", If(proveedorIdLocal, DBNull.Value))
                        ' Casting to Object gives both branches of If a common type, so a string
                        ' or DBNull.Value can be passed.
                        cmd.Parameters.AddWithValue("@fid", If(Not String.IsNullOrEmpty(p.FacturaId), CType(p.FacturaId, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@fop", p.FechaOperativa.ToString("yyyy-MM-dd"))
                        cmd.Parameters.AddWithValue("@nf", If(Not String.IsNullOrEmpty(p.NumeroFactura), CType(p.NumeroFactura, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@raw", If(p.RawJson, ""))
                        cmd.Parameters.AddWithValue("@conf", If(p.ConfianzaOcr.HasValue, CType(p.ConfianzaOcr.Value, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@uid", If(p.UsuarioId.HasValue, CType(p.UsuarioId.Value, Object), DBNull.Value))

                        ' The commit happens only after the upsert returns its id; if anything
                        ' throws before this point, nothing is written.
                        Dim id = Convert.ToInt32(cmd.ExecuteScalar())
                        tx.Commit()
                        Return id
                    End Using
                Catch ex As Exception
                    ' Any failure rolls back the transaction, and the bare Throw rethrows the
                    ' original exception with its stack trace.
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Finds the local proveedores.id for a supplier sync id. It returns DBNull.Value when the sync
    ''' id is blank, when no row matches, or when the query throws, so a failed lookup never aborts
    ''' the upsert.
    ''' </summary>
    Private Shared Function ResolveProveedorIdBySyncId(conn As SQLiteConnection,
                                                       tx As SQLiteTransaction,
                                                       proveedorSyncId As String) As Object
        If String.IsNullOrWhiteSpace(proveedorSyncId) Then Return DBNull.Value
        Try
            Using cmd As New SQLiteCommand(
                "SELECT id FROM proveedores WHERE sync_id = @sid LIMIT 1", conn, tx)
                cmd.Parameters.AddWithValue("@sid", proveedorSyncId)
                Dim r = cmd.ExecuteScalar()
                Return If(r Is Nothing OrElse r Is DBNull.Value, DBNull.Value, r)
            End Using
        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' Turns the filter's Periodo into inclusive start and end dates relative to today. Any value
    ''' not listed leaves ini and fin as the caller passed them.
    ''' </summary>
    Private Shared Sub ResolverRangoFechas(f As FiltroEgresosV15,
                                           ByRef ini As DateTime?,
                                           ByRef fin As DateTime?)
        Select Case f.Periodo
            Case PeriodoFiltro.Dia
                ini = DateTime.Today
                fin = DateTime.Today
            Case PeriodoFiltro.Semana
                ' DayOfWeek numbers Sunday as 0, so it is remapped to 7 and weeks run Monday to
                ' Sunday. On a Wednesday, d = 3, ini is today minus 2 days (Monday), and fin is
                ' six days later (Sunday).
                Dim d As Integer = CInt(DateTime.Today.DayOfWeek)
                If d = 0 Then d = 7
                ini = DateTime.Today.AddDays(-(d - 1))
                fin = ini.Value.AddDays(6)
            Case PeriodoFiltro.Mes
                ' ini is the first day of the current month; adding a month and subtracting a day
                ' gives the last day, which is day 30 in a 30-day month.
                ini = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
                fin = ini.Value.AddMonths(1).AddDays(-1)
            Case PeriodoFiltro.Rango
                ' The filter's own dates are passed through; either may be null, which leaves that
                ' side of the range open.
                ini = f.FechaInicial
                fin = f.FechaFinal
            Case PeriodoFiltro.Total
                ini = Nothing
                fin = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Reads columns by their aliases from the shared SELECT. anulado counts as true only when it
    ''' equals 1, and missing user names arrive as '' through COALESCE.
    ''' </summary>
    Private Shared Function MapearReader(r As SQLiteDataReader) As EgresoCabeceraDto
        Return New EgresoCabeceraDto With {
            .Id = Convert.ToInt32(r("id")),
            .Fecha = SafeDate(r("fecha")),
            .Hora = SafeStr(r("hora")),
            .Concepto = SafeStr(r("concepto")),
            .Total = SafeDec(r("total")),
            .Metodo = SafeStr(r("metodo")),
            .UsuarioId = NullableInt(r("usuario_id")),
            .UsuarioNombre = SafeStr(r("usuario_nombre")),
            .Anulado = Convert.ToInt32(r("anulado")) = 1,
            .AnuladoFecha = NullableDate(r("anulado_fecha")),
            .AnuladoUsuarioId = NullableInt(r("anulado_usuario_id")),
            .AnuladoUsuarioNombre = SafeStr(r("anulado_usuario_nombre")),
            .AnuladoMotivo = SafeStr(r("anulado_motivo"))
        }
    End Function

    ''' <summary>
    ''' NULL or missing values become an empty string, so DTO string fields are never Nothing.
    ''' </summary>
    Private Shared Function SafeStr(o As Object) As String
        If o Is Nothing OrElse o Is DBNull.Value Then Return String.Empty
        Return Convert.ToString(o)
    End Function

    ''' <summary>
    ''' NULL becomes 0, which cannot be told apart from a stored zero total.
    ''' </summary>
    Private Shared Function SafeDec(o As Object) As Decimal
        If o Is Nothing OrElse o Is DBNull.Value Then Return 0D
        Return Convert.ToDecimal(o)
    End Function

    Private Shared Function NullableInt(o As Object) As Integer?
        If o Is Nothing OrElse o Is DBNull.Value Then Return Nothing
        Return Convert.ToInt32(o)
    End Function

    Private Shared Function NullableDate(o As Object) As DateTime?
        If o Is Nothing OrElse o Is DBNull.Value Then Return Nothing
        Dim d As DateTime
        ' Parsing uses the current culture's rules. Text that cannot be parsed yields Nothing
        ' rather than an exception.
        If DateTime.TryParse(Convert.ToString(o), d) Then Return d
        Return Nothing
    End Function

    ''' <summary>
    ''' A NULL or unparseable date becomes DateTime.MinValue, because the DTO's Fecha is not
    ''' nullable.
    ''' </summary>
    Private Shared Function SafeDate(o As Object) As DateTime
        Dim d = NullableDate(o)
        Return If(d, DateTime.MinValue)
    End Function

End Class
