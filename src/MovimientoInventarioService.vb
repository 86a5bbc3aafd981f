Option Compare Text

Imports System.Data.SQLite

''' <summary>
''' Implementación del servicio canónico de movimientos de inventario.
'''
''' <para>
''' <b>INVARIANTE UNIFICADORA TRANSACCIONAL:</b> este servicio garantiza que dentro
''' de la misma transacción SQLite queden AMBOS efectos atómicamente:
'''  1) El INSERT/UPDATE de movimientos_inventario (canónico).
'''  2) El delta incremental de stock físico (insumos.inventario) que ese
'''     movimiento aporta cuando es_inventariable = 1.
'''
''' Si la transacción hace Rollback, ni el movimiento canónico se persiste NI el
''' stock se ajusta. Si hace Commit, ambos efectos son visibles juntos.
''' </para>
'''
''' <para>
''' Implementación del API operativo: el servicio se inicializa con el string de
''' conexión SQLite (path/conexión a la BD seleccionada del negocio) y lo usa para
''' abrir una conexión propia y una transacción durante cada llamada. NO comparte
''' conexión con la UI ni con otros servicios; sólo el inventario se encapsula aquí.
''' </para>
''' </summary>
Public Class MovimientoInventarioService
    Implements IMovimientoInventarioService
    ''' <summary>
    ''' Desktop debe registrar colaborador/usuario activo en movimientos (trazabilidad).
    ''' Resuelve el usuario activo del escritorio hacia usuarios.id para escribir
    ''' movimientos desde compra/ajuste/control directo.
    ''' </summary>
    Public Shared Function UsuarioIdActivoODbNull(connectionString As String) As Object
        Try
            Dim nombreActivo As String = Variables_Generales.Usuario
            If Not String.IsNullOrWhiteSpace(nombreActivo) AndAlso
               Not String.IsNullOrWhiteSpace(connectionString) Then
                Using conn As New SQLiteConnection(connectionString)
                    conn.Open()
                    Dim idPorNombre = ResolveUsuarioIdPorNombreConn(conn, Nothing, nombreActivo)
                    If idPorNombre IsNot Nothing AndAlso idPorNombre IsNot DBNull.Value Then
                        Return idPorNombre
                    End If
                End Using
            End If
        Catch
        End Try
        ' This runs only when the name lookup found nothing or threw, since every error there is
        ' swallowed.
        Try
            ' Primera fila de permisos del usuario logueado
            If Variables_Generales.Usuario_Permisos IsNot Nothing AndAlso
               Variables_Generales.Usuario_Permisos.Rows.Count > 0 AndAlso
               Not String.IsNullOrWhiteSpace(connectionString) Then
                ' The parsed ID must be positive and must still exist in usuarios before it is
                ' returned. The first path returns the value read from the database, while this
                ' one returns a boxed Integer.
                Dim usuarioId As Integer
                If Integer.TryParse(Convert.ToString(Variables_Generales.Usuario_Permisos.Rows(0)("ID")), usuarioId) AndAlso
                   usuarioId > 0 Then
                    Using conn As New SQLiteConnection(connectionString)
                        conn.Open()
                        Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM usuarios WHERE id = @id", conn)
                            cmd.Parameters.AddWithValue("@id", usuarioId)
                            If Convert.ToInt32(cmd.ExecuteScalar()) > 0 Then
                                Return usuarioId
                            End If
                        End Using
                    End Using
                End If
            End If
        Catch
        End Try
        Return DBNull.Value
    End Function
    ''' <summary>Resuelve <c>usuarios.id</c> por nombre o nombre completo.</summary>
    Friend Shared Function ResolveUsuarioIdPorNombreConn(conn As SQLiteConnection, tx As SQLiteTransaction, nombre As String) As Object
        If String.IsNullOrWhiteSpace(nombre) Then Return DBNull.Value
        Try
            ' tx may be Nothing when this is called outside a transaction, as
            ' UsuarioIdActivoODbNull does.
            Using cmd As New SQLiteCommand(
                "SELECT id FROM usuarios " &
                "WHERE LOWER(TRIM(nombre)) = LOWER(TRIM(@n)) " &
                "OR LOWER(TRIM(COALESCE(nombre_completo,''))) = LOWER(TRIM(@n)) LIMIT 1",
                conn, tx)
                cmd.Parameters.AddWithValue("@n", nombre)
                Dim res = cmd.ExecuteScalar()
                Return If(res Is Nothing OrElse res Is DBNull.Value, DBNull.Value, res)
            End Using
        Catch
            ' If the first query fails, this retry matches on nombre only and drops
            ' nombre_completo. Any further error yields DBNull.
            Try
                Using cmd As New SQLiteCommand(
                    "SELECT id FROM usuarios WHERE LOWER(TRIM(nombre)) = LOWER(TRIM(@n)) LIMIT 1",
                    conn, tx)
                    cmd.Parameters.AddWithValue("@n", nombre)
                    Dim res = cmd.ExecuteScalar()
                    Return If(res Is Nothing OrElse res Is DBNull.Value, DBNull.Value, res)
                End Using
            Catch
                Return DBNull.Value
            End Try
        End Try
    End Function

    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        ' A whitespace-only string is rejected as well as Nothing.
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentNullException(NameOf(connectionString))
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Upsert idempotente canónico para sync desktop (PG→SQLite). Resuelve
    ''' <c>insumo_id</c>/<c>egreso_id</c> locales por sus sync_id; si el insumo
    ''' no existe localmente se crea cuando el payload trae sync_uuid y nombre,
    ''' de lo contrario <c>insumo_id</c> queda NULL. Hidrata raw_json + sync_id,
    ''' flujo api_workflow. Todo en una sola TX para mantener la atomicidad.
    '''
    ''' <para>
    ''' <b>INVARIANTE UNIFICADORA TRANSACCIONAL:</b>
    ''' el INSERT/UPDATE de <c>movimientos_inventario</c> y el ajuste de
    ''' <c>insumos.inventario</c> son <b>atómicos juntos</b>: si la TX hace COMMIT
    ''' persisten ambos efectos; si hace ROLLBACK ninguno. El delta de stock se
    ''' aplica de forma incremental dentro de la misma TX.
    ''' </para>
    ''' <para>
    ''' Devuelve el id local del movimiento.
    ''' </para>
    ''' </summary>
    Public Function UpsertFromSync(p As MovimientoInventarioSyncDto) As Integer Implements IMovimientoInventarioService.UpsertFromSync
        If p Is Nothing Then Throw New ArgumentNullException(NameOf(p))
        ' sync_id is both the ON CONFLICT key of the upsert and the key used to read the prior
        ' state, so every call needs it.
        If String.IsNullOrWhiteSpace(p.SyncId) Then
            'Sin Sync_ID no hay idempotencia posible.
            Throw New ArgumentException("MovimientoInventarioSyncDto.SyncId obligatorio para idempotencia.")
        End If

        ' Each call opens its own connection and TX, so nothing is shared with other callers.
        Using conn As New SQLiteConnection(_connectionString)
            conn.Open()
            Using tx As SQLiteTransaction = conn.BeginTransaction()
                Try
                    ' 1) Resolver insumo_id por sync_uuid (barrera canónica que se
                    '    aplica a las rutas de inserción de movimientos_inventario).
                    '    Si el insumo no existe localmente y el payload trae
                    '    InsumoSyncId e InsumoNombre, el helper lo AUTO-CREA con el
                    '    sync_uuid para preservar la identidad cross-aplicación desde
                    '    la primera sincronización. Sin esa identidad queda NULL.
                    Dim wasCreated As Boolean = False
                    ' This must run before the prior state is read and before the upsert, because
                    ' the upsert writes the resolved insumo_id. An insumo created here exists only
                    ' if this TX commits.
                    Dim insumoId = ResolveOrCreateInsumoFromPayload(conn, tx, p, wasCreated)

                    ' 2) Resolver egreso_id
                    Dim egresoId = ResolveEgresoIdBySyncId(conn, tx, p.EgresoSyncId)

                    ' 3) Leer el ESTADO PRE-UPSERT del movimiento (si existía antes)
                    ' para calcular el delta correcto cuando hubo cambio de
                    ' insumo_id y/o cantidad.
                    Dim prevInsumoId As Object = DBNull.Value
                    Dim prevDeltaStock As Decimal = 0D
                    Using selPrev As New SQLiteCommand(
                        "SELECT insumo_id, cantidad, tipo, es_inventariable, COALESCE(stock_aplicado, 0) AS stock_aplicado FROM movimientos_inventario WHERE sync_id = @sid LIMIT 1", conn, tx)
                        selPrev.Parameters.AddWithValue("@sid", p.SyncId)
                        Using r = selPrev.ExecuteReader()
                            If r.Read() Then
                                prevInsumoId = r("insumo_id")
                                Dim prevCantidad As Decimal = If(IsDBNull(r("cantidad")), 0D, Convert.ToDecimal(r("cantidad")))
                                Dim prevTipo As String = If(IsDBNull(r("tipo")), "", Convert.ToString(r("tipo")))
                                Dim prevEsInv As Boolean = Not IsDBNull(r("es_inventariable")) AndAlso Convert.ToInt32(r("es_inventariable")) = 1
                                ' Only a row that was inventariable and has stock_aplicado = 1
                                ' leaves a footprint to revert. A row with stock_aplicado 0 or
                                ' NULL yields prevDeltaStock = 0, so re-syncing it applies the
                                ' full new delta.
                                Dim prevAplicado As Boolean = Convert.ToInt32(r("stock_aplicado")) = 1
                                If prevEsInv AndAlso prevAplicado Then
                                    prevDeltaStock = SignoTipoStock(prevTipo) * prevCantidad
                                End If
                            End If
                        End Using
                    End Using

                    ' 3-bis) NORMALIZACION PRE-INSERT: forzar canon del 'tipo'
                    ' ANTES de escribir la fila (alias legacy 'compra', 'merma', etc.).
                    Dim fechaStr = p.Fecha.ToString("yyyy-MM-dd")
                    ' A payload Fecha whose time of day is exactly 00:00 is stored with the
                    ' current clock time. A movement truly at midnight cannot be told apart from a
                    ' date-only one.
                    Dim horaStr = If(p.Fecha.TimeOfDay = TimeSpan.Zero, DateTime.Now.ToString("HH:mm"), p.Fecha.ToString("HH:mm"))
                    Dim tipoCanon = CanonTipoDesktop(p.Tipo)

                    ' Desktop debe registrar colaborador/usuario activo en movimientos.
                    Dim usuarioIdActivo As Object = ResolveUsuarioFromPayload(conn, tx, p)
                    Dim notaCanon As String = If(p.Nota, "")

                    ' Si no se pudo resolver ni crear el insumo, el movimiento
                    ' canónico se persiste igual con insumo_id=NULL, pero el stock
                    ' NO se mueve en esta TX; la nota lleva una alerta legible para
                    ' diagnóstico.
                    If (insumoId Is Nothing OrElse insumoId Is DBNull.Value) Then
                        Dim nombreTrim As String = If(Not String.IsNullOrWhiteSpace(p.InsumoNombre), p.InsumoNombre.Trim(), If(p.InsumoSyncId, "").Trim())
                        ' The prefix is built from the payload nota, not the stored one, so
                        ' repeated syncs do not stack alerts. Example: InsumoNombre " Harina "
                        ' gives "[ALERTA: insumo no vinculado 'Harina', stock NO aplicado] "
                        ' followed by the nota. With both name and sync id blank, the quoted part
                        ' is omitted.
                        notaCanon = ("[ALERTA: insumo no vinculado" & If(String.IsNullOrWhiteSpace(nombreTrim), "", String.Format(" '{0}'", nombreTrim)) & ", stock NO aplicado] " & notaCanon).Trim()
                    End If

                    ' 4) UPSERT idempotente canónico.
                    ' stock_aplicado se escribe como constante 1 junto con
                    ' insumo_id y egreso_id resueltos: el delta del paso 5 se
                    ' aplica en esta misma TX, así que toda fila procesada por
                    ' aquí ya tiene su efecto físico en insumos.inventario.
                    Dim movimientoId As Integer
                    Using cmd As New SQLiteCommand(
                        "INSERT INTO movimientos_inventario " &
                        "(sync_id, business_id, factura_item_id, " &
                        " egreso_id, insumo_id, tipo, cantidad, precio_unitario, costo_total, " &
                        " es_inventariable, raw_json, fecha, hora, usuario_id, nota, " &
                        " sync_source, synced_at, stock_aplicado) " &
                        "VALUES (@sid, @bid, @fii, @eid, @iid, @tipo, @cant, @pu, @ct, " &
                        "        @einv, @raw, @fecha, @hora, @uid, @nota, 'api_workflow', " &
                        "        datetime('now','localtime'), 1) " &
                        "ON CONFLICT(sync_id) DO UPDATE SET " &
                        "    business_id      = excluded.business_id, " &
                        "    factura_item_id  = excluded.factura_item_id, " &
                        "    egreso_id        = excluded.egreso_id, " &
                        "    insumo_id        = excluded.insumo_id, " &
                        "    tipo             = excluded.tipo, " &
                        "    cantidad         = excluded.cantidad, " &
                        "    precio_unitario  = excluded.precio_unitario, " &
                        "    costo_total      = excluded.costo_total, " &
                        "    es_inventariable = excluded.es_inventariable, " &
                        "    raw_json         = excluded.raw_json, " &
                        "    fecha            = excluded.fecha, " &
                        "    hora             = excluded.hora, " &
                        "    usuario_id       = excluded.usuario_id, " &
                        "    nota             = excluded.nota, " &
                        "    synced_at        = datetime('now','localtime'), " &
                        "    stock_aplicado   = 1 " &
                        "RETURNING id",
                        conn, tx)
                        cmd.Parameters.AddWithValue("@sid", p.SyncId)
                        ' A missing BusinessId is stored as an empty string, not NULL.
                        cmd.Parameters.AddWithValue("@bid", If(p.BusinessId, ""))
                        ' Sin referencia de factura_item se envía NULL explícito.
                        cmd.Parameters.AddWithValue("@fii", If(String.IsNullOrEmpty(p.FacturaItemId), DirectCast(DBNull.Value, Object), p.FacturaItemId))
                        cmd.Parameters.AddWithValue("@eid", If(egresoId, DBNull.Value))
                        cmd.Parameters.AddWithValue("@iid", If(insumoId, DBNull.Value))
                        cmd.Parameters.AddWithValue("@tipo", tipoCanon)
                        cmd.Parameters.AddWithValue("@cant", p.Cantidad)
                        cmd.Parameters.AddWithValue("@pu", p.PrecioUnitario)
                        cmd.Parameters.AddWithValue("@ct", p.CostoTotal)
                        cmd.Parameters.AddWithValue("@einv", If(p.EsInventariable, 1, 0))
                        cmd.Parameters.AddWithValue("@raw", If(p.RawJson, ""))
                        cmd.Parameters.AddWithValue("@fecha", fechaStr)
                        cmd.Parameters.AddWithValue("@hora", horaStr)
                        ' When no user matches, this is DBNull and usuario_id is written as NULL.
                        cmd.Parameters.AddWithValue("@uid", usuarioIdActivo)
                        cmd.Parameters.AddWithValue("@nota", If(notaCanon, ""))
                        ' RETURNING id yields the row id on both the insert and the ON CONFLICT
                        ' update path. The caller always gets the local id of the movement.
                        movimientoId = Convert.ToInt32(cmd.ExecuteScalar())
                    End Using

                    ' 5) Aplicar el DELTA incremental al stock físico DENTRO de la
                    '    misma TX, a partir del ESTADO PRE-UPSERT (prevInsumoId,
                    '    prevDeltaStock leídos en el paso 3):
                    '   CASO A: INSERT FRESCO     -> prevInsumoId=NULL,  prev=0
                    '           aplica solo el nuevo delta al insumo nuevo.
                    '   CASO B: UPDATE mismo insumo con nueva cantidad
                    '           o tipo           -> prevInsumoId=X,     prev=delta_prev
                    '           aplica solo delta_nuevo - delta_prev al insumo X.
                    '   CASO C: UPDATE cambia insumo (X -> Y)
                    '           -> prevInsumoId=X, prev=delta_prev
                    '           a) revierte delta_prev de X.
                    '           b) aplica delta_nuevo completo a Y.
                    Dim newDeltaStock As Decimal = If(p.EsInventariable, SignoTipoStock(tipoCanon) * p.Cantidad, 0D)
                    ' The ids are compared through Convert.ToInt64 because both arrive as boxed
                    ' objects, and Object equality would not compare their values. Example of the
                    ' net delta: the stored row was Entrada 10 (+10) and the payload is now
                    ' Entrada 7 (+7), so the insumo receives 7 - 10 = -3.
                    If prevInsumoId IsNot Nothing AndAlso prevInsumoId IsNot DBNull.Value AndAlso
                       insumoId IsNot Nothing AndAlso insumoId IsNot DBNull.Value AndAlso
                       Convert.ToInt64(prevInsumoId) = Convert.ToInt64(insumoId) Then
                        ' CASO B: el insumo es el mismo.
                        ' Aplicamos solo el delta neto = delta_nuevo - delta_prev.
                        AplicarDeltaStock(conn, tx, insumoId, newDeltaStock - prevDeltaStock)
                    Else
                        ' CASO A / CASO C: revertimos la huella del movimiento sobre
                        ' el insumo viejo y aplicamos la nueva al insumo nuevo.
                        ' AplicarDeltaStock ignora insumo_id NULL y delta cero, así
                        ' que las invocaciones son seguras siempre.
                        AplicarDeltaStock(conn, tx, prevInsumoId, -prevDeltaStock)
                        AplicarDeltaStock(conn, tx, insumoId, newDeltaStock)
                    End If

                    ' Commit happens before the background sync is launched. That sync receives
                    ' the connection string, not this connection, and the new insumo row is only
                    ' visible to other connections after commit.
                    tx.Commit()

                    ' 5-bis) Tras commit exitoso, si el insumo se creó dentro de
                    '   esta TX se sincroniza en segundo plano con el panel sin
                    '   esperar al siguiente ciclo. Fire-and-forget: el delta
                    '   incremental ya quedó aplicado.
                    If wasCreated AndAlso insumoId IsNot Nothing AndAlso insumoId IsNot DBNull.Value Then
                        Try
                            Dim immInsumoId As Long = Convert.ToInt64(insumoId)
                            Dim immBusinessId As String = If(p.BusinessId, "")
                            Dim immConn As String = _connectionString
                            ' The task is never awaited. Its failures are not observed here, and
                            ' the Catch only covers starting it. The values are copied into locals
                            ' first so the lambda captures fixed values.
                            Task.Run(Function()
                                         Return SQLiteToPostgresSyncService.TrySyncSingleInsumoToPanelAsync(immInsumoId, immBusinessId, immConn)
                                     End Function)
                        Catch ex As Exception
                        End Try
                    End If
                    Return movimientoId
                Catch
                    ' The rollback also undoes an insumo auto-created or backfilled in step 1. It
                    ' also undoes every stock delta already applied. The exception is then
                    ' rethrown to the caller.
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>Resuelve insumo_id local por la identidad canónica <c>sync_uuid</c>.
    ''' Tolerante a schemas viejos: si la columna todavía no existe (DB sin
    ''' migración v1.0.0.854) la query cae al CATCH y devuelve <c>DBNull</c>
    ''' para que ResolveOrCreateInsumoFromPayload siga con el fallback por nombre.</summary>
    Private Shared Function ResolveInsumoIdBySyncId(conn As SQLiteConnection, tx As SQLiteTransaction, insumoSyncId As String) As Object
        If String.IsNullOrWhiteSpace(insumoSyncId) Then Return DBNull.Value
        Try
            ' Rows with an empty sync_uuid are excluded, so a blank never matches a blank.
            ' Comparison ignores case and hyphens, so "AB-12" matches "ab12".
            Using cmd As New SQLiteCommand(
                "SELECT id FROM insumos WHERE COALESCE(sync_uuid,'') <> '' " &
                "AND REPLACE(LOWER(sync_uuid),'-','') = REPLACE(LOWER(@sid),'-','') LIMIT 1",
                conn, tx)
                cmd.Parameters.AddWithValue("@sid", insumoSyncId)
                Dim res = cmd.ExecuteScalar()
                Return If(res Is Nothing OrElse res Is DBNull.Value, DBNull.Value, res)
            End Using
        Catch
            ' Columna sync_uuid aún no creada (esquema viejo). El caller hará
            ' fallback por nombre.
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>Normaliza el tipo de movimiento hacia el canón que el CHECK de
    ''' SQLite acepta (Aumento/Dano/Desperdicio/Entrada/Salida/Devolucion/Venta).
    ''' Si se le pasa un tipo no reconocido, lo devuelve solo recortado.</summary>
    Public Shared Function CanonTipoDesktop(tipo As String) As String
        ' Nothing and blank map to "Entrada". Because of that, tipo is never Nothing when the last
        ' line runs. Literals outside this list, such as "Venta" or "ajuste", are returned trimmed
        ' with their original casing.
        Dim t = If(tipo, "").Trim().ToLowerInvariant()
        Select Case t
            Case "", "entrada", "compra" : Return "Entrada"
            Case "aumento" : Return "Aumento"
            Case "merma", "desperdicio" : Return "Desperdicio"
            Case "dano", "daño" : Return "Dano"
            Case "salida" : Return "Salida"
            Case "devolucion", "devolución" : Return "Devolucion"
        End Select
        Return tipo.Trim()
    End Function

    ''' <summary>Mapea (incl. alias legacy antiguos del panel) el tipo de movimiento
    ''' hacia la nomenclatura canónica del dominio desktop y web
    ''' (Aumento / Dano / Desperdicio / Entrada / Salida / Devolucion / Venta).
    ''' Disipa el desajuste histórico entre:
    '''    panel C# enum: Compra / Devolucion / Ajuste / Merma
    '''    desktop / API canónica: Entrada / Salida / Aumento / Devolucion /
    '''                            Venta / Dano / Desperdicio
    ''' Convierte 'merma' → 'Desperdicio' y 'ajuste' → 'Aumento', dejando el resto
    ''' solo recortado para conservar literales que el panel pueda inyectar.</summary>
    Public Shared Function TipoCanonicoDominio(tipo As String) As String
        Dim t = If(tipo, "").Trim().ToLowerInvariant()
        Select Case t
            Case "merma" : Return "Desperdicio"
            ' Unlike CanonTipoDesktop, this maps "ajuste" to Aumento and leaves "compra"
            ' unchanged.
            Case "ajuste" : Return "Aumento"
            Case Else : Return If(tipo, "").Trim()
        End Select
    End Function

    ''' <summary>Devuelve los tipos LEGACY (pre-canónicos) que aún emite el panel
    ''' C# para un tipo canónico dado. Inverso de TipoCanonicoDominio, para
    ''' alimentar IN-clauses que sobrevivan el rename en una BD que tenga
    ''' registros anteriores.
    '''
    ''' El panel manda 'Merma' / 'Ajuste' mientras que el canon del desktop / API
    ''' es 'Desperdicio' / 'Aumento'. Si los SELECTs filtran solo por el canónico
    ''' se pierde lo escrito antes de la migración; por eso el desktop debe
    ''' mantenerlos en los WHERE para mostrar historial completo.</summary>
    Public Shared Function AliasHistoricosDe(tipoCanonico As String) As String()
        Dim t = If(tipoCanonico, "").Trim().ToLowerInvariant()
        Select Case t
            Case "desperdicio" : Return New String() {"Merma"}
            Case "aumento" : Return New String() {"Ajuste"}
            ' An empty array, never Nothing, so callers can always iterate the result.
            Case Else : Return New String() {}
        End Select
    End Function

    ''' <summary>Mapea el registrador del payload hacia <c>usuarios.id</c>. Empieza
    ''' por el link <c>colaborador_uuid</c> del panel, cae a un match por nombre
    ''' y, como último recurso, busca el nombre empotrado en la nota del panel
    ''' (<c>"Registrado por X"</c>); si nada matchea devuelve DBNull.</summary>
    Private Shared Function ResolveUsuarioFromPayload(conn As SQLiteConnection, tx As SQLiteTransaction, p As MovimientoInventarioSyncDto) As Object
        ' The lookup order is colaborador_uuid, then UsuarioNombre, then the name after
        ' "Registrado por " in the nota. An error in the uuid query is swallowed and the next
        ' source is tried.
        If Not String.IsNullOrWhiteSpace(p.ColaboradorUuid) Then
            Try
                Using cmd As New SQLiteCommand(
                    "SELECT id FROM usuarios " &
                    "WHERE COALESCE(colaborador_uuid,'') <> '' " &
                    "AND REPLACE(LOWER(colaborador_uuid),'-','') = " &
                    "    REPLACE(LOWER(@u),'-','') LIMIT 1",
                    conn, tx)
                    cmd.Parameters.AddWithValue("@u", p.ColaboradorUuid)
                    Dim res = cmd.ExecuteScalar()
                    If res IsNot Nothing AndAlso res IsNot DBNull.Value Then
                        Return res
                    End If
                End Using
            Catch
            End Try
        End If
        Dim byNombre = ResolveUsuarioIdPorNombreConn(conn, tx, p.UsuarioNombre)
        If byNombre IsNot Nothing AndAlso byNombre IsNot DBNull.Value Then
            Return byNombre
        End If
        Dim nombreRegistradoPor = ParseNombreRegistradoPor(p.Nota)
        Dim byRegistradoPor = ResolveUsuarioIdPorNombreConn(conn, tx, nombreRegistradoPor)
        If byRegistradoPor IsNot Nothing AndAlso byRegistradoPor IsNot DBNull.Value Then
            Return byRegistradoPor
        End If
        Return DBNull.Value
    End Function

    ''' <summary>Extrae el texto que aparece después de la marca
    ''' <c>"Registrado por "</c> dentro de la nota del panel, recortado.</summary>
    Friend Shared Function ParseNombreRegistradoPor(nota As String) As String
        If String.IsNullOrWhiteSpace(nota) Then Return ""
        Dim marca As String = "Registrado por "
        ' The search is case-insensitive and finds the first occurrence. The marker needs its
        ' trailing space. Everything after it up to the end of the nota is taken. Example:
        ' "Conteo. Registrado por X" gives "X".
        Dim idx = nota.IndexOf(marca, StringComparison.OrdinalIgnoreCase)
        If idx < 0 Then Return ""
        Return nota.Substring(idx + marca.Length).Trim()
    End Function

    ''' <summary>Devuelve el signo que aplica un movimiento al stock físico:
    '''   +1 para entradas / aumentos / compras / ajustes positivos / devoluciones
    '''   -1 para merma / daño / salidas / ajustes negativos.
    ''' Devuelve 0 para tipos no descontables o no clasificados.
    ''' NO filtra por <c>es_inventariable</c> — esa validación se hace
    ''' <b>antes</b> al elegir si aplicar o no el delta.</summary>
    Public Shared Function SignoTipoStock(tipo As String) As Integer
        ' Legacy and canonical spellings are both listed, so stored rows of either era get a sign.
        ' Bare "ajuste" and "venta" return 0 and never move stock.
        Dim t = If(tipo, "").Trim().ToLowerInvariant()
        Select Case t
            Case "entrada", "aumento", "compra", "ajuste-entrada" : Return +1
            Case "merma", "desperdicio", "dano", "daño", "salida",
                 "ajuste-dano", "ajuste-daño" : Return -1
            Case "devolucion", "devolución" : Return +1
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>Aplica un delta incremental al inventario físico de un insumo
    ''' dentro de la misma TX que el UPSERT del movimiento canónico. Ignora
    ''' insumo_id NULL y delta cero.</summary>
    Private Shared Sub AplicarDeltaStock(conn As SQLiteConnection, tx As SQLiteTransaction, insumoId As Object, delta As Decimal)
        ' A NULL inventario is treated as 0. An id with no matching row updates nothing and raises
        ' no error.
        If insumoId Is Nothing OrElse insumoId Is DBNull.Value OrElse delta = 0 Then Return
        Using cmd As New SQLiteCommand(
            "UPDATE insumos SET inventario = COALESCE(inventario,0) + @d, " &
            "updated_at = datetime('now','localtime') WHERE id = @id",
            conn, tx)
            cmd.Parameters.AddWithValue("@d", delta)
            cmd.Parameters.AddWithValue("@id", insumoId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Resuelve insumo_id local cruzando por nombre exacto normalizado
    ''' (trim + lowercase). En caso de ambigüedad devuelve el primer match sin
    ''' penalizar — la señal canónica deberá llegar la próxima vez con sync_uuid
    ''' si los catálogos divergen.</summary>
    Private Shared Function ResolveInsumoIdByNombre(conn As SQLiteConnection, tx As SQLiteTransaction, nombre As String) As Object
        If String.IsNullOrWhiteSpace(nombre) Then Return DBNull.Value
        Try
            ' There is no ORDER BY, so among several insumos with the same normalized name, SQLite
            ' decides which one is returned.
            Using cmd As New SQLiteCommand(
                "SELECT id FROM insumos WHERE LOWER(TRIM(nombre)) = LOWER(TRIM(@n)) LIMIT 1",
                conn, tx)
                cmd.Parameters.AddWithValue("@n", nombre)
                Dim res = cmd.ExecuteScalar()
                Return If(res Is Nothing OrElse res Is DBNull.Value, DBNull.Value, res)
            End Using
        Catch
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>Barrera canónica INS-SYNCUUID-FIRST del servicio.
    ''' Auto-crea el insumo faltante en la propia TX del upsert del movimiento con
    ''' el sync_uuid entrante del panel, así los movimientos de esa identidad se
    ''' vinculan al insumo correcto desde el primer sync.
    '''
    ''' Reglas (en orden):
    '''   1. Resuelve primero por <c>sync_uuid</c> exacto (la identidad canónica
    '''      entre API/panel/desktop). Si matchea, devuelve.
    '''   2. Si no, busca por nombre exacto (primer match); si el payload trae
    '''      sync_uuid, lo vincula retroactivamente al row si éste no tenía uno.
    '''   3. Si tenemos InsumoSyncId e InsumoNombre pero ningún match
    '''      → AUTO-CREA el insumo desktop con el uuid entrante y lo retorna.
    '''   4. En cualquier otro caso → devuelve DBNull para que el movimiento
    '''      quede insertado con <c>insumo_id=NULL</c>.
    '''
    ''' <para>
    ''' Devuelve el <c>insumoId</c> y, por referencia, <c>wasCreated=True</c> si
    ''' el helper creó un insumo nuevo dentro de esta TX — el caller
    ''' (UpsertFromSync) lo usa para disparar la sincronización inmediata
    ''' post-commit.
    ''' </para>
    ''' </summary>
    Private Shared Function ResolveOrCreateInsumoFromPayload(conn As SQLiteConnection, tx As SQLiteTransaction, p As MovimientoInventarioSyncDto, ByRef wasCreated As Boolean) As Object
        ' The flag is reset first so every path except a successful insert reports False.
        wasCreated = False
        ' 1: Barrera primaria por sync_uuid.
        Dim byUuid = ResolveInsumoIdBySyncId(conn, tx, p.InsumoSyncId)
        If byUuid IsNot Nothing AndAlso byUuid IsNot DBNull.Value Then
            Return byUuid
        End If
        ' 2: Fallback por nombre exacto (en ambigüedad tomamos el primer match
        '    sin tocar nada más).
        Dim byNombre = ResolveInsumoIdByNombre(conn, tx, p.InsumoNombre)
        If byNombre IsNot Nothing AndAlso byNombre IsNot DBNull.Value Then
            ' Si el payload sí trae InsumoSyncId, marcamos el row local con el
            ' uuid para que en el siguiente ciclo la barrera 1 lo encuentre.
            If Not String.IsNullOrWhiteSpace(p.InsumoSyncId) Then
                ' The uuid is written only when the row has none. A row already carrying a
                ' different uuid keeps it and is still returned by name. A failure here is
                ' swallowed, and the name match is still used.
                Try
                    Using backfill As New SQLiteCommand(
                        "UPDATE insumos SET sync_uuid = @sid, updated_at = datetime('now','localtime') " &
                        "WHERE id = @id AND COALESCE(sync_uuid,'') = ''",
                        conn, tx)
                        backfill.Parameters.AddWithValue("@sid", p.InsumoSyncId)
                        backfill.Parameters.AddWithValue("@id", byNombre)
                        backfill.ExecuteNonQuery()
                    End Using
                Catch
                End Try
            End If
            Return byNombre
        End If
        ' 3: Auto-create desktop-side. Sólo si traemos uuid y nombre.
        '    Insert canónico mínimo con inventario 0.
        If String.IsNullOrWhiteSpace(p.InsumoSyncId) Then
            Return DBNull.Value
        End If
        If String.IsNullOrWhiteSpace(p.InsumoNombre) Then
            Return DBNull.Value
        End If
        Try
            Dim nombreBd As String = p.InsumoNombre.Trim()
            ' Names longer than 200 characters are cut to their first 200. For example, a
            ' 250-character name keeps characters 1 to 200.
            If nombreBd.Length > 200 Then nombreBd = nombreBd.Substring(0, 200)
            ' The insumo starts at inventario 0, and the step 5 delta then sets its stock.
            ' Example: an auto-created insumo from an Entrada of 12 ends this TX with inventario
            ' 12. The unit price of the payload becomes its costo.
            Using createIns As New SQLiteCommand(
                "INSERT INTO insumos (nombre, sync_uuid, costo, inventario, inventariable, " &
                "    grupo, fecha_ingreso, updated_at) " &
                "VALUES (@nombre, @sid, @costo, 0, @inv, 'Auto-Sync', " &
                "        datetime('now','localtime'), datetime('now','localtime')) RETURNING id",
                conn, tx)
                createIns.Parameters.AddWithValue("@nombre", nombreBd)
                createIns.Parameters.AddWithValue("@sid", p.InsumoSyncId)
                createIns.Parameters.AddWithValue("@costo", p.PrecioUnitario)
                createIns.Parameters.AddWithValue("@inv", If(p.EsInventariable, 1, 0))
                Dim nuevoId = createIns.ExecuteScalar()
                If nuevoId Is Nothing OrElse nuevoId Is DBNull.Value Then
                    Return DBNull.Value
                End If
                ' Marcamos wasCreated para que UpsertFromSync dispare la
                ' sincronización inmediata del insumo recién creado.
                wasCreated = True
                Return nuevoId
            End Using
        Catch
            ' Any insert failure returns DBNull. The movement is then stored unlinked, with the
            ' alert prefix on its nota.
            Return DBNull.Value
        End Try
    End Function

    Private Shared Function ResolveEgresoIdBySyncId(conn As SQLiteConnection, tx As SQLiteTransaction, egresoSyncId As String) As Object
        If String.IsNullOrWhiteSpace(egresoSyncId) Then Return DBNull.Value
        Try
            ' The sync_id is compared as stored, without the lowercasing and hyphen stripping used
            ' for insumo sync_uuid.
            Using cmd As New SQLiteCommand("SELECT id FROM egresos WHERE sync_id = @sid LIMIT 1", conn, tx)
                cmd.Parameters.AddWithValue("@sid", egresoSyncId)
                Dim res = cmd.ExecuteScalar()
                Return If(res Is Nothing OrElse res Is DBNull.Value, DBNull.Value, res)
            End Using
        Catch
            Return DBNull.Value
        End Try
    End Function
End Class
