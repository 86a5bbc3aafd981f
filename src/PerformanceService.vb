Imports System.Diagnostics
Imports System.Collections.Generic

''' <summary>
''' Servicio para monitoreo de rendimiento y optimización
''' </summary>
Public Class PerformanceService
    ''' <summary>
    ''' A single instance is shared by the whole app; the constructor is also Public, so a
    ''' separately created instance keeps its own metrics.
    ''' </summary>
    Private Shared _instance As PerformanceService
    Private _stopwatch As Stopwatch
    Private _metrics As Dictionary(Of String, PerformanceMetric)
    Private Shared ReadOnly _lock As New Object
    
    ''' <summary>
    ''' Instancia única del servicio (Singleton)
    ''' </summary>
    Public Shared ReadOnly Property Instance() As PerformanceService
        Get
            ' Double-checked locking: the lock is taken only while no instance exists yet, and the
            ' second check stops two threads that both saw Nothing from each creating one.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New PerformanceService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property
    
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        _stopwatch = New Stopwatch()
        _metrics = New Dictionary(Of String, PerformanceMetric)()
    End Sub
    
    ''' <summary>
    ''' Inicia el monitoreo de una operación
    ''' </summary>
    Public Sub StartMonitoring(operationName As String)
        Try
            ' The first start of a name creates its entry, and later starts reuse it so counts and
            ' totals build up.
            If Not _metrics.ContainsKey(operationName) Then
                _metrics(operationName) = New PerformanceMetric()
            End If
            
            _metrics(operationName).StartTime = DateTime.Now
            ' One stopwatch serves every operation. Duration is measured from this name's own
            ' StartTime, so starting another name does not change it.
            _stopwatch.Restart()
            
        Catch ex As Exception
            ' Error silencioso para no afectar el rendimiento
        End Try
    End Sub
    
    ''' <summary>
    ''' Termina el monitoreo de una operación
    ''' </summary>
    Public Sub StopMonitoring(operationName As String)
        Try
            ' The stopwatch stops even when the name is unknown. In that case nothing is recorded.
            _stopwatch.Stop()
            
            If _metrics.ContainsKey(operationName) Then
                Dim metric = _metrics(operationName)
                metric.EndTime = DateTime.Now
                metric.Duration = CLng((metric.EndTime - metric.StartTime).TotalMilliseconds)
                metric.ExecutionCount += 1
                metric.TotalDuration += metric.Duration
                ' Long divided by Integer with "/" gives a Double, so nothing is truncated. For
                ' example, runs of 10 and 15 ms give a total of 25 and an average of 12.5.
                metric.AverageDuration = metric.TotalDuration / metric.ExecutionCount
            End If
            
        Catch ex As Exception
            ' Error silencioso para no afectar el rendimiento
        End Try
    End Sub
    
    ''' <summary>
    ''' Obtiene las métricas de una operación
    ''' </summary>
    Public Function GetMetrics(operationName As String) As PerformanceMetric
        ' A known name returns the stored object itself, so changing it changes the recorded
        ' metric. An unknown name returns a zeroed metric that is not stored.
        If _metrics.ContainsKey(operationName) Then
            Return _metrics(operationName)
        End If
        Return New PerformanceMetric()
    End Function
    
    ''' <summary>
    ''' Obtiene todas las métricas
    ''' </summary>
    Public Function GetAllMetrics() As Dictionary(Of String, PerformanceMetric)
        ' The dictionary is a copy, but its values are the same metric objects.
        Return New Dictionary(Of String, PerformanceMetric)(_metrics)
    End Function
    
    ''' <summary>
    ''' Limpia todas las métricas
    ''' </summary>
    Public Sub ClearMetrics()
        _metrics.Clear()
    End Sub
    
    ''' <summary>
    ''' Obtiene un reporte de rendimiento
    ''' </summary>
    Public Function GetPerformanceReport() As String
        Try
            Dim report As New System.Text.StringBuilder()
            report.AppendLine("=== REPORTE DE RENDIMIENTO ===")
            report.AppendLine($"Fecha: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
            report.AppendLine()
            
            For Each kvp In _metrics
                Dim metric = kvp.Value
                report.AppendLine($"Operación: {kvp.Key}")
                report.AppendLine($"  Ejecuciones: {metric.ExecutionCount}")
                report.AppendLine($"  Duración promedio: {metric.AverageDuration:F2} ms")
                report.AppendLine($"  Duración total: {metric.TotalDuration:F2} ms")
                ' F2 on the whole-millisecond Long values prints two zero decimals, for example
                ' 12.00 ms.
                report.AppendLine($"  Última ejecución: {metric.Duration:F2} ms")
                report.AppendLine()
            Next
            
            Return report.ToString()
            
        Catch ex As Exception
            Return "Error generando reporte de rendimiento"
        End Try
    End Function
    
    ''' <summary>
    ''' Optimiza el rendimiento del sistema
    ''' </summary>
    Public Sub OptimizePerformance()
        Try
            ' Forzar garbage collection
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            
            ' This blocks the calling thread for 100 ms.
            Threading.Thread.Sleep(100)
            
        Catch ex As Exception
            ' Error silencioso para no afectar el rendimiento
        End Try
    End Sub
    
    ''' <summary>
    ''' Obtiene información del sistema
    ''' </summary>
    Public Function GetSystemInfo() As Dictionary(Of String, Object)
        Dim info As New Dictionary(Of String, Object)()
        
        Try
            info("ProcessorCount") = Environment.ProcessorCount
            ' WorkingSet is in bytes. GetTotalMemory(False) reads the heap size without forcing a
            ' collection.
            info("WorkingSet") = Environment.WorkingSet
            info("TotalMemory") = GC.GetTotalMemory(False)
            info("OSVersion") = Environment.OSVersion.ToString()
            info("MachineName") = Environment.MachineName
            info("UserName") = Environment.UserName
            
            Return info
            
        Catch ex As Exception
            ' Returns whatever entries were added before the failure.
            Return info
        End Try
    End Function
    
    ''' <summary>
    ''' Clase para almacenar métricas de rendimiento
    ''' </summary>
    Public Class PerformanceMetric
        ''' <summary>
        ''' MinValue means the operation was never started or stopped.
        ''' </summary>
        Public Property StartTime() As DateTime = DateTime.MinValue
        Public Property EndTime() As DateTime = DateTime.MinValue
        Public Property Duration() As Long = 0
        Public Property ExecutionCount() As Integer = 0
        Public Property TotalDuration() As Long = 0
        Public Property AverageDuration() As Double = 0.0
    End Class
    
End Class
