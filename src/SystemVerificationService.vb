''' <summary>
''' Runs six health checks and builds a report or a basic repair from them, through one lazily
''' created shared instance. VerifySystemIntegrity fills a map from check name to result. Each check
''' returns False on any exception, and the FileSystem check creates missing Logs, Backups and Temp
''' folders, so it fails only if that throws. Memory passes above 104,857,600 bytes and disk above
''' 524,288,000 bytes. The report lists system info and each result, and shows OK overall when no
''' result is False. RepairSystem reruns the folder check or forces two collections around pending
''' finalizers, returning True if either ran.
''' </summary>
Public Class SystemVerificationService
    ' ========= SINGLETON =========
    Private Shared _instance As SystemVerificationService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As SystemVerificationService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New SystemVerificationService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    Public Function VerifySystemIntegrity() As Dictionary(Of String, Boolean)
        Dim results As New Dictionary(Of String, Boolean)()

        Try
            ' Verificar conexión a base de datos
            results("DatabaseConnection") = VerifyDatabaseConnection()

            ' Verificar sistema de archivos
            results("FileSystem") = VerifyFileSystem()

            ' Verificar permisos
            results("Permissions") = VerifyPermissions()

            ' Verificar memoria
            results("Memory") = VerifyMemory()

            ' Verificar espacio en disco
            results("DiskSpace") = VerifyDiskSpace()

            ' Verificar red (si aplica)
            results("Network") = VerifyNetwork()

        Catch
            ' En caso de error general, devolver lo verificado
        End Try

        Return results
    End Function

    Private Function VerifyDatabaseConnection() As Boolean
        Try
            ' Intentar verificar que las bases de datos principales existen
            Dim dbFiles = {"Datos.accdb", "Registros.accdb", "Config.accdb"}

            For Each dbFile In dbFiles
                Dim dbPath = System.IO.Path.Combine(Application.StartupPath, dbFile)
                If Not System.IO.File.Exists(dbPath) Then
                    Return False
                End If
            Next

            Return True

        Catch
            Return False
        End Try
    End Function

    Private Function VerifyFileSystem() As Boolean
        Try
            ' Verificar que los directorios críticos existen
            Dim directories = {"Logs", "Backups", "Temp"}

            For Each dir As String In directories
                Dim dirPath = System.IO.Path.Combine(Application.StartupPath, dir)
                If Not System.IO.Directory.Exists(dirPath) Then
                    System.IO.Directory.CreateDirectory(dirPath)
                End If
            Next

            Return True

        Catch
            Return False
        End Try
    End Function

    Private Function VerifyPermissions() As Boolean
        Try
            ' Verificar permisos de escritura en el directorio principal
            Dim testFile = System.IO.Path.Combine(Application.StartupPath, "test_write.tmp")
            System.IO.File.WriteAllText(testFile, "test")
            System.IO.File.Delete(testFile)

            Return True

        Catch
            Return False
        End Try
    End Function

    Private Function VerifyMemory() As Boolean
        Try
            ' Verificar memoria disponible (más de 100MB)
            Dim availableMemory = CLng(New Microsoft.VisualBasic.Devices.ComputerInfo().AvailablePhysicalMemory)
            Dim minMemoryBytes = 100 * 1024 * 1024 ' 100MB

            Return availableMemory > minMemoryBytes

        Catch
            Return False
        End Try
    End Function

    Private Function VerifyDiskSpace() As Boolean
        Try
            ' Verificar espacio en disco (más de 500MB)
            Dim driveInfo = New IO.DriveInfo(Application.StartupPath)
            Dim freeSpace = driveInfo.AvailableFreeSpace
            Dim minSpaceBytes = 500 * 1024 * 1024 ' 500MB

            Return freeSpace > minSpaceBytes

        Catch
            Return False
        End Try
    End Function

    Private Function VerifyNetwork() As Boolean
        Try
            ' Verificar conectividad de red si es necesario
            Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()

        Catch
            Return False
        End Try
    End Function

    Public Function GetSystemInfo() As Dictionary(Of String, Object)
        Dim info As New Dictionary(Of String, Object)()

        Try
            info("OSVersion") = Environment.OSVersion.ToString()
            info("MachineName") = Environment.MachineName
            info("UserName") = Environment.UserName
            info("ProcessorCount") = Environment.ProcessorCount
            info("WorkingSet") = Environment.WorkingSet
            info("TotalMemory") = GC.GetTotalMemory(False)
            info("StartupPath") = Application.StartupPath
            info("CurrentDirectory") = Environment.CurrentDirectory
            info("CLRVersion") = Environment.Version.ToString()

        Catch
            ' Si falla obtener info del sistema, devolver lo que se pudo obtener
        End Try

        Return info
    End Function

    Public Function GenerateVerificationReport() As String
        Try
            Dim sb As New Text.StringBuilder()
            Dim results = VerifySystemIntegrity()
            Dim sysInfo = GetSystemInfo()

            sb.AppendLine("=== REPORTE DE VERIFICACIÓN DEL SISTEMA ===")
            sb.AppendLine($"Fecha: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
            sb.AppendLine()

            sb.AppendLine("INFORMACIÓN DEL SISTEMA:")
            For Each kvp In sysInfo
                sb.AppendLine($"  {kvp.Key}: {kvp.Value}")
            Next
            sb.AppendLine()

            sb.AppendLine("VERIFICACIONES:")
            For Each kvp In results
                Dim status = If(kvp.Value, "✅ OK", "❌ ERROR")
                sb.AppendLine($"  {kvp.Key}: {status}")
            Next
            sb.AppendLine()

            Dim allOK = results.Values.All(Function(x) x)
            sb.AppendLine($"ESTADO GENERAL: {If(allOK, "✅ SISTEMA OK", "❌ PROBLEMAS DETECTADOS")}")

            Return sb.ToString()

        Catch
            Return "Error generando reporte de verificación"
        End Try
    End Function

    ' ========= MÉTODOS DE REPARACIÓN BÁSICA =========
    Public Function RepairSystem() As Boolean
        Try
            Dim repaired = False

            ' Verificar directorios
            Dim results = VerifySystemIntegrity()

            If Not results("FileSystem") Then
                VerifyFileSystem()
                repaired = True
            End If

            ' Limpiar memoria si es necesario
            If Not results("Memory") Then
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                repaired = True
            End If

            Return repaired

        Catch
            Return False
        End Try
    End Function

End Class
