''' <summary>
''' Verification configuration holding only the counting type, which defaults to Total.
''' </summary>
Public NotInheritable Class VerificacionConfigCanonica

    Public Property TipoConteo As TipoConteoCanonico = TipoConteoCanonico.Total

End Class
