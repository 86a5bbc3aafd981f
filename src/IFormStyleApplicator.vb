Imports System.Windows.Forms
Imports System.Collections.Generic

''' <summary>
''' Tipos de botones con temas predefinidos
''' </summary>
Public Enum ButtonThemeType
    ''' <summary>
    ''' These members have no explicit values, so their order sets the numbers: Primary is 0 and
    ''' Icon is 6. Inserting a member in the middle shifts every value after it.
    ''' </summary>
    Primary
    Secondary
    ''' <summary>
    ''' This enum and ButtonType in Enums.vb number their members differently. Danger is 2 here,
    ''' but 2 is Success in ButtonType, so a numeric cast between the two enums changes the
    ''' meaning.
    ''' </summary>
    Danger
    Success
    Info
    Ghost
    Icon
End Enum

''' <summary>
''' Interfaz para el servicio de aplicación de estilos modernos a formularios
''' </summary>
''' <remarks>
''' El patrón Strategy se usa cuando múltiples formularios implementan
''' diferentes formas de aplicar el mismo algoritmo de estilo.
''' 
''' En Callavia Cuadre, este servicio se usa porque:
''' - Los formularios VB.NET Designer generan código fijo
''' - Cada implementación elije qué formularios incluir/excluir  
''' - Algunos formularios pueden necesitar comportamientos especiales
'''
''' Este enfoque permite flexibilidad sin modificar el diseñador.
''' </remarks>
Public Interface IFormStyleApplicator

    ''' <summary>
    ''' Aplica el tema moderno a un formulario completo
    ''' </summary>
    ''' <param name="form">Formulario a temizar</param>
    ''' <param name="tema">Tema a aplicar (Light/Dark)</param>
    Sub ApplyThemeColors(form As Form, tema As TypeDefinitions.CallaviaTema)

    ''' <summary>
    ''' Aplica un tema específico a un botón
    ''' </summary>
    ''' <param name="button">Botón a temizar</param>
    ''' <param name="buttonType">Tipo de botón</param>
    ''' <param name="tema">Tema a aplicar</param>
    Sub ApplyButtonTheme(button As Button, buttonType As ButtonThemeType, tema As TypeDefinitions.CallaviaTema)

    ''' <summary>
    ''' Aplica el tema a un label de título (b/lbTitulo)
    ''' </summary>
    ''' <param name="label">Label a temizar</param>
    ''' <param name="tema">Tema a aplicar</param>
    Sub ApplyTitleTheme(label As Label, tema As TypeDefinitions.CallaviaTema)

    ''' <summary>
    ''' Obtiene los botones que se deben temizar diferencialmente
    ''' </summary>
    Function GetThemeButtons(form As Form) As Dictionary(Of Button, ButtonThemeType)

    ''' <summary>
    ''' Obtiene los labels de título que se deben temizar
    ''' </summary>
    Function GetThemeTitles(form As Form) As List(Of Label)

    ''' <summary>
    ''' Aplica estilos neutros según lineamientos CALLAVIA
    ''' </summary>
    ''' <param name="form">Formulario</param>
    Sub ApplyStandardFonts(form As Form)

End Interface
