' Guards command execution with a permission check. The command's CommandId is mapped to a
' permission name, and the supplied permission service is probed by reflection for a Has method
' that takes either a string or an enum. Commands with no mapping, or a middleware built without a
' service, pass. A failed check logs a warning, shows a dialog and returns False, so the bus
' cancels the command. Any exception during the check also denies.
Option Compare Text

Imports Callavia.Core.Commands
Imports Callavia.Infrastructure.Services

Namespace Infrastructure.Commands.Middleware
    ''' <summary>
    ''' Middleware que verifica permisos antes de ejecutar comandos
    ''' </summary>
    Public Class PermissionMiddleware
        Implements ICommandMiddleware

        ''' <summary>
        ''' Typed as Object because the service is only reached through reflection; any object with
        ''' a suitable Has method works.
        ''' </summary>
        Private ReadOnly _permissionService As Object
        Private ReadOnly _logger As ILogger

        Public Sub New(permissionService As Object, Optional logger As ILogger = Nothing)
            _permissionService = permissionService
            _logger = logger
        End Sub

        Public Function BeforeExecute(command As ICommand) As Boolean Implements ICommandMiddleware.BeforeExecute
            Try
                ' Si no hay servicio de permisos, permitir ejecución
                If _permissionService Is Nothing Then
                    Return True
                End If

                ' Verificar permisos basado en el tipo de comando
                Dim requiredPermission = MapCommandToPermission(command.CommandId)

                If requiredPermission IsNot Nothing Then
                    Dim serviceType As Type = _permissionService.GetType()
                    Dim hasPermission As Boolean = False

                    ' Intentar diferentes métodos de verificación de permisos
                    ' Método 1: Has(String)
                    Dim method1 = serviceType.GetMethod("Has", {GetType(String)})
                    If method1 IsNot Nothing Then
                        hasPermission = DirectCast(method1.Invoke(_permissionService, {requiredPermission}), Boolean)
                    Else
                        ' Método 2: Has(Permission)
                        Dim method2 = serviceType.GetMethod("Has")
                        If method2 IsNot Nothing Then
                            ' Verificar si requiredPermission es del tipo Enum esperado
                            Dim paramType As Type = method2.GetParameters()(0).ParameterType
                            ' A non-enum parameter leaves hasPermission False, so the command is
                            ' denied.
                            If paramType.IsEnum Then
                                ' Intentar convertir a enum
                                Try
                                    ' Enum.Parse is case-sensitive here, so the enum needs members
                                    ' spelled exactly Create, Update, Delete or Search; otherwise
                                    ' the inner Catch denies.
                                    Dim enumValue = [Enum].Parse(paramType, requiredPermission.ToString())
                                    hasPermission = DirectCast(method2.Invoke(_permissionService, {enumValue}), Boolean)
                                Catch
                                    ' Si no se puede convertir, denegar por seguridad
                                    hasPermission = False
                                End Try
                            End If
                        End If
                    End If

                    If Not hasPermission Then
                        Dim message = $"No tiene permiso para ejecutar: {command.CommandId}"
                        If _logger IsNot Nothing Then
                            _logger.Warn("PermissionMiddleware", message)
                        End If

                        MessageBox.Show(
                            $"No tiene permisos para realizar esta acción: {command.CommandId}",
                            "Permiso denegado",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning
                        )

                        Return False
                    End If
                End If

                Return True

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("PermissionMiddleware.BeforeExecute", ex)
                End If
                ' En caso de error no se puede confirmar el permiso, denegar ejecución
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Mapea comandos a permisos requeridos
        ''' </summary>
        Private Function MapCommandToPermission(commandId As String) As Object
            ' Option Compare Text makes these cases case-insensitive, so "deleteitem" maps to
            ' "Delete". Unmapped ids return Nothing and skip the check entirely.
            Select Case commandId
                Case "CreateItem"
                    Return "Create"
                Case "UpdateItem"
                    Return "Update"
                Case "DeleteItem"
                    Return "Delete"
                Case "SearchItems"
                    Return "Search"
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Sub AfterExecute(command As ICommand, result As CommandResult) Implements ICommandMiddleware.AfterExecute
            ' No hay acción posterior para permisos
        End Sub

    End Class

End Namespace
