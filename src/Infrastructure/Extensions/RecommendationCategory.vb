Namespace Infrastructure.Extensions
    ''' <summary>
    ''' Categoría de una recomendación del asistente.
    ''' </summary>
    Public Enum RecommendationCategory
        ''' <summary>
        ''' General is 0, the value an unset RecommendationCategory takes by default.
        ''' </summary>
        General
        Performance
        Security
        Usability
        DataQuality
    End Enum
End Namespace
