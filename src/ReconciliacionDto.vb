''' <summary>
''' Resultado de reconciliacion entre el total de un egreso y la suma de sus items.
''' Usado por el endpoint GET api/v1/egresos/{id}/reconciliar.
''' </summary>
Public Class ReconciliacionDto

    ''' <summary>Total registrado en el encabezado del egreso.</summary>
    Public Property TotalEgreso As Decimal

    ''' <summary>Suma de Subtotal de todos los items del egreso.</summary>
    Public Property SumaItems As Decimal

    ''' <summary>Diferencia: SumaItems - TotalEgreso. Cero = cuadra.</summary>
    Public ReadOnly Property Diferencia As Decimal
        Get
            ' The value is positive when the items exceed the header, e.g. items 105 and total 100
            ' give 5.
            Return SumaItems - TotalEgreso
        End Get
    End Property

    ''' <summary>Indica si la reconciliacion es exitosa (diferencia = 0 y hay items).</summary>
    Public ReadOnly Property Cuadra As Boolean
        Get
            ' A zero or negative item sum never reconciles, so an egreso with total 0 and no items
            ' has Diferencia 0 but Cuadra False.
            Return Diferencia = 0D AndAlso SumaItems > 0D
        End Get
    End Property

    ''' <summary>Indica que el egreso no tiene items (legado).</summary>
    Public Property SinItems As Boolean

End Class
