' Reconciles a day's cash drawer by comparing the expected cash with the counted cash.
' CalcularDesdeBD opens SQLite and first asks VentaPagosService to derive payment rows for that
' date. It then sums the day's payments, sales, credits and expenses with SumarDecimal and passes
' the totals to Calcular. Calcular builds an ArqueoCalculo, whose Estado and Resumen depend only
' on Diferencia. ContarEfectivo turns a banknote and coin count into the counted amount, and
' AutoTestCasoMockup checks the arithmetic end to end.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports System.Data.SQLite
Imports System.Globalization

Public NotInheritable Class ArqueoCuadreService

    ''' <summary>
    ''' Cutoff hour used by FechaDiaLaboral; a timestamp before this hour counts toward the previous
    ''' working day.
    ''' </summary>
    Public Const HORA_ARQUEO_DEFAULT As Integer = 5

    ''' <summary>
    ''' Listed from highest to lowest; ContarEfectivo does not check its keys against this array.
    ''' </summary>
    Public Shared ReadOnly DenominacionesCOP As Integer() =
        New Integer() {100000, 50000, 20000, 10000, 5000, 2000, 1000, 500, 200, 100, 50}

    ''' <summary>
    ''' Private constructor; every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only the cash flows feed EfectivoEsperado. Transfers, credits, external expenses and the
    ''' cancellation count are stored for reporting and do not change Diferencia. Example: 200000 +
    ''' 900000 - 75400 = 1024600 expected; counting 1022600 gives -2000.
    ''' </summary>
    Public Shared Function Calcular(saldoInicial As Decimal, ingresosEfectivo As Decimal, egresosCaja As Decimal, efectivoContado As Decimal, Optional transferencias As Decimal = 0D, Optional creditos As Decimal = 0D, Optional egresosExternos As Decimal = 0D, Optional anulacionesCount As Integer = 0) As ArqueoCalculo
        Dim r As New ArqueoCalculo()
        r.SaldoInicial = saldoInicial
        r.Ingresos = ingresosEfectivo
        r.Egresos = egresosCaja
        r.EfectivoEsperado = saldoInicial + ingresosEfectivo - egresosCaja
        r.EfectivoContado = efectivoContado
        r.Diferencia = efectivoContado - r.EfectivoEsperado
        r.Transferencias = transferencias
        r.Creditos = creditos
        r.EgresosExternos = egresosExternos
        r.AnulacionesCount = anulacionesCount
        Return r
    End Function

    ''' <summary>
    ''' Null input returns 0. Entries with zero or negative quantity are skipped. Example:
    ''' {100000:10, 2000:3, 1000:1} gives 1000000 + 6000 + 1000 = 1007000.
    ''' </summary>
    Public Shared Function ContarEfectivo(denominacionACantidad As IDictionary(Of Integer, Integer)) As Decimal
        Dim total As Decimal = 0D
        If denominacionACantidad Is Nothing Then Return total
        For Each kv As KeyValuePair(Of Integer, Integer) In denominacionACantidad
            If kv.Value > 0 Then total += New Decimal(kv.Key) * New Decimal(kv.Value)
        Next
        Return total
    End Function

    Public Shared Function FechaDiaLaboral(ahora As Date, Optional horaArqueo As Integer = HORA_ARQUEO_DEFAULT) As Date
        ' With the default hour 5, a timestamp of 03:30 on the 10th belongs to the 9th. A
        ' timestamp of 05:00 stays on the 10th.
        If ahora.Hour < horaArqueo Then Return ahora.Date.AddDays(-1)
        Return ahora.Date
    End Function

    ''' <summary>
    ''' If opening the connection or any query throws, the exception reaches the caller, so a
    ''' failed read never shows as zero sums.
    ''' </summary>
    Public Shared Function CalcularDesdeBD(sqliteConnStr As String, fecha As Date, saldoInicial As Decimal, efectivoContado As Decimal) As ArqueoCalculo
        Dim ingresosEfec As Decimal = 0D
        Dim ingresosTransf As Decimal = 0D
        Dim creditosDia As Decimal = 0D
        Dim egresosCaja As Decimal = 0D
        Dim egresosExternos As Decimal = 0D
        Dim anulacionesCount As Integer = 0
        Try
            ' Matches the text form that SQLite's date() returns, so each query compares whole
            ' days.
            Dim key As String = fecha.ToString("yyyy-MM-dd")
            Using conn As New SQLiteConnection(sqliteConnStr)
                ' Derivation must run on this connection before the sums. Legacy sales then have
                ' venta_pagos rows and are counted once, through the first query below.
                conn.Open()
                ' Derivar, para esta fecha, el hecho de pago de las ventas/créditos legacy que
                ' aún no tengan una fila en venta_pagos. Así caen en el efectivo esperado
                ' sin tocar la venta ni el crédito.
                VentaPagosService.DerivarParaFecha(conn, fecha)
                ' Efectivo del día: cobros en venta_pagos más las ventas activas que aún
                ' no tienen ninguna fila en venta_pagos.
                ingresosEfec = SumarDecimal(conn, "SELECT COALESCE(SUM(monto),0) FROM venta_pagos WHERE date(fecha)=@f AND lower(COALESCE(medio,''))='efectivo'", key) +
                               SumarDecimal(conn, "SELECT COALESCE(SUM(v.total),0) FROM ventas v WHERE date(v.fecha)=@f AND lower(COALESCE(v.estado,''))='activa' AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id = v.id)", key)
                ' Only sales that have no payment rows at all are added from ventas, which keeps a
                ' sale from being counted both ways.
                ingresosTransf = SumarDecimal(conn, "SELECT COALESCE(SUM(monto),0) FROM venta_pagos WHERE date(fecha)=@f AND lower(COALESCE(medio,''))='transferencia'", key) +
                                 SumarDecimal(conn, "SELECT COALESCE(SUM(v.total),0) FROM ventas v WHERE date(v.fecha)=@f AND lower(COALESCE(v.estado,''))='transferencia' AND NOT EXISTS (SELECT 1 FROM venta_pagos vp WHERE vp.venta_id = v.id)", key)
                ' Credit and pending-payment sales add nothing to expected cash; they are only
                ' reported.
                creditosDia = SumarDecimal(conn, "SELECT COALESCE(SUM(total),0) FROM ventas WHERE date(fecha)=@f AND lower(COALESCE(estado,'')) IN ('credito','pendiente_pago')", key)
                ' A null metodo_pago counts as drawer cash, while external expenses need an
                ' explicit 'externo'. Cancelled expenses are excluded from both sums.
                egresosCaja = SumarDecimal(conn, "SELECT COALESCE(SUM(total),0) FROM egresos WHERE date(fecha)=@f AND lower(COALESCE(metodo_pago,'caja'))='caja' AND COALESCE(anulado,0)=0", key)
                egresosExternos = SumarDecimal(conn, "SELECT COALESCE(SUM(total),0) FROM egresos WHERE date(fecha)=@f AND lower(COALESCE(metodo_pago,''))='externo' AND COALESCE(anulado,0)=0", key)
                ' Reuses the scalar helper for a count; CInt converts the whole-number result
                ' back.
                anulacionesCount = CInt(SumarDecimal(conn, "SELECT COUNT(*) FROM ventas WHERE date(fecha)=@f AND lower(COALESCE(estado,''))='anulada'", key))
            End Using
        Catch ex As Exception
            Throw
        End Try
        Return Calcular(saldoInicial, ingresosEfec, egresosCaja, efectivoContado, ingresosTransf, creditosDia, egresosExternos, anulacionesCount)
    End Function

    Private Shared Function SumarDecimal(conn As SQLiteConnection, sql As String, fecha As String) As Decimal
        Using cmd As New SQLiteCommand(sql, conn)
            cmd.Parameters.AddWithValue("@f", fecha)
            Dim o = cmd.ExecuteScalar()
            If o Is Nothing OrElse IsDBNull(o) Then Return 0D
            Dim d As Decimal
            If Decimal.TryParse(Convert.ToString(o, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, d) Then Return d
            Return 0D
        End Using
    End Function

    ''' <summary>
    ''' Returns an empty string on success; otherwise it joins every failed check with " | ".
    ''' </summary>
    Public Shared Function AutoTestCasoMockup() As String
        Dim fallos As New List(Of String)
        Dim billetes As Decimal = ContarEfectivo(New Dictionary(Of Integer, Integer) From {{100000, 10}, {2000, 3}, {1000, 1}})
        ' 15×1000 + 500 + 100 = 15600, so billetes + monedas = 1022600.
        Dim monedas As Decimal = ContarEfectivo(New Dictionary(Of Integer, Integer) From {{1000, 15}, {500, 1}, {100, 1}})
        Dim contado As Decimal = billetes + monedas
        If billetes <> 1007000D Then fallos.Add("billetes esperado 1.007.000, dio " & billetes.ToString("N0"))
        If monedas <> 15600D Then fallos.Add("monedas esperado 15.600, dio " & monedas.ToString("N0"))
        If contado <> 1022600D Then fallos.Add("contado esperado 1.022.600, dio " & contado.ToString("N0"))
        ' Expected 200000 + 900000 − 75400 = 1024600, so the count is 2000 short and Estado must
        ' be Faltante.
        Dim res = Calcular(200000D, 900000D, 75400D, contado, 150000D, 50000D, 30000D, 0)
        If res.EfectivoEsperado <> 1024600D Then fallos.Add("esperado debe ser 1.024.600, dio " & res.EfectivoEsperado.ToString("N0"))
        If res.Diferencia <> -2000D Then fallos.Add("diferencia debe ser -2.000, dio " & res.Diferencia.ToString("N0"))
        If res.Estado <> EstadoCuadre.Faltante Then fallos.Add("estado debe ser Faltante, dio " & res.Estado.ToString())
        If res.EfectivoEsperado <> (res.SaldoInicial + res.Ingresos - res.Egresos) Then fallos.Add("EfectivoEsperado != SI+Ing-Egr")
        If fallos.Count = 0 Then Return ""
        Return "AutoTestCasoMockup FALLO: " & String.Join(" | ", fallos)
    End Function
End Class

''' <summary>
''' Plain result holder. Calcular fills it and keeps Diferencia equal to EfectivoContado −
''' EfectivoEsperado.
''' </summary>
Public NotInheritable Class ArqueoCalculo
    Public Property SaldoInicial As Decimal
    Public Property Ingresos As Decimal
    Public Property Egresos As Decimal
    Public Property EfectivoEsperado As Decimal
    Public Property EfectivoContado As Decimal
    Public Property Diferencia As Decimal
    Public Property Transferencias As Decimal
    Public Property Creditos As Decimal
    Public Property EgresosExternos As Decimal
    Public Property AnulacionesCount As Integer

    ''' <summary>
    ''' Derived on each read, so changing Diferencia directly changes the state.
    ''' </summary>
    Public ReadOnly Property Estado As EstadoCuadre
        Get
            If Diferencia > 0D Then Return EstadoCuadre.Sobrante
            If Diferencia < 0D Then Return EstadoCuadre.Faltante
            Return EstadoCuadre.Cuadre
        End Get
    End Property

    Public Function Resumen() As String
        Dim et As String = Estado.ToString().ToUpperInvariant()
        ' N0 formatting uses the current culture's group separator.
        Return $"Esperado {EfectivoEsperado:N0} | Contado {EfectivoContado:N0} | {et} {Diferencia:N0}"
    End Function
End Class
