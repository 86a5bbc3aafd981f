Namespace Core.Commands
''' <summary>
''' Resultado de validación de formulario
''' Separa errores vs advertencias para mensajes al usuario
''' </summary>
Public Class ValidationResult
    ''' <summary>
    ''' Indica si la validación fue exitosa
    ''' </summary>
    Public Property IsValid As Boolean

    ''' <summary>
    ''' Lista de errores que impiden continuar
    ''' </summary>
    Public Property Errors As List(Of String)

    ''' <summary>
    ''' Lista de advertencias (no bloquean pero usuarios deberían verlas)
    ''' </summary>
    Public Property Warnings As List(Of String)

    ''' <summary>
    ''' A new result starts valid with empty lists; it only becomes invalid through AddError or the
    ''' Boolean constructor.
    ''' </summary>
    Public Sub New()
        IsValid = True
        Errors = New List(Of String)()
        Warnings = New List(Of String)()
    End Sub

    ''' <summary>
    ''' Passing False gives an invalid result with no errors, so GetErrorMessage then returns an
    ''' empty string.
    ''' </summary>
    Public Sub New(isValid As Boolean)
        Me.New()
        Me.IsValid = isValid
    End Sub

    ''' <summary>
    ''' Agrega un error y marca como inválido
    ''' </summary>
    Public Sub AddError(message As String)
        Errors.Add(message)
        ' Once set to False it stays False; nothing here clears the errors or resets the flag.
        IsValid = False
    End Sub

    ''' <summary>
    ''' Agrega una advertencia (no afecta IsValid)
    ''' </summary>
    Public Sub AddWarning(message As String)
        ' Warnings never change IsValid, so a result can be valid and still carry warnings.
        Warnings.Add(message)
    End Sub

    ''' <summary>
    ''' Obtiene mensaje de errores concatenados para mostrar al usuario
    ''' </summary>
    Public Function GetErrorMessage() As String
        If Errors.Count = 0 Then Return [String].Empty
        ' Messages are joined with CRLF, so errors "A" and "B" become "A" + vbCrLf + "B".
        Return [String].Join(vbCrLf, Errors)
    End Function

End Class
End Namespace
