Imports System.ComponentModel

''' <summary>
''' Servicio para generación de reportes de inventario
''' </summary>
Public Class InventoryReportService
    ''' <summary>
    ''' Holds the single shared instance, created on the first read of Instance and never reset by
    ''' this class.
    ''' </summary>
    Private Shared _instance As InventoryReportService
    Private Shared ReadOnly _lock As New Object()

    ''' <summary>
    ''' Creates the instance lazily: the outer check skips the lock once the instance exists, and
    ''' the inner check under _lock means two threads that both saw Nothing build only one instance
    ''' between them.
    ''' </summary>
    Public Shared ReadOnly Property Instance As InventoryReportService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New InventoryReportService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Generar reporte de stock actual
    ''' </summary>
    Public Function GenerateCurrentInventoryReport() As DataTable
        ' Any exception while building the table is swallowed, and a table with no columns is
        ' returned instead, so callers see an empty result rather than an error.
        Try
            ' Simular datos de inventario
            Dim dt As New DataTable("CurrentInventory")
            dt.Columns.Add("Producto", GetType(String))
            dt.Columns.Add("StockActual", GetType(Integer))
            dt.Columns.Add("StockMinimo", GetType(Integer))
            dt.Columns.Add("PrecioUnitario", GetType(Decimal))
            dt.Columns.Add("ValorTotal", GetType(Decimal))
            dt.Columns.Add("Estado", GetType(String))

            ' Datos de ejemplo
            For i As Integer = 1 To 10
                ' Stock runs from 60 to 150 in steps of 10 (i=1 gives 60), always above the
                ' minimum of 20, so every row gets Normal.
                Dim stock As Integer = 50 + (i * 10)
                Dim minStock As Integer = 20
                ' For i=3, price is 1300 and stock is 80, so ValorTotal is 80 * 1300 = 104000.
                Dim price As Decimal = 1000 + (i * 100)
                Dim estado As String = If(stock <= minStock, "Stock Bajo", "Normal")

                dt.Rows.Add(
                    $"Producto {i}",
                    stock,
                    minStock,
                    price,
                    stock * price,
                    estado
                )
            Next

            Return dt
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function

    ''' <summary>
    ''' Generar reporte de stock bajo
    ''' </summary>
    Public Function GenerateLowStockReport() As DataTable
        ' On failure this returns a column-less table, the same as the current inventory report.
        Try
            ' Datos de ejemplo para stock bajo
            Dim dt As New DataTable("LowStock")
            dt.Columns.Add("Producto", GetType(String))
            dt.Columns.Add("StockActual", GetType(Integer))
            dt.Columns.Add("StockMinimo", GetType(Integer))
            dt.Columns.Add("Diferencia", GetType(Integer))
            dt.Columns.Add("Prioridad", GetType(String))

            ' Algunos productos con stock bajo
            For i As Integer = 1 To 3
                Dim stock As Integer = 10 + i
                Dim minStock As Integer = 20
                ' Diferencia is negative when stock is below the minimum: i=1 gives 11 - 20 = -9.
                Dim diferencia As Integer = stock - minStock
                ' Alta needs a shortfall of more than 10; with stock of 11 to 13 the differences
                ' are -9 to -7, so all three rows are Media.
                Dim prioridad As String = If(diferencia < -10, "Alta", "Media")

                dt.Rows.Add(
                    $"Producto {i}",
                    stock,
                    minStock,
                    diferencia,
                    prioridad
                )
            Next

            Return dt
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function
End Class
