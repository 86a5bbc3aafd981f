Namespace Core.Commands
''' <summary>
''' Resultado de la ejecución de un comando
''' Encapsula éxito/fracaso + datos de retorno
''' </summary>
Public Class CommandResult
    ''' <summary>
    ''' Indica si el comando se ejecutó exitosamente
    ''' </summary>
    Public Property Success As Boolean

    ''' <summary>
    ''' Mensaje descriptivo del resultado
    ''' </summary>
    Public Property Message As String

    ''' <summary>
    ''' Excepción atrapada (si Success = False)
    ''' </summary>
    Public Property Exception As Exception

    ''' <summary>
    ''' Diccionario para datos adicionales (ID creado, count, etc.)
    ''' Evite crear clases _Result específicas; use Dictionary para flexibilidad
    ''' </summary>
    Public Property Data As Dictionary(Of String, Object)

    ''' <summary>
    ''' A result built with no arguments counts as a success with an empty message and no exception.
    ''' </summary>
    Public Sub New()
        Success = True
        Message = [String].Empty
        Data = New Dictionary(Of String, Object)()
    End Sub

    ''' <summary>
    ''' This constructor does not chain to New(), so it creates Data itself to keep it from being
    ''' Nothing. Exception stays Nothing.
    ''' </summary>
    Public Sub New(success As Boolean, message As String)
        Me.Success = success
        Me.Message = message
        Me.Data = New Dictionary(Of String, Object)()
    End Sub

    ''' <summary>
    ''' Crea un resultado exitoso
    ''' </summary>
    ''' <param name="message">Mensaje descriptivo</param>
    ''' <returns>CommandResult con Success=True</returns>
    Public Shared Function CreateSuccess(Optional message As String = "Comando ejecutado exitosamente") As CommandResult
        ' Without an argument, the message is the fixed default text.
        Return New CommandResult(True, message)
    End Function

    ''' <summary>
    ''' Crea un resultado fallido
    ''' </summary>
    ''' <param name="message">Mensaje de error</param>
    ''' <param name="ex">Excepción (opcional)</param>
    ''' <returns>CommandResult con Success=False</returns>
    Public Shared Function CreateFailure(message As String, Optional ex As Exception = Nothing) As CommandResult
        ' Exception may be Nothing, so a failed result does not always carry an exception; check
        ' Success rather than Exception.
        Return New CommandResult(False, message) With {
            .Exception = ex
        }
    End Function

End Class
End Namespace
