' Carries the integer Id of the item to delete, with a fixed command identifier, a creation time
' and a context dictionary.
Imports System
Imports Callavia.Core.Commands

Namespace ApplicationLayer.Commands

    Public Class DeleteItemCommand
        Implements ICommand

        Public Property Id As Integer

        Public ReadOnly Property CommandId As String Implements ICommand.CommandId
            Get
                Return "DeleteItem"
            End Get
        End Property

        ''' <summary>
        ''' Fixed at construction from local time; Timestamp returns this same value on every read.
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

        Public Sub New(id As Integer)
            ' Runs the parameterless constructor first so Context is created before Id is set.
            Me.New()
            Me.Id = id
        End Sub

    End Class

End Namespace
