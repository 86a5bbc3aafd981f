Imports System.Collections.Generic

''' <summary>
''' Servicio para gestionar items/detalles de egresos (Conceptos de Egreso)
''' </summary>
Public Interface IEgresoItemsService
    ''' <summary>
    ''' Lista todos los items de un egreso
    ''' </summary>
    Function ListarPorEgreso(egresoId As Integer) As IList(Of EgresoItemDto)

    ''' <summary>
    ''' Guarda (INSERT o UPDATE) un item de egreso
    ''' </summary>
    Function Guardar(dto As EgresoItemDto, usuarioId As Integer) As EgresoItemDto

    ''' <summary>
    ''' Elimina (soft delete) un item de egreso
    ''' </summary>
    Sub Eliminar(itemId As Integer, usuarioId As Integer)

    ''' <summary>
    ''' Calcula y devuelve el reporte de reconciliación del egreso
    ''' </summary>
    Function Reconciliar(egresoId As Integer) As ReconciliacionDto
End Interface
