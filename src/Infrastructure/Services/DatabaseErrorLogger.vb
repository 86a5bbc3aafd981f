Imports System.Data
Imports System.Threading.Tasks

Namespace Infrastructure.Services
    ''' <summary>
    ''' Servicio que registra errores críticos en la base de datos
    ''' </summary>
    Public Class DatabaseErrorLogger
        Implements IErrorLogger

        ''' <summary>
        ''' Every public method returns -1 or False instead of throwing when the database is
        ''' unreachable.
        ''' </summary>
        Private ReadOnly _dbService As DatabaseConnectionService
        Private ReadOnly _isInitialized As Boolean
        ''' <summary>
        ''' Shared by all instances. It marks that a call is creating the table; callers wait on
        ''' _tableLock until that call ends.
        ''' </summary>
        Private Shared _isCreatingTable As Boolean = False
        Private Shared ReadOnly _tableLock As New Object()

        ''' <summary>
        ''' The constructor never throws. If resolving the service fails, IsAvailable is False and
        ''' LogError always returns -1.
        ''' </summary>
        Public Sub New()
            Try
                _dbService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
                _isInitialized = True

                ' Inicializar la tabla de errores de manera segura (en background)
                Task.Run(Sub()
                             ' Runs on the thread pool so construction does not wait for the
                             ' database. Its errors are discarded.
                             Try
                                 InitializeErrorTable()
                             Catch
                                 ' Ignorar errores durante inicialización
                             End Try
                         End Sub)
            Catch ex As Exception
                _isInitialized = False
            End Try
        End Sub

        ''' <summary>
        ''' Inicializa la tabla de errores si no existe
        ''' </summary>
        Private Sub InitializeErrorTable()
            ' Proteger contra inicialización concurrente
            SyncLock _tableLock
            If _isCreatingTable Then Return

            Try
                If Not _isInitialized OrElse _dbService Is Nothing Then Return

                ' Set after the early return, so a missing service never leaves the flag set.
                _isCreatingTable = True

                ' SQL para crear la tabla ErrorLog si no existe
                Dim createTableSql As String = "
                CREATE TABLE ErrorLog (
                    Id COUNTER PRIMARY KEY,
                    ErrorType TEXT(100),
                    Message MEMO,
                    StackTrace MEMO,
                    Context TEXT(255),
                    InnerException MEMO,
                    TaskId TEXT(100),
                    Timestamp DATETIME,
                    Environment TEXT(50),
                    Resolved BIT,
                    ResolutionNote MEMO
                )"

                ' The table's existence is not checked first. Creation is attempted every time,
                ' and an "already exists" error is the normal result once the table is there.
                Try
                    ' Intentar crear la tabla directamente
                    Try
                        ' COUNTER gives the auto-increment Id that MAX(Id) later reads.
                        _dbService.ExecuteCommandWithFallbackAsync(createTableSql, New Dictionary(Of String, Object)).GetAwaiter().GetResult()
                        _isCreatingTable = False
                    Catch aggEx As AggregateException
                        ' Desenvolver la excepción para mostrar el mensaje real
                        Dim innerEx = aggEx.InnerException
                        Dim errorMessage = If(innerEx?.Message, aggEx.Message)
                        HandleTableCreationError(errorMessage)
                    Catch ex As Exception
                        ' Si falla y la tabla ya existe, está bien
                        Dim errorMsg As String = ""
                        If ex.InnerException IsNot Nothing Then
                            errorMsg = ex.InnerException.Message
                        Else
                            errorMsg = ex.Message
                        End If
                        HandleTableCreationError(errorMsg)
                    End Try
                Catch outerEx As Exception
                    ' Error en la verificación/creación
                    Dim msg = If(outerEx.InnerException?.Message, outerEx.Message)
                    HandleTableCreationError(msg)
                End Try
            Catch ex As Exception
                ' Error general - ignorar
            Finally
                ' Reset on every path, including early returns, so a failed attempt does not block
                ' later ones.
                _isCreatingTable = False
            End Try
            End SyncLock
        End Sub

        Private Sub HandleTableCreationError(errorMessage As String)
            Try
                ' Si el error es porque la tabla ya existe, está bien
                If errorMessage.Contains("ya existe") OrElse errorMessage.Contains("already exists") Then
                    ' Tabla ya existe - es esperado
                ElseIf errorMessage.Contains("Table") AndAlso errorMessage.Contains("already") Then
                    ' Otra forma de verificar la tabla ya existe
                ElseIf errorMessage.Contains("Table 'ErrorLog' already exists") Then
                    ' Tabla ya existe - es esperado
                Else
                    ' Otro error - solo registrar si es necesario
                    If errorMessage.Contains("Table 'ErrorLog' already exists") Then
                        ' Ya manejado arriba
                    Else
                        ' Otro error - no registrar para evitar recursión infinita
                    End If
                End If
            Catch
                ' Ignorar errores al manejar otro error
            End Try
        End Sub

        ''' <summary>
        ''' Registra un error crítico en la base de datos
        ''' </summary>
        ''' <returns>El ID del error registrado, o -1 si falló</returns>
        Public Function LogErrorAsync(
            errorType As String,
            message As String,
            stackTrace As String,
            Optional context As String = "",
            Optional innerException As Exception = Nothing,
            Optional taskId As String = "") As Task(Of Long) Implements IErrorLogger.LogErrorAsync

            ' Runs LogError on the thread pool. The task yields the same id or -1, because
            ' LogError catches all exceptions.
            Return Task.Run(Function() LogError(errorType, message, stackTrace, context, innerException, taskId))
        End Function

        ''' <summary>
        ''' Registra un error crítico en la base de datos (síncrono)
        ''' </summary>
        ''' <returns>El ID del error registrado, o -1 si falló</returns>
        Public Function LogError(
            errorType As String,
            message As String,
            stackTrace As String,
            Optional context As String = "",
            Optional innerException As Exception = Nothing,
            Optional taskId As String = "") As Long Implements IErrorLogger.LogError

            ' A Nothing message or stackTrace is stored as an empty string.
            Try
                If Not _isInitialized OrElse _dbService Is Nothing Then
                    ' Sin acceso a la base de datos no se puede registrar
                    Return -1
                End If

                ' Truncar mensajes muy largos
                Dim safeMessage As String = If(message Is Nothing, "", If(message.Length > 10000, message.Substring(0, 10000) & "...", message))
                ' At most 10,000 characters plus "...". For example, a 12,000-character trace is
                ' stored as 10,003 characters.
                Dim safeStackTrace As String = If(stackTrace Is Nothing, "", If(stackTrace.Length > 10000, stackTrace.Substring(0, 10000) & "...", stackTrace))
                Dim safeInnerException As String = ""

                If innerException IsNot Nothing Then
                    ' Only the inner exception's type name and message are kept, not its stack
                    ' trace or further inner exceptions.
                    safeInnerException = innerException.GetType().Name & ": " & innerException.Message
                    If safeInnerException.Length > 10000 Then
                        safeInnerException = safeInnerException.Substring(0, 10000) & "..."
                    End If
                End If

                ' Determinar entorno (desarrollo o producción)
                Dim environment As String = "Unknown"

                ' Intentar obtener el modo API
                Try
                    ' A name without an assembly is only resolved in the calling assembly or
                    ' mscorlib. When it is not found, Environment stays "Unknown".
                    Dim varType = Type.GetType("Variables_Generales")
                    If varType IsNot Nothing Then
                        Dim field = varType.GetField("API_MODE")
                        If field IsNot Nothing Then
                            ' GetValue(Nothing) only works for a Shared field. An instance field
                            ' throws and is caught, leaving "Unknown".
                            environment = If(field.GetValue(Nothing)?.ToString(), "Unknown")
                        End If
                    End If
                Catch
                    ' Ignorar errores al obtener el entorno
                End Try

                ' SQL directo para registrar el error (evitar capas intermedias que podrían fallar)
                Dim sql As String = "
                INSERT INTO ErrorLog (ErrorType, Message, StackTrace, Context, InnerException, TaskId, Timestamp, Environment, Resolved)
                VALUES (@ErrorType, @Message, @StackTrace, @Context, @InnerException, @TaskId, @Timestamp, @Environment, @Resolved)"

                ' Timestamp is local time, matching the file logs.
                Dim parameters As New Dictionary(Of String, Object) From {
                    {"@ErrorType", If(String.IsNullOrEmpty(errorType), "Unknown", errorType)},
                    {"@Message", safeMessage},
                    {"@StackTrace", safeStackTrace},
                    {"@Context", If(String.IsNullOrEmpty(context), "", context)},
                    {"@InnerException", safeInnerException},
                    {"@TaskId", If(String.IsNullOrEmpty(taskId), "", taskId)},
                    {"@Timestamp", DateTime.Now},
                    {"@Environment", environment},
                    {"@Resolved", False}
                }

                ' Ejecutar la inserción y manejar errores de tabla inexistente
                Dim recordsAffected As Integer = 0
                Try
                    ' The error text is matched in Spanish and English because the message
                    ' language depends on the database engine.
                    recordsAffected = _dbService.ExecuteCommandWithFallbackAsync(sql, parameters).GetAwaiter().GetResult()
                Catch ex As Exception
                    Dim errMsg As String = ""
                    If ex.InnerException IsNot Nothing Then
                        errMsg = ex.InnerException.Message
                    Else
                        errMsg = ex.Message
                    End If

                    ' Si la tabla no existe, intentar crearla e insertar de nuevo
                    If errMsg.Contains("no puede encontrar la tabla") OrElse
                       errMsg.Contains("cannot find") OrElse
                       errMsg.Contains("does not exist") OrElse
                       errMsg.Contains("no encuentra") Then
                        ' Only one retry is made, so a table that cannot be created ends in -1
                        ' instead of looping.
                        Try
                            ' Crear la tabla y reintentar
                            InitializeErrorTable()
                            Try
                                recordsAffected = _dbService.ExecuteCommandWithFallbackAsync(sql, parameters).GetAwaiter().GetResult()
                            Catch
                                ' Si todavía falla, no intentar más - evitar recursión infinita
                                Return -1
                            End Try
                        Catch
                            Return -1
                        End Try
                    Else
                        ' Otro error - no intentar más para evitar recursión
                        Return -1
                    End If
                End Try

                ' Obtener el ID generado
                Try
                    ' When the Id cannot be read but a row was inserted, 1 is returned, so a
                    ' positive result is not always the real Id.
                    Try
                        ' Consulta directa al MAX(id)
                        Dim idSql As String = "SELECT MAX(Id) FROM ErrorLog"
                        Dim result = _dbService.ExecuteQueryWithFallbackAsync(idSql, New Dictionary(Of String, Object)).GetAwaiter().GetResult()

                        ' An empty table or NULL from MAX falls through to the rows-affected
                        ' fallback.
                        If result.Rows.Count > 0 AndAlso Not IsDBNull(result.Rows(0)(0)) Then
                            Return Convert.ToInt64(result.Rows(0)(0))
                        End If
                    Catch
                        ' Ignorar errores en este paso
                    End Try

                    ' Si no pudimos obtener el ID pero la inserción fue exitosa, devolver un valor positivo
                    Return If(recordsAffected > 0, 1, -1)
                Catch ex As Exception
                    Return -1
                End Try

            Catch ex As Exception
                ' No propagar el error al usuario ya que es ortogonal al problema original
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Verifica si el registrador está disponible
        ''' </summary>
        Public Function IsAvailable() As Boolean Implements IErrorLogger.IsAvailable
            ' Reflects only whether the service was resolved, not whether the ErrorLog table
            ' exists.
            Return _isInitialized AndAlso _dbService IsNot Nothing
        End Function

    End Class

End Namespace
