Imports System.Windows.Forms
Imports System.Management
Imports System.Drawing.Printing

''' <summary>
''' Módulo de funciones de impresión
''' </summary>
Public Module FuncionesImpresion
    ''' <summary>
    ''' Documento para impresión
    ''' </summary>
    Private _printDocument As Printing.PrintDocument

    ''' <summary>
    ''' Mensaje amigable para cuando la impresora no está disponible
    ''' </summary>
    Public Const MENSAJE_IMPRESORA_NO_DISPONIBLE As String = "La impresora no está disponible. Verifique que esté encendida y conectada."

    ''' <summary>
    ''' Contenido a imprimir
    ''' </summary>
    Private _printContent As String = String.Empty

    ''' <summary>
    ''' Título del documento
    ''' </summary>
    Private _printTitle As String = "Callavia Desktop"

    ''' <summary>
    ''' Índice de la siguiente línea a imprimir
    ''' </summary>
    Private _printLineIndex As Integer = 0

    ''' <summary>
    ''' Verifica si la impresora está disponible de manera robusta
    ''' </summary>
    ''' <param name="nombreImpresora">Nombre de la impresora a verificar (opcional, usa la predeterminada si no se proporciona)</param>
    ''' <returns>True si está disponible, False en caso contrario</returns>
    Public Function EsImpresoraDisponible(Optional nombreImpresora As String = "") As Boolean
        Try
            ' Determinar impresora a usar
            Dim impresora As String = nombreImpresora
            ' An empty or whitespace name falls back to the system default printer read from a new
            ' PrinterSettings.
            If String.IsNullOrWhiteSpace(impresora) Then
                ' Obtener impresora predeterminada
                Dim defaultSettings As New PrinterSettings()
                impresora = defaultSettings.PrinterName
            End If

            ' Si aún no tenemos impresora, no está disponible
            If String.IsNullOrWhiteSpace(impresora) Then Return False

            ' Verificar que la impresora existe en el sistema
            Dim installedPrinters As List(Of String) = PrinterSettings.InstalledPrinters.Cast(Of String)().ToList()
            ' This is an exact, case-sensitive match against installed printer names, while the
            ' WMI match below ignores case.
            If Not installedPrinters.Contains(impresora) Then Return False

            ' Verificar estado offline usando WMI
            Try
                ' WMI only refines the check. A printer flagged WorkOffline returns False, and any
                ' WMI failure is ignored, so the printer counts as available because it exists.
                Using searcher As New ManagementObjectSearcher("root\cimv2", "SELECT Name, WorkOffline FROM Win32_Printer")
                    For Each printer As ManagementObject In searcher.Get()
                        Dim nombre As String = If(printer("Name")?.ToString(), "")
                        If String.Equals(nombre, impresora, StringComparison.OrdinalIgnoreCase) Then
                            Dim workOffline = printer("WorkOffline")
                            If workOffline IsNot Nothing AndAlso CBool(workOffline) Then
                                ' La impresora está marcada como offline
                                Return False
                            End If
                            ' The loop stops at the first name match. A printer that WMI does not
                            ' list is treated as online.
                            Exit For
                        End If
                    Next
                End Using
            Catch
                ' Si falla WMI, seguimos con verificación básica (ya validamos existencia)
            End Try

            Return True
        Catch
            ' Any other failure, such as reading the installed printers, reports the printer as
            ' unavailable.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Muestra un aviso amigable y no bloqueante cuando la impresora no está disponible
    ''' </summary>
    ''' <param name="titulo">Título del formulario de notificación</param>
    Public Sub MostrarImpresoraNoDisponible(Optional titulo As String = "Impresora")
        Using frm As New FrmNotificacionImpresora(titulo)
            ' ShowDialog blocks until the notice form is closed.
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Evalúa si una excepción proviene de problemas de impresora
    ''' </summary>
    ''' <param name="ex">Excepción a evaluar</param>
    ''' <returns>True si la excepción está relacionada al estado/permisos de impresora</returns>
    Public Function EsExcepcionImpresora(ex As Exception) As Boolean
        If ex Is Nothing Then Return False

        ' Tipos específicos de excepciones de impresión
        If TypeOf ex Is System.Drawing.Printing.InvalidPrinterException Then Return True

        ' Palabras/expresiones comunes en mensajes de impresora fuera de línea o no disponible
        Dim msg = If(ex.Message, "").ToLowerInvariant()
        ' Messages are lowercased first, so any message mentioning "impresora" or "printer" in any
        ' case counts as a printer problem.
        If msg.Contains("impresora") OrElse msg.Contains("printer") Then Return True
        ' Both Spanish fragments must appear for this to match.
        If (msg.Contains("configuración") AndAlso msg.Contains("no es válida")) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Imprime un documento de forma segura con aviso amigable si falta la impresora o hay error de configuración
    ''' </summary>
    ''' <param name="doc">Documento a imprimir</param>
    ''' <param name="printerName">Impresora a utilizar (opcional)</param>
    ''' <param name="contexto">Texto de contexto para el aviso en caso de error (opcional)</param>
    ''' <returns>True si la impresión fue enviada, False si no fue posible</returns>
    Public Function ImprimirDocumentoSeguro(doc As Printing.PrintDocument, Optional printerName As String = "", Optional contexto As String = "documento") As Boolean
        Try
            If doc Is Nothing Then Return False

            ' Validar disponibilidad antes de imprimir (Mono falla al asignar un nombre que no existe)
            If Not EsImpresoraDisponible(If(String.IsNullOrWhiteSpace(printerName), doc.PrinterSettings.PrinterName, printerName)) Then
                MostrarImpresoraNoDisponible(Variables_Generales.Nombre_Empresa)
                Return False
            End If

            ' Configurar impresora si fue especificada
            If Not String.IsNullOrWhiteSpace(printerName) Then
                ' This overwrites the caller's document settings, and the new printer name stays
                ' on doc after the call.
                doc.PrinterSettings.PrinterName = printerName
            End If

            doc.Print()
            ' True means Print returned without an exception. It does not confirm that anything
            ' came out of the printer.
            Return True
        Catch ex As Exception
            ' Printer-related exceptions get the same notice as the pre-check. Any other exception
            ' shows its raw message together with contexto.
            If EsExcepcionImpresora(ex) Then
                MostrarImpresoraNoDisponible(Variables_Generales.Nombre_Empresa)
            Else
                MessageBox.Show($"Error al imprimir {contexto}: {ex.Message}", Variables_Generales.Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' En la impresora, Mono ubica el texto en puntos (1/72") y las figuras en la unidad de la hoja,
    ''' no todo en centésimas de pulgada como .NET (la vista previa sí usa centésimas): cada página
    ''' impresa pasa a puntos, para que texto y figuras vayan juntos, y se escala a centésimas.
    ''' </summary>
    Public Sub AjustarEscalaHoja(sender As Object, e As Printing.PrintPageEventArgs)
        Dim doc = TryCast(sender, Printing.PrintDocument)
        If doc IsNot Nothing AndAlso Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Not doc.PrintController.IsPreview Then
            e.Graphics.PageUnit = GraphicsUnit.Point
            e.Graphics.ScaleTransform(0.72F, 0.72F)
        End If
    End Sub

    ''' <summary>
    ''' El botón Imprimir de la vista previa de Mono (su barra ToolBar) no imprime nada: aquí manda el
    ''' documento a la impresora dada, con el controlador de la impresora: el de la vista previa, que la
    ''' vista deja en el documento, solo vuelve a dibujarla. Después lo repone, para que la vista se redibuje.
    ''' </summary>
    Public Sub ImprimirDesdeVista(vista As PrintPreviewDialog, impresora As String, contexto As String)
        For Each barra In vista.Controls.OfType(Of ToolBar)()
            AddHandler barra.ButtonClick, Sub(s, ev)
                                              If ev.Button IsNot barra.Buttons(0) Then Return
                                              Dim controlador = vista.Document.PrintController
                                              vista.Document.PrintController = New StandardPrintController()
                                              ImprimirDocumentoSeguro(vista.Document, impresora, contexto)
                                              vista.Document.PrintController = controlador
                                          End Sub
        Next
    End Sub

    ''' <summary>
    ''' Inicializa el sistema de impresión
    ''' </summary>
    Public Sub InitializePrinting()
        Try
            ' This must run before ImprimirTexto, ConfigurarImpresoraPorDefecto and
            ' LimpiarRecursos, which all rely on _printDocument.
            _printDocument = New Printing.PrintDocument()
            AddHandler _printDocument.PrintPage, New Printing.PrintPageEventHandler(AddressOf PrintDocument_PrintPage)
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    ''' <summary>
    ''' Imprime un texto con formato
    ''' </summary>
    ''' <param name="content">Contenido a imprimir</param>
    ''' <param name="title">Título del documento</param>
    Public Sub ImprimirTexto(content As String, Optional title As String = "Documento")
        Try
            ' Content and title are held in module fields that the PrintPage handler reads, so
            ' only one text can be pending at a time.
            _printContent = content
            _printTitle = title
            _printLineIndex = 0
            _printDocument.DocumentName = title

            Dim dialog As New PrintDialog()
            dialog.Document = _printDocument

            ' Printing happens only if the user confirms the dialog, and the printer chosen there
            ' is written into the document's settings.
            If dialog.ShowDialog() = DialogResult.OK Then
                _printDocument.Print()
            End If
        Catch ex As Exception
            MessageBox.Show($"Error al imprimir: {ex.Message}", "Error de Impresión",
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Imprime una factura
    ''' </summary>
    ''' <param name="facturaData">Datos de la factura</param>
    Public Sub ImprimirFactura(facturaData As Dictionary(Of String, Object))
        Try
            Dim sb As New System.Text.StringBuilder()

            ' Encabezado
            sb.AppendLine(New String("="c, 40))
            sb.AppendLine("           FACTURA")
            sb.AppendLine(New String("="c, 40))
            sb.AppendLine()

            ' Número y fecha
            If facturaData.ContainsKey("numero") Then
                sb.AppendLine($"Número: {facturaData("numero")}")
            End If
            If facturaData.ContainsKey("fecha") Then
                sb.AppendLine($"Fecha: {facturaData("fecha")}")
            End If
            If facturaData.ContainsKey("cliente") Then
                sb.AppendLine($"Cliente: {facturaData("cliente")}")
            End If

            sb.AppendLine()
            sb.AppendLine(New String("-"c, 40))

            ' Items
            If facturaData.ContainsKey("items") Then
                ' "items" must hold a List(Of Dictionary(Of String, Object)) whose entries have
                ' "descripcion" and "precio". Anything else throws, and the outer Catch reports
                ' it.
                Dim items As List(Of Dictionary(Of String, Object)) = facturaData("items")
                For Each item In items
                    ' The "$" before the brace is a literal dollar sign, so this prints, for
                    ' example, "Pan - $2.50".
                    sb.AppendLine($"{item("descripcion")} - ${item("precio")}")
                Next
            End If

            sb.AppendLine(New String("-"c, 40))

            ' Totales
            If facturaData.ContainsKey("total") Then
                sb.AppendLine($"TOTAL: ${facturaData("total")}")
            End If

            sb.AppendLine()
            sb.AppendLine(New String("="c, 40))
            sb.AppendLine("     ¡Gracias por su compra!")
            sb.AppendLine(New String("="c, 40))

            ImprimirTexto(sb.ToString(), "Factura")
        Catch ex As Exception
            MessageBox.Show($"Error al imprimir factura: {ex.Message}", "Error",
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Imprime un reporte
    ''' </summary>
    ''' <param name="reportData">Datos del reporte</param>
    ''' <param name="reportTitle">Título del reporte</param>
    Public Sub ImprimirReporte(reportData As DataTable, reportTitle As String)
        Try
            Dim sb As New System.Text.StringBuilder()

            sb.AppendLine(New String("="c, 50))
            ' A Nothing reportTitle throws here, and the outer Catch reports it.
            sb.AppendLine($"        {reportTitle.ToUpper()}")
            sb.AppendLine(New String("="c, 50))
            sb.AppendLine()
            sb.AppendLine($"Fecha: {DateTime.Now:dd/MM/yyyy HH:mm}")
            sb.AppendLine()

            ' Encabezados de columnas
            For Each column As DataColumn In reportData.Columns
                ' Each column is left-aligned and padded to 15 characters, but longer values are
                ' not cut. With 4 columns the header is 60 characters wide, wider than the
                ' 50-character rule.
                sb.Append($"{column.ColumnName,-15}")
            Next
            sb.AppendLine()
            sb.AppendLine(New String("-"c, 50))

            ' Contenido
            For Each row As DataRow In reportData.Rows
                For Each column As DataColumn In reportData.Columns
                    sb.Append($"{row(column).ToString(),-15}")
                Next
                sb.AppendLine()
            Next

            sb.AppendLine(New String("-"c, 50))
            sb.AppendLine($"Total de registros: {reportData.Rows.Count}")
            sb.AppendLine(New String("="c, 50))

            ImprimirTexto(sb.ToString(), reportTitle)
        Catch ex As Exception
            MessageBox.Show($"Error al imprimir reporte: {ex.Message}", "Error",
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Configura la impresora por defecto
    ''' </summary>
    ''' <param name="printerName">Nombre de la impresora</param>
    Public Sub ConfigurarImpresoraPorDefecto(printerName As String)
        Try
            If _printDocument IsNot Nothing Then
                ' This only affects the module's document used by ImprimirTexto, and it does
                ' nothing before InitializePrinting. The PrintDialog can still change the printer
                ' afterwards.
                _printDocument.PrinterSettings.PrinterName = printerName
            End If
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene la lista de impresoras disponibles
    ''' </summary>
    ''' <returns>Lista de nombres de impresoras</returns>
    Public Function ObtenerImpresorasDisponibles() As List(Of String)
        Dim impresoras As New List(Of String)

        Try
            ' If enumeration fails, the caller gets an empty or partial list rather than an
            ' exception.
            For Each printer As String In Printing.PrinterSettings.InstalledPrinters
                impresoras.Add(printer)
            Next
        Catch ex As Exception
            ' Silencioso
        End Try

        Return impresoras
    End Function

    ''' <summary>
    ''' Evento Print_PrintPage
    ''' </summary>
    Private Sub PrintDocument_PrintPage(sender As Object, e As Printing.PrintPageEventArgs)
        AjustarEscalaHoja(sender, e)
        Try
            Using font As New Font("Courier New", 10), brush As New SolidBrush(Color.Black)

            Dim lineHeight As Single = font.Height
            Dim yPos As Single = e.MarginBounds.Top
            Dim xPos As Single = e.MarginBounds.Left

            Dim lines As String() = _printContent.Split(Environment.NewLine)

            While _printLineIndex < lines.Length
                If yPos + lineHeight > e.MarginBounds.Bottom Then
                    e.HasMorePages = True
                    Exit Sub
                End If

                e.Graphics.DrawString(lines(_printLineIndex), font, brush, xPos, yPos)
                yPos += lineHeight
                _printLineIndex += 1
            End While

            _printLineIndex = 0
            e.HasMorePages = False
            End Using
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    ''' <summary>
    ''' Exporta datos a archivo de texto
    ''' </summary>
    ''' <param name="content">Contenido</param>
    ''' <param name="filePath">Ruta del archivo</param>
    Public Sub ExportarATexto(content As String, filePath As String)
        Try
            ' An existing file is overwritten. Encoding.UTF8 writes a byte-order mark at the start
            ' of the file.
            IO.File.WriteAllText(filePath, content, System.Text.Encoding.UTF8)
            MessageBox.Show($"Archivo exportado exitosamente: {filePath}", "Exportación",
                         MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show($"Error al exportar archivo: {ex.Message}", "Error",
                         MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Limpia los recursos de impresión
    ''' </summary>
    Public Sub LimpiarRecursos()
        Try
            If _printDocument IsNot Nothing Then
                ' After cleanup, InitializePrinting must run again before the next ImprimirTexto.
                RemoveHandler _printDocument.PrintPage, AddressOf PrintDocument_PrintPage
                _printDocument.Dispose()
                _printDocument = Nothing
            End If
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub
End Module
