''' <summary>
''' Tipos de botón
''' </summary>
Public Enum ButtonType
    Primary = 0
    Secondary = 1
    Success = 2
    Warning = 3
    Danger = 4
    Info = 5
    Modern = 6
End Enum

''' <summary>
''' Categoría de un rol
''' </summary>
Public Enum CategoriaRol
    Seccion = 0
    Categoria = 1
    Grupo = 2
End Enum

''' <summary>
''' Resultado de un cuadre de caja
''' </summary>
Public Enum EstadoCuadre
    Cuadre = 0
    Sobrante = 1
    Faltante = 2
End Enum

''' <summary>
''' Filtro por estado de egreso
''' </summary>
Public Enum EstadoFiltroEgreso
    ''' <summary>
    ''' Todas is zero, so an unset egreso filter shows both active and voided egresos.
    ''' </summary>
    Todas = 0
    Activa = 1
    Anulada = 2
End Enum

''' <summary>
''' Filtro por estado de deuda del cliente
''' </summary>
Public Enum FiltroEstadoDeuda
    ConDeuda = 0
    AlDia = 1
    Todos = 2
End Enum
