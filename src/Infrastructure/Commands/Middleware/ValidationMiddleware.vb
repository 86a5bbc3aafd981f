' Checks a command's fields before it runs, choosing the rules by CommandId and casting to the
' matching command type. Each rule adds errors or warnings to a ValidationResult. Any error blocks
' the command with a logged warning and a dialog, while warnings are only logged. Unknown ids
' produce an empty, valid result, and an exception during validation lets the command through
' rather than blocking it.
Option Compare Text

Imports Callavia.Core.Commands
Imports Callavia.Infrastructure.Services

Namespace Infrastructure.Commands.Middleware
    ''' <summary>
    ''' Middleware que valida comandos antes de ejecutarlos
    ''' </summary>
    Public Class ValidationMiddleware
        Implements ICommandMiddleware

        Private ReadOnly _logger As ILogger

        Public Sub New(Optional logger As ILogger = Nothing)
            _logger = logger
        End Sub

        Public Function BeforeExecute(command As ICommand) As Boolean Implements ICommandMiddleware.BeforeExecute
            Try
                Dim validationResult = ValidateCommand(command)

                ' Only errors veto; the joined error text from GetErrorMessage is what the user
                ' sees.
                If Not validationResult.IsValid Then
                    Dim errorMessage = validationResult.GetErrorMessage()

                    If _logger IsNot Nothing Then
                        _logger.Warn("ValidationMiddleware", $"Validación fallida: {errorMessage}")
                    End If

                    MessageBox.Show(
                        errorMessage,
                        "Error de validación",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning
                    )

                    Return False
                End If

                ' Log advertencias si las hay
                If validationResult.Warnings.Count > 0 Then
                    ' Warnings never reach the user. They are joined one per line into a single
                    ' log entry, and dropped entirely when no logger is set.
                    Dim warningMessage = String.Join(vbNewLine, validationResult.Warnings)
                    If _logger IsNot Nothing Then
                        _logger.Warn("ValidationMiddleware", $"Advertencias: {warningMessage}")
                    End If
                End If

                Return True

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError("ValidationMiddleware.BeforeExecute", ex)
                End If
                ' En caso de error, permitir ejecución para no bloquear funcionalidad
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Valida un comando según su tipo
        ''' </summary>
        Private Function ValidateCommand(command As ICommand) As ValidationResult
            ' A fresh result per call, so errors from one command never carry over into the next.
            Dim result As New ValidationResult()

            ' Option Compare Text makes the ids match case-insensitively. A command whose id
            ' matches but whose runtime type differs makes DirectCast throw InvalidCastException,
            ' which BeforeExecute catches and turns into True.
            Select Case command.CommandId
                Case "CreateItem"
                    Dim createCmd = DirectCast(command, Callavia.ApplicationLayer.Commands.CreateItemCommand)
                    ValidateCreateItem(createCmd, result)

                Case "UpdateItem"
                    Dim updateCmd = DirectCast(command, Callavia.ApplicationLayer.Commands.UpdateItemCommand)
                    ValidateUpdateItem(updateCmd, result)

                Case "DeleteItem"
                    Dim deleteCmd = DirectCast(command, Callavia.ApplicationLayer.Commands.DeleteItemCommand)
                    ValidateDeleteItem(deleteCmd, result)

                Case "SearchItems"
                    Dim searchCmd = DirectCast(command, Callavia.ApplicationLayer.Commands.SearchItemsCommand)
                    ' SearchItems generalmente no necesita validación estricta
                    If searchCmd.SearchText IsNot Nothing AndAlso searchCmd.SearchText.Length > 100 Then
                        result.AddWarning("El texto de búsqueda es muy largo (máximo 100 caracteres)")
                    End If
            End Select

            Return result
        End Function

        Private Sub ValidateCreateItem(command As Callavia.ApplicationLayer.Commands.CreateItemCommand, result As ValidationResult)
            ' Validar nombre
            If String.IsNullOrWhiteSpace(command.Nombre) Then
                result.AddError("El nombre del item es requerido")
            ElseIf command.Nombre.Length > 100 Then
                result.AddError("El nombre del item no puede exceder 100 caracteres")
            End If

            ' Validar costo
            If command.Costo < 0 Then
                result.AddError("El costo no puede ser negativo")
            End If
            ' Independent of the negative check: 1,000,000 yields only a warning, and -5 only an
            ' error.
            If command.Costo > 999999.99 Then
                result.AddWarning("El costo parece muy alto, verifique el valor")
            End If

            ' Validar grupo (opcional)
            If String.IsNullOrWhiteSpace(command.Grupo) Then
                result.AddWarning("No se especificó un grupo, se usará 'General'")
            End If

        End Sub

        Private Sub ValidateUpdateItem(command As Callavia.ApplicationLayer.Commands.UpdateItemCommand, result As ValidationResult)
            ' Validar ID
            If command.Id <= 0 Then
                result.AddError("El ID del item es inválido")
            End If

            ' Validar nombre
            If String.IsNullOrWhiteSpace(command.Nombre) Then
                result.AddError("El nombre del item es requerido")
            ElseIf command.Nombre.Length > 100 Then
                result.AddError("El nombre del item no puede exceder 100 caracteres")
            End If

            ' Validar costo
            If command.Costo < 0 Then
                result.AddError("El costo no puede ser negativo")
            End If

        End Sub

        Private Sub ValidateDeleteItem(command As Callavia.ApplicationLayer.Commands.DeleteItemCommand, result As ValidationResult)
            ' Validar ID
            If command.Id <= 0 Then
                result.AddError("El ID del item es inválido")
            End If
        End Sub

        ''' <summary>
        ''' Required by ICommandMiddleware; the bus still calls it after each command, but nothing
        ''' is done.
        ''' </summary>
        Public Sub AfterExecute(command As ICommand, result As CommandResult) Implements ICommandMiddleware.AfterExecute
            ' No hay acción posterior para validación
        End Sub

    End Class

End Namespace
