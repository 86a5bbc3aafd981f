''' <summary>
''' Pairs a group id with its name, and ToString returns the name, or an empty string when it is
''' unset.
''' </summary>
Public NotInheritable Class GrupoCategoria
    Public Property Id As Integer
    Public Property Nombre As String

    Public Overrides Function ToString() As String
        Return If(Nombre, "")
    End Function
End Class
