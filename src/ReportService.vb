Imports System.ComponentModel
Imports System.IO
Imports System.Text

''' <summary>
''' Servicio principal para generación de reportes
''' </summary>
Public Class ReportService
    ''' <summary>
    ''' Shared instance built lazily by Instance with the same double check under _lock used by the
    ''' other services.
    ''' </summary>
    Private Shared _instance As ReportService
    Private Shared ReadOnly _lock As New Object()

    Public Shared ReadOnly Property Instance As ReportService
        Get
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New ReportService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Generar reporte de ventas
    ''' </summary>
    Public Function GenerateSalesReport(fechaInicio As DateTime, fechaFin As DateTime) As DataTable
        ' Builds only the column schema; the date arguments are not read, and the table comes back
        ' with no rows.
        Try
            ' Simulación de datos de ventas
            Dim dt As New DataTable("SalesReport")
            dt.Columns.Add("Fecha", GetType(DateTime))
            dt.Columns.Add("TotalVentas", GetType(Decimal))
            dt.Columns.Add("TotalEfectivo", GetType(Decimal))
            dt.Columns.Add("TotalBanco", GetType(Decimal))
            dt.Columns.Add("Utilidad", GetType(Decimal))

            ' Por ahora devolvemos una estructura vacía
            Return dt
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function

    ''' <summary>
    ''' Generar reporte de inventario
    ''' </summary>
    Public Function GenerateInventoryReport() As DataTable
        Try
            ' Same columns as the current inventory report in InventoryReportService except
            ' Estado; no rows are added.
            Dim dt As New DataTable("InventoryReport")
            dt.Columns.Add("Producto", GetType(String))
            dt.Columns.Add("StockActual", GetType(Integer))
            dt.Columns.Add("StockMinimo", GetType(Integer))
            dt.Columns.Add("PrecioUnitario", GetType(Decimal))
            dt.Columns.Add("ValorTotal", GetType(Decimal))

            Return dt
        Catch ex As Exception
            Return New DataTable()
        End Try
    End Function

    ''' <summary>
    ''' Exportar a PDF
    ''' </summary>
    Public Function ExportToPdf(data As DataTable, title As String, filePath As String) As Boolean
        Try
            ' Writes a plain text file holding only the title and the local generation time; the
            ' rows in data are not written, and any I/O error is returned as False.
            File.WriteAllText(filePath, $"Reporte: {title}{Environment.NewLine}Generado: {DateTime.Now}")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exportar a Excel/CSV
    ''' </summary>
    Public Function ExportToExcel(data As DataTable, filePath As String) As Boolean
        ' Builds comma-separated text with a header line of column names, then one line per row; a
        ' null data argument or a write error ends in the Catch and returns False.
        Try
            Dim sb As New StringBuilder()

            ' Encabezados
            For Each column As DataColumn In data.Columns
                ' Every field, including the last, is followed by a comma, so each line ends with
                ' a trailing comma.
                sb.Append(EscapeCsv(column.ColumnName) & ",")
            Next
            sb.AppendLine()

            ' Datos
            For Each row As DataRow In data.Rows
                For Each column As DataColumn In data.Columns
                    ' ToString turns DBNull into an empty field and formats dates and decimals
                    ' with the current culture.
                    sb.Append(EscapeCsv(row(column).ToString()) & ",")
                Next
                sb.AppendLine()
            Next

            ' Replace changes every ".xlsx" in the path, so report.xlsx is written as report.csv;
            ' a path without ".xlsx" is used unchanged.
            File.WriteAllText(filePath.Replace(".xlsx", ".csv"), sb.ToString())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies CSV quoting: a value containing a comma, quote, CR or LF is wrapped in quotes with
    ''' inner quotes doubled, so a"b becomes "a""b"; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeCsv(value As String) As String
        If value Is Nothing Then Return ""
        If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & value.Replace("""", """""") & """"
        End If
        Return value
    End Function
End Class
