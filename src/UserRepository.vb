''' <summary>
''' Implementación del repositorio de usuarios
''' </summary>
Public Class UserRepository
    Implements IUserRepository

    Public Function GetByUsernameAsync(username As String) As Task(Of User) Implements IUserRepository.GetByUsernameAsync
        ' Método temporal - retornar usuario por defecto por ahora
        Return Task.FromResult(Of User)(New User() With {
            .Id = Guid.NewGuid().ToString(),
            .Username = username,
            .IsActive = True
        })
    End Function

    Public Function DeleteAsync(userId As String) As Task(Of Boolean) Implements IUserRepository.DeleteAsync
        ' Método temporal - retornar true por ahora
        Return Task.FromResult(True)
    End Function

    Public Function ExistsAsync(username As String) As Task(Of Boolean) Implements IUserRepository.ExistsAsync
        ' Método temporal - retornar false por ahora
        Return Task.FromResult(False)
    End Function

    Public Function SearchAsync(searchTerm As String) As Task(Of List(Of User)) Implements IUserRepository.SearchAsync
        ' Método temporal - retornar lista vacía por ahora
        Return Task.FromResult(New List(Of User)())
    End Function

    Public Function UpdateLastLoginAsync(userId As String) As Task(Of Boolean) Implements IUserRepository.UpdateLastLoginAsync
        ' Método temporal - retornar true por ahora
        Return Task.FromResult(True)
    End Function

    Public Function ChangeStatusAsync(userId As String, isActive As Boolean) As Task(Of Boolean) Implements IUserRepository.ChangeStatusAsync
        ' Método temporal - retornar true por ahora
        Return Task.FromResult(True)
    End Function

    ''' <summary>
    ''' Obtiene un usuario por su ID
    ''' </summary>
    Public Async Function GetByIdAsync(userId As String) As Task(Of User) Implements IUserRepository.GetByIdAsync
        ' The lookup matches the Nombre column against userId because the mapping below sets Id to
        ' that same Nombre value, so an Id produced by this repository leads back to its own row.
        Try
            Console.WriteLine($"UserRepository.GetByIdAsync: Buscando usuario con ID: {userId}")

            Dim query As String = "SELECT Nombre, Contraseña, Rol, Activo FROM Usuarios WHERE Nombre = @Nombre"
            Dim parameters As New Dictionary(Of String, Object) From {
                {"@Nombre", userId}
            }

            ' The database service is resolved from the container on each call and is not kept in
            ' a field, so the repository holds no state between calls.
            Dim dbService As DatabaseConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
            Console.WriteLine("UserRepository.GetByIdAsync: Ejecutando consulta SQL...")

            Dim result As DataTable = Await dbService.ExecuteQueryWithFallbackAsync(query, parameters)
            Console.WriteLine($"UserRepository.GetByIdAsync: Consulta ejecutada - {result.Rows.Count} filas encontradas")

            ' No match returns Nothing, which is also what a mapping error returns. A query
            ' error is rethrown to the caller.
            If result.Rows.Count = 0 Then
                Console.WriteLine($"UserRepository.GetByIdAsync: Usuario no encontrado con ID: {userId}")
                Return Nothing
            End If

            ' Only the first row is mapped; if several rows share the same Nombre, the others are
            ' ignored.
            Dim row As DataRow = result.Rows(0)

            ' Mapear fila a User
            Try
                ' A DBNull name becomes an empty string and a DBNull role becomes "Usuario";
                ' nombre is passed as both of the first two constructor arguments.
                Dim nombre As String = If(IsDBNull(row("Nombre")), "", row("Nombre").ToString())
                Dim rol As String = If(IsDBNull(row("Rol")), "Usuario", row("Rol").ToString())
                Dim user As New User(nombre, nombre, rol)

                ' Campos por defecto (no existen en Access)
                user.Id = nombre
                ' The query reads only four columns, so Email and Phone are set to empty strings
                ' and Id repeats Nombre; a user whose Nombre is DBNull ends up with Id "".
                user.Email = ""
                user.Phone = ""
                ' The stored Contraseña value is copied as is into PasswordHash, with DBNull
                ' giving an empty string.
                user.PasswordHash = If(IsDBNull(row("Contraseña")), "", row("Contraseña").ToString())

                ' Campo Activo
                If Not IsDBNull(row("Activo")) Then
                    ' Activo is decoded by its runtime type in order: Boolean as is, Integer or
                    ' Short nonzero as True (so -1 and 1 are both active, 0 is inactive), String
                    ' by text match, anything else by numeric conversion.
                    Dim activoValue As Object = row("Activo")
                    If TypeOf activoValue Is Boolean Then
                        user.IsActive = CBool(activoValue)
                    ElseIf TypeOf activoValue Is Integer Then
                        user.IsActive = CInt(activoValue) <> 0
                    ElseIf TypeOf activoValue Is Short Then
                        user.IsActive = CShort(activoValue) <> 0
                    ElseIf TypeOf activoValue Is String Then
                        ' The text must equal "Si", "Sí" or "True", ignoring case, to be active;
                        ' "SI" and "true" give True, while "No", "1" or "Yes" give False.
                        user.IsActive = String.Equals(activoValue.ToString(), "Si", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(activoValue.ToString(), "Sí", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(activoValue.ToString(), "True", StringComparison.OrdinalIgnoreCase)
                    Else
                        ' Intentar conversión numérica
                        Try
                            ' Covers types like Byte or Decimal: a Byte 1 converts to 1 and gives
                            ' True, a Decimal 0 gives False; a value Convert.ToInt32 cannot
                            ' handle, such as a DateTime, throws and falls to the default below.
                            Dim intValue As Integer = Convert.ToInt32(activoValue)
                            user.IsActive = intValue <> 0
                        Catch
                            user.IsActive = True ' Por defecto activo
                        End Try
                    End If
                Else
                    ' A DBNull Activo is treated as active, the same default used when conversion
                    ' fails.
                    user.IsActive = True ' Por defecto activo
                End If

                ' The name appears twice in this log line because the same value fills both
                ' display slots.
                Console.WriteLine($"UserRepository.GetByIdAsync: Usuario encontrado - {nombre} ({nombre}) - Rol: {rol} - Activo: {user.IsActive}")
                Return user

            Catch ex As Exception
                Console.WriteLine($"UserRepository.GetByIdAsync: Error mapeando fila - {ex.Message}")
                Return Nothing
            End Try

        Catch ex As Exception
            ' Every failure is logged with its type, inner message and stack trace, and then
            ' rethrown.
            Console.WriteLine($"UserRepository.GetByIdAsync: Error - {ex.Message}")
            Console.WriteLine($"UserRepository.GetByIdAsync: Tipo de excepción - {ex.GetType().Name}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"UserRepository.GetByIdAsync: Excepción interna - {ex.InnerException.Message}")
            End If
            Console.WriteLine($"UserRepository.GetByIdAsync: StackTrace - {ex.StackTrace}")
            Console.WriteLine("UserRepository.GetByIdAsync: Relanzando excepción")
            ' Throw with no argument rethrows the same exception, keeping its original stack trace
            ' for the caller.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Obtiene todos los usuarios
    ''' </summary>
    Public Async Function GetAllAsync() As Task(Of List(Of User)) Implements IUserRepository.GetAllAsync
        Try
            Console.WriteLine("UserRepository.GetAllAsync: Iniciando carga de todos los usuarios...")

            ' There is no WHERE clause, so the parameter dictionary is empty but is still passed
            ' to the service.
            Dim query As String = "SELECT Nombre, Contraseña, Rol, Activo FROM Usuarios ORDER BY Nombre"
            Dim parameters As New Dictionary(Of String, Object)

            Dim dbService As DatabaseConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
            Console.WriteLine("UserRepository.GetAllAsync: Ejecutando consulta SQL...")

            Dim result As DataTable = Await dbService.ExecuteQueryWithFallbackAsync(query, parameters)
            Console.WriteLine($"UserRepository.GetAllAsync: Consulta ejecutada - {result.Rows.Count} filas encontradas")

            Dim users As New List(Of User)

            ' Each row is mapped inside its own Try, so a bad row is logged and dropped while the
            ' rest still load; the returned list can hold fewer users than result.Rows.Count.
            For Each row As DataRow In result.Rows
                Try
                    ' This mapping follows the same rules as GetByIdAsync and GetActiveUsersAsync;
                    ' a change to how a column is read has to be made in all three places.
                    Dim nombre As String = If(IsDBNull(row("Nombre")), "", row("Nombre").ToString())
                    Dim rol As String = If(IsDBNull(row("Rol")), "Usuario", row("Rol").ToString())
                    Dim user As New User(nombre, nombre, rol)

                    ' Campos por defecto (no existen en Access)
                    user.Id = nombre
                    user.Email = ""
                    user.Phone = ""
                    user.PasswordHash = If(IsDBNull(row("Contraseña")), "", row("Contraseña").ToString())

                    ' Campo Activo
                    If Not IsDBNull(row("Activo")) Then
                        Dim activoValue As Object = row("Activo")
                        If TypeOf activoValue Is Boolean Then
                            user.IsActive = CBool(activoValue)
                        ElseIf TypeOf activoValue Is Integer Then
                            user.IsActive = CInt(activoValue) <> 0
                        ElseIf TypeOf activoValue Is Short Then
                            user.IsActive = CShort(activoValue) <> 0
                        ElseIf TypeOf activoValue Is String Then
                            user.IsActive = String.Equals(activoValue.ToString(), "Si", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(activoValue.ToString(), "Sí", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(activoValue.ToString(), "True", StringComparison.OrdinalIgnoreCase)
                        Else
                            Try
                                Dim intValue As Integer = Convert.ToInt32(activoValue)
                                user.IsActive = intValue <> 0
                            Catch
                                user.IsActive = True ' Por defecto activo
                            End Try
                        End If
                    Else
                        user.IsActive = True ' Por defecto activo
                    End If

                    users.Add(user)
                    Console.WriteLine($"UserRepository.GetAllAsync: Usuario agregado - {nombre} ({nombre}) - Rol: {rol} - Activo: {user.IsActive}")
                Catch ex As Exception
                    Console.WriteLine($"UserRepository.GetAllAsync: Error mapeando fila - {ex.Message}")
                End Try
            Next

            Console.WriteLine($"UserRepository.GetAllAsync: Carga completada - {users.Count} usuarios encontrados")
            Return users

        Catch ex As Exception
            ' Unlike GetByIdAsync, a failed query is not rethrown here: the caller gets an empty
            ' list, the same result as an empty table.
            Console.WriteLine($"UserRepository.GetAllAsync: Error - {ex.Message}")
            Console.WriteLine($"UserRepository.GetAllAsync: Tipo de excepción - {ex.GetType().Name}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"UserRepository.GetAllAsync: Excepción interna - {ex.InnerException.Message}")
            End If
            Console.WriteLine($"UserRepository.GetAllAsync: StackTrace - {ex.StackTrace}")
            Console.WriteLine("UserRepository.GetAllAsync: Retornando lista vacía debido a error")
            Return New List(Of User)()
        End Try
    End Function

    ''' <summary>
    ''' Obtiene usuarios activos
    ''' </summary>
    Public Async Function GetActiveUsersAsync() As Task(Of List(Of User)) Implements IUserRepository.GetActiveUsersAsync
        Try
            Console.WriteLine("UserRepository.GetActiveUsersAsync: Iniciando carga de usuarios activos...")

            ' Filtering is done in SQL by comparing Activo with the text 'Si'; IsActive is still
            ' decoded per row by the shared rules below rather than forced to True.
            Dim query As String = "SELECT Nombre, Contraseña, Rol, Activo FROM Usuarios WHERE Activo = 'Si' ORDER BY Nombre"
            Dim parameters As New Dictionary(Of String, Object)

            Dim dbService As DatabaseConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
            Console.WriteLine("UserRepository.GetActiveUsersAsync: Ejecutando consulta SQL...")

            Dim result As DataTable = Await dbService.ExecuteQueryWithFallbackAsync(query, parameters)
            Console.WriteLine($"UserRepository.GetActiveUsersAsync: Consulta ejecutada - {result.Rows.Count} filas encontradas")

            Dim users As New List(Of User)

            ' Rows are mapped one at a time with their own Try, so a row that throws during
            ' mapping is skipped and logged without stopping the loop.
            For Each row As DataRow In result.Rows
                Try
                    Dim nombre As String = If(IsDBNull(row("Nombre")), "", row("Nombre").ToString())
                    Dim rol As String = If(IsDBNull(row("Rol")), "Usuario", row("Rol").ToString())
                    Dim user As New User(nombre, nombre, rol)

                    ' Campos por defecto (no existen en Access)
                    user.Id = nombre
                    user.Email = ""
                    user.Phone = ""
                    user.PasswordHash = If(IsDBNull(row("Contraseña")), "", row("Contraseña").ToString())

                    ' Campo Activo
                    If Not IsDBNull(row("Activo")) Then
                        Dim activoValue As Object = row("Activo")
                        If TypeOf activoValue Is Boolean Then
                            user.IsActive = CBool(activoValue)
                        ElseIf TypeOf activoValue Is Integer Then
                            user.IsActive = CInt(activoValue) <> 0
                        ElseIf TypeOf activoValue Is Short Then
                            user.IsActive = CShort(activoValue) <> 0
                        ElseIf TypeOf activoValue Is String Then
                            user.IsActive = String.Equals(activoValue.ToString(), "Si", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(activoValue.ToString(), "Sí", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(activoValue.ToString(), "True", StringComparison.OrdinalIgnoreCase)
                        Else
                            Try
                                Dim intValue As Integer = Convert.ToInt32(activoValue)
                                user.IsActive = intValue <> 0
                            Catch
                                user.IsActive = True ' Por defecto activo
                            End Try
                        End If
                    Else
                        user.IsActive = True ' Por defecto activo
                    End If

                    users.Add(user)
                    ' This log line omits the Activo value, unlike the one in GetAllAsync.
                    Console.WriteLine($"UserRepository.GetActiveUsersAsync: Usuario agregado - {nombre} ({nombre}) - Rol: {rol}")
                Catch ex As Exception
                    Console.WriteLine($"UserRepository.GetActiveUsersAsync: Error mapeando fila - {ex.Message}")
                End Try
            Next

            Console.WriteLine($"UserRepository.GetActiveUsersAsync: Carga completada - {users.Count} usuarios activos encontrados")
            Return users

        Catch ex As Exception
            Console.WriteLine($"UserRepository.GetActiveUsersAsync: Error - {ex.Message}")
            Console.WriteLine($"UserRepository.GetActiveUsersAsync: Tipo de excepción - {ex.GetType().Name}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"UserRepository.GetActiveUsersAsync: Excepción interna - {ex.InnerException.Message}")
            End If
            Console.WriteLine($"UserRepository.GetActiveUsersAsync: StackTrace - {ex.StackTrace}")
            Console.WriteLine("UserRepository.GetActiveUsersAsync: Retornando lista vacía debido a error")
            ' A failed query yields an empty list, so callers cannot tell an error from having no
            ' matching users.
            Return New List(Of User)()
        End Try
    End Function

    ''' <summary>
    ''' Crea un nuevo usuario - VERSIÓN MIGRADA PARA ACCESS
    ''' </summary>
    Public Async Function CreateAsync(user As User) As Task(Of User) Implements IUserRepository.CreateAsync
        Try
            ' A Nothing user throws on this first access to user.Username; the outer Catch handles
            ' it and the method returns Nothing.
            Console.WriteLine($"UserRepository.CreateAsync: Creando usuario {user.Username}")

            ' Validaciones básicas
            If String.IsNullOrEmpty(user.Username) Then
                ' An empty or Nothing Username stops the method before any SQL runs.
                Console.WriteLine("UserRepository.CreateAsync: Error - Username vacío")
                Return Nothing
            End If

            ' Preparar valores para los parámetros SQL
            Dim activoValue As String = If(user.IsActive, "Si", "No")
            ' Values go to the database as command parameters, not spliced into the SQL text.
            ' IsActive is stored as the text "Si" or "No", the form GetActiveUsersAsync filters
            ' on, and an empty Role becomes "Usuario".
            Dim nombreEscapado As String = user.Username
            Dim rolEscapado As String = If(String.IsNullOrEmpty(user.Role), "Usuario", user.Role)
            ' The empty-string branch never reaches the SQL, since the password parameter is only
            ' added when PasswordHash is non-empty.
            Dim passwordEscapada As String = If(String.IsNullOrEmpty(user.PasswordHash), "", user.PasswordHash)

            ' SQL exacto para la estructura real de la tabla Usuarios de Access
            ' Construir SQL con parámetros (Nombre, Rol, Activo, Contraseña)
            Dim sql As String = "INSERT INTO Usuarios (Nombre, Rol, Activo"

            ' Agregar campos opcionales
            If Not String.IsNullOrEmpty(user.PasswordHash) Then
                ' Without a password hash the Contraseña column is left out of the INSERT
                ' entirely, so only Nombre, Rol and Activo are written.
                sql += ", Contraseña"
            End If

            ' With a hash the finished text is "INSERT INTO Usuarios (Nombre, Rol, Activo,
            ' Contraseña) VALUES (@Nombre, @Rol, @Activo, @Contrasena)"; without one, both lists
            ' stop after Activo.
            sql += ") VALUES (@Nombre, @Rol, @Activo"

            ' Agregar placeholders para campos opcionales
            If Not String.IsNullOrEmpty(user.PasswordHash) Then
                ' The placeholder is spelled without ñ while the column keeps it; the key added to
                ' the dictionary below must match this placeholder exactly.
                sql += ", @Contrasena" ' Sin ñ para evitar problemas
            End If

            sql += ")"

            ' Preparar parámetros
            Dim parameters As New Dictionary(Of String, Object) From {
                {"@Nombre", nombreEscapado},
                {"@Rol", rolEscapado},
                {"@Activo", activoValue}
            }

            ' Agregar parámetros opcionales
            If Not String.IsNullOrEmpty(user.PasswordHash) Then
                ' This Add uses the same condition as the two SQL fragments above, so the
                ' placeholder and the parameter are present or absent together.
                parameters.Add("@Contrasena", passwordEscapada) ' Sin ñ
            End If

            ' Ejecutar INSERT usando DatabaseConnectionService con parámetros
            Dim dbService As DatabaseConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
            Console.WriteLine($"UserRepository.CreateAsync: Ejecutando INSERT: {sql}")

            ' The affected-row count alone decides success: any positive value means the row was
            ' inserted.
            Dim rowsAffected As Integer = Await dbService.ExecuteCommandWithFallbackAsync(sql, parameters)
            Console.WriteLine($"UserRepository.CreateAsync: INSERT ejecutado - {rowsAffected} filas afectadas")

            If rowsAffected > 0 Then
                ' La inserción fue exitosa, ahora actualizar campos adicionales por separado
                ' para evitar problemas con campos acentuados o opcionales
                If Not String.IsNullOrEmpty(user.Email) OrElse Not String.IsNullOrEmpty(user.FullName) Then
                    ' Email and full name go in a separate UPDATE that runs only when one of them
                    ' is non-empty, so a failure there leaves the insert in place.
                    Try
                        ' Intentar actualizar campos adicionales
                        Dim updateSql As String = "UPDATE Usuarios SET "
                        Dim updateFields As New List(Of String)
                        Dim updateParameters As New Dictionary(Of String, Object)

                        ' Each non-empty field contributes one "Column = @Param" fragment and its
                        ' matching parameter; an empty field is simply not written.
                        If Not String.IsNullOrEmpty(user.Email) Then
                            updateFields.Add("Email = @Email")
                            updateParameters.Add("@Email", user.Email)
                        End If

                        If Not String.IsNullOrEmpty(user.FullName) Then
                            updateFields.Add("Nombre_Completo = @NombreCompleto")
                            updateParameters.Add("@NombreCompleto", user.FullName)
                        End If

                        ' The outer condition already guarantees at least one field, so this check
                        ' holds whenever the block is reached here.
                        If updateFields.Count > 0 Then
                            updateSql += String.Join(", ", updateFields)
                            ' The row is found again by Nombre; if other rows share that name,
                            ' they receive the same Email and Nombre_Completo.
                            updateSql += " WHERE Nombre = @Nombre"
                            updateParameters.Add("@Nombre", nombreEscapado)

                            ' The row count of this second statement is ignored; only an exception
                            ' from it is noticed, and the Catch below turns that into a log line.
                            Await dbService.ExecuteCommandWithFallbackAsync(updateSql, updateParameters)
                            Console.WriteLine("UserRepository.CreateAsync: Campos adicionales actualizados")
                        End If
                    Catch ex As Exception
                        ' No fallar si los campos adicionales no se pueden actualizar (pueden no existir en Access)
                        Try
                            ' The inner exception's message is preferred when present, so the
                            ' provider's own wording is the text checked below.
                            Dim errorMsg As String = ""
                            If ex.InnerException IsNot Nothing Then
                                errorMsg = ex.InnerException.Message
                            Else
                                errorMsg = ex.Message
                            End If

                            ' No mostrar advertencia si el campo no existe (es normal en algunas versiones de Access)
                            If errorMsg.Contains("no puede encontrar") OrElse errorMsg.Contains("cannot find") OrElse errorMsg.Contains("Campo") AndAlso errorMsg.Contains("no existe") OrElse errorMsg.Contains("no encuentra") Then
                                ' The test above groups as "no puede encontrar" or "cannot find"
                                ' or ("Campo" and "no existe") or "no encuentra", because AndAlso
                                ' binds tighter than OrElse. A match is logged as a missing column
                                ' and anything else as a warning; neither fails the create.
                                Console.WriteLine("UserRepository.CreateAsync: Campo adicional no existe en la tabla (normal en algunas versiones de Access)")
                            Else
                                Console.WriteLine($"UserRepository.CreateAsync: Advertencia - No se pudieron actualizar campos adicionales: {errorMsg}")
                            End If
                        Catch
                            ' Ignorar cualquier error de ToString o similar
                        End Try
                    End Try
                End If

                Console.WriteLine($"UserRepository.CreateAsync: Usuario {user.Username} creado correctamente")
                ' The same User instance passed in is returned; its Id is not assigned by this
                ' method.
                Return user
            Else
                Console.WriteLine($"UserRepository.CreateAsync: No se pudo crear usuario {user.Username}")
                ' Zero affected rows without an exception also returns Nothing, the same result as
                ' a failed validation or a thrown error.
                Return Nothing
            End If

        Catch ex As Exception
            Console.WriteLine($"UserRepository.CreateAsync: Error - {ex.Message}")
            Console.WriteLine($"UserRepository.CreateAsync: StackTrace - {ex.StackTrace}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"UserRepository.CreateAsync: Excepción interna - {ex.InnerException.Message}")
            End If
            ' Every exception, including one from the INSERT itself, is swallowed here and
            ' reported to the caller only as Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un usuario existente - VERSIÓN MIGRADA PARA ACCESS
    ''' </summary>
    Public Async Function UpdateAsync(user As User) As Task(Of Boolean) Implements IUserRepository.UpdateAsync
        Try
            ' A Nothing user throws on this first access; the outer Catch returns False.
            Console.WriteLine($"UserRepository.UpdateAsync: Actualizando usuario {user.Username}")

            ' Validaciones básicas
            If String.IsNullOrEmpty(user.Username) Then
                Console.WriteLine("UserRepository.UpdateAsync: Error - Username vacío")
                ' An empty Username returns False before any SQL, the same value as "no row
                ' found".
                Return False
            End If

            ' Preparar valores para los parámetros SQL
            Dim activoValue As String = If(user.IsActive, "Si", "No")
            ' Same value preparation as CreateAsync: "Si"/"No" for IsActive, "Usuario" for an
            ' empty Role.
            Dim nombreEscapado As String = user.Username
            Dim rolEscapado As String = If(String.IsNullOrEmpty(user.Role), "Usuario", user.Role)
            Dim passwordEscapada As String = If(String.IsNullOrEmpty(user.PasswordHash), "", user.PasswordHash)
            Dim emailEscapado As String = If(String.IsNullOrEmpty(user.Email), "", user.Email)
            ' FullName falls back to Username, and Username is already known to be non-empty, so
            ' this value is never empty; with FullName "" and Username "ana" it becomes "ana".
            Dim nombreCompletoEscapado As String = If(String.IsNullOrEmpty(user.FullName), user.Username, user.FullName)

            ' SQL UPDATE para la estructura real de la tabla Usuarios de Access
            ' Construir SQL dinámicamente para incluir o excluir Contraseña
            Dim sql As String =
                "UPDATE Usuarios SET Nombre = @Nombre, Rol = @Rol, Activo = @Activo"

            ' Solo incluir contraseña si se proporcionó una nueva
            If Not String.IsNullOrEmpty(user.PasswordHash) Then
                ' The Contraseña column is changed only when a new hash is supplied; an empty
                ' PasswordHash keeps the stored password.
                sql += ", Contraseña = @Contrasena" ' Sin ñ para evitar problemas
            End If

            ' Both @Nombre and @OriginalNombre get user.Username, so the row is matched by the
            ' username and its Nombre is written back with that same value.
            sql += " WHERE Nombre = @OriginalNombre"

            Dim parameters As New Dictionary(Of String, Object) From {
                {"@Nombre", nombreEscapado},
                {"@Rol", rolEscapado},
                {"@Activo", activoValue},
                {"@OriginalNombre", nombreEscapado}
            }

            ' Solo agregar parámetro de contraseña si se proporcionó
            If Not String.IsNullOrEmpty(user.PasswordHash) Then
                parameters.Add("@Contrasena", passwordEscapada) ' Sin ñ
            End If

            ' Ejecutar UPDATE usando DatabaseConnectionService con parámetros
            Dim dbService As DatabaseConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
            Console.WriteLine($"UserRepository.UpdateAsync: Ejecutando UPDATE: {sql}")

            ' A positive count means at least one row with that Nombre exists and was updated.
            Dim rowsAffected As Integer = Await dbService.ExecuteCommandWithFallbackAsync(sql, parameters)
            Console.WriteLine($"UserRepository.UpdateAsync: UPDATE ejecutado - {rowsAffected} filas afectadas")

            If rowsAffected > 0 Then
                ' La actualización fue exitosa, ahora actualizar campos adicionales por separado
                If Not String.IsNullOrEmpty(emailEscapado) OrElse Not String.IsNullOrEmpty(nombreCompletoEscapado) Then
                    ' Because nombreCompletoEscapado is never empty, this second UPDATE runs after
                    ' every successful main update; Email is included only when non-empty, while
                    ' Nombre_Completo is always written.
                    Try
                        ' Intentar actualizar campos adicionales
                        Dim updateSql As String = "UPDATE Usuarios SET "
                        Dim updateFields As New List(Of String)
                        Dim updateParameters As New Dictionary(Of String, Object)

                        If Not String.IsNullOrEmpty(emailEscapado) Then
                            updateFields.Add("Email = @Email")
                            updateParameters.Add("@Email", emailEscapado)
                        End If

                        ' This check always passes here, so updateFields holds at least the
                        ' Nombre_Completo fragment.
                        If Not String.IsNullOrEmpty(nombreCompletoEscapado) Then
                            updateFields.Add("Nombre_Completo = @NombreCompleto")
                            updateParameters.Add("@NombreCompleto", nombreCompletoEscapado)
                        End If

                        If updateFields.Count > 0 Then
                            updateSql += String.Join(", ", updateFields)
                            ' Rows are matched by Nombre again, as in the main UPDATE.
                            updateSql += " WHERE Nombre = @Nombre"
                            updateParameters.Add("@Nombre", nombreEscapado)

                            ' Only an exception from this statement matters; its row count is not
                            ' used.
                            Await dbService.ExecuteCommandWithFallbackAsync(updateSql, updateParameters)
                            Console.WriteLine("UserRepository.UpdateAsync: Campos adicionales actualizados")
                        End If
                    Catch ex As Exception
                        ' No fallar si los campos adicionales no se pueden actualizar (pueden no existir en Access)
                        Try
                            ' As in CreateAsync, the inner exception message is preferred for the
                            ' column-missing check below.
                            Dim errorMsg As String = ""
                            If ex.InnerException IsNot Nothing Then
                                errorMsg = ex.InnerException.Message
                            Else
                                errorMsg = ex.Message
                            End If

                            ' No mostrar advertencia si el campo no existe (es normal en algunas versiones de Access)
                            If errorMsg.Contains("no puede encontrar") OrElse errorMsg.Contains("cannot find") OrElse errorMsg.Contains("Campo") AndAlso errorMsg.Contains("no existe") OrElse errorMsg.Contains("no encuentra") Then
                                ' Same grouped message test as in CreateAsync; either branch only
                                ' logs, and the method still returns True.
                                Console.WriteLine("UserRepository.UpdateAsync: Campo adicional no existe en la tabla (normal en algunas versiones de Access)")
                            Else
                                Console.WriteLine($"UserRepository.UpdateAsync: Advertencia - No se pudieron actualizar campos adicionales: {errorMsg}")
                            End If
                        Catch
                            ' Ignorar cualquier error de ToString o similar
                        End Try
                    End Try
                End If

                Console.WriteLine($"UserRepository.UpdateAsync: Usuario {user.Username} actualizado correctamente")
                ' True reflects the main UPDATE alone; a failure of the Email or Nombre_Completo
                ' update does not change it.
                Return True
            Else
                Console.WriteLine($"UserRepository.UpdateAsync: No se encontró usuario con nombre {user.Username}")
                ' Zero affected rows is reported as False, meaning no row has Nombre equal to
                ' user.Username.
                Return False
            End If

        Catch ex As Exception
            Console.WriteLine($"UserRepository.UpdateAsync: Error - {ex.Message}")
            Console.WriteLine($"UserRepository.UpdateAsync: StackTrace - {ex.StackTrace}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"UserRepository.UpdateAsync: Excepción interna - {ex.InnerException.Message}")
            End If
            ' Any exception from the main UPDATE is logged and reported as False, so callers
            ' cannot tell it apart from a missing user.
            Return False
        End Try
    End Function

End Class
