''' <summary>
''' DTO de item de detalle de egreso para el API REST.
''' Mapea a la tabla EgresoItems.
''' </summary>
Public Class EgresoItemDto

    Public Sub New()
        Concepto = String.Empty
        ' A new item starts at quantity 1, so its calculated subtotal equals its unit value.
        Cantidad = 1D
    End Sub

    Public Property Id As Integer?

    Public Property EgresoId As Integer

    Public Property Orden As Integer

    Public Property Concepto As String

    Public Property Cantidad As Decimal

    Public Property ValorUnitario As Decimal

    Public Property Subtotal As Decimal

    ''' <summary>
    ''' Subtotal calculado a partir de Cantidad y ValorUnitario (para mostrar en UI).
    ''' </summary>
    Public ReadOnly Property SubtotalCalculado As Decimal
        Get
            ' This is computed independently of the stored Subtotal and rounds half to even, e.g.
            ' 1 × 2.345 → 2.34.
            Return Math.Round(Cantidad * ValorUnitario, 2)
        End Get
    End Property

End Class
