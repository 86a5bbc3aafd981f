Imports System.ComponentModel

''' <summary>
''' Servicio para generación de reportes de ventas
''' </summary>
Public Class SalesReportService
    ''' <summary>
    ''' Shared instance created on first access through Instance, using the same double check under
    ''' _lock as the other services.
    ''' </summary>
    Private Shared _instance As SalesReportService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As SalesReportService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New SalesReportService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Generar reporte de ventas por rango de fechas
    ''' </summary>
    Public Function GenerateSalesReport(fechaInicio As DateTime, fechaFin As DateTime) As DataTable
        ' Any exception yields a table with no columns rather than the SalesReport schema.
        Try
            ' Simular datos de ventas
            Dim dt As New DataTable("SalesReport")
            dt.Columns.Add("Fecha", GetType(DateTime))
            dt.Columns.Add("TotalVentas", GetType(Decimal))
            dt.Columns.Add("TotalEfectivo", GetType(Decimal))
            dt.Columns.Add("TotalBanco", GetType(Decimal))
            dt.Columns.Add("Utilidad", GetType(Decimal))

            ' Datos de ejemplo
            For i As Integer = 0 To Math.Min((fechaFin - fechaInicio).Days, 7)
                Dim fecha As DateTime = fechaInicio.AddDays(i)
                Dim ventas As Decimal = 100000 + (i * 15000)
                ' Cash and bank split sales 60/40, and profit is 30%: for i=2, ventas of 130000
                ' gives 78000, 52000 and 39000.
                Dim efectivo As Decimal = ventas * 0.6D
                Dim banco As Decimal = ventas * 0.4D
                Dim utilidad As Decimal = ventas * 0.3D

                dt.Rows.Add(fecha, ventas, efectivo, banco, utilidad)
            Next

            Return dt
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function

    ''' <summary>
    ''' Generar reporte de productos más vendidos
    ''' </summary>
    Public Function GenerateTopProductsReport(fechaInicio As DateTime, fechaFin As DateTime) As DataTable
        ' The date arguments are not read, so the same ten rows come back for any range.
        Try
            ' Simular datos de productos más vendidos
            Dim dt As New DataTable("TopProducts")
            dt.Columns.Add("Producto", GetType(String))
            dt.Columns.Add("CantidadVendida", GetType(Integer))
            dt.Columns.Add("TotalVendido", GetType(Decimal))
            dt.Columns.Add("Porcentaje", GetType(Decimal))

            ' Datos de ejemplo
            For i As Integer = 1 To 10
                ' Quantities fall from 95 to 50 in steps of 5; i=1 gives 95 units at 1100 each, a
                ' total of 104500.
                Dim cantidad As Integer = 100 - (i * 5)
                Dim total As Decimal = cantidad * (1000 + (i * 100))
                ' The / operator yields a Double, which is converted to Decimal on assignment; 95
                ' units gives 9.5.
                Dim porcentaje As Decimal = (cantidad / 1000) * 100

                dt.Rows.Add(
                    $"Producto {i}",
                    cantidad,
                    total,
                    porcentaje
                )
            Next

            Return dt
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function
End Class
