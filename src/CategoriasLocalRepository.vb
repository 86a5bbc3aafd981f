''' <summary>
''' Loads the active categories of one role from the local data service and turns them into
''' CategoriaItem objects, sorted by orden_ux and then by name. ListarPorRol builds the query text
''' with RolACadena, runs it and maps each row through the Leer helpers. Those helpers turn null,
''' DBNull or unparsable values into defaults. A missing service, a null table or any exception
''' returns the list as built so far instead of raising an error.
''' </summary>
Public NotInheritable Class CategoriasLocalRepository

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Never returns Nothing: a failure partway through the loop still returns the items added
    ''' before it.
    ''' </summary>
    Public Shared Function ListarPorRol(rol As CategoriaRol) As List(Of CategoriaItem)
        Dim lista As New List(Of CategoriaItem)()

        Try
            Dim dataService As IV15DataService = V15DataServiceFactory.GetService()
            If dataService Is Nothing Then
                Return lista
            End If

            Dim sql As String =
                "SELECT id, nombre, rol, tipo, impresora, orden_ux, color, icono, activo " &
                $"FROM categorias WHERE rol = '{RolACadena(rol)}' AND activo = 1 " &
                "ORDER BY orden_ux, nombre"

            Dim dt As DataTable = dataService.ExecuteQuery(sql)
            If dt Is Nothing Then
                Return lista
            End If

            For Each row As DataRow In dt.Rows
                Dim c As New CategoriaItem()
                c.Id = LeerEntero(row("id"), 0)
                c.Nombre = LeerTexto(row("nombre"))
                ' Rol comes from the argument, not from the row, because the query already filters
                ' on that role.
                c.Rol = rol
                c.Tipo = LeerTextoOpcional(row("tipo"))
                c.Impresora = LeerTextoOpcional(row("impresora"))
                ' A missing or non-numeric orden_ux becomes 99, so it sorts late in memory. A null
                ' activo defaults to 1 and counts as active.
                c.OrdenUx = LeerEntero(row("orden_ux"), 99)
                c.Color = LeerTextoOpcional(row("color"))
                c.Icono = LeerTextoOpcional(row("icono"))
                c.Activo = LeerEntero(row("activo"), 1) <> 0
                lista.Add(c)
            Next
        Catch ex As Exception
            ' Silencioso: se devuelve la lista tal como haya quedado.
        End Try

        Return lista
    End Function

    ''' <summary>
    ''' Any value other than Categoria or Grupo maps to "seccion", including undefined enum values.
    ''' </summary>
    Public Shared Function RolACadena(rol As CategoriaRol) As String
        Select Case rol
            Case CategoriaRol.Categoria
                Return "categoria"
            Case CategoriaRol.Grupo
                Return "grupo"
            Case Else
                Return "seccion"
        End Select
    End Function

    ''' <summary>
    ''' For example, "12" gives 12, while "1.5" or "" gives def.
    ''' </summary>
    Private Shared Function LeerEntero(valor As Object, def As Integer) As Integer
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return def
        End If
        Dim n As Integer
        If Integer.TryParse(valor.ToString(), n) Then
            Return n
        End If
        Return def
    End Function

    Private Shared Function LeerTexto(valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return ""
        End If
        Return valor.ToString()
    End Function

    Private Shared Function LeerTextoOpcional(valor As Object) As String
        If valor Is Nothing OrElse IsDBNull(valor) Then
            Return Nothing
        End If
        Dim s As String = valor.ToString()
        ' Text that is only whitespace also becomes Nothing, whereas LeerTexto turns missing
        ' values into "".
        Return If(String.IsNullOrWhiteSpace(s), Nothing, s)
    End Function

End Class
