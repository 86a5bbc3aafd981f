' Builds an A4 sales invoice as a PDF with iTextSharp, and handles several order-entry events of
' the sales form. GenerarFacturaPDF adds the sections top to bottom: a header table, a client
' table, a product table, a shaded mark with the amount due, and a footer pushed toward the bottom
' of the page. It reads all text from string dictionaries whose keys must match exactly, because
' Dictionary lookups are not affected by Option Compare Text, which only makes = and <> on strings
' case-insensitive. BtnGenerarFactura_Click supplies sample data and colours. The phone handler
' sets the shared Instruccion variable before each query helper call.
Option Compare Text

Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports System.IO

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Renders the whole invoice in one pass, and each doc.Add places its section in reading order,
    ''' so moving a call moves that section on the page. The margins are 50 points left and right
    ''' and 25 top and bottom, which leaves 595 - 100 = 495 points of A4 width for every
    ''' WidthPercentage below.
    ''' </summary>
    Private Sub GenerarFacturaPDF(rutaArchivo As String, datosFactura As Dictionary(Of String, String), productos As List(Of Dictionary(Of String, String)), rutaLogo As String, colorFondoPrimeraFila As BaseColor, colorSegundaFila As BaseColor, colorPrimeraFilaProductos As BaseColor, nombreEmpresa As String, colorTextoAdicional As BaseColor, colorColumnas As BaseColor)
        Dim doc As New Document(PageSize.A4, 50, 50, 25, 25)
        Try
            ' FileMode.Create creates or truncates the file; if the file is held open elsewhere,
            ' this constructor throws and the Catch reports it.
            Dim writer As PdfWriter = PdfWriter.GetInstance(doc, New FileStream(rutaArchivo, FileMode.Create))

            ' The document must be open before any Add call.
            doc.Open()

            ' Salto de línea
            doc.Add(New Paragraph(" "))

            ' Crear tabla para organizar el logo, el encabezado y la casilla superior (3 columnas)
            Dim tableSup As New PdfPTable(3) With {
                .WidthPercentage = 100
            }
            ' Ratios 1:2:1 give the logo and the invoice box about 124 points each, and the
            ' company block about 248.
            tableSup.SetWidths({1, 2, 1})

            ' Añadir el logo en la primera columna
            Dim logoCell As New PdfPCell() With {.Border = 0}
            ' The empty cell is still added when the logo file is absent, so the row keeps its
            ' three cells; a PdfPTable only draws complete rows.
            If File.Exists(rutaLogo) Then
                Dim logo = Image.GetInstance(rutaLogo)
                ' ScaleToFit keeps the aspect ratio within 150 by 150 points.
                logo.ScaleToFit(150, 150)
                logo.Alignment = Element.ALIGN_LEFT
                logoCell.AddElement(logo)
            End If
            tableSup.AddCell(logoCell)

            ' Añadir el nombre de la empresa y otros textos en la segunda columna
            Dim centroCell As New PdfPCell() With {
                .Border = 0,
                .HorizontalAlignment = Element.ALIGN_CENTER
        }

            ' Paragraphs added through AddElement follow their own Alignment rather than the
            ' cell's HorizontalAlignment, so each paragraph sets ALIGN_CENTER itself.
            Dim parEmpresa As New Paragraph(nombreEmpresa, New Font(iTextSharp.text.Font.HELVETICA, 18, iTextSharp.text.Font.BOLD)) With {
                .Alignment = Element.ALIGN_CENTER
        }
            centroCell.AddElement(parEmpresa)

            Dim parAsesoriaEmpresarial As New Paragraph("Asesoría Empresarial", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.NORMAL, colorTextoAdicional)) With {
                .Alignment = Element.ALIGN_CENTER
        }
            centroCell.AddElement(parAsesoriaEmpresarial)

            Dim parDesarrolloSoftware As New Paragraph("Desarrollo de Software", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.NORMAL, colorTextoAdicional)) With {
                .Alignment = Element.ALIGN_CENTER
        }
            centroCell.AddElement(parDesarrolloSoftware)

            Dim parMarketingDigital As New Paragraph("Marketing Digital", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.NORMAL, colorTextoAdicional)) With {
                .Alignment = Element.ALIGN_CENTER
        }
            centroCell.AddElement(parMarketingDigital)

            tableSup.AddCell(centroCell)


            ' Crear la casilla superior derecha (tercera columna)
            Dim casillaSupCell As New PdfPCell() With {.Border = 0}
            ' This nested table takes 80% of its cell, aligned right, and holds the invoice title
            ' and number.
            Dim tableCasillaSup As New PdfPTable(2) With {
                .WidthPercentage = 80,
                .HorizontalAlignment = Element.ALIGN_RIGHT
        }
            tableCasillaSup.SetWidths({1, 1})
            ' Each Fn_CrearCelda result goes through the PdfPCell copy constructor so that Border
            ' can be set on the new cell. Together the three border choices draw only the outer
            ' frame of the box.
            tableCasillaSup.AddCell(New PdfPCell(Fn_CrearCelda("Factura de Venta", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD), 2, 1, colorFondoPrimeraFila, BaseColor.BLACK, 1)) With {.Border = Rectangle.TOP_BORDER + Rectangle.LEFT_BORDER + Rectangle.RIGHT_BORDER})
            tableCasillaSup.AddCell(New PdfPCell(Fn_CrearCelda("N°", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD), 1, 1, BaseColor.WHITE, BaseColor.BLACK, 1)) With {.Border = Rectangle.LEFT_BORDER + Rectangle.BOTTOM_BORDER})
            tableCasillaSup.AddCell(New PdfPCell(Fn_CrearCelda("12345", New Font(iTextSharp.text.Font.HELVETICA, 12), 1, 1, BaseColor.WHITE, BaseColor.BLACK, 1)) With {.Border = Rectangle.RIGHT_BORDER + Rectangle.BOTTOM_BORDER})
            ' Replaces the 1:1 widths with the text lengths of the second row: "N°" has 2
            ' characters and "12345" has 5, giving 2:5, or about 29% and 71%. GetRow(1) exists
            ' only if the title cell fills the whole first row, and both cells must hold their
            ' text in Phrase; otherwise this line throws and the Catch ends generation.
            tableCasillaSup.SetWidths({tableCasillaSup.GetRow(1).GetCells()(0).Phrase.Content.Length, tableCasillaSup.GetRow(1).GetCells()(1).Phrase.Content.Length})
            casillaSupCell.AddElement(tableCasillaSup)

            Dim noResponsableIVA As New Paragraph("No responsable de IVA", New Font(iTextSharp.text.Font.HELVETICA, 9, iTextSharp.text.Font.BOLDITALIC)) With {
                .Alignment = Element.ALIGN_RIGHT
        }
            casillaSupCell.AddElement(noResponsableIVA)
            casillaSupCell.AddElement(New Paragraph(" "))

            Dim tableFecha As New PdfPTable(3) With {
                .WidthPercentage = 80,
                .HorizontalAlignment = Element.ALIGN_RIGHT
        }
            tableFecha.SetWidths({1, 1, 1})

            tableFecha.AddCell(Fn_CrearCelda("Día", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD), 1, 1, BaseColor.WHITE, BaseColor.BLACK, 1))
            tableFecha.AddCell(Fn_CrearCelda("Mes", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD), 1, 1, BaseColor.WHITE, BaseColor.BLACK, 1))
            tableFecha.AddCell(Fn_CrearCelda("Año", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD), 1, 1, BaseColor.WHITE, BaseColor.BLACK, 1))

            ' Border flags add as bit values (TOP 1, BOTTOM 2, LEFT 4, RIGHT 8), so this cell gets
            ' 7, the middle one 3 and the right one 11. The value row is therefore one framed
            ' strip with no inner dividers.
            tableFecha.AddCell(New PdfPCell(Fn_CrearCelda("01", New Font(iTextSharp.text.Font.HELVETICA, 12), 1, 1, colorSegundaFila, BaseColor.BLACK, 1)) With {.Border = Rectangle.TOP_BORDER + Rectangle.BOTTOM_BORDER + Rectangle.LEFT_BORDER, .Padding = 2})
            tableFecha.AddCell(New PdfPCell(Fn_CrearCelda("Ene", New Font(iTextSharp.text.Font.HELVETICA, 12), 1, 1, colorSegundaFila, BaseColor.BLACK, 1)) With {.Border = Rectangle.TOP_BORDER + Rectangle.BOTTOM_BORDER, .Padding = 2})
            tableFecha.AddCell(New PdfPCell(Fn_CrearCelda("2023", New Font(iTextSharp.text.Font.HELVETICA, 12), 1, 1, colorSegundaFila, BaseColor.BLACK, 1)) With {.Border = Rectangle.TOP_BORDER + Rectangle.BOTTOM_BORDER + Rectangle.RIGHT_BORDER, .Padding = 2})

            casillaSupCell.AddElement(tableFecha)
            ' The third cell completes the only row of tableSup, which lets that row render.
            tableSup.AddCell(casillaSupCell)

            ' Añadir la tabla principal (3 columnas) al documento
            doc.Add(tableSup)

            ' Añadir un salto de línea
            doc.Add(New Paragraph(" "))
            doc.Add(New Paragraph(" "))
            doc.Add(New Paragraph(" "))

            '-------------------------------------------------------------------------------------------

            ' Crear tabla para las casillas inferiores sin columnas ni filas adicionales
            Dim tableInferiores As New PdfPTable(4) With {
                .WidthPercentage = 100
            }
            ' Ratios 1:3:1:1 split the 495 points into 82.5, 247.5, 82.5 and 82.5, so the client
            ' name and address get the wide column.
            tableInferiores.SetWidths({1, 3, 1, 1})

            ' Añadir celdas con etiquetas y valores
            tableInferiores.AddCell(New PdfPCell(New Phrase("Cliente", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD, BaseColor.BLACK))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .BackgroundColor = colorColumnas, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5})
            ' datosFactura must hold "Cliente", "CCoNit", "Direccion", "Telefono" and "Total" with
            ' exactly this spelling and case. A missing key throws KeyNotFoundException and skips
            ' the rest of the invoice.
            tableInferiores.AddCell(New PdfPCell(New Phrase(datosFactura("Cliente"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5})
            tableInferiores.AddCell(New PdfPCell(New Phrase("CC o Nit", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD, BaseColor.BLACK))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .BackgroundColor = colorColumnas, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5})
            tableInferiores.AddCell(New PdfPCell(New Phrase(datosFactura("CCoNit"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5})

            ' The first row draws only bottom borders and the second only top borders, so the
            ' single visible line is the edge the two rows share; colorColumnas shades the label
            ' cells.
            tableInferiores.AddCell(New PdfPCell(New Phrase("Dirección", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD, BaseColor.BLACK))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .BackgroundColor = colorColumnas, .Border = Rectangle.TOP_BORDER, .Padding = 5})
            tableInferiores.AddCell(New PdfPCell(New Phrase(datosFactura("Direccion"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .Border = Rectangle.TOP_BORDER, .Padding = 5})
            tableInferiores.AddCell(New PdfPCell(New Phrase("Teléfono", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD, BaseColor.BLACK))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .BackgroundColor = colorColumnas, .Border = Rectangle.TOP_BORDER, .Padding = 5})
            tableInferiores.AddCell(New PdfPCell(New Phrase(datosFactura("Telefono"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_LEFT, .Border = Rectangle.TOP_BORDER, .Padding = 5})

            ' Añadir la tabla inferior al documento
            doc.Add(tableInferiores)

            ' Añadir un salto de línea
            doc.Add(New Paragraph(" "))
            doc.Add(New Paragraph(" "))


            '------------------------------------------------------------------------------------------------------------

            Dim tableProductos As New PdfPTable(4) With {.WidthPercentage = 100}
            ' Ratios 1.5:4:2:2.5 sum to 10, so the columns take 15%, 40%, 20% and 25% of the
            ' width.
            tableProductos.SetWidths({1.5F, 4.0F, 2.0F, 2.5F})

            ' Añadir celdas con los encabezados de las columnas de productos
            tableProductos.AddCell(New PdfPCell(New Phrase("Cantidad", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .BackgroundColor = colorPrimeraFilaProductos, .Border = Rectangle.NO_BORDER, .Padding = 8})
            tableProductos.AddCell(New PdfPCell(New Phrase("Descripción", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .BackgroundColor = colorPrimeraFilaProductos, .Border = Rectangle.NO_BORDER, .Padding = 8})
            tableProductos.AddCell(New PdfPCell(New Phrase("Valor Unidad", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .BackgroundColor = colorPrimeraFilaProductos, .Border = Rectangle.NO_BORDER, .Padding = 8})
            tableProductos.AddCell(New PdfPCell(New Phrase("Total", New Font(iTextSharp.text.Font.HELVETICA, 12, iTextSharp.text.Font.BOLD))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .BackgroundColor = colorPrimeraFilaProductos, .Border = Rectangle.NO_BORDER, .Padding = 8})

            ' Iterar sobre la lista de productos y añadir celdas con los datos de cada producto
            For i As Integer = 0 To productos.Count - 1
                Dim producto = productos(i)
                ' Each product dictionary needs "Cantidad", "Descripción" (with its accent),
                ' "Precio Unitario" and "Total"; the values are printed as given, with no parsing
                ' or arithmetic.
                Dim cantidadCell As New PdfPCell(New Phrase(producto("Cantidad"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5}
                Dim descripcionCell As New PdfPCell(New Phrase(producto("Descripción"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5}
                Dim precioUnitarioCell As New PdfPCell(New Phrase(producto("Precio Unitario"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5}
                Dim totalCell As New PdfPCell(New Phrase(producto("Total"), New Font(iTextSharp.text.Font.HELVETICA, 12))) With {.HorizontalAlignment = Element.ALIGN_CENTER, .Border = Rectangle.BOTTOM_BORDER, .Padding = 5}

                ' Overrides the border set when the cell was created. With three products, rows 0
                ' and 1 get a bottom line and row 2 gets only a top line. With one product, that
                ' single row takes the Else branch and shows just a line under the header.
                If i < productos.Count - 1 Then
                    ' Para todas las filas excepto la última, todas las casillas tienen un borde inferior
                    cantidadCell.Border = Rectangle.BOTTOM_BORDER
                    descripcionCell.Border = Rectangle.BOTTOM_BORDER
                    precioUnitarioCell.Border = Rectangle.BOTTOM_BORDER
                    totalCell.Border = Rectangle.BOTTOM_BORDER
                Else
                    ' Para la última fila, todas las casillas tienen un borde superior
                    cantidadCell.Border = Rectangle.TOP_BORDER
                    descripcionCell.Border = Rectangle.TOP_BORDER
                    precioUnitarioCell.Border = Rectangle.TOP_BORDER
                    totalCell.Border = Rectangle.TOP_BORDER
                End If

                ' Añadir celdas a la fila
                tableProductos.AddCell(cantidadCell)
                tableProductos.AddCell(descripcionCell)
                tableProductos.AddCell(precioUnitarioCell)
                tableProductos.AddCell(totalCell)
            Next

            ' Añadir la tabla de productos al documento
            doc.Add(tableProductos)

            ' Añadir un salto de línea
            doc.Add(New Paragraph(" "))

            '------------------------------------------------------------------------------------------------------------

            Dim tableTotales As New PdfPTable(4) With {.WidthPercentage = 15}
            tableTotales.SetWidths({1, 1, 1, 1})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.BackgroundColor = colorFondoPrimeraFila, .Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.BackgroundColor = colorFondoPrimeraFila, .Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.BackgroundColor = colorFondoPrimeraFila, .Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.Border = Rectangle.NO_BORDER})
            tableTotales.AddCell(New PdfPCell(New Phrase(" ")) With {.BackgroundColor = colorFondoPrimeraFila, .Border = Rectangle.NO_BORDER})

            ' Añadir la tabla de totales al documento
            doc.Add(tableTotales)

            ' The amount due is printed exactly as the "Total" entry holds it, and is not derived
            ' from the product rows.
            Dim fontTotalAPagar As Font = FontFactory.GetFont("Helvetica-Bold", 12)
            Dim totalAPagar As New Paragraph($"Total a Pagar: {datosFactura("Total")}", fontTotalAPagar)
            totalAPagar.Alignment = Element.ALIGN_RIGHT
            doc.Add(totalAPagar)

            doc.Add(New Paragraph(" "))

            ' GetVerticalPosition(True) gives the height of the current line above the page
            ' bottom, in points. Blank lines are added until it is at or below 170, which puts the
            ' footer in the lower part of the page. If the content already ends lower, nothing is
            ' added. Because the loop stops far above the 25-point bottom margin, it never starts
            ' a new page by itself.
            Do While (writer.GetVerticalPosition(True) > 170.0F)
                ' Añadir párrafo en blanco
                doc.Add(New Paragraph(" "))
            Loop

            ' Two equal columns whose cells keep PdfPCell's default border, so each footer block
            ' is boxed.
            Dim footerTable As New PdfPTable(2) With {.WidthPercentage = 100}
            footerTable.SetWidths({1, 1})

            ' Columna izquierda: información de la empresa
            Dim leftCell As New PdfPCell()
            leftCell.AddElement(New Paragraph("Empresa Ejemplo - Carlos Ruiz Mora", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            leftCell.AddElement(New Paragraph("Nit: 900000000-0", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            leftCell.AddElement(New Paragraph("Chigorodó, Colombia", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            leftCell.AddElement(New Paragraph("Calle 1 # 2-34, Barrio Centro", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            leftCell.AddElement(New Paragraph("Teléfono: 3000000000", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            footerTable.AddCell(leftCell)

            ' Columna derecha: información de cuenta de ahorros Bancolombia
            Dim rightCell As New PdfPCell()
            rightCell.AddElement(New Paragraph("Los pagos deben ser realizados a través de transacción bancaria", New Font(iTextSharp.text.Font.HELVETICA, 8))) ' Agregar párrafo aquí
            rightCell.AddElement(New Paragraph("Cuenta de Ahorros Bancolombia: 00000000000", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            rightCell.AddElement(New Paragraph("CC: 1000000000", New Font(iTextSharp.text.Font.HELVETICA, 8)))
            footerTable.AddCell(rightCell)

            doc.Add(footerTable)

            ' Added straight after the footer table, so this line sits below it.
            Dim footerInfo As New Paragraph("Factura generada por Software Empresa Ejemplo", FontFactory.GetFont("Helvetica", 8, iTextSharp.text.Font.ITALIC))
            footerInfo.Alignment = Element.ALIGN_LEFT
            doc.Add(footerInfo)

        Catch ex As Exception
            ' This message is the only error report; generation stops at the step that failed.
            MessageBox.Show("Error al generar el PDF: " & ex.Message)
        Finally
            ' Closing in Finally finishes the PDF with whatever was added before a failure and
            ' releases the output file.
            doc.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Runs on Button1.Click. It fills sample invoice data and colours and writes the result to the
    ''' desktop through GenerarFacturaPDF.
    ''' </summary>
    Private Sub BtnGenerarFactura_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' These keys are the ones GenerarFacturaPDF reads; renaming one on either side throws
        ' KeyNotFoundException when the invoice is rendered.
        Dim datosFactura As New Dictionary(Of String, String) From {
            {"Cliente", "Autoservicio Ejemplo"},
            {"CCoNit", "123456789"},
            {"Direccion", "Calle 123 #45-67"},
            {"Telefono", "987654321"},
            {"Total", "$4,680,000.00"}
        }

        ' The three items become three product rows. Each Total is quantity times unit price, for
        ' example 2 × 1,200,000 = 2,400,000, and 780,000 + 2,400,000 + 1,500,000 = 4,680,000
        ' matches the "Total" entry above.
        Dim productos As New List(Of Dictionary(Of String, String)) From {
            New Dictionary(Of String, String) From {
                {"Cantidad", "1"},
                {"Descripción", "Plan de Marketing Digital C4"},
                {"Precio Unitario", "$780,000.00"},
                {"Total", "$780,000.00"}
            },
            New Dictionary(Of String, String) From {
                {"Cantidad", "2"},
                {"Descripción", "Desarrollo de Software"},
                {"Precio Unitario", "$1,200,000.00"},
                {"Total", "$2,400,000.00"}
            },
            New Dictionary(Of String, String) From {
                {"Cantidad", "3"},
                {"Descripción", "Asesoría Empresarial"},
                {"Precio Unitario", "$500,000.00"},
                {"Total", "$1,500,000.00"}
            }
        }

        ' Definir la ruta del archivo y la ruta del logo
        Dim escritorio As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        ' Each run overwrites a file of the same name on the desktop. The logo is looked for in
        ' the same folder and is left out if it is absent.
        Dim rutaArchivo As String = Path.Combine(escritorio, "Factura Callavia.pdf")
        Dim rutaLogo As String = Path.Combine(escritorio, "Logo Callavia.png")

        ' Definir colores (RGB)
        Dim colorFondoPrimeraFila As New BaseColor(255, 0, 0) ' Fondo para la primera fila de la casilla superior
        ' All five colours are the same pure red (255, 0, 0); each one only affects the area its
        ' comment names.
        Dim colorSegundaFila As New BaseColor(255, 0, 0) ' Fondo para la segunda fila de la casilla superior
        Dim colorPrimeraFilaProductos As New BaseColor(255, 0, 0) ' Fondo para la primera fila de la tabla de productos
        Dim colorColumnas As New BaseColor(255, 0, 0) ' Color de las etiquetas de la tabla de datos del cliente
        Dim colorTextoAdicional As New BaseColor(255, 0, 0) ' Color de los servicios bajo el nombre de la empresa


        ' Definir el nombre de la empresa
        Dim nombreEmpresa As String = "Empresa Ejemplo"

        ' Generar el PDF
        GenerarFacturaPDF(rutaArchivo, datosFactura, productos, rutaLogo, colorFondoPrimeraFila, colorSegundaFila, colorPrimeraFilaProductos, nombreEmpresa, colorTextoAdicional, colorColumnas)

    End Sub

    ''' <summary>
    ''' ShowDialog blocks until FrmSeparar is closed, so LlenarGrid reloads the grid only after
    ''' that.
    ''' </summary>
    Private Sub Separar_Click(sender As Object, e As EventArgs) Handles Separar.Click
        FrmSeparar.ShowDialog()
        LlenarGrid()
    End Sub

    ''' <summary>
    ''' Leaving the notes field, like leaving the address field below, hands that control to
    ''' Actualizar_Mesas.
    ''' </summary>
    Private Sub Anotaciones_Leave(sender As Object, e As EventArgs) Handles Anotaciones.Leave
        Actualizar_Mesas(sender)
    End Sub

    Private Sub Direccion_Leave(sender As Object, e As EventArgs) Handles Direccion.Leave
        Actualizar_Mesas(sender)
    End Sub

    ''' <summary>
    ''' One handler serves all four option buttons. CheckedChanged fires both for the button being
    ''' checked and for the one being unchecked, so Actualizar_Mesas runs on each of those events.
    ''' </summary>
    Private Sub Rdb_LLevar_CheckedChanged(sender As Object, e As EventArgs) Handles Rdb_LLevar.CheckedChanged, Rdb_Mesa.CheckedChanged, Rdb_Domicilio.CheckedChanged, Rdb_Recoger.CheckedChanged
        Actualizar_Mesas(sender)

        ' sender is an Object, so .name and .checked are resolved at run time, and Option Compare
        ' Text makes the name test case-insensitive. Only a checked Rdb_Domicilio disables
        ' Rdb_LLevar and Rdb_Mesa; every other event re-enables them, including the one raised
        ' when Rdb_Domicilio is unchecked.
        If sender.name = "Rdb_Domicilio" And sender.checked = True Then
            Rdb_LLevar.Enabled = False
            Rdb_Mesa.Enabled = False
        Else
            Rdb_LLevar.Enabled = True
            Rdb_Mesa.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' When the phone box loses focus, a 10-character value is looked up in Frecuencia_Clientes to
    ''' prefill the address. A non-empty value of any other length is rejected, and an empty box
    ''' goes straight to Actualizar_Mesas.
    ''' </summary>
    Private Sub Txt_Telefono_Leave(sender As Object, e As EventArgs) Handles Txt_Telefono.Leave
        Dim Telefono As String = Txt_Telefono.Text
        Dim dt_Telefono As New DataTable

        ' Length counts characters, not digits, so any 10-character text reaches the query.
        If Telefono <> "" And Telefono.Length = 10 Then
            ' Instruccion is shared with the query helpers and must be set before each call.
            ' Doubling single quotes keeps the value inside the SQL string literal.
            Instruccion = "SELECT COUNT(Telefono) FROM Frecuencia_Clientes WHERE Telefono = '" & Telefono.Replace("'", "''") & "'"
            ' The address is read only when this check returns 1; any other result leaves
            ' Direccion unchanged.
            If Fun_Verificar_Consulta("Registros") = 1 Then

                Instruccion = "SELECT Direccion FROM Frecuencia_Clientes "
                Instruccion &= " WHERE Telefono = '" & Telefono.Replace("'", "''") & "'"
                dt_Telefono = Fun_Cargar_Datos_Multiples("Registros")
                ' Only the first column of the first row is used, so if several rows come back,
                ' the first address wins.
                If dt_Telefono.Rows.Count > 0 Then
                    Direccion.Text = dt_Telefono.Rows(0).Item(0).ToString
                End If
            End If
        ElseIf Telefono <> "" And Telefono.Length <> 10 Then
            ' Exit Sub skips Actualizar_Mesas, so that update waits until the phone box is valid
            ' or empty, and Focus returns the user to the box.
            MsgBox("Estas ingresando un numero de telefono diferente a 10 digitos, verificalo", vbCritical + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)
            Txt_Telefono.Focus()
            Exit Sub
        End If

        Actualizar_Mesas(sender)
    End Sub

End Class
