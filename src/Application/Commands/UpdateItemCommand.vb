' Carries the Id of an existing item plus its new name, cost and group, with a fixed command
' identifier, a creation time and a context dictionary.
Imports System
Imports Callavia.Core.Commands

Namespace ApplicationLayer.Commands

    Public Class UpdateItemCommand
        Implements ICommand

        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Costo As Decimal
        Public Property Grupo As String

        Public ReadOnly Property CommandId As String Implements ICommand.CommandId
            Get
                Return "UpdateItem"
            End Get
        End Property

        ''' <summary>
        ''' The field initializer runs once per object, so Timestamp reflects construction time in
        ''' local time.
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

        Public Sub New(id As Integer, nombre As String, costo As Decimal, grupo As String)
            ' Creates the empty Context before the four values are assigned.
            Me.New()
            Me.Id = id
            Me.Nombre = nombre
            Me.Costo = costo
            Me.Grupo = grupo
        End Sub

    End Class

End Namespace
