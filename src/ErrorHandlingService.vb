' Records exceptions in daily UTF-8 log files and shows a Spanish message box chosen by exception
' type, all through one shared instance. HandleError drives the flow: CreateLogEntry builds a text
' block, WriteToLogFile appends it to the current day's file and then trims old files, and
' ShowUserFriendlyError displays a modal box. The log folder and the file limit are instance state
' that the setters change. Each step swallows its own failures, so reporting an error never raises
' a new one.
Option Compare Text

Imports System.IO

Public Class ErrorHandlingService
    ' ========= SINGLETON =========
    Private Shared _instance As ErrorHandlingService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As ErrorHandlingService
        Get
            ' Double-checked locking: the outer test skips the lock once the instance exists, and
            ' the inner test stops two threads that both saw Nothing from each building one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New ErrorHandlingService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ' ========= CONSTRUCTOR =========
    Public Sub New()
        ' Field initializers have already run at this point, so the folder created is the default
        ' Logs folder under the startup path.
        InitializeLogging()
    End Sub

    ' ========= CONFIGURACIÓN =========
    Private _logPath As String = Path.Combine(Application.StartupPath, "Logs")
    ''' <summary>
    ''' Number of log files CleanOldLogFiles keeps; only a count above this starts any deletion.
    ''' </summary>
    Private _maxLogFiles As Integer = 10

    ' ========= MÉTODOS PRINCIPALES =========
    Public Sub HandleError(ex As Exception, Optional context As String = "")
        ' Logging runs before the modal box, so the entry is written even if the dialog fails, and
        ' the call blocks until the user closes the box.
        Try
            ' Log the error
            LogError(ex, context)

            ' Show user-friendly message
            ShowUserFriendlyError(ex, context)

        Catch
            ' Si falla el manejo de errores, continuar
        End Try
    End Sub

    Public Sub LogError(ex As Exception, Optional context As String = "")
        Try
            Dim logEntry = CreateLogEntry(ex, context)
            WriteToLogFile(logEntry)
        Catch
            ' Si falla el logging, no hay mucho más que hacer
        End Try
    End Sub

    ' ========= MÉTODOS PRIVADOS =========
    Private Sub InitializeLogging()
        Try
            ' If this fails, nothing gets recorded: later appends throw inside WriteToLogFile and
            ' are swallowed there.
            If Not Directory.Exists(_logPath) Then
                Directory.CreateDirectory(_logPath)
            End If
        Catch ex As Exception
            ' Si no puede crear el directorio de logs, continuar sin logging
        End Try
    End Sub

    Private Function CreateLogEntry(ex As Exception, context As String) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine($"=== ERROR LOG ===")
        sb.AppendLine($"Timestamp: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
        ' A null or empty context is logged as General.
        sb.AppendLine($"Context: {If(String.IsNullOrEmpty(context), "General", context)}")
        sb.AppendLine($"Exception Type: {ex.GetType().Name}")
        sb.AppendLine($"Message: {ex.Message}")
        sb.AppendLine($"Stack Trace:")
        sb.AppendLine(ex.StackTrace)

        ' Only one level of inner exception is written; deeper nesting is not followed.
        If ex.InnerException IsNot Nothing Then
            sb.AppendLine($"Inner Exception: {ex.InnerException.Message}")
            sb.AppendLine($"Inner Stack Trace: {ex.InnerException.StackTrace}")
        End If

        sb.AppendLine("=== END ERROR LOG ===")
        sb.AppendLine()

        Return sb.ToString()
    End Function

    Private Sub WriteToLogFile(logEntry As String)
        Try
            ' Archivo de log por fecha
            Dim logFileName = $"error_{DateTime.Now:yyyyMMdd}.log"
            Dim logFilePath = Path.Combine(_logPath, logFileName)

            ' Escribir al archivo (append)
            File.AppendAllText(logFilePath, logEntry, System.Text.Encoding.UTF8)

            ' Limpiar archivos antiguos
            CleanOldLogFiles()

        Catch
            ' Si falla escribir el log, no hay más que hacer
        End Try
    End Sub

    Private Sub CleanOldLogFiles()
        Try
            ' Only files matching the error_ pattern are counted, so other files in the folder are
            ' left alone.
            Dim logFiles = Directory.GetFiles(_logPath, "error_*.log")

            If logFiles.Length > _maxLogFiles Then
                Array.Sort(logFiles) ' Sort by name (date)
                ' Example: 12 files with a limit of 10 give 12 - 10 - 1 = 1, and the inclusive
                ' loop 0 To 1 deletes the two oldest files, leaving ten.
                Dim filesToDelete = logFiles.Length - _maxLogFiles - 1

                For i = 0 To filesToDelete
                    File.Delete(logFiles(i))
                Next
            End If

        Catch
            ' Si falla limpiar logs antiguos, continuar
        End Try
    End Sub

    Private Sub ShowUserFriendlyError(ex As Exception, context As String)
        Try
            Dim userMessage = GetUserFriendlyMessage(ex, context)

            MessageBox.Show(userMessage,
                          "Error del Sistema",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error)
        Catch
            ' Si falla mostrar el mensaje, continuar
        End Try
    End Sub

    Private Function GetUserFriendlyMessage(ex As Exception, context As String) As String
        ' Mensajes amigables según el tipo de error
        Dim baseMessage = "Ha ocurrido un error inesperado en el sistema."

        ' Matches the exact runtime type name, so a derived type such as ArgumentNullException
        ' falls to Case Else. Option Compare Text makes the match ignore case.
        Select Case ex.GetType().Name
            Case "FileNotFoundException"
                baseMessage = "No se pudo encontrar el archivo solicitado."
            Case "DirectoryNotFoundException"
                baseMessage = "No se pudo encontrar el directorio solicitado."
            Case "UnauthorizedAccessException"
                baseMessage = "No tiene permisos para realizar esta operación."
            Case "OutOfMemoryException"
                baseMessage = "El sistema se ha quedado sin memoria. Por favor, cierre otras aplicaciones."
            Case "TimeoutException"
                baseMessage = "La operación ha tardado demasiado tiempo. Por favor, intente nuevamente."
            Case "ArgumentException"
                baseMessage = "Los datos proporcionados no son válidos."
            Case "InvalidOperationException"
                baseMessage = "No se puede realizar la operación en este momento."
            Case "NotSupportedException"
                baseMessage = "Esta operación no está soportada en el sistema actual."
            Case "SecurityException"
                baseMessage = "Error de seguridad. Contacte al administrador del sistema."
            Case Else
                ' Agregar contexto si está disponible
                If Not String.IsNullOrEmpty(context) Then
                    baseMessage = $"Error en {context}. {baseMessage}"
                End If
        End Select

        Return baseMessage
    End Function

    ' ========= CONFIGURACIÓN ADICIONAL =========
    Public Sub SetLogPath(logPath As String)
        _logPath = logPath
        ' Creates the new folder right away; files left in the old folder are no longer trimmed or
        ' read.
        InitializeLogging()
    End Sub

    Public Sub SetMaxLogFiles(maxFiles As Integer)
        _maxLogFiles = maxFiles
    End Sub

    ' ========= MÉTODOS DE UTILIDAD =========
    ''' <summary> Obtiene el historial de errores recientes </summary>
    Public Function GetErrorHistory(days As Integer) As List(Of String)
        Dim errors As New List(Of String)()

        Try
            ' Walks back from today, newest first. A days value of zero or less skips the loop and
            ' returns an empty list, and days with no file are skipped.
            For i = 0 To days - 1
                Dim logDate = DateTime.Now.AddDays(-i)
                Dim logFileName = $"error_{logDate:yyyyMMdd}.log"
                Dim logFilePath = Path.Combine(_logPath, logFileName)

                If File.Exists(logFilePath) Then
                    ' Each item is a whole day's file, which may hold several entries; a read
                    ' failure ends the loop and returns what was read so far.
                    Dim content = File.ReadAllText(logFilePath, System.Text.Encoding.UTF8)
                    errors.Add(content)
                End If
            Next
        Catch
            ' Si falla obtener el historial, devolver lo obtenido
        End Try

        Return errors
    End Function
End Class
