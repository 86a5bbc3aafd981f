' Carries search text, a group and paging values for an item search, with a fixed command
' identifier, a creation time and a context dictionary.
Imports System
Imports Callavia.Core.Commands

Namespace ApplicationLayer.Commands

    Public Class SearchItemsCommand
        Implements ICommand

        Public Property SearchText As String
        Public Property Grupo As String
        ''' <summary>
        ''' Defaults give index 0 and 20 items per page; neither value is range-checked in this
        ''' class.
        ''' </summary>
        Public Property PageIndex As Integer = 0
        Public Property PageSize As Integer = 20

        Public ReadOnly Property CommandId As String Implements ICommand.CommandId
            Get
                Return "SearchItems"
            End Get
        End Property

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

        Public Sub New(searchText As String)
            ' Sets only SearchText after Me.New(), leaving Grupo as Nothing and paging at its
            ' defaults.
            Me.New()
            Me.SearchText = searchText
        End Sub

    End Class

End Namespace
