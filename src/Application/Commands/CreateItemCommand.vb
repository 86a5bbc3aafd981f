' Carries the name, cost and group for a new item as an ICommand with a fixed identifier, a
' creation time and a context dictionary.
Imports System
Imports Callavia.Core.Commands

Namespace ApplicationLayer.Commands

    Public Class CreateItemCommand
        Implements ICommand

        Public Property Nombre As String
        Public Property Costo As Decimal
        Public Property Grupo As String

        Public ReadOnly Property CommandId As String Implements ICommand.CommandId
            Get
                Return "CreateItem"
            End Get
        End Property

        ''' <summary>
        ''' Set once at construction from local time, so Timestamp never changes afterwards.
        ''' </summary>
        Private ReadOnly _timestamp As DateTime = DateTime.Now

        Public ReadOnly Property Timestamp As DateTime Implements ICommand.Timestamp
            Get
                Return _timestamp
            End Get
        End Property

        Public Property Context As Dictionary(Of String, Object) Implements ICommand.Context

        Public Sub New()
            Context = New Dictionary(Of String, Object)()
        End Sub

        Public Sub New(nombre As String, costo As Decimal, grupo As String)
            ' Chains to the parameterless constructor so Context starts as an empty dictionary.
            Me.New()
            Me.Nombre = nombre
            Me.Costo = costo
            Me.Grupo = grupo
        End Sub

    End Class

End Namespace
