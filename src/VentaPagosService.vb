Option Strict On
Option Explicit On
Imports System
Imports System.Data.SQLite

''' <summary>
''' Backfills venta_pagos rows. Every insert relies on INSERT OR IGNORE, which skips a row only when
''' a uniqueness constraint is violated.
''' </summary>
Public NotInheritable Class VentaPagosService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Inserta venta_pagos derivados para la fecha indicada.
    ''' Solo agrega filas para ventas legacy que aún no tienen filas en venta_pagos
    ''' y para créditos con estado de pago; las ventas nuevas no se derivan.
    ''' Seguro de rerun (INSERT OR IGNORE por sync_id).
    ''' </summary>
    Public Shared Sub DerivarParaFecha(conn As SQLiteConnection, fecha As Date)
        ' A null connection is a no-op.
        If conn Is Nothing Then Return
        ' Sales with a zero total, or without legacy_access_id, are skipped. Once a sale has any
        ' payment row, nothing more is derived for it. Credit rows have a null venta_id, so no NOT
        ' EXISTS guard applies to them and reruns depend only on sync_id. Estados
        ' 'efectivo-parcial' and 'abono' map to cash and the other two to transfer. Stored fecha
        ' is date-only so the daily sums match it.
        Dim fechaStr As String = fecha.ToString("yyyy-MM-dd")

        ' 1) Ventas legacy activas del día sin venta_pagos propios.
        '    sync_id incluye el medio → rerun seguro Y permite tener
        '    un pago derivado “efectivo” + otro “transferencia” para
        '    la misma venta cuando proceda.
        EjecutarNonQuery(conn,
            "INSERT OR IGNORE INTO venta_pagos (venta_id, medio, monto, fecha, origen, sync_id) " &
            "SELECT v.id, " &
            "       CASE WHEN lower(COALESCE(v.estado,''))='transferencia' THEN 'transferencia' ELSE 'efectivo' END, " &
            "       v.total, date(v.fecha), 'derivado-venta', " &
            "       'derv-' || v.id || '-' || (CASE WHEN lower(COALESCE(v.estado,''))='transferencia' THEN 'transferencia' ELSE 'efectivo' END) " &
            "FROM ventas v " &
            "WHERE date(v.fecha)=@f " &
            "  AND v.legacy_access_id IS NOT NULL " &
            "  AND lower(COALESCE(v.estado,'')) IN ('activa','transferencia') " &
            "  AND COALESCE(v.total,0) <> 0 " &
            "  AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id = v.id)", fechaStr)

        ' 2) Créditos con estado de pago del día.
        EjecutarNonQuery(conn,
            "INSERT OR IGNORE INTO venta_pagos (venta_id, medio, monto, fecha, origen, sync_id) " &
            "SELECT NULL, " &
            "       CASE WHEN lower(COALESCE(c.estado,'')) IN ('efectivo-parcial','abono') THEN 'efectivo' ELSE 'transferencia' END, " &
            "       c.monto, date(c.fecha), 'derivado-credito', " &
            "       'credhack-' || c.id " &
            "FROM creditos c " &
            "WHERE date(c.fecha)=@f " &
            "  AND lower(COALESCE(c.estado,'')) IN ('efectivo-parcial','transferencia-parcial','abono','abono-transferencia') " &
            "  AND COALESCE(c.monto,0) <> 0", fechaStr)
    End Sub

    ''' <summary>
    ''' Opens its own connection. An empty string or a failure derives nothing and raises nothing.
    ''' </summary>
    Public Shared Sub DerivarParaFecha(sqliteConnStr As String, fecha As Date)
        If String.IsNullOrEmpty(sqliteConnStr) Then Return
        Try
            Using conn As New SQLiteConnection(sqliteConnStr)
                conn.Open()
                DerivarParaFecha(conn, fecha)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each statement fails on its own without a transaction, so the credit insert still runs if
    ''' the sales insert fails.
    ''' </summary>
    Private Shared Sub EjecutarNonQuery(conn As SQLiteConnection, sql As String, fecha As String)
        Try
            Using cmd As New SQLiteCommand(sql, conn)
                cmd.Parameters.AddWithValue("@f", fecha)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deriva pagos legacy (ventas + créditos) de los últimos <paramref name="dias"/> días,
    ''' de modo que los reportes muestren cobros aunque la fecha concreta no haya sido consultada antes.
    ''' Idempotente por la guarda NOT EXISTS y el INSERT OR IGNORE por sync_id.
    ''' </summary>
    Public Shared Sub DerivarRecientes(sqliteConnStr As String, Optional dias As Integer = 92)
        If String.IsNullOrEmpty(sqliteConnStr) Then Return
        ' Counts below 1 are raised to 1. The window is lower-bounded only and uses SQLite's
        ' 'now', which is UTC. For example, 92 gives date('now','-92 days').
        Dim desde As String = "date('now','-" & CStr(Math.Max(1, dias)) & " days')"
        Try
            Using conn As New SQLiteConnection(sqliteConnStr)
                conn.Open()
                ' Same sales insert as the daily one, but over the window. There is no parameter,
                ' hence EjecutarSimple.
                EjecutarSimple(conn,
                    "INSERT OR IGNORE INTO venta_pagos (venta_id, medio, monto, fecha, origen, sync_id) " &
                    "SELECT v.id, " &
                    "       CASE WHEN lower(COALESCE(v.estado,''))='transferencia' THEN 'transferencia' ELSE 'efectivo' END, " &
                    "       v.total, date(v.fecha), 'derivado-venta', " &
                    "       'derv-' || v.id || '-' || (CASE WHEN lower(COALESCE(v.estado,''))='transferencia' THEN 'transferencia' ELSE 'efectivo' END) " &
                    "FROM ventas v " &
                    "WHERE date(v.fecha) >= " & desde &
                    "   AND v.legacy_access_id IS NOT NULL " &
                    "  AND lower(COALESCE(v.estado,'')) IN ('activa','transferencia') AND COALESCE(v.total,0) <> 0 " &
                    "  AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id = v.id)")
                EjecutarSimple(conn,
                    "INSERT OR IGNORE INTO venta_pagos (venta_id, medio, monto, fecha, origen, sync_id) " &
                    "SELECT NULL, " &
                    "       CASE WHEN lower(COALESCE(c.estado,'')) IN ('efectivo-parcial','abono') THEN 'efectivo' ELSE 'transferencia' END, " &
                    "       c.monto, date(c.fecha), 'derivado-credito', " &
                    "       'credhack-' || c.id " &
                    "FROM creditos c " &
                    "WHERE date(c.fecha) >= " & desde &
                    "   AND lower(COALESCE(c.estado,'')) IN ('efectivo-parcial','transferencia-parcial','abono','abono-transferencia') AND COALESCE(c.monto,0) <> 0")
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Failures are ignored per statement.
    ''' </summary>
    Private Shared Sub EjecutarSimple(conn As SQLiteConnection, sql As String)
        Try
            Using cmd As New SQLiteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
        End Try
    End Sub
End Class
