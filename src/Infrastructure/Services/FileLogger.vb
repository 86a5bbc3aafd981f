Imports System.Text
Imports System.IO

Namespace Infrastructure.Services
    ''' <summary>
    ''' Servicio de logging para archivos de forma thread-safe
    ''' </summary>
    Public Class FileLogger
        Implements ILogger

        ''' <summary>
        ''' Writes one line per entry to a daily file shared by every FileLogger in the application.
        ''' </summary>
        Private ReadOnly _formName As String
        Private ReadOnly _logDirectory As String
        ''' <summary>
        ''' Shared lock: it serializes writes from every instance writing the same file.
        ''' </summary>
        Private Shared ReadOnly _lockObject As New Object

        Public Sub New(formName As String)
            _formName = formName

            ' Directorio base de logs
            _logDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logs")
        End Sub

        ''' <summary>
        ''' Obtiene la ruta del archivo de log del día actual
        ''' </summary>
        Private Function GetLogFilePath() As String
            ' Resolved on every write from local time, so entries after midnight go to the next
            ' day's file.
            Dim logFileName As String = DateTime.Now.ToString("yyyy-MM-dd") & ".log"
            Return Path.Combine(_logDirectory, logFileName)
        End Function

        ''' <summary>
        ''' Asegura que el directorio de logs exista
        ''' </summary>
        Private Sub EnsureLogDirectory()
            Try
                ' Checked on every write, so a deleted folder is recreated on the next entry.
                If Not Directory.Exists(_logDirectory) Then
                    Directory.CreateDirectory(_logDirectory)
                End If
            Catch
                ' Ignorar errores de creación de directorio
            End Try
        End Sub

        ''' <summary>
        ''' Escribe una entrada de log de forma thread-safe
        ''' </summary>
        Private Sub WriteLog(level As String, action As String, message As String, Optional exceptionMessage As String = Nothing, Optional stackTrace As String = Nothing)
            ' Every failure is swallowed, so logging never throws into the caller.
            Try
                EnsureLogDirectory()

                ' Construir línea de log
                Dim logLine As New StringBuilder()
                logLine.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
                logLine.Append(" | ")
                logLine.Append(_formName)
                logLine.Append(" | ")
                logLine.Append(level)
                logLine.Append(" | ")
                logLine.Append(action)
                logLine.Append(" | ")
                ' Line breaks in action or message are not replaced, unlike the stack trace, so
                ' such an entry can span several lines.
                logLine.Append(message)

                ' Agregar detalles de excepción si existen
                If Not String.IsNullOrWhiteSpace(exceptionMessage) Then
                    logLine.Append(" | Exception: ")
                    logLine.Append(exceptionMessage)
                End If

                If Not String.IsNullOrWhiteSpace(stackTrace) Then
                    logLine.Append(" | StackTrace: ")
                    ' CrLf is replaced first, so each Windows line break becomes a single space
                    ' rather than two.
                    logLine.Append(stackTrace.Replace(vbCrLf, " ").Replace(vbLf, " "))
                End If

                ' Escribir en archivo de forma thread-safe
                Dim filePath As String = GetLogFilePath()
                SyncLock _lockObject
                    File.AppendAllText(filePath, logLine.ToString() & vbCrLf, Encoding.UTF8)
                End SyncLock

            Catch ex As Exception
                ' Ignorar errores de escritura de log para evitar cascada
            End Try
        End Sub

        ''' <summary>
        ''' Registra información general
        ''' </summary>
        Public Sub Info(action As String, message As String) Implements ILogger.Info
            WriteLog("INFO", action, message)
        End Sub

        ''' <summary>
        ''' Registra una advertencia
        ''' </summary>
        Public Sub Warn(action As String, message As String) Implements ILogger.Warn
            WriteLog("WARN", action, message)
        End Sub

        ''' <summary>
        ''' Registra un error con detalles de la excepción
        ''' </summary>
        Public Sub LogError(action As String, ex As Exception, Optional extra As String = Nothing) Implements ILogger.LogError
            ' Only Nothing gets the default text; an empty extra is kept as is.
            Dim message As String = If(extra IsNot Nothing, extra, "Error no controlado")
            Dim exceptionMessage = If(ex IsNot Nothing, ex.Message, "Exception is Nothing")
            ' An empty stack trace is left out of the line by WriteLog.
            Dim stackTrace = If(ex IsNot Nothing AndAlso ex.StackTrace IsNot Nothing, ex.StackTrace, String.Empty)

            WriteLog("ERROR", action, message, exceptionMessage, stackTrace)
        End Sub

    End Class

End Namespace
