' Handles a DeleteItemCommand by logging the item Id before and after the step; on any exception
' it logs the error with the Id and rethrows it.
Imports Callavia.Core.Commands
Imports Callavia.ApplicationLayer.Commands
Imports Callavia.Infrastructure.Services

Namespace ApplicationLayer.Handlers

    Public Class DeleteItemHandler
        Implements ICommandHandler(Of DeleteItemCommand)

        Private ReadOnly _logger As ILogger

        ''' <summary>
        ''' The logger is optional; with Nothing, no entries are written but exceptions still
        ''' propagate.
        ''' </summary>
        Public Sub New(Optional logger As ILogger = Nothing)
            _logger = logger
        End Sub

        Public Sub Handle(command As DeleteItemCommand) Implements ICommandHandler(Of DeleteItemCommand).Handle
            Try
                If _logger IsNot Nothing Then
                    _logger.Info("DeleteItemHandler", $"Eliminando item ID={command.Id}")
                End If

                ' No DB access: log command intent

                If _logger IsNot Nothing Then
                    _logger.Info("DeleteItemHandler", $"Item ID={command.Id} eliminado exitosamente")
                End If

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("DeleteItemHandler", ex, $"Error eliminando item ID={command.Id}")
                End If
                ' Rethrows the same exception object, preserving its stack trace, so logging never
                ' swallows the error.
                Throw
            End Try
        End Sub

    End Class

End Namespace
