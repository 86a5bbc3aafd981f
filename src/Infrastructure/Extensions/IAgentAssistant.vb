Imports System.Collections.Generic

Namespace Infrastructure.Extensions
    ''' <summary>
    ''' Asistente AI que sugiere acciones y analiza contextos.
    ''' </summary>
    Public Interface IAgentAssistant
        ''' <summary>
        ''' Suggestions and recommendations come back as mutable List instances; OnUserAction
        ''' returns nothing.
        ''' </summary>
        Function GetSuggestions(context As FormContext) As List(Of Suggestion)
        Sub OnUserAction(action As String, context As FormContext)
        Function AnalyzeAndRecommend(context As FormContext) As List(Of Recommendation)
    End Interface
End Namespace
