Imports System.Collections.Generic

''' <summary>
''' Servicio para gestionar egresos (Módulo Egresos v1.5)
''' </summary>
Public Interface IEgresoService
    ''' <summary>
    ''' Lista egresos con filtros y paginación
    ''' </summary>
    Function Listar(filtro As FiltroEgresosV15) As IList(Of EgresoCabeceraDto)

    ''' <summary>
    ''' Crea un nuevo egreso
    ''' </summary>
    ''' <returns>ID del nuevo egreso</returns>
    Function Crear(fecha As Date, concepto As String, total As Decimal, metodo As String, usuarioId As Integer) As Integer

    ''' <summary>
    ''' Anula un egreso con motivo
    ''' </summary>
    Sub Anular(egresoId As Integer, motivo As String, usuarioId As Integer)

    ''' <summary>
    ''' Reactiva un egreso anulado
    ''' </summary>
    Sub Activar(egresoId As Integer, usuarioId As Integer)

    ''' <summary>
    ''' Obtiene un egreso por ID
    ''' </summary>
    Function ObtenerPorId(egresoId As Integer) As EgresoCabeceraDto

    ''' <summary>
    ''' Actualiza un egreso desde sincronización
    ''' </summary>
    ''' <returns>ID de la cabecera procesada</returns>
    Function UpsertFromSync(payload As EgresoSyncDto) As Integer
End Interface
