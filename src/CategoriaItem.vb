''' <summary>
''' Item de lista de categorias.
''' Columnas: id, nombre, rol, tipo, impresora, ux_orden, color, icono, activo
''' </summary>
Public NotInheritable Class CategoriaItem
    Public Property Id As Integer
    Public Property Nombre As String
    Public Property Rol As CategoriaRol = CategoriaRol.Seccion
    Public Property Tipo As String
    Public Property Impresora As String
    ''' <summary>
    ''' Items without an explicit order default to 99.
    ''' </summary>
    Public Property OrdenUx As Integer = 99
    Public Property Color As String
    Public Property Icono As String
    Public Property Activo As Boolean = True

    Public Overrides Function ToString() As String
        ' Concatenating with "" turns a Nothing name into an empty string, so ToString never
        ' returns Nothing.
        Return Me.Nombre & ""
    End Function
End Class
