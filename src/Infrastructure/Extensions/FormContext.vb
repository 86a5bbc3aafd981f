Imports System.Collections.Generic

Namespace Infrastructure.Extensions
''' <summary>
''' Contexto del formulario activo para proveer información relevante al asistente IA
''' Encapsula el estado actual del formulario y las acciones del usuario
''' </summary>
''' <remarks>
''' Principios aplicados:
''' - Context Object: Encapsula toda la información necesaria para el asistente
''' - DTO (Data Transfer Object): Transfiere datos entre capas sin lógica
''' </remarks>
Public Class FormContext

    ''' <summary>
    ''' Nombre del formulario activo
    ''' </summary>
    Public Property FormName As String

    ''' <summary>
    ''' Nombre del control que tiene el foco actualmente
    ''' Permite al asistente dar sugerencias específicas del control activo
    ''' </summary>
    Public Property ActiveControlName As String

    ''' <summary>
    ''' Datos serializados relevantes del formulario (name/value pairs)
    ''' Ej: {"EntityId": 5, "EntityName": "MiInsumo", "IsDirty": True}
    ''' </summary>
    Public Property FormData As Dictionary(Of String, Object)

    ''' <summary>
    ''' Últimas acciones del usuario (para contexto de flujo de trabajo)
    ''' Ej: ["BtnNuevo_Click", "TxtNombre_TextChanged", "BtnGuardar_Click"]
    ''' </summary>
    Public Property UserActions As List(Of String)

    ''' <summary>
    ''' Timestamp de cuándo se construyó el contexto
    ''' </summary>
    Public Property Timestamp As DateTime

    ''' <summary>
    ''' The collections are created up front so callers can add data and actions without null
    ''' checks.
    ''' </summary>
    Public Sub New()
        FormData = New Dictionary(Of String, Object)()
        UserActions = New List(Of String)()
        ' This holds local time from construction and is not refreshed later; callers that reuse a
        ' context keep the original time.
        Timestamp = DateTime.Now
    End Sub

End Class
End Namespace
