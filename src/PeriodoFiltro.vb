''' <summary>
''' Periodo de filtrado para consultas y reportes.
''' </summary>
Public Enum PeriodoFiltro
    ''' <summary>
    ''' Dia is 0 and values follow declaration order; append new members to keep them.
    ''' </summary>
    Dia
    Semana
    Mes
    Rango
    Total
End Enum
