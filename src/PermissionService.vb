''' <summary>
''' Servicio independiente para manejo de permisos del sistema
''' Se integra con el contenedor DI existente
''' </summary>
Public Class PermissionService
    Private ReadOnly _databaseService As DatabaseConnectionService

    ''' <summary>
    ''' Constructor con inyección de dependencias
    ''' </summary>
    Public Sub New(Optional databaseService As DatabaseConnectionService = Nothing)
        ' Inyección de dependencias: permitir parámetros opcionales para testing
        If databaseService Is Nothing Then
            ' With no argument, the shared container must already hold a DatabaseConnectionService
            ' when this constructor runs.
            _databaseService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
        Else
            _databaseService = databaseService
        End If

        Console.WriteLine("PermissionService: Constructor inicializado")
    End Sub

    ''' <summary>
    ''' Verifica si un usuario tiene un permiso específico
    ''' </summary>
    ''' <param name="permissionsTable">Tabla de permisos del usuario</param>
    ''' <param name="permissionName">Nombre del permiso a verificar</param>
    ''' <returns>True si tiene el permiso, False en caso contrario</returns>
    Public Function HasPermission(permissionsTable As DataTable, permissionName As String) As Boolean
        Try
            ' Validar entrada
            If permissionsTable Is Nothing OrElse permissionsTable.Rows.Count = 0 Then
                ' A null or empty table means no user was loaded, so every permission is denied.
                Return False
            End If

            ' Verificar si la columna del permiso existe
            If Not permissionsTable.Columns.Contains(permissionName) Then
                Console.WriteLine($"PermissionService.HasPermission: Columna '{permissionName}' no existe en permisos")
                ' A missing column denies the permission instead of throwing.
                Return False
            End If

            ' Obtener el valor del permiso
            Dim permissionValue As String = permissionsTable.Rows(0)(permissionName).ToString()
            ' Only the first row is read. A permission is granted only when its text equals "Si",
            ' ignoring case, so DBNull or any other value denies it.
            Dim permissionGranted As Boolean = String.Equals(permissionValue, "Si", StringComparison.OrdinalIgnoreCase)

            Console.WriteLine($"PermissionService.HasPermission: Permiso '{permissionName}' = '{permissionValue}' -> {permissionGranted}")
            Return permissionGranted

        Catch ex As Exception
            Console.WriteLine($"PermissionService.HasPermission: Error verificando permiso '{permissionName}' - {ex.Message}")
            ' Any failure while reading denies the permission rather than propagating.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Carga los permisos completos del usuario desde la base de datos
    ''' </summary>
    ''' <param name="username">Nombre de usuario</param>
    ''' <returns>Tabla con permisos del usuario o vacía si no se encuentra</returns>
    Public Async Function LoadUserPermissionsAsync(username As String) As Task(Of DataTable)
        Try
            Console.WriteLine($"PermissionService.LoadUserPermissionsAsync: Cargando permisos completos para usuario '{username}'...")

            ' The username is bound as a parameter rather than concatenated into the SQL text.
            Dim query As String = "SELECT * FROM Usuarios WHERE Nombre = @username"
            Dim parameters As New Dictionary(Of String, Object) From {{"@username", username}}

            ' Usar el método fallback robusto
            Dim permissions As DataTable = Await _databaseService.ExecuteQueryWithFallbackAsync(query, parameters)

            If permissions.Rows.Count = 0 Then
                Console.WriteLine($"PermissionService.LoadUserPermissionsAsync: Usuario '{username}' no encontrado")
                ' Both "not found" and the error path return a table with no rows or columns,
                ' which HasPermission treats as denying everything.
                Return New DataTable()
            End If

            Console.WriteLine($"PermissionService.LoadUserPermissionsAsync: Permisos cargados exitosamente - {permissions.Columns.Count} columnas")
            Console.WriteLine($"PermissionService.LoadUserPermissionsAsync: Columnas disponibles: {String.Join(", ", permissions.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))}")
            Return permissions

        Catch ex As Exception
            Console.WriteLine($"PermissionService.LoadUserPermissionsAsync: Error - {ex.Message}")
            Console.WriteLine($"PermissionService.LoadUserPermissionsAsync: StackTrace - {ex.StackTrace}")
            Return New DataTable()
        End Try
    End Function

End Class
