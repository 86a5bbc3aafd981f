Imports System.IO

''' <summary>
''' Servicio de respaldo automático de bases de datos
''' </summary>
Public Class BackupService
    
    Private Shared _instance As BackupService
    Private _backupPath As String
    Private _maxBackups As Integer = 10
    Private Shared ReadOnly _lock As New Object()
    
    ''' <summary>
    ''' Instancia singleton del servicio
    ''' </summary>
    Public Shared ReadOnly Property Instance As BackupService
        Get
            ' The outer check skips the lock once the instance exists. The inner check stops
            ' two threads that both saw Nothing from each creating one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New BackupService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property
    
    ''' <summary>
    ''' The constructor is public, so callers can create separate instances with their own path
    ''' and limit alongside the shared one.
    ''' </summary>
    Public Sub New()
        ' Configurar ruta por defecto del respaldo
        _backupPath = Path.Combine(Application.StartupPath, "Backups")
        
        ' Crear directorio de respaldos si no existe
        InitializeBackupDirectory()
    End Sub
    
    ''' <summary>
    ''' Inicializa el directorio de respaldos
    ''' </summary>
    Private Sub InitializeBackupDirectory()
        ' Errors are swallowed, so a folder that could not be created only shows up later,
        ' when a copy or listing into it fails.
        Try
            If Not Directory.Exists(_backupPath) Then
                Directory.CreateDirectory(_backupPath)
            End If
        Catch ex As Exception
            ' Ignorar el error y continuar
        End Try
    End Sub
    
    ''' <summary>
    ''' Crea un respaldo de la base de datos
    ''' </summary>
    ''' <param name="databasePath">Ruta de la base de datos a respaldar</param>
    ''' <returns>Ruta del archivo de respaldo creado</returns>    
    Public Function CreateBackup(databasePath As String) As String
        Try
            If Not File.Exists(databasePath) Then
                Throw New FileNotFoundException($"Base de datos no encontrada: {databasePath}")
            End If
            
            ' Generar nombre del archivo de respaldo
            Dim timestamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss")
            ' Only the source file name without extension is kept. For example, app.db becomes
            ' app_yyyyMMdd_HHmmss.bak. Two backups of the same name within one second share a
            ' file, and the later copy overwrites the earlier.
            Dim backupFileName As String = $"{Path.GetFileNameWithoutExtension(databasePath)}_{timestamp}.bak"
            ' The copy is followed by pruning, so the new backup counts toward the limit.
            Dim backupFilePath As String = Path.Combine(_backupPath, backupFileName)
            
            ' Copiar archivo de base de datos al respaldo
            File.Copy(databasePath, backupFilePath, True)
            
            ' Limpiar respaldos antiguos
            CleanOldBackups()
            
            Return backupFilePath
            
        Catch ex As Exception
            ' Rethrown unchanged, so callers see the FileNotFoundException or the copy's own
            ' I/O error.
            Throw
        End Try
    End Function
    
    ''' <summary>
    ''' Restaura un respaldo de la base de datos
    ''' </summary>
    ''' <param name="backupPath">Ruta del archivo de respaldo</param>
    ''' <param name="targetPath">Ruta de la base de datos destino</param>
    ''' <returns>True si se restauró correctamente</returns>
    Public Function RestoreBackup(backupPath As String, targetPath As String) As Boolean
        Dim restoreSource As String = Nothing
        Try
            If Not File.Exists(backupPath) Then
                Throw New FileNotFoundException($"Respaldo no encontrado: {backupPath}")
            End If
            
            ' Copia temporal del respaldo, ya que la limpieza tras el respaldo de seguridad puede eliminarlo
            restoreSource = Path.GetTempFileName()
            File.Copy(backupPath, restoreSource, True)
            ' Crear respaldo del estado actual antes de restaurar
            If File.Exists(targetPath) Then
                ' The current target is saved first so the restore can be undone. If that save
                ' throws, False is returned before the target is touched.
                CreateBackup(targetPath)
            End If
            
            ' Restaurar base de datos
            File.Copy(restoreSource, targetPath, True)
            
            Return True
            
        Catch ex As Exception
            ' Any failure, including a missing backup file, is reported as False rather than
            ' thrown.
            Return False
        Finally
            Try
                If restoreSource IsNot Nothing Then File.Delete(restoreSource)
            Catch
                ' Ignorar el error
            End Try
        End Try
    End Function
    
    ''' <summary>
    ''' Obtiene lista de respaldos disponibles
    ''' </summary>
    ''' <returns>Lista de información de respaldos</returns>
    Public Function GetAvailableBackups() As List(Of BackupInfo)
        Dim backups As New List(Of BackupInfo)()
        
        Try
            ' Only top-level *.bak files are listed. Backups of every database share this
            ' folder and are ordered newest first by CreationTime.
            Dim backupFiles() As String = Directory.GetFiles(_backupPath, "*.bak")
            
            For Each backupFile As String In backupFiles
                Dim fileInfo As New System.IO.FileInfo(backupFile)
                Dim backupInfo As New BackupInfo() With {
                    .FilePath = backupFile,
                    .FileName = fileInfo.Name,
                    .Size = fileInfo.Length,
                    .CreatedDate = fileInfo.CreationTime,
                    .ModifiedDate = fileInfo.LastWriteTime
                }
                backups.Add(backupInfo)
            Next
            
            ' Ordenar por fecha de creación (más recientes primero)
            backups.Sort(Function(x, y) y.CreatedDate.CompareTo(x.CreatedDate))
            
        Catch ex As Exception
            ' Ignorar el error
        End Try
        
        ' On an error the list holds whatever was gathered before it, possibly nothing, and is
        ' left unsorted.
        Return backups
    End Function
    
    ''' <summary>
    ''' Limpia respaldos antiguos manteniendo solo los más recientes
    ''' </summary>
    Private Sub CleanOldBackups()
        Try
            Dim backups As List(Of BackupInfo) = GetAvailableBackups()
            
            ' The list is newest first, so indexes from _maxBackups up are the oldest. For
            ' example, 12 files with a limit of 10 deletes indexes 10 and 11. The limit covers
            ' all databases' backups together.
            If backups.Count > _maxBackups Then
                ' Eliminar respaldos más antiguos
                For i As Integer = _maxBackups To backups.Count - 1
                    ' A failed delete ends the loop, and the remaining old files stay until
                    ' the next backup prunes again.
                    File.Delete(backups(i).FilePath)
                Next
            End If
            
        Catch ex As Exception
            ' Ignorar el error y continuar
        End Try
    End Sub
    
    ''' <summary>
    ''' Elimina un respaldo específico
    ''' </summary>
    ''' <param name="backupPath">Ruta del respaldo a eliminar</param>
    ''' <returns>True si se eliminó correctamente</returns>
    Public Function DeleteBackup(backupPath As String) As Boolean
        Try
            If File.Exists(backupPath) Then
                File.Delete(backupPath)
                Return True
            End If
            ' False means the file was absent or could not be deleted.
            Return False
            
        Catch ex As Exception
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' Configura el número máximo de respaldos a mantener
    ''' </summary>
    ''' <param name="maxBackups">Número máximo de respaldos</param>
    Public Sub SetMaxBackups(maxBackups As Integer)
        ' Values below 1 become 1, so pruning always keeps at least the newest backup. The new
        ' limit is applied on the next backup, not now.
        _maxBackups = Math.Max(1, maxBackups)
    End Sub
    
    ''' <summary>
    ''' Configura la ruta de respaldo
    ''' </summary>
    ''' <param name="backupPath">Ruta donde guardar los respaldos</param>
    Public Sub SetBackupPath(backupPath As String)
        ' Backups in the previous folder are left in place and are no longer listed or pruned.
        _backupPath = backupPath
        InitializeBackupDirectory()
    End Sub
    
    ''' <summary>
    ''' Obtiene estadísticas de respaldos
    ''' </summary>
    ''' <returns>Diccionario con estadísticas</returns>
    Public Function GetBackupStats() As Dictionary(Of String, Object)
        Dim stats As New Dictionary(Of String, Object)()
        
        Try
            Dim backups As List(Of BackupInfo) = GetAvailableBackups()
            Dim totalSize As Long = backups.Sum(Function(b) b.Size)
            
            stats("TotalBackups") = backups.Count
            stats("TotalSize") = totalSize
            ' For example, 5,242,880 bytes gives 5.0 MB, rounded to two decimals.
            stats("TotalSizeMB") = Math.Round(totalSize / (1024.0 * 1024.0), 2)
            stats("BackupPath") = _backupPath
            stats("MaxBackups") = _maxBackups
            
        Catch ex As Exception
            ' Ignorar el error
        End Try
        
        Return stats
    End Function
    
    ''' <summary>
    ''' Clase para almacenar información de respaldos
    ''' </summary>
    Public Class BackupInfo
        Public Property FilePath As String
        Public Property FileName As String
        Public Property Size As Long
        Public Property CreatedDate As DateTime
        Public Property ModifiedDate As DateTime
    End Class
    
End Class
