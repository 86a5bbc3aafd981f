' Handles a SearchItemsCommand by logging the search text at start and at completion; only
' SearchText appears in the messages, not Grupo or paging. On any exception it logs the error and
' rethrows it.
Imports Callavia.Core.Commands
Imports Callavia.ApplicationLayer.Commands
Imports Callavia.Infrastructure.Services

Namespace ApplicationLayer.Handlers

    Public Class SearchItemsHandler
        Implements ICommandHandler(Of SearchItemsCommand)

        Private ReadOnly _logger As ILogger

        ''' <summary>
        ''' Passing no logger makes every log step a no-op.
        ''' </summary>
        Public Sub New(Optional logger As ILogger = Nothing)
            _logger = logger
        End Sub

        Public Sub Handle(command As SearchItemsCommand) Implements ICommandHandler(Of SearchItemsCommand).Handle
            Try
                If _logger IsNot Nothing Then
                    _logger.Info("SearchItemsHandler", $"Buscando items: '{command.SearchText}'")
                End If

                ' No DB access: log command intent

                If _logger IsNot Nothing Then
                    _logger.Info("SearchItemsHandler", $"Búsqueda completada: '{command.SearchText}'")
                End If

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("SearchItemsHandler", ex, $"Error buscando items: '{command.SearchText}'")
                End If
                ' Rethrows unchanged after logging, with its original stack trace, so the caller
                ' still receives the failure.
                Throw
            End Try
        End Sub

    End Class

End Namespace
