Imports System.Data.SQLite

''' <summary>
''' Mesas del salón: persistencia y disponibilidad (compartido entre cajeras).
''' Tabla en SQLite:
'''
'''    salon_mesas  (id, numero, etiqueta, estado, pedido_id, abierta_at, activo, …)
''' estado ∈ {libre, ocupada, por_cobrar, reservada}; ocupada y por_cobrar atan un
''' pedido (pedidos.id); los campos reserva_* solo registran la reserva.
''' </summary>
Public NotInheritable Class SalonMesasService
    Public Const ESTADO_LIBRE As String = "libre"
    Public Const ESTADO_OCUPADA As String = "ocupada"
    Public Const ESTADO_POR_COBRAR As String = "por_cobrar"
    Public Const ESTADO_RESERVADA As String = "reservada"

    Public Const CFG_CANTIDAD_MESAS As String = "Mod_CantidadMesas"
    Public Const CANTIDAD_MESAS_DEFAULT As Integer = 20

    ''' <summary>
    ''' Only shared members; not instantiable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Crea los registros faltantes (1..n) según el <c>Mod_CantidadMesas</c>
    ''' de la configuración y actualiza la columna <c>activo</c> con ese mismo conteo
    ''' (1..n visibles, el resto queda como inactivo). Idempotente.
    ''' </summary>
    Public Shared Sub EnsureMesas()
        Dim leida As Boolean
        Dim cantidad = LeerCantidadConfigurada(leida)
        Using con As New SQLiteConnection(ConnString())
            con.Open()
            Using tran = con.BeginTransaction()
                ' Crear las mesas hasta la cantidad configurada. INSERT OR IGNORE
                ' no toca los registros existentes — conservan su estado.
                For n = 1 To cantidad
                    ' Existing tables are skipped only through a uniqueness conflict on numero.
                    ' Reruns keep their estado and pedido.
                    Using cmd As New SQLiteCommand("INSERT OR IGNORE INTO salon_mesas (numero, estado, activo) VALUES (@n, 'libre', 1)", con, tran)
                        cmd.Parameters.AddWithValue("@n", n)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                ' La columna 'activo' refleja la cantidad configurada: las mesas
                ' 1..cantidad quedan visibles; el resto se oculta del salón pero sus
                ' registros (estado, historial) se conservan.
                Using cmd As New SQLiteCommand(
                    "UPDATE salon_mesas SET activo = CASE WHEN numero <= @n THEN 1 ELSE 0 END, " &
                    "updated_at = datetime('now','localtime')", con, tran)
                    ' Lowering the count hides higher-numbered tables even when they are ocupada
                    ' or por_cobrar. Every transition requires activo=1, so such a table keeps its
                    ' pedido and cannot be freed until the count is raised again.
                    cmd.Parameters.AddWithValue("@n", cantidad)
                    ' A count not read (no key, or a read error that GetConfigValue also returns
                    ' as "") hides no table.
                    If leida Then cmd.ExecuteNonQuery()
                End Using
                ' The inserts and the activo update commit together. An exception before this
                ' point leaves the table unchanged and propagates to the caller, since this method
                ' has no Try.
                tran.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Devuelve la cantidad de mesas que el admin configuró en "Mod_CantidadMesas"
    ''' (entre 1 y 60). Si no hay valor guardado, usa el default (20).
    ''' </summary>
    Public Shared Function LeerCantidadConfigurada(Optional ByRef leida As Boolean = False) As Integer
        Try
            ' El mismo valor que guarda Configuracion (Mod_CantidadMesas en ConfigurationService).
            Dim v = ConfigurationService.Instance.GetConfigValue(CFG_CANTIDAD_MESAS, "")
            leida = v <> ""
            Dim n As Integer
            ' The value must parse as a positive integer and is capped at 60. For example,
            ' "75" gives 60, while "0", "-3" or "abc" fall through to the default.
            If Integer.TryParse(v, n) AndAlso n > 0 Then
                Return Math.Min(n, 60)
            End If
        Catch ex As Exception
        End Try
        ' Also reached when the key is missing or when any database error occurs.
        Return CANTIDAD_MESAS_DEFAULT
    End Function

    ''' <summary>Mesas activas del salón con su estado y (si aplica) pedido vinculado.</summary>
    Public Shared Function ListarMesas() As List(Of MesaTile)
        Dim res As New List(Of MesaTile)
        Try
            Using con As New SQLiteConnection(ConnString())
                con.Open()
                Using cmd As New SQLiteCommand(
                    "SELECT m.numero, m.etiqueta, m.estado, m.pedido_id, m.abierta_at, " &
                    "       m.reserva_hora, m.reserva_nombre, " &
                    "       COALESCE(p.total, 0) AS total, " &
                    "       COALESCE((SELECT COUNT(*) FROM pedido_detalle d WHERE d.pedido_id = m.pedido_id), 0) AS items " &
                    "FROM salon_mesas m " &
                    "LEFT JOIN pedidos p ON p.id = m.pedido_id " &
                    "WHERE m.activo = 1 " &
                    "ORDER BY m.numero", con)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            Dim t As New MesaTile With {
                                .Numero = Convert.ToInt32(rd("numero")),
                                .Etiqueta = LeerTexto(rd("etiqueta")),
                                .Estado = If(LeerTexto(rd("estado")), ESTADO_LIBRE),
                                .Total = LeerDecimal(rd("total")),
                                .Items = Convert.ToInt32(rd("items")),
                                .ReservaHora = LeerTexto(rd("reserva_hora")),
                                .ReservaNombre = LeerTexto(rd("reserva_nombre"))
                            }
                            If Not IsDBNull(rd("pedido_id")) Then
                                t.PedidoId = Convert.ToInt32(rd("pedido_id"))
                            End If
                            Dim abierta = LeerTexto(rd("abierta_at"))
                            Dim adt As DateTime
                            ' An unparsable or empty abierta_at leaves AbiertaAt as Nothing.
                            If Not String.IsNullOrEmpty(abierta) AndAlso DateTime.TryParse(abierta, adt) Then t.AbiertaAt = adt
                            res.Add(t)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        ' An error partway through returns the rows read so far, possibly none.
        Return res
    End Function

    ''' <summary>
    ''' Resumen del turno: "ocupadas" = mesas ocupada+por_cobrar;
    ''' "por cobrar" = Σ total de los pedidos de las mesas en por_cobrar; "ventas del
    ''' turno" = Σ total de ventas registradas hoy que no estén anuladas.
    ''' </summary>
    Public Shared Function ObtenerResumenTurno() As ResumenTurno
        Dim r As New ResumenTurno()
        Try
            Using con As New SQLiteConnection(ConnString())
                con.Open()
                Using cmd As New SQLiteCommand(
                    "SELECT " &
                    " (SELECT COUNT(*) FROM salon_mesas WHERE activo=1 AND estado IN ('ocupada','por_cobrar')), " &
                    " (SELECT COUNT(*) FROM salon_mesas WHERE activo=1), " &
                    " (SELECT COALESCE(SUM(p.total),0) FROM salon_mesas m JOIN pedidos p ON p.id = m.pedido_id " &
                    "   WHERE m.activo=1 AND m.estado='por_cobrar'), " &
                    " (SELECT COALESCE(SUM(total),0) FROM ventas WHERE fecha = date('now','localtime') AND estado <> 'anulada')", con)
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            r.MesasOcupadas = Convert.ToInt32(rd.GetValue(0))
                            r.MesasTotal = Convert.ToInt32(rd.GetValue(1))
                            r.PorCobrar = LeerDecimal(rd.GetValue(2))
                            r.VentasTurno = LeerDecimal(rd.GetValue(3))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        ' On error the summary is all zeros.
        Return r
    End Function

    ''' <summary>
    ''' Domicilios registrados hoy (según <c>fecha</c>), los 10 más recientes primero.
    ''' Se muestra cliente + valor y un estado genérico "Registrado".
    ''' </summary>
    Public Shared Function ListarDomiciliosDelDia() As List(Of DomicilioActivo)
        Dim res As New List(Of DomicilioActivo)
        Try
            Using con As New SQLiteConnection(ConnString())
                con.Open()
                Using cmd As New SQLiteCommand(
                    "SELECT d.id, COALESCE(NULLIF(c.nombre,''), d.concepto, 'Cliente') AS cliente, d.valor " &
                    "FROM domicilios d LEFT JOIN clientes c ON c.id = d.cliente_id " &
                    "WHERE d.fecha = date('now','localtime') " &
                    "ORDER BY d.id DESC LIMIT 10", con)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            res.Add(New DomicilioActivo With {
                                .Id = Convert.ToInt32(rd("id")),
                                .Cliente = LeerTexto(rd("cliente")),
                                .EstadoTexto = "Registrado",
                                .Valor = LeerDecimal(rd("valor"))
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return res
    End Function

    ''' <summary>Abrir mesa: libre|reservada -> ocupada + pedidoId. Limpia la reserva.</summary>
    Public Shared Function AbrirMesa(numero As Integer, pedidoId As Integer) As Boolean
        ' Also clears any reservation. pedidoId is stored without checking that the pedido exists.
        Return Transicion("UPDATE salon_mesas SET estado='ocupada', pedido_id=@p, " &
            "abierta_at=datetime('now','localtime'), reserva_hora=NULL, reserva_nombre=NULL, " &
            "updated_at=datetime('now','localtime') " &
            "WHERE numero=@n AND activo=1 AND estado IN ('libre','reservada')",
            Sub(cmd)
                cmd.Parameters.AddWithValue("@p", pedidoId)
                cmd.Parameters.AddWithValue("@n", numero)
            End Sub)
    End Function

    ''' <summary>ocupada -> por_cobrar.</summary>
    Public Shared Function MarcarPorCobrar(numero As Integer) As Boolean
        Return Transicion("UPDATE salon_mesas SET estado='por_cobrar', " &
            "updated_at=datetime('now','localtime') WHERE numero=@n AND activo=1 AND estado='ocupada'",
            Sub(cmd) cmd.Parameters.AddWithValue("@n", numero))
    End Function

    ''' <summary>ocupada|por_cobrar -> libre. Desvincula el pedido.</summary>
    Public Shared Function LiberarMesa(numero As Integer) As Boolean
        ' The reservation fields are not touched here. They are already cleared when the table is
        ' opened.
        Return Transicion("UPDATE salon_mesas SET estado='libre', pedido_id=NULL, cliente_id=NULL, " &
            "abierta_at=NULL, updated_at=datetime('now','localtime') " &
            "WHERE numero=@n AND activo=1 AND estado IN ('ocupada','por_cobrar')",
            Sub(cmd) cmd.Parameters.AddWithValue("@n", numero))
    End Function

    ''' <summary>libre -> reservada (solo registro de cuáles tienen reserva).</summary>
    Public Shared Function Reservar(numero As Integer, hora As String, nombre As String) As Boolean
        Return Transicion("UPDATE salon_mesas SET estado='reservada', reserva_hora=@h, reserva_nombre=@r, " &
            "updated_at=datetime('now','localtime') WHERE numero=@n AND activo=1 AND estado='libre'",
            Sub(cmd)
                ' Null hora or nombre is stored as an empty string, so ListarMesas returns ""
                ' rather than Nothing.
                cmd.Parameters.AddWithValue("@h", If(hora, ""))
                cmd.Parameters.AddWithValue("@r", If(nombre, ""))
                cmd.Parameters.AddWithValue("@n", numero)
            End Sub)
    End Function

    ''' <summary>reservada -> libre.</summary>
    Public Shared Function CancelarReserva(numero As Integer) As Boolean
        Return Transicion("UPDATE salon_mesas SET estado='libre', reserva_hora=NULL, reserva_nombre=NULL, " &
            "updated_at=datetime('now','localtime') WHERE numero=@n AND activo=1 AND estado='reservada'",
            Sub(cmd) cmd.Parameters.AddWithValue("@n", numero))
    End Function

    ' ==================== Helpers ====================

    Private Shared Function Transicion(sql As String, bind As Action(Of SQLiteCommand)) As Boolean
        Try
            Using con As New SQLiteConnection(ConnString())
                con.Open()
                Using tran = con.BeginTransaction()
                    Dim n As Integer
                    Using cmd As New SQLiteCommand(sql, con, tran)
                        bind(cmd)
                        n = cmd.ExecuteNonQuery()
                    End Using
                    tran.Commit()
                    ' Succeeds only when exactly one row changed. Zero rows means the table is
                    ' missing, inactive or not in the required source state, so a second cashier
                    ' acting on a table another cashier just moved gets False. The commit still
                    ' runs in that case, with nothing written.
                    Return n = 1
                End Using
            End Using
        Catch ex As Exception
            ' Any error, including ConnString throwing, also returns False, so callers cannot tell
            ' a failure from a refused transition.
            Return False
        End Try
    End Function

    Private Shared Function ConnString() As String
        ' Any data service other than the SQLite one throws. Reads and transitions catch this and
        ' return defaults or False.
        Dim svc = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
        If svc IsNot Nothing Then Return svc.ConnectionString
        Throw New InvalidOperationException("La base local SQLite no esta disponible (V15DataServiceFactory).")
    End Function

    Private Shared Function LeerTexto(v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
        Return v.ToString()
    End Function

    Private Shared Function LeerDecimal(v As Object) As Decimal
        If v Is Nothing OrElse IsDBNull(v) Then Return 0D
        Dim d As Decimal
        ' Parsed with the current culture. Text that does not parse gives 0.
        If Decimal.TryParse(v.ToString(), d) Then Return d
        Return 0D
    End Function

    ''' <summary>Item "mesa" de la cuadrícula del salón.</summary>
    Public NotInheritable Class MesaTile
        Public Property Numero As Integer
        Public Property Etiqueta As String
        Public Property Estado As String = ESTADO_LIBRE
        ''' <summary>
        ''' Nothing when the table has no linked pedido.
        ''' </summary>
        Public Property PedidoId As Integer?
        Public Property Total As Decimal
        Public Property Items As Integer
        Public Property AbiertaAt As DateTime?
        Public Property ReservaHora As String
        Public Property ReservaNombre As String
    End Class

    Public NotInheritable Class ResumenTurno
        Public Property MesasOcupadas As Integer
        Public Property MesasTotal As Integer
        Public Property PorCobrar As Decimal
        Public Property VentasTurno As Decimal
    End Class

    Public NotInheritable Class DomicilioActivo
        Public Property Id As Integer
        Public Property Cliente As String
        Public Property EstadoTexto As String
        Public Property Valor As Decimal
    End Class
End Class
