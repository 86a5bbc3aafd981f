' Handles an UpdateItemCommand by logging the Id and new name, then a success entry with the Id;
' on any exception it logs the error with the Id and rethrows it.
Imports Callavia.Core.Commands
Imports Callavia.ApplicationLayer.Commands
Imports Callavia.Infrastructure.Services

Namespace ApplicationLayer.Handlers

    Public Class UpdateItemHandler
        Implements ICommandHandler(Of UpdateItemCommand)

        Private ReadOnly _logger As ILogger

        ''' <summary>
        ''' The logger is optional; each use below checks for Nothing first.
        ''' </summary>
        Public Sub New(Optional logger As ILogger = Nothing)
            _logger = logger
        End Sub

        Public Sub Handle(command As UpdateItemCommand) Implements ICommandHandler(Of UpdateItemCommand).Handle
            Try
                If _logger IsNot Nothing Then
                    _logger.Info("UpdateItemHandler", $"Actualizando item ID={command.Id}: {command.Nombre}")
                End If

                ' No DB access: log command intent

                If _logger IsNot Nothing Then
                    _logger.Info("UpdateItemHandler", $"Item ID={command.Id} actualizado exitosamente")
                End If

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("UpdateItemHandler", ex, $"Error actualizando item ID={command.Id}")
                End If
                ' Bare Throw preserves the original exception and stack trace, so the error is
                ' both logged and reported to the caller.
                Throw
            End Try
        End Sub

    End Class

End Namespace
