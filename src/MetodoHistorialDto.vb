''' <summary>
''' DTO de respuesta para el historial de cambios de método de pago de una venta.
''' Mapea a la tabla VentaMetodosHistorial.
''' </summary>
Public Class MetodoHistorialDto

    Public Property Id As Long

    Public Property VentaId As Integer

    Public Property MetodoAnterior As String = String.Empty

    Public Property MetodoNuevo As String = String.Empty

    Public Property Motivo As String = String.Empty

    Public Property FechaCambio As System.DateTime

    Public Property UsuarioId As Integer

    Public Property UsuarioNombre As String = String.Empty

    ''' <summary>
    ''' This is the only string without an empty default, so it stays Nothing unless it is set.
    ''' </summary>
    Public Property IpOrigen As String

End Class
