''' <summary>
''' Represents a collaborator user with a string id, a name, an optional counting group and an
''' optional replacement group, each group held as an id and a name. ToString returns the name, or
''' an empty string when it is unset.
''' </summary>
Public NotInheritable Class UsuarioColaborador
    Public Property Id As String
    Public Property Nombre As String
    Public Property GrupoConteoId As Integer?
    Public Property GrupoConteoNombre As String
    Public Property GrupoConteoReemplazoId As Integer?
    Public Property GrupoConteoReemplazoNombre As String

    Public Overrides Function ToString() As String
        Return If(Nombre, "")
    End Function
End Class
