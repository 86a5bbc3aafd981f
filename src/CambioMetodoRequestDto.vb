''' <summary>
''' DTO para solicitar cambio de método de pago de una venta activa.
''' Transiciones válidas: EFECTIVO↔TARJETA, EFECTIVO↔TRANSFERENCIA.
''' CREDITO y SIN_PAGO deben usar los flujos dedicados.
''' </summary>
Public Class CambioMetodoRequestDto

    Public Property VentaId As Integer

    ''' <summary>
    ''' This is free text; the allowed transitions listed above are not checked in this class.
    ''' </summary>
    Public Property MetodoNuevo As String = String.Empty

    Public Property Motivo As String = String.Empty

End Class
