''' <summary>
''' Tipo visual de una etiqueta.
''' </summary>
Public Enum LabelType
    ''' <summary>
    ''' Primary is 0, the value an unset LabelType takes by default.
    ''' </summary>
    Primary
    Secondary
    Header
    Caption
    Descriptive
    Title
End Enum
