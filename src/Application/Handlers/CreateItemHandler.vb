' Handles a CreateItemCommand by writing a start log entry and a success log entry for the item
' name; on any exception it logs the error and rethrows it.
Imports Callavia.Core.Commands
Imports Callavia.ApplicationLayer.Commands
Imports Callavia.Infrastructure.Services

Namespace ApplicationLayer.Handlers

    Public Class CreateItemHandler
        Implements ICommandHandler(Of CreateItemCommand)

        Private ReadOnly _logger As ILogger

        ''' <summary>
        ''' The logger may be Nothing; every log call below is guarded, so the handler then runs
        ''' silently.
        ''' </summary>
        Public Sub New(Optional logger As ILogger = Nothing)
            _logger = logger
        End Sub

        Public Sub Handle(command As CreateItemCommand) Implements ICommandHandler(Of CreateItemCommand).Handle
            Try
                If _logger IsNot Nothing Then
                    _logger.Info("CreateItemHandler", $"Creando item: {command.Nombre}")
                End If

                ' No DB access: log command intent

                If _logger IsNot Nothing Then
                    _logger.Info("CreateItemHandler", $"Item '{command.Nombre}' creado exitosamente")
                End If

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("CreateItemHandler", ex, $"Error creando item: {command.Nombre}")
                End If
                ' Bare Throw keeps the original exception and stack trace for the caller after
                ' logging.
                Throw
            End Try
        End Sub

    End Class

End Namespace
