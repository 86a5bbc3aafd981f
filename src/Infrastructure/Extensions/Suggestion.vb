Namespace Infrastructure.Extensions
''' <summary>
''' Representa una sugerencia del asistente IA para mejorar la validación o el flujo de trabajo
''' </summary>
''' <remarks>
''' Principios aplicados:
''' - SRP: Clase con un solo propósito (contener datos de sugerencia)
''' </remarks>
Public Class Suggestion

    ''' <summary>
    ''' Título corto de la sugerencia (para headers/labels)
    ''' </summary>
    Public Property Title As String

    ''' <summary>
    ''' Descripción detallada de la sugerencia
    ''' </summary>
    Public Property Description As String

    ''' <summary>
    ''' Prioridad de la sugerencia
    ''' </summary>
    Public Property Priority As SuggestionPriority

    ''' <summary>
    ''' Acción recomendada que el usuario puede tomar
    ''' </summary>
    Public Property Action As String

    Public Sub New()
        ' Low is the default, so a suggestion built without a priority always has one.
        Priority = SuggestionPriority.Low
    End Sub

End Class
End Namespace
