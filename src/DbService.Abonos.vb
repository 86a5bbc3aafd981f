''' <summary>
''' Plain data carriers with no behaviour of their own, used to move payment (abono), expense
''' (egreso) and inventory-movement records between callers. AbonoRequestDto holds the input for a
''' new payment, while AbonoMovimientoDto and EgresoCabeceraDto hold stored records, including who
''' voided them, when and why. FiltroEgresosV15 holds expense query criteria. The three sync classes
''' are keyed by string SyncId and BusinessId values and carry an EgresoSyncId string alongside
''' their own SyncId. Most string properties start as String.Empty instead of Nothing, but some,
''' such as the observations and void-reason fields, are left Nothing.
''' </summary>
Public Class AbonoRequestDto
    Public Property ClienteId As Integer
    Public Property FacturaId As Integer?
    Public Property Monto As Decimal
    Public Property MetodoPago As String = String.Empty
    Public Property Observaciones As String
End Class

''' <summary>
''' The Anulado flag is stored apart from the nullable AnuladoFecha, AnuladoUsuarioId and
''' AnuladoMotivo fields, so nothing here keeps the flag and those fields consistent.
''' </summary>
Public Class AbonoMovimientoDto
    Public Property Id As Integer
    Public Property ClienteId As Integer
    Public Property FacturaId As Integer?
    Public Property Monto As Decimal
    Public Property MetodoPago As String = String.Empty
    Public Property FechaAbono As DateTime
    Public Property Observaciones As String
    Public Property UsuarioId As Integer
    Public Property UsuarioNombre As String = String.Empty
    Public Property Anulado As Boolean
    Public Property AnuladoFecha As DateTime?
    Public Property AnuladoUsuarioId As Integer?
    Public Property AnuladoUsuarioNombre As String
    Public Property AnuladoMotivo As String
End Class

Public Class EgresoCabeceraDto
    Public Property Id As Integer
    Public Property Fecha As DateTime
    Public Property Hora As String
    Public Property Concepto As String = String.Empty
    Public Property Total As Decimal
    Public Property Metodo As String
    Public Property UsuarioId As Integer?
    Public Property UsuarioNombre As String
    Public Property Anulado As Boolean
    Public Property AnuladoFecha As DateTime?
    Public Property AnuladoUsuarioId As Integer?
    Public Property AnuladoUsuarioNombre As String
    Public Property AnuladoMotivo As String
End Class

''' <summary>
''' A new filter defaults to PeriodoFiltro.Mes and EstadoFiltroEgreso.Todas, with the date range,
''' concept and method left Nothing.
''' </summary>
Public Class FiltroEgresosV15
    Public Property Periodo As PeriodoFiltro = PeriodoFiltro.Mes
    Public Property Estado As EstadoFiltroEgreso = EstadoFiltroEgreso.Todas
    Public Property FechaInicial As DateTime?
    Public Property FechaFinal As DateTime?
    Public Property Concepto As String
    Public Property Metodo As String
    ''' <summary>
    ''' 200 is only a starting value; no bound is enforced, so a caller may set zero or a negative
    ''' number.
    ''' </summary>
    Public Property Limite As Integer = 200
End Class

Public Class EgresoSyncDto
    Public Property SyncId As String = String.Empty
    Public Property BusinessId As String = String.Empty
    Public Property ProveedorSyncId As String = String.Empty
    Public Property FacturaId As String = String.Empty
    ''' <summary>
    ''' The initializer runs on each construction, so the default is midnight local time of the day
    ''' the object is created, not a fixed date.
    ''' </summary>
    Public Property FechaOperativa As DateTime = DateTime.Today
    Public Property NumeroFactura As String = String.Empty
    Public Property Concepto As String = String.Empty
    Public Property Subtotal As Decimal = 0D
    Public Property Impuesto As Decimal = 0D
    Public Property Total As Decimal = 0D
    ''' <summary>
    ''' Defaults to "Caja" rather than empty, unlike the other strings in this class.
    ''' </summary>
    Public Property MetodoPago As String = "Caja"
    Public Property RawJson As String = String.Empty
    Public Property ConfianzaOcr As Decimal? = Nothing
    Public Property UsuarioId As Integer? = Nothing
End Class

Public Class MovimientoInventarioSyncDto
    Public Property SyncId As String = String.Empty
    Public Property BusinessId As String = String.Empty
    Public Property FacturaItemId As String = String.Empty
    Public Property EgresoSyncId As String = String.Empty
    Public Property InsumoSyncId As String = String.Empty
    Public Property InsumoNombre As String = String.Empty
    Public Property ColaboradorUuid As String = String.Empty
    Public Property UsuarioNombre As String = String.Empty
    ''' <summary>
    ''' Defaults to "ENTRADA"; EsInventariable likewise starts True.
    ''' </summary>
    Public Property Tipo As String = "ENTRADA"
    Public Property Cantidad As Decimal = 0D
    Public Property PrecioUnitario As Decimal = 0D
    ''' <summary>
    ''' CostoTotal is a separate field and is not derived from Cantidad and PrecioUnitario; for
    ''' example, quantity 3 at 2.50 leaves it 0 unless it is set.
    ''' </summary>
    Public Property CostoTotal As Decimal = 0D
    Public Property EsInventariable As Boolean = True
    Public Property RawJson As String = String.Empty
    Public Property Fecha As DateTime = DateTime.Today
    Public Property Nota As String = String.Empty
    Public Property UsuarioId As Integer? = Nothing
End Class

Public Class EgresoItemSyncDto
    Public Property SyncId As String = String.Empty
    Public Property BusinessId As String = String.Empty
    Public Property EgresoSyncId As String = String.Empty
    Public Property Orden As Integer = 0
    Public Property Concepto As String = String.Empty
    ''' <summary>
    ''' Cantidad starts at 1 rather than 0, so an item given only ValorUnitario still counts as one
    ''' unit.
    ''' </summary>
    Public Property Cantidad As Decimal = 1D
    Public Property ValorUnitario As Decimal = 0D
    Public Property InsumoSyncId As String = String.Empty
    Public Property InsumoNombre As String = String.Empty
    Public Property UsuarioId As Integer? = Nothing
End Class
