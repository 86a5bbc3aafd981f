''' <summary>
''' Applies a CambioMetodoRequestDto with a user id and origin IP, and lists history per venta.
''' </summary>
Public Interface IVentaMetodoService
    Sub CambiarMetodo(req As CambioMetodoRequestDto, usuarioId As Integer, ipOrigen As String)
    Function Historial(ventaId As Integer) As IList(Of MetodoHistorialDto)
End Interface
