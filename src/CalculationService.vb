Imports System.Math

''' <summary>
''' Servicio para cálculos necesarios en el sistema
''' </summary>
Public Class CalculationService

    ''' <summary>
    ''' Calcula el total de un producto (cantidad * precio)
    ''' </summary>
    Public Shared Function CalcularTotal(cantidad As Decimal, precio As Decimal) As Decimal
        Return cantidad * precio
    End Function

    ''' <summary>
    ''' Calcula el total de una venta (suma de subtotales)
    ''' </summary>
    Public Shared Function CalcularTotalVenta(subtotales As List(Of Decimal)) As Decimal
        ' An empty list sums to 0.
        Return subtotales.Sum()
    End Function

    ''' <summary>
    ''' Calcula el 10% de propina sobre el total
    ''' </summary>
    Public Shared Function CalcularPropina(total As Decimal, Optional porcentaje As Decimal = 0.1D) As Decimal
        ' porcentaje is a fraction, not a percentage: 0.1 on a total of 250 gives 25.
        ' CalcularDescuento instead takes 0-100.
        Return total * porcentaje
    End Function

    ''' <summary>
    ''' Formatea un valor como moneda
    ''' </summary>
    Public Shared Function FormatearMoneda(valor As Decimal, Optional decimales As Integer = 0) As String
        If decimales = 0 Then
            ' The currency symbol and separators follow the current culture. "C0" rounds to whole
            ' units for display only.
            Return valor.ToString("C0")
        Else
            Return valor.ToString($"C{decimales}")
        End If
    End Function

    ''' <summary>
    ''' Redondea un valor decimal
    ''' </summary>
    Public Shared Function RedondearValor(valor As Decimal, decimales As Integer) As Decimal
        ' Math.Round on Decimal rounds halves to even, so Round(2.345, 2) = 2.34 and Round(2.355,
        ' 2) = 2.36.
        Return Round(valor, decimales)
    End Function

    ''' <summary>
    ''' Calcula descuento sobre un total
    ''' </summary>
    Public Shared Function CalcularDescuento(total As Decimal, porcentajeDescuento As Decimal) As Decimal
        ' The percentage is on a 0-100 scale: a total of 200 at 15 gives 30. Nothing limits it, so
        ' a value above 100 makes AplicarDescuento negative.
        Return total * (porcentajeDescuento / 100)
    End Function

    ''' <summary>
    ''' Aplica descuento y devuelve el nuevo total
    ''' </summary>
    Public Shared Function AplicarDescuento(total As Decimal, porcentajeDescuento As Decimal) As Decimal
        Dim descuento As Decimal = CalcularDescuento(total, porcentajeDescuento)
        Return total - descuento
    End Function

    ''' <summary>
    ''' Calcula el cambio que se debe dar a un cliente
    ''' </summary>
    Public Shared Function CalcularCambio(totalVenta As Decimal, montoPagado As Decimal) As Decimal
        ' A negative result means the payment falls short: a total of 100 paid with 80 gives -20.
        Return montoPagado - totalVenta
    End Function

End Class
