Option Compare Text

Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Text

Public Class AuthenticationService
    Implements IAuthenticationService

    ''' <summary>
    ''' Used by every async query in this class. VerifyPassword does not use it: it reads the
    ''' password column through its own OLE DB connection built by GetAccessConnection.
    ''' </summary>
    Private ReadOnly _databaseService As DatabaseConnectionService
    Private ReadOnly _securityConfig As SecurityConfiguration
    ''' <summary>
    ''' Failure timestamps per username, held only in memory. Keys compare case-insensitively, so
    ''' "Admin" and "admin" share one lockout counter.
    ''' </summary>
    Private ReadOnly _failedAttempts As Dictionary(Of String, List(Of DateTime))
    ''' <summary>
    ''' Session records keyed by token, added on each successful AuthenticateAsync call.
    ''' </summary>
    Private ReadOnly _activeSessions As Dictionary(Of String, SessionInfo)

    Public Sub New(databaseService As DatabaseConnectionService, Optional securityConfig As SecurityConfiguration = Nothing)
        _databaseService = databaseService
        ' A default configuration replaces a missing one, so later reads of _securityConfig never
        ' see Nothing.
        _securityConfig = If(securityConfig, New SecurityConfiguration())
        _failedAttempts = New Dictionary(Of String, List(Of DateTime))(StringComparer.OrdinalIgnoreCase)
        ' The default comparer makes tokens case-sensitive. GenerateSessionToken only produces
        ' lowercase hex digits.
        _activeSessions = New Dictionary(Of String, SessionInfo)()
    End Sub

    ''' <summary>
    ''' AuthenticateAsync calls this for an unknown user, an inactive or missing user record, and a
    ''' wrong password. The new timestamp is appended first, then the list is pruned to the last 24
    ''' hours, so entries older than a day never count toward lockout.
    ''' </summary>
    Public Sub LogFailedAttempt(username As String, ipAddress As String) Implements IAuthenticationService.LogFailedAttempt
        ' Registrar intento fallido
        If Not _failedAttempts.ContainsKey(username) Then
            _failedAttempts(username) = New List(Of DateTime)()
        End If

        ' Pruning replaces the list with a new one after the add. If LockoutDurationMinutes
        ' exceeds 1440, the effective lockout window is still capped at 24 hours.
        _failedAttempts(username).Add(DateTime.Now)

        ' Limpiar intentos antiguos (más de 24 horas)
        _failedAttempts(username) = _failedAttempts(username).Where(Function(d) d > DateTime.Now.AddHours(-24)).ToList()

        ' Log de auditoría
        If _securityConfig.EnableAuditLog Then
            ' The audit line includes both username and IP, but only when EnableAuditLog is set.
            LogAuditEvent($"Failed login attempt for user: {username} from IP: {ipAddress}")
        End If
    End Sub

    ''' <summary>
    ''' Locked when the failures newer than now minus LockoutDurationMinutes reach
    ''' MaxFailedAttempts. For example, with a maximum of 3 and a duration of 15, failures at 10:00,
    ''' 10:05 and 10:10 lock the account at 10:12 with a count of 3. At 10:16 the 10:00 entry falls
    ''' outside the window, the count drops to 2 and the lock lifts. No explicit unlock is needed.
    ''' </summary>
    Public Function IsAccountLocked(username As String) As Boolean Implements IAuthenticationService.IsAccountLocked
        If Not _failedAttempts.ContainsKey(username) Then
            Return False
        End If

        Dim recentFailures = _failedAttempts(username).Where(Function(d) d > DateTime.Now.AddMinutes(-_securityConfig.LockoutDurationMinutes)).Count()
        Return recentFailures >= _securityConfig.MaxFailedAttempts
    End Function

    ''' <summary>
    ''' Reads the stored value by userData.Username and picks a comparison based on its shape. It
    ''' returns False when no row matches. Exceptions propagate, so AuthenticateAsync reports them
    ''' as DatabaseError and ChangePasswordAsync returns False.
    ''' </summary>
    Private Function VerifyPassword(password As String, userData As UserInfo) As Boolean
        ' Verificar password contra el almacenado en la base de datos
        Try
            ' OLE DB binds parameters by position rather than by name, so a single entry works
            ' here regardless of its key.
            Dim query As String = "SELECT Contraseña FROM Usuarios WHERE Nombre = @username"
            Dim parameters As New Dictionary(Of String, Object) From {{"@username", userData.Username}}

            ' Usar ExecuteQuery síncrono para esta operación
            Dim result = ExecuteQuerySync(query, parameters)

            ' If several rows share the same Nombre, only the first is compared.
            If result.Rows.Count > 0 Then
                ' A DBNull column becomes an empty string, which fails the hash-shape test and
                ' goes to PasswordHasher.
                Dim storedPassword As String = result.Rows(0)("Contraseña").ToString()
                ' Contraseña guardada con el hash SHA-256 anterior: solo se compara el hash
                If IsStoredPasswordHash(storedPassword) Then
                    ' Ordinal comparison is used because Option Compare Text would make a plain =
                    ' case-insensitive, and Base64 text is case-sensitive.
                    Return String.Equals(storedPassword, HashPassword(password), StringComparison.Ordinal)
                End If
                ' Contraseña con hash salado, o en texto plano
                Return PasswordHasher.VerifyPassword(password, storedPassword)
            End If

            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A SHA-256 digest is 32 bytes, which Base64 encodes as 44 characters ending in exactly one
    ''' "=" pad (11 groups of 4, last group holding 2 bytes). The cheap length and suffix checks run
    ''' before the decode. Any stored text of that exact shape is treated as a legacy hash.
    ''' </summary>
    Private Function IsStoredPasswordHash(value As String) As Boolean
        If value Is Nothing OrElse value.Length <> 44 OrElse Not value.EndsWith("=", StringComparison.Ordinal) Then Return False
        Try
            ' Text with invalid Base64 characters raises FormatException and is classified as not
            ' a hash.
            Return Convert.FromBase64String(value).Length = 32
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each call opens a new connection. The Using blocks close the adapter, command and connection
    ''' even on the early Return. The filled DataTable lives in memory, so it stays readable after
    ''' the connection closes.
    ''' </summary>
    Private Function ExecuteQuerySync(query As String, parameters As Dictionary(Of String, Object)) As DataTable
        Try
            ' Usar conexión directa a Access
            Using cn = GetAccessConnection()
                ' If GetAccessConnection returned Nothing, Open throws a NullReferenceException,
                ' which the Catch rethrows.
                cn.Open()

                Using cmd = New OleDbCommand(query, cn)
                    If parameters IsNot Nothing Then
                        For Each param In parameters
                            ' AddWithValue infers the type from each value. Parameters bind in the
                            ' order the dictionary yields them, so entries must be added in the
                            ' same order as the placeholders in the SQL.
                            cmd.Parameters.AddWithValue(param.Key, param.Value)
                        Next
                    End If

                    Using adapter = New OleDbDataAdapter(cmd)
                        Dim dt = New DataTable()
                        adapter.Fill(dt)
                        Return dt
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Ruta is concatenated directly with the file name, so it must already end with a path
    ''' separator. Building the connection only parses the string; a malformed string makes this
    ''' return Nothing instead of throwing.
    ''' </summary>
    Private Function GetAccessConnection() As OleDbConnection
        Try
            Return New OleDbConnection($"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={Variables_Generales.Ruta}Datos.accdb;Persist Security Info=False;")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only checks length and, when configured, the presence of a special character. For example,
    ''' with a minimum of 8 and special characters required, "abcdefgh" fails and "abcdefg!" passes.
    ''' Digits and letter case are never checked.
    ''' </summary>
    Private Function ValidatePassword(password As String) As Boolean
        If String.IsNullOrEmpty(password) Then Return False

        ' Validar longitud
        If password.Length < _securityConfig.PasswordMinLength Then
            Return False
        End If

        ' Validar caracteres especiales si es requerido
        If _securityConfig.RequireSpecialCharacters Then
            ' Space and quote characters are not in this set, so they do not satisfy the
            ' special-character rule.
            Dim specialChars As String = "!@#$%^&*()_+-=[]{}|;:,.<>?"
            If Not password.Any(Function(c) specialChars.Contains(c)) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Used only to compare against legacy stored hashes. ChangePasswordAsync writes new passwords
    ''' through PasswordHasher, so a stored hash moves to that format on the next password change.
    ''' </summary>
    Private Function HashPassword(password As String) As String
        Using hasher As SHA256 = SHA256.Create()
            Return Convert.ToBase64String(hasher.ComputeHash(Encoding.UTF8.GetBytes(password)))
        End Using
    End Function

    Private Function GenerateSessionToken() As String
        ' The "N" format gives 32 hex digits with no hyphens.
        Return Guid.NewGuid().ToString("N")
    End Function


    ''' <summary>
    ''' Returns a fixed address, so every failed-attempt log and every session records the same IP.
    ''' </summary>
    Private Function GetClientIPAddress() As String
        Try
            Return "127.0.0.1" ' Simplificado por ahora
        Catch ex As Exception
            Return "Unknown"
        End Try
    End Function

    ''' <summary>
    ''' Only writes a console line, and GetUserInfoAsync never assigns LastLogin either.
    ''' </summary>
    Private Sub UpdateLastLogin(username As String)
        Try
            ' Para Access, no actualizar LastLogin por ahora (columnas pueden no existir)
            Console.WriteLine($"UpdateLastLogin: Saltando actualización de último acceso para {username}")
        Catch ex As Exception
            Console.WriteLine($"Error en UpdateLastLogin: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Clearing keeps the empty list in the dictionary, so IsAccountLocked then counts zero
    ''' failures rather than taking its missing-key branch.
    ''' </summary>
    Private Sub ClearFailedAttempts(username As String)
        If _failedAttempts.ContainsKey(username) Then
            _failedAttempts(username).Clear()
        End If
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed so that audit output can never interrupt a login or password
    ''' change.
    ''' </summary>
    Private Sub LogAuditEvent(message As String)
        Try
            Console.WriteLine($"[AUDIT] {DateTime.Now}: {message}")
        Catch ex As Exception
            ' Silently fail audit logging
        End Try
    End Sub
    ''' <summary>
    ''' Looks the user up through _databaseService and returns Nothing when no row matches. IsActive
    ''' is always True and CreatedAt is the current time, and PasswordExpiresAt and LastLogin are
    ''' never set, so the inactive and expiry checks in AuthenticateAsync depend only on what
    ''' UserInfo defaults to. Errors are logged, then rethrown.
    ''' </summary>
    Public Async Function GetUserInfoAsync(username As String) As Task(Of UserInfo) Implements IAuthenticationService.GetUserInfoAsync
        Try
            Console.WriteLine($"GetUserInfoAsync: Buscando usuario: {username}")

            ' Para Access, usar solo columnas que sabemos que existen
            Dim query As String = "SELECT Nombre, Rol, Permisos FROM Usuarios WHERE Nombre = @username"
            Dim parameters As New Dictionary(Of String, Object) From {{"@username", username}}
            Dim result As DataTable = Await _databaseService.ExecuteQueryWithFallbackAsync(query, parameters)

            Console.WriteLine($"GetUserInfoAsync: Filas encontradas: {result.Rows.Count}")

            If result.Rows.Count = 0 Then
                Console.WriteLine($"GetUserInfoAsync: No se encontró el usuario {username}")
                Return Nothing
            End If

            Dim row = result.Rows(0)
            Dim userData As New UserInfo()

            userData.Username = row("Nombre").ToString()
            ' A NULL role falls back to "user".
            userData.Role = If(IsDBNull(row("Rol")), "user", row("Rol").ToString())
            userData.IsActive = True ' Asumir activo por defecto
            userData.CreatedAt = DateTime.Now ' Valor por defecto

            Console.WriteLine($"GetUserInfoAsync: Usuario creado - Username: {userData.Username}, Role: {userData.Role}")

            ' Parsear permisos si existen
            If Not IsDBNull(row("Permisos")) Then
                Dim permissionsString As String = row("Permisos").ToString()
                If Not String.IsNullOrEmpty(permissionsString) Then
                    ' The split does not trim, so "read, write" yields "read" and " write". An
                    ' empty or NULL column yields the single permission "read".
                    userData.Permissions.AddRange(permissionsString.Split(","c))
                Else
                    ' Si no hay permisos, asignar permisos básicos
                    userData.Permissions.AddRange({"read"})
                End If
            Else
                ' Si la columna es null, asignar permisos básicos
                userData.Permissions.AddRange({"read"})
            End If

            Console.WriteLine($"GetUserInfoAsync: Permisos asignados: {String.Join(", ", userData.Permissions)}")

            Return userData

        Catch ex As Exception
            Console.WriteLine($"GetUserInfoAsync: Error: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs lookup, old-password check, new-password validation, hashing and update in that order.
    ''' Every failure, including exceptions, returns False, so callers cannot tell the causes apart.
    ''' A wrong old password here is not logged and never counts toward lockout.
    ''' </summary>
    Public Async Function ChangePasswordAsync(username As String, oldPassword As String, newPassword As String) As Task(Of Boolean) Implements IAuthenticationService.ChangePasswordAsync
        Try
            Dim userData As UserInfo = Await GetUserInfoAsync(username)

            If userData Is Nothing Then
                Return False
            End If

            ' Verificar password actual
            If Not VerifyPassword(oldPassword, userData) Then
                Return False
            End If

            ' Validar nueva password
            If Not ValidatePassword(newPassword) Then
                Return False
            End If

            ' Hashear nueva password
            Dim hashedPassword As String = PasswordHasher.HashPassword(newPassword)

            Dim query As String = "UPDATE Usuarios SET Contraseña = @password WHERE Nombre = @username"
            ' Positional binding means @password must come before @username, matching their order
            ' in the UPDATE.
            Dim parameters As New Dictionary(Of String, Object) From {
                {"@password", hashedPassword},
                {"@username", username}
            }

            Dim rowsAffected As Integer = Await _databaseService.ExecuteCommandWithFallbackAsync(query, parameters)

            If _securityConfig.EnableAuditLog Then
                LogAuditEvent($"Password changed for user: {username}")
            End If

            ' True only if a row was updated. The audit line is written even when no row matched.
            Return rowsAffected > 0

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: lockout, existence, user record, active flag, password, expiry;
    ''' only then is a session created. Any exception becomes a DatabaseError result carrying the
    ''' exception message rather than propagating.
    ''' </summary>
    Public Async Function AuthenticateAsync(username As String, password As String) As Task(Of AuthenticationResult) Implements IAuthenticationService.AuthenticateAsync
        Try
            ' Verificar si la cuenta está bloqueada
            If IsAccountLocked(username) Then
                ' The lockout check runs before any database access. Attempts made while locked
                ' are not logged, so they do not extend the lockout.
                Return New AuthenticationResult(AuthenticationErrorCode.AccountLocked, "Cuenta bloqueada por intentos fallidos")
            End If

            ' Verificar si el usuario existe
            Dim userExists As Boolean = Await UserExistsAsync(username)
            If Not userExists Then
                ' Unknown usernames also get entries in _failedAttempts, so repeated tries on a
                ' nonexistent name lock that name too.
                LogFailedAttempt(username, GetClientIPAddress())
                Return New AuthenticationResult(AuthenticationErrorCode.InvalidCredentials, "Usuario o contraseña incorrectos")
            End If

            ' Obtener información del usuario
            Dim userData As UserInfo = Await GetUserInfoAsync(username)

            ' Debug: verificar si userInfo se obtuvo correctamente
            Console.WriteLine($"AuthenticateAsync: userInfo obtenido: {userData IsNot Nothing}")
            If userData IsNot Nothing Then
                Console.WriteLine($"AuthenticateAsync: Username: {userData.Username}, Role: {userData.Role}, IsActive: {userData.IsActive}")
            End If

            If userData Is Nothing OrElse Not userData.IsActive Then
                Console.WriteLine("AuthenticateAsync: Usuario inactivo o no encontrado")
                LogFailedAttempt(username, GetClientIPAddress())
                Return New AuthenticationResult(AuthenticationErrorCode.InvalidCredentials, "Usuario inactivo")
            End If

            ' Verificar password
            If Not VerifyPassword(password, userData) Then
                LogFailedAttempt(username, GetClientIPAddress())
                Return New AuthenticationResult(AuthenticationErrorCode.InvalidCredentials, "Usuario o contraseña incorrectos")
            End If

            ' Verificar si la password ha expirado (con manejo de nulls)
            If userData.PasswordExpiresAt.HasValue _
                AndAlso userData.PasswordExpiresAt.Value < DateTime.Now Then

                ' A correct but expired password returns here before ClearFailedAttempts, so
                ' earlier failures stay counted and no session is stored.
                Return New AuthenticationResult(AuthenticationErrorCode.PasswordExpired, "La contraseña ha expirado")
            End If

            ' Generar token de sesión
            Dim tokenValue As String = GenerateSessionToken()
            ' For example, a login at 10:00 with SessionTimeoutMinutes of 30 expires at 10:30. The
            ' same value goes into SessionInfo, the SessionToken and the result.
            Dim expiresAt As DateTime = DateTime.Now.AddMinutes(_securityConfig.SessionTimeoutMinutes)

            ' Registrar sesión activa
            _activeSessions(tokenValue) = New SessionInfo(username, expiresAt, GetClientIPAddress())

            ' Actualizar último acceso
            UpdateLastLogin(username)

            ' Limpiar intentos fallidos
            ClearFailedAttempts(username)

            ' Debug: verificar userInfo antes de crear AuthenticationResult
            Console.WriteLine($"AuthenticateAsync: Antes de crear AuthenticationResult - userInfo Is Nothing: {userData Is Nothing}")
            If userData IsNot Nothing Then
                Console.WriteLine($"AuthenticateAsync: userInfo.Username: {userData.Username}")
            End If

            ' Crear objetos User y SessionToken para el resultado
            Dim authUser As User = Nothing
            Dim session As SessionToken = Nothing

            If userData IsNot Nothing Then
                authUser = New User(userData.Username, userData.FullName, userData.Role)
                ' Id reuses the username. A Guid is used only when Nombre was empty or NULL, since
                ' DBNull.ToString gives an empty string.
                authUser.Id = If(String.IsNullOrEmpty(userData.Username), Guid.NewGuid().ToString(), userData.Username)
                authUser.Email = userData.Email
                authUser.IsActive = userData.IsActive
                authUser.CreatedAt = userData.CreatedAt
                If userData.LastLogin.HasValue Then
                    authUser.LastLoginAt = userData.LastLogin.Value
                End If
            End If

            ' GenerateSessionToken always returns 32 characters, so a session is always attached
            ' on success.
            If Not String.IsNullOrEmpty(tokenValue) Then
                session = SessionToken.FromValue(tokenValue, DateTime.Now, expiresAt)
            End If

            Return New AuthenticationResult(True, authUser, session, expiresAt)

        Catch ex As Exception
            Return New AuthenticationResult(AuthenticationErrorCode.DatabaseError, $"Error de autenticación: {ex.Message}")
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the table exists and holds at least one row. An empty table, a
    ''' missing table and a connection error all return False.
    ''' </summary>
    Public Async Function VerifyUsersTableAsync() As Task(Of Boolean) Implements IAuthenticationService.VerifyUsersTableAsync
        Try
            Console.WriteLine("=== VerifyUsersTableAsync INICIADO ===")

            Dim verificationQuery As String = "SELECT COUNT(*) FROM Usuarios"
            Dim verificationParams As New Dictionary(Of String, Object)
            Console.WriteLine($"Verificando tabla: {verificationQuery}")

            Dim countResult = Await _databaseService.ExecuteQueryWithFallbackAsync(verificationQuery, verificationParams)
            ' COUNT(*) always returns exactly one row with one column, so Rows(0)(0) is present
            ' whenever the query succeeds.
            Dim userCount As Integer = Convert.ToInt32(countResult.Rows(0)(0))
            Console.WriteLine($"Registros en Usuarios: {userCount}")

            ' Verificar si hay datos en la tabla
            If userCount > 0 Then
                Console.WriteLine("✅ Tabla Usuarios existe y tiene datos")
                Return True
            Else
                Console.WriteLine("⚠️ Tabla Usuarios existe pero está vacía")
                Return False
            End If

        Catch ex As Exception
            Console.WriteLine($"❌ ERROR verificando tabla: {ex.Message}")
            Console.WriteLine("La tabla Usuarios no existe o hay error de conexión")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts a fixed admin row whose password is stored exactly as given, without hashing. That
    ''' value fails the 44-character hash test, so VerifyPassword passes it to
    ''' PasswordHasher.VerifyPassword.
    ''' </summary>
    Public Async Function InsertTestUserAsync() As Task(Of Boolean) Implements IAuthenticationService.InsertTestUserAsync
        Try
            Console.WriteLine("=== InsertTestUserAsync INICIADO ===")

            ' Insertar usando solo columnas que sabemos que existen en Access
            Dim insertQuery = "INSERT INTO Usuarios (Nombre, Contraseña, Rol) VALUES (@usuario, @password, @rol)"
            ' Entries are listed in the same order as the VALUES placeholders, because binding is
            ' positional.
            Dim insertParams = New Dictionary(Of String, Object) From {
                {"@usuario", "admin"},
                {"@password", "123456"},
                {"@rol", "admin"}
            }
            Console.WriteLine($"Insertando usuario de prueba: {insertQuery}")

            Dim insertResult = Await _databaseService.ExecuteCommandWithFallbackAsync(insertQuery, insertParams)

            If insertResult > 0 Then
                Console.WriteLine("✅ Usuario de prueba insertado correctamente")
                Return True
            Else
                Console.WriteLine("❌ No se pudo insertar el usuario de prueba")
                Return False
            End If

        Catch ex As Exception
            Console.WriteLine($"❌ ERROR insertando usuario de prueba: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns names in ascending order. Any error returns an empty list, which looks the same as a
    ''' table with no users.
    ''' </summary>
    Public Async Function GetAllUsersAsync() As Task(Of List(Of String)) Implements IAuthenticationService.GetAllUsersAsync
        Try
            Console.WriteLine("=== GetAllUsersAsync INICIADO ===")

            ' Para Access, usar solo las columnas que sabemos que existen
            Dim query As String = "SELECT Nombre FROM Usuarios ORDER BY Nombre"
            Dim parameters As New Dictionary(Of String, Object)

            Console.WriteLine($"Query: {query}")
            Console.WriteLine($"Parámetros: {parameters.Count}")

            Dim result As DataTable = Await _databaseService.ExecuteQueryWithFallbackAsync(query, parameters)

            Dim users As New List(Of String)
            Console.WriteLine($"Filas obtenidas: {result.Rows.Count}")

            For Each row As DataRow In result.Rows
                ' A NULL Nombre is added as an empty string.
                Dim username = row("Nombre").ToString()
                users.Add(username)
                Console.WriteLine($"Usuario encontrado: {username}")
            Next

            Console.WriteLine($"Total usuarios cargados: {users.Count}")
            Console.WriteLine("=== GetAllUsersAsync COMPLETADO ===")
            Return users

        Catch ex As Exception
            Console.WriteLine($"ERROR en GetAllUsersAsync: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
            Return New List(Of String)()
        End Try
    End Function

    ''' <summary>
    ''' True when at least one row has that name. Errors are rethrown so AuthenticateAsync reports a
    ''' DatabaseError instead of treating the user as missing.
    ''' </summary>
    Public Async Function UserExistsAsync(username As String) As Task(Of Boolean) Implements IAuthenticationService.UserExistsAsync
        Try
            Dim query As String = "SELECT COUNT(*) FROM Usuarios WHERE Nombre = @username"
            Dim parameters As New Dictionary(Of String, Object) From {{"@username", username}}
            Dim result As DataTable = Await _databaseService.ExecuteQueryWithFallbackAsync(query, parameters)

            Return Convert.ToInt32(result.Rows(0)(0)) > 0
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
