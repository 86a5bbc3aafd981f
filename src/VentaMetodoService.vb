' Changes the payment method of one sale inside a single serializable SQLite transaction, and
' reads back the audit trail of such changes. CambiarMetodo validates the request, then reads the
' sale's current method, state, migration flag and payment-row count. It rejects the change if the
' sale is cancelled, is on credit, has several payments, would keep the same method, or targets a
' method that is neither cash nor transfer. Otherwise it updates ventas, the single venta_pagos
' row if there is one, and the state of migrated sales that have no payment rows, then appends a
' history row. Historial returns those history rows newest first, and each public call opens its
' own connection.
Option Compare Text

Public Class VentaMetodoService
    Implements IVentaMetodoService

    ''' <summary>
    ''' Checked to be non-blank in the constructor; CambiarMetodo and Historial each open a fresh
    ''' connection with it.
    ''' </summary>
    Private ReadOnly _connectionString As String

    ''' <summary>Lista estática de métodos válidos conocidos.</summary>
    Private Shared ReadOnly _metodosValidos As New HashSet(Of String)(
        New String() {"Efectivo", "Banco", "Nequi", "Daviplata"},
        StringComparer.OrdinalIgnoreCase)

    Public Sub New(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then
            ' A whitespace-only string also raises ArgumentNullException here, not only Nothing.
            Throw New ArgumentNullException(NameOf(connectionString))
        End If
        _connectionString = connectionString
    End Sub

    ''' <summary>Lista de metodos validos conocidos (para UI o pruebas).</summary>
    Public Shared ReadOnly Property MetodosValidos As IReadOnlyList(Of String)
        Get
            ' Builds a new list on every call; CambiarMetodo does not consult it and judges
            ' methods against the metodos_pago table instead.
            Return New List(Of String)(New String() {"Efectivo", "Banco", "Nequi", "Daviplata"})
        End Get
    End Property

    Public Sub CambiarMetodo(req As CambioMetodoRequestDto, usuarioId As Integer, ipOrigen As String) Implements IVentaMetodoService.CambiarMetodo

        ' Input is checked before any connection is opened, so a malformed request never reaches
        ' the database.
        ValidarRequest(req)

        Using conn As New SQLite.SQLiteConnection(_connectionString)
            conn.Open()

            ' Every read and write below shares this transaction, so the checks and the updates
            ' they allow commit together or not at all.
            Using tx As SQLite.SQLiteTransaction = conn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' ---- Leer venta y validar reglas de negocio ----
                    Dim metodoActual As String = Nothing
                    Dim estadoActual As String = ""
                    Dim esMigrada As Boolean = False
                    Dim nPagos As Integer = 0

                    ' COALESCE turns NULL medio_pago and estado into empty strings, so the reader
                    ' never returns DBNull for them. migrada is 1 when legacy_access_id is set,
                    ' and npagos counts the sale's venta_pagos rows.
                    Using cmd As New SQLite.SQLiteCommand(
                        "SELECT COALESCE(v.medio_pago,'') AS medio, COALESCE(v.estado,'') AS estado," &
                        "       CASE WHEN v.legacy_access_id IS NULL THEN 0 ELSE 1 END AS migrada," &
                        "       (SELECT COUNT(*) FROM venta_pagos vp WHERE vp.venta_id = v.id) AS npagos " &
                        "FROM ventas v WHERE v.id = @id", conn, tx)

                        cmd.Parameters.AddWithValue("@id", req.VentaId)
                        Using dr As SQLite.SQLiteDataReader = cmd.ExecuteReader()
                            If Not dr.Read() Then
                                Throw New InvalidOperationException("Venta id=" & req.VentaId & " no encontrada.")
                            End If
                            metodoActual = Convert.ToString(dr("medio"))
                            ' Trimmed and lowercased so that the checks against "anulada",
                            ' "credito", "activa" and "transferencia" match however the state was
                            ' stored.
                            estadoActual = Convert.ToString(dr("estado")).Trim().ToLowerInvariant()
                            esMigrada = Convert.ToInt32(dr("migrada")) = 1
                            nPagos = Convert.ToInt32(dr("npagos"))
                        End Using
                    End Using

                    If estadoActual = "anulada" Then
                        Throw New InvalidOperationException(
                            "No se puede cambiar el metodo de una venta anulada.")
                    End If

                    ' Tipo 'credito' se deriva del estado, y 'multiple' de
                    ' varias filas en venta_pagos; queda fuera de alcance.
                    If estadoActual = "credito" Then
                        Throw New InvalidOperationException(
                            "Esta venta es a CREDITO: el medio real se define al abonar/pagar en el modulo Creditos, no aqui.")
                    End If

                    ' After this check, nPagos can only be 0 or 1 for the rest of the method.
                    If nPagos > 1 Then
                        Throw New InvalidOperationException(
                            "Esta venta tiene PAGO MULTIPLE (efectivo + transferencia). " &
                            "Cambiar su medio requiere redistribuir los montos y aun no esta soportado aqui.")
                    End If

                    ' ---- Resolver método nuevo contra catálogo activo ----
                    If String.Equals(metodoActual, req.MetodoNuevo, StringComparison.OrdinalIgnoreCase) Then
                        ' The comparison ignores case, so a stored "efectivo" and a requested
                        ' "Efectivo" are rejected as equal. An empty stored method never matches,
                        ' because MetodoNuevo was already required to be non-blank.
                        Throw New ArgumentException(
                            "El metodo nuevo ('" & req.MetodoNuevo & "') es igual al actual.")
                    End If

                    ' Only the resolved type decides acceptance. For example, "Transf Banco" with
                    ' no active catalog row falls back to "transferencia" and is accepted, while
                    ' "Nequi" with no row becomes "desconocido" and is rejected.
                    Dim tipoNuevo As String = ResolverTipoMetodo(conn, tx, req.MetodoNuevo)
                    If tipoNuevo <> "efectivo" AndAlso tipoNuevo <> "transferencia" Then
                        Throw New ArgumentException(
                            "Metodo de pago no valido para cambio: '" & req.MetodoNuevo & "' (tipo '" & tipoNuevo & "'). " &
                            "Solo se permite cambiar entre metodos de tipo efectivo o transferencia.")
                    End If

                    ' ---- Actualizar medio_pago en ventas (SSOT) ----
                    Using cmd As New SQLite.SQLiteCommand(
                        "UPDATE ventas SET medio_pago = @nuevo WHERE id = @id", conn, tx)
                        ' Stores the name exactly as the request gave it, not the catalog's
                        ' spelling.
                        cmd.Parameters.AddWithValue("@nuevo", req.MetodoNuevo)
                        cmd.Parameters.AddWithValue("@id", req.VentaId)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' ---- Propagar a venta_pagos solo si hay exactamente 1 pago ----
                    '  (si hay exactamente 1: el SSOT y la fila sincronizan)
                    If nPagos = 1 Then
                        ' Runs only when there is exactly one payment row, so the WHERE on
                        ' venta_id touches that one row and keeps it equal to ventas.medio_pago.
                        Using cmd As New SQLite.SQLiteCommand(
                            "UPDATE venta_pagos SET medio = @nuevo WHERE venta_id = @id", conn, tx)
                            cmd.Parameters.AddWithValue("@nuevo", req.MetodoNuevo)
                            cmd.Parameters.AddWithValue("@id", req.VentaId)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' ---- Ventas migradas de Access deducen "transferencia de
                    '      ingreso" por su estado; reclasifica si es el caso ----
                    If esMigrada AndAlso nPagos = 0 Then
                        ' Solo las migradas sin venta_pagos recalculan estado
                        If estadoActual <> "activa" AndAlso estadoActual <> "transferencia" Then
                            ' This throw happens after ventas has already been updated; the Catch
                            ' rollback undoes that update.
                            Throw New InvalidOperationException(
                                "La venta migrada tiene estado '" & estadoActual & "' que no corresponde a " &
                                "efectivo ni transferencia; no se puede re-clasificar aqui.")
                        End If

                        ' For example, a migrated sale in state "activa" whose new method resolves
                        ' to transferencia is stored with state "Transferencia", in capitalised
                        ' form.
                        Dim nuevoEstado As String = If(tipoNuevo = "transferencia", "Transferencia", "Activa")

                        Using cmd As New SQLite.SQLiteCommand(
                            "UPDATE ventas SET estado = @estado WHERE id = @id", conn, tx)
                            cmd.Parameters.AddWithValue("@estado", nuevoEstado)
                            cmd.Parameters.AddWithValue("@id", req.VentaId)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' ---- Registrar en historial (append-only) ----
                    Using cmd As New SQLite.SQLiteCommand(
                        "INSERT INTO venta_metodo_historial " &
                        "  (venta_id, metodo_anterior, metodo_nuevo, motivo, usuario_id, ip_origen) " &
                        "VALUES (@vid, @ant, @nuevo, @motivo, @uid, @ip)", conn, tx)

                        cmd.Parameters.AddWithValue("@vid", req.VentaId)
                        ' A blank previous method is recorded as the literal "(derivado de
                        ' estado)", so the history row always has a value.
                        cmd.Parameters.AddWithValue("@ant",
                                                    If(String.IsNullOrWhiteSpace(metodoActual),
                                                       "(derivado de estado)", metodoActual))
                        cmd.Parameters.AddWithValue("@nuevo", req.MetodoNuevo)
                        ' Stored trimmed; ValidarRequest already ensured at least five characters
                        ' remain after trimming.
                        cmd.Parameters.AddWithValue("@motivo", req.Motivo.Trim())
                        cmd.Parameters.AddWithValue("@uid", usuarioId)
                        cmd.Parameters.AddWithValue("@ip",
                                                    If(Not String.IsNullOrWhiteSpace(ipOrigen), ipOrigen, DirectCast(DBNull.Value, Object)))
                        cmd.ExecuteNonQuery()
                    End Using

                    ' Reached only after every write succeeded.
                    tx.Commit()
                Catch
                    ' Rollback runs for any exception, and the bare Throw rethrows the original
                    ' one unchanged to the caller.
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>Resuelve el tipo derivado ('efectivo'|'transferencia'|...)
    ''' del nombre legible del metodo contra la tabla metodos_pago. Si no
    ''' lo encuentra, intenta por la palabra inicial; para metodos con
    ''' catalogo inexistente queda 'desconocido'.</summary>
    Private Shared Function ResolverTipoMetodo(conn As SQLite.SQLiteConnection, tx As SQLite.SQLiteTransaction, nombre As String) As String
        ' Buscar el tipo exacto en el catálogo activo
        Try
            ' Matching ignores case through lower() on both sides and considers only active rows,
            ' taking the first match. Any error, such as a missing table, is swallowed and falls
            ' through to the name-prefix rules.
            Using cmd As New SQLite.SQLiteCommand(
                "SELECT lower(COALESCE(tipo,'')) FROM metodos_pago WHERE lower(nombre) = lower(@n) AND activo = 1 LIMIT 1",
                conn, tx)
                ' A null name is sent as an empty string, which finds no row and resolves to
                ' "desconocido".
                cmd.Parameters.AddWithValue("@n", If(nombre, ""))
                Dim r = cmd.ExecuteScalar()
                If r IsNot Nothing AndAlso r IsNot DBNull.Value Then
                    Dim tipo = Convert.ToString(r).Trim()
                    ' A matching row with an empty type is treated like no match and falls through
                    ' to the prefix rules.
                    If tipo <> "" Then Return tipo
                End If
            End Using
        Catch
            ' si la tabla no esta o falla, caemos al fallback
        End Try
        ' Fallback por palabra inicial
        Dim t = (If(nombre, "")).Trim().ToLowerInvariant()
        ' The prefix rules work on the trimmed, lowercased name, and "transf" already covers
        ' "transferencia". "credito" and "multiple" are returned only so the caller can reject
        ' them.
        If t.StartsWith("transferencia") OrElse t.StartsWith("transf") Then Return "transferencia"
        If t.StartsWith("efectivo") Then Return "efectivo"
        If t.StartsWith("credito") OrElse t.StartsWith("crédito") Then Return "credito"
        If t.StartsWith("multiple") OrElse t.StartsWith("múltiple") Then Return "multiple"
        Return "desconocido"
    End Function

    ''' <summary>
    ''' Returns an empty list when the sale has no history. The LEFT JOIN keeps rows whose user no
    ''' longer exists and shows '?' as the name, and id breaks ties between equal timestamps.
    ''' </summary>
    Public Function Historial(ventaId As Integer) As IList(Of MetodoHistorialDto) Implements IVentaMetodoService.Historial
        Dim lista As New List(Of MetodoHistorialDto)()
        Using conn As New SQLite.SQLiteConnection(_connectionString)
            conn.Open()
            Using cmd As New SQLite.SQLiteCommand(
                "SELECT h.id, h.venta_id, h.metodo_anterior, h.metodo_nuevo, " &
                "       h.motivo, h.fecha_cambio, h.usuario_id, h.ip_origen, " &
                "       COALESCE(u.nombre, '?') AS usuario_nombre " &
                "FROM venta_metodo_historial h " &
                "LEFT JOIN usuarios u ON u.id = h.usuario_id " &
                "WHERE h.venta_id = @vid " &
                "ORDER BY h.fecha_cambio DESC, h.id DESC", conn)
                cmd.Parameters.AddWithValue("@vid", ventaId)
                Using dr As SQLite.SQLiteDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        ' Convert.ToString turns a DBNull text column into an empty string, but
                        ' ip_origen is mapped to Nothing explicitly so a missing IP stays
                        ' distinguishable.
                        lista.Add(New MetodoHistorialDto() With {
                            .Id = Convert.ToInt64(dr("id")),
                            .VentaId = Convert.ToInt32(dr("venta_id")),
                            .MetodoAnterior = Convert.ToString(dr("metodo_anterior")),
                            .MetodoNuevo = Convert.ToString(dr("metodo_nuevo")),
                            .Motivo = Convert.ToString(dr("motivo")),
                            .FechaCambio = SafeDate(dr("fecha_cambio")),
                            .UsuarioId = Convert.ToInt32(dr("usuario_id")),
                            .IpOrigen = If(dr("ip_origen") Is DBNull.Value, Nothing, Convert.ToString(dr("ip_origen"))),
                            .UsuarioNombre = Convert.ToString(dr("usuario_nombre"))
                        })
                    End While
                End Using
            End Using
        End Using
        Return lista
    End Function

    ' ----------- Reglas y helpers internos -----------
    Private Shared Sub ValidarRequest(req As CambioMetodoRequestDto)
        ' The rules apply in order, so only the first failing one is reported.
        If req Is Nothing Then Throw New ArgumentNullException(NameOf(req))
        If req.VentaId <= 0 Then Throw New ArgumentException("VentaId invalido.")
        If String.IsNullOrWhiteSpace(req.MetodoNuevo) Then
            Throw New ArgumentException("El metodo nuevo es obligatorio.")
        End If
        ' Length is measured after trimming, so "  abc  " counts as 3 characters and is rejected.
        If String.IsNullOrWhiteSpace(req.Motivo) OrElse req.Motivo.Trim().Length < 5 Then
            Throw New ArgumentException("El motivo es obligatorio (minimo 5 caracteres).")
        End If
    End Sub

    ''' <summary>
    ''' Returns DateTime.MinValue for Nothing, DBNull or text that TryParse cannot read under the
    ''' current culture, so one bad date never stops Historial from returning the list.
    ''' </summary>
    Private Shared Function SafeDate(o As Object) As DateTime
        If o Is Nothing OrElse o Is DBNull.Value Then Return DateTime.MinValue
        Dim d As DateTime
        If DateTime.TryParse(Convert.ToString(o), d) Then Return d
        Return DateTime.MinValue
    End Function

End Class
