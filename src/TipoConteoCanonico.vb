''' <summary>
''' Tipo de conteo de inventario.
''' </summary>
Public Enum TipoConteoCanonico
    ''' <summary>
    ''' Total is 0, so an unset TipoConteoCanonico reads as Total, not a partial type.
    ''' </summary>
    Total
    ParcialAlfabetico
    ParcialAleatorio
End Enum
