''' <summary>
''' Servicio para gestionar movimientos de inventario
''' </summary>
Public Interface IMovimientoInventarioService
    ''' <summary>
    ''' Actualiza un movimiento de inventario desde sincronización
    ''' </summary>
    Function UpsertFromSync(payload As MovimientoInventarioSyncDto) As Integer
End Interface
