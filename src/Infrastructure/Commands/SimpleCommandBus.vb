' Dispatches commands in memory. Handlers are kept in a dictionary keyed by command type, and each
' Send runs every registered middleware's BeforeExecute in order, then the handler's Handle method
' via reflection, then every AfterExecute. The constructor fills both lists, so a new bus already
' handles the four item commands and validates them. A middleware returning False stops the
' command without an exception, while a missing handler or a handler failure is logged when a
' logger is set and then rethrown to the caller.
Imports Callavia.Core.Commands
Imports Callavia.Infrastructure.Services
Imports Callavia.Infrastructure.Commands.Middleware

Namespace Infrastructure.Commands
    ''' <summary>
    ''' Bus de comandos simple en memoria para ejecutar comandos
    ''' </summary>
    Public Class SimpleCommandBus
        Implements ICommandBus

        ''' <summary>
        ''' Values are stored as Object because handlers implement different generic interfaces;
        ''' Send locates Handle by reflection.
        ''' </summary>
        Private ReadOnly _handlers As New Dictionary(Of Type, Object)
        ''' <summary>
        ''' Run in insertion order: validation, then permissions if a service was given, then
        ''' anything added through RegisterMiddleware.
        ''' </summary>
        Private ReadOnly _middleware As New List(Of ICommandMiddleware)
        Private ReadOnly _logger As ILogger

        ''' <summary>
        ''' Handlers are registered before middleware. A Nothing permissionService means no
        ''' permission checks at all.
        ''' </summary>
        Public Sub New(Optional logger As ILogger = Nothing, Optional permissionService As Object = Nothing)
            _logger = logger

            ' Registrar handlers automáticamente
            RegisterDefaultHandlers()

            ' Registrar middleware
            RegisterDefaultMiddleware(permissionService)
        End Sub

        ''' <summary>
        ''' Registra el middleware por defecto
        ''' </summary>
        Private Sub RegisterDefaultMiddleware(permissionService As Object)
            Try
                ' Validación primero (antes de permisos)
                _middleware.Add(New ValidationMiddleware(_logger))

                ' Middleware de permisos si hay servicio disponible
                If permissionService IsNot Nothing Then
                    _middleware.Add(New PermissionMiddleware(permissionService, _logger))
                End If

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("SimpleCommandBus.RegisterDefaultMiddleware", ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Registra un middleware personalizado
        ''' </summary>
        Public Sub RegisterMiddleware(middleware As ICommandMiddleware)
            If middleware IsNot Nothing Then
                ' Appended after the default middleware, so a custom middleware runs only if
                ' validation and permission checks pass.
                _middleware.Add(middleware)
            End If
        End Sub

        ''' <summary>
        ''' Registra automáticamente los handlers por defecto
        ''' </summary>
        Private Sub RegisterDefaultHandlers()
            ' One Try covers all four registrations. If one handler constructor throws, the ones
            ' after it stay unregistered, and their commands fail with no handler found.
            Try
                ' Registrar handlers de los comandos de items
                RegisterHandler(Of Callavia.ApplicationLayer.Commands.CreateItemCommand, Callavia.ApplicationLayer.Handlers.CreateItemHandler)(New Callavia.ApplicationLayer.Handlers.CreateItemHandler(_logger))
                RegisterHandler(Of Callavia.ApplicationLayer.Commands.UpdateItemCommand, Callavia.ApplicationLayer.Handlers.UpdateItemHandler)(New Callavia.ApplicationLayer.Handlers.UpdateItemHandler(_logger))
                RegisterHandler(Of Callavia.ApplicationLayer.Commands.DeleteItemCommand, Callavia.ApplicationLayer.Handlers.DeleteItemHandler)(New Callavia.ApplicationLayer.Handlers.DeleteItemHandler(_logger))
                RegisterHandler(Of Callavia.ApplicationLayer.Commands.SearchItemsCommand, Callavia.ApplicationLayer.Handlers.SearchItemsHandler)(New Callavia.ApplicationLayer.Handlers.SearchItemsHandler(_logger))

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("SimpleCommandBus.RegisterDefaultHandlers", ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Registra un handler para un tipo de comando específico
        ''' </summary>
        Public Sub RegisterHandler(Of TCommand As ICommand, THandler As ICommandHandler(Of TCommand))(handler As THandler)
            Dim commandType As Type = GetType(TCommand)
            ' Indexer assignment replaces any handler already registered for the same command type
            ' instead of throwing.
            _handlers(commandType) = handler
        End Sub

        ''' <summary>
        ''' Envía un comando para su ejecución
        ''' </summary>
        Public Sub Send(Of TCommand As ICommand)(command As TCommand) Implements ICommandBus.Send
            ' Stays Nothing until a middleware cancels, a handler finishes or an exception is
            ' caught; Finally runs AfterExecute only when it is set.
            Dim result As CommandResult = Nothing

            Try
                ' Validar parámetro antes de usarlo
                If command Is Nothing Then
                    ' Thrown inside the Try, so the Catch logs it with "Unknown" as the id;
                    ' Finally then skips AfterExecute because command is Nothing.
                    Throw New ArgumentNullException(NameOf(command))
                End If

                ' Log del comando
                If _logger IsNot Nothing Then
                    _logger.Info("CommandBus.Send", $"Enviando comando: {command.CommandId}")
                End If

                ' Ejecutar middleware BeforeExecute
                For Each middleware As ICommandMiddleware In _middleware
                    ' The first False stops the loop, and later middleware is skipped.
                    ' AfterExecute still runs in Finally with the failure result, and the caller
                    ' gets no exception.
                    If Not middleware.BeforeExecute(command) Then
                        result = CommandResult.CreateFailure("Ejecución cancelada por middleware", Nothing)

                        If _logger IsNot Nothing Then
                            _logger.Warn("CommandBus.Send", $"Comando {command.CommandId} cancelado por middleware")
                        End If

                        Return
                    End If
                Next

                ' Buscar el handler apropiado
                Dim commandType As Type = GetType(TCommand)
                If Not _handlers.ContainsKey(commandType) Then
                    Dim errorMessage = $"No se encontró handler para el comando: {command.CommandId}"
                    If _logger IsNot Nothing Then
                        _logger.Warn("CommandBus.Send", errorMessage)
                    End If
                    result = CommandResult.CreateFailure(errorMessage, Nothing)
                    ' The failure result set here is overwritten by the Catch with a generic
                    ' message before AfterExecute sees it.
                    Throw New InvalidOperationException(errorMessage)
                End If

                ' Ejecutar el handler mediante reflexión
                Dim handler = _handlers(commandType)
                Dim handlerType = handler.GetType()
                ' Needs a public Handle whose single parameter is exactly the command type.
                ' Exceptions thrown inside Handle arrive wrapped in TargetInvocationException.
                Dim handleMethod = handlerType.GetMethod("Handle", {commandType})

                If handleMethod IsNot Nothing Then
                    handleMethod.Invoke(handler, New Object() {command})
                    result = CommandResult.CreateSuccess($"Comando {command.CommandId} ejecutado exitosamente")
                Else
                    Dim errorMessage = $"El handler {handlerType.Name} no tiene método Handle apropiado"
                    result = CommandResult.CreateFailure(errorMessage, Nothing)
                    Throw New InvalidOperationException(errorMessage)
                End If

                ' Log del éxito
                If _logger IsNot Nothing Then
                    _logger.Info("CommandBus.Send", $"Comando {command.CommandId} ejecutado exitosamente")
                End If

            Catch ex As Exception
                ' Log del error
                result = CommandResult.CreateFailure($"Error ejecutando comando: {If(command?.CommandId, "Unknown")}", ex)
                If _logger IsNot Nothing Then
                    _logger.LogError("CommandBus.Send", ex, $"Error ejecutando comando: {If(command?.CommandId, "Unknown")}")
                End If
                ' Rethrows after logging, so callers see the caught exception while AfterExecute
                ' still runs with the failure result.
                Throw

            Finally
                ' Ejecutar middleware AfterExecute (garantizado)
                If command IsNot Nothing AndAlso result IsNot Nothing Then
                    For Each middleware As ICommandMiddleware In _middleware
                        Try
                            middleware.AfterExecute(command, result)
                        Catch ex As Exception
                            If _logger IsNot Nothing Then
                                _logger.LogError("CommandBus.Send.AfterExecute", ex, $"Error en middleware AfterExecute para {command.CommandId}")
                            End If
                        End Try
                    Next
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Envía un comando que retorna un resultado
        ''' </summary>
        Public Function SendAndWait(Of TCommand As ICommand, TResult)(command As TCommand) As TResult Implements ICommandBus.SendAndWait
            ' Por ahora usamos el mismo método síncrono
            Send(command)
            ' Send's outcome is discarded; this always returns the default of TResult, or throws
            ' whatever Send throws.
            Return Nothing
        End Function

    End Class

End Namespace
