Namespace Infrastructure.Extensions
''' <summary>
''' Representa una recomendación del asistente IA
''' </summary>
Public Class Recommendation

    ''' <summary>
    ''' Título corto de la recomendación
    ''' </summary>
    Public Property Title As String

    ''' <summary>
    ''' Descripción detallada de la recomendación
    ''' </summary>
    Public Property Description As String

    ''' <summary>
    ''' Categoría de la recomendación
    ''' </summary>
    Public Property Category As RecommendationCategory

    ''' <summary>
    ''' Acción recomendada que el usuario puede tomar
    ''' </summary>
    Public Property Action As String

    Public Sub New()
        ' General is the default, so a recommendation built without a category still has a valid
        ' one.
        Category = RecommendationCategory.General
    End Sub

End Class
End Namespace
