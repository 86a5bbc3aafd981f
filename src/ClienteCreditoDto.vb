''' <summary>
''' Registro del resumen de crédito por cliente para la vista ClientesCredito.
''' </summary>
Public Class ClienteCreditoDto
    Public Property ClienteId As Integer
    Public Property Nombre As String = String.Empty
    Public Property Telefono As String = String.Empty
    Public Property TotalFacturado As Decimal
    Public Property TotalAbonado As Decimal
    ''' <summary>
    ''' This is a separate value, not computed here from TotalFacturado minus TotalAbonado.
    ''' </summary>
    Public Property SaldoPendiente As Decimal
    Public Property FacturasCredito As Integer
    ''' <summary>
    ''' This is nullable, so a record can carry no last-invoice date.
    ''' </summary>
    Public Property UltimaFacturaFecha As System.DateTime?
End Class
