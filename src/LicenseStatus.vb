''' <summary>
''' Estado de la licencia.
''' </summary>
Public Enum LicenseStatus
    ''' <summary>
    ''' Valido is 0, so an unset LicenseStatus reads as Valido, not Bloqueado.
    ''' </summary>
    Valido
    Advertencia
    RequiereInternet
    Bloqueado
End Enum
