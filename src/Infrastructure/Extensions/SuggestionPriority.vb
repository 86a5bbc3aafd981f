Namespace Infrastructure.Extensions
    ''' <summary>
    ''' Prioridad de una sugerencia del asistente.
    ''' </summary>
    Public Enum SuggestionPriority
        ''' <summary>
        ''' Values rise in declaration order, Low = 0 to Critical = 3.
        ''' </summary>
        Low
        Medium
        High
        Critical
    End Enum
End Namespace
