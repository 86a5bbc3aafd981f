Namespace Infrastructure.Extensions
    ''' <summary>
    ''' Proveedor de ayuda contextual para controles y formularios.
    ''' </summary>
    Public Interface IHelpProvider
        ''' <summary>
        ''' Control name comes before form name; swapping the two strings still compiles.
        ''' </summary>
        Function GetHelpContext(controlName As String, formName As String) As HelpContext
        Sub ShowHelp(context As HelpContext)
    End Interface
End Namespace
