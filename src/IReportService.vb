Imports System.Data
Imports System.Collections.Generic

''' <summary>
''' Contrato para el servicio de reportes
''' </summary>
Public Interface IReportService

    ''' <summary>
    ''' Genera un reporte de ventas por período
    ''' </summary>
    ''' <param name="fechaInicio">Fecha de inicio</param>
    ''' <param name="fechaFin">Fecha de fin</param>
    Function GenerateSalesReport(fechaInicio As Date, fechaFin As Date) As DataTable

    ''' <summary>
    ''' Genera reporte de inventario actual
    ''' </summary>
    Function GenerateInventoryReport() As DataTable

    ''' <summary>
    ''' Genera reporte de arqueos de caja
    ''' </summary>
    ''' <param name="fechaInicio">Fecha de inicio</param>
    ''' <param name="fechaFin">Fecha de fin</param>
    Function GenerateArqueoReport(fechaInicio As Date, fechaFin As Date) As DataTable

    ''' <summary>
    ''' Genera reporte de usuarios del sistema
    ''' </summary>
    Function GenerateUserReport() As DataTable

    ''' <summary>
    ''' Exporta reporte a PDF
    ''' </summary>
    ''' <param name="data">Datos del reporte</param>
    ''' <param name="title">Título del reporte</param>
    ''' <param name="filePath">Ruta del archivo</param>
    ''' <returns>True si se exportó correctamente</returns>
    Function ExportToPdf(data As DataTable, title As String, filePath As String) As Boolean

    ''' <summary>
    ''' Exporta reporte a Excel
    ''' </summary>
    ''' <param name="data">Datos del reporte</param>
    ''' <param name="filePath">Ruta del archivo</param>
    ''' <returns>True si se exportó correctamente</returns>
    Function ExportToExcel(data As DataTable, filePath As String) As Boolean

    ''' <summary>
    ''' Exporta reporte a CSV
    ''' </summary>
    ''' <param name="data">Datos del reporte</param>
    ''' <param name="filePath">Ruta del archivo</param>
    ''' <returns>True si se exportó correctamente</returns>
    Function ExportToCsv(data As DataTable, filePath As String) As Boolean

    ''' <summary>
    ''' Imprime un reporte
    ''' </summary>
    ''' <param name="data">Datos del reporte</param>
    ''' <param name="title">Título del reporte</param>
    ''' <returns>True si se imprimió correctamente</returns>
    Function PrintReport(data As DataTable, title As String) As Boolean

    ''' <summary>
    ''' Obtiene lista de reportes disponibles
    ''' </summary>
    Function GetAvailableReports() As List(Of String)

    ''' <summary>
    ''' Configura el formato de exportación por defecto
    ''' </summary>
    ''' <param name="format">Formato: PDF, EXCEL, CSV</param>
    Sub SetDefaultExportFormat(format As String)

End Interface
