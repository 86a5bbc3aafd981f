Imports System.Collections.Generic

''' <summary>
''' Contract for customer credit: listing customers by debt state, recording payments one at a
''' time or spread across the oldest debts first, reading payment history and voiding a payment.
''' RegistrarAbono returns the new payment's ID.
''' </summary>
Public Interface ICreditoService
    ''' <summary>
    ''' Lista clientes con crédito según el estado de deuda
    ''' </summary>
    ''' <param name="filtro">Filtro de búsqueda</param>
    ''' <param name="estado">Estado de deuda a filtrar</param>
    Function ListarClientesConDeuda(filtro As String, estado As FiltroEstadoDeuda) As IList(Of ClienteCreditoDto)

    ''' <summary>
    ''' Registra un abono y retorna el ID
    ''' </summary>
    Function RegistrarAbono(req As AbonoRequestDto, usuarioId As Integer) As Integer

    ''' <summary>
    ''' Registra un abono masivo aplicándolo automáticamente a las deudas más antiguas (FIFO)
    ''' </summary>
    ''' <param name="clienteId">ID del cliente</param>
    ''' <param name="montoTotal">Monto total del abono</param>
    ''' <param name="metodoPago">Método de pago usado</param>
    ''' <param name="observaciones">Observaciones opcionales</param>
    ''' <param name="usuarioId">ID del usuario que registra</param>
    Function RegistrarAbonoFIFO(clienteId As Integer, montoTotal As Decimal, metodoPago As String, observaciones As String, usuarioId As Integer) As Integer

    ''' <summary>
    ''' Historial de abonos (dto simple y listo para UI)
    ''' </summary>
    Function HistorialAbonos(clienteId As Integer) As IList(Of AbonoMovimientoDto)

    ''' <summary>
    ''' Anula un abono (para correcciones)
    ''' </summary>
    Sub AnularAbono(abonoId As Integer, motivo As String, usuarioId As Integer)
End Interface
