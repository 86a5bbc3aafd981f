' Prints three kinds of sales output from this form. The letter-size invoice is built once per
' print job from the form's fields, the Ordenes grid and the Respuesta array, then passed to a
' renderer that draws pages until it reports none left. The kitchen ticket lists grid rows,
' filtered by which order printer is printing. The single-row ticket prints only the selected row.
' Option Compare Text makes string comparisons such as estado = "Activa", Domicilio = "Si" and
' Respuesta(5) = "Adicion" ignore case. Both tickets wrap text at Limite_Impresion characters and
' then pad to a minimum height before a final mark.
Option Compare Text

Imports System.Drawing.Printing

Partial Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Imprime la factura tipo carta en formato carta
    ''' Usa exactamente los datos que ya tienen configurados
    ''' Todas las validaciones y colores vienen del sistema del usuario
    ''' </summary>
    Private Sub ImprimirFacturaCarta(e As PrintPageEventArgs)
        ' _cartaRenderer lives across PrintPage calls of one job. The invoice data is built only
        ' on the first page and reused for later ones. It is cleared once the last page is drawn,
        ' so the next job rebuilds it with current values.
        If _cartaRenderer Is Nothing Then
            ' Crear FacturaDatos con los datos que YA tienen los usuarios
            ' Se respetan las rutas de logo del sistema de configuración
            Dim datos As New FacturaDatos()
            datos.NumeroFactura = ID_Factura.ToString()

            ' A missing table name becomes an empty string rather than Nothing.
            datos.Mesa = If(Nombre_Mesa IsNot Nothing, Nombre_Mesa, "")

            ' Date and time come from the clock at print time, not from the sale record.
            datos.Fecha = DateTime.Now.ToShortDateString()
            datos.Hora = DateTime.Now.ToShortTimeString()

            ' Estado y método de pago vienen de Variables_Generales.Respuesta
            Dim estado As String = If(Respuesta(0) IsNot Nothing, Respuesta(0).ToString(), "Efectivo")
            datos.Estado = estado
            ' A state of "Activa" (any case) or a blank state is shown as "Efectivo". Any other
            ' state doubles as the payment method, so "Credito" gives method "Credito". When
            ' Respuesta(0) is Nothing, estado already defaults to "Efectivo".
            datos.MetodoPago = If(estado = "Activa" OrElse String.IsNullOrWhiteSpace(estado), "Efectivo", estado)

            ' Empresa - se cargan desde variables globales ya configuradas
            datos.NombreEmpresa = Nombre_Empresa.Trim()
            datos.Nit = Nit_Empresa.Trim()
            datos.Telefono = Telefono.Trim()
            datos.Ciudad = Ciudad_Empresa.Trim()
            datos.Direccion = Direccion_Empresa.Trim()

            ' Logo usa la ruta ya configurada
            datos.LogoImage = If(PictureBox1.Image IsNot Nothing, PictureBox1.Image, Nothing)

            ' Cliente desde textboxes - datos ya ingresados por el usuario
            datos.ClienteNombre = If(Txt_Cliente IsNot Nothing, Txt_Cliente.Text.Trim(), "")
            datos.ClienteTelefono = If(Txt_Telefono IsNot Nothing, Txt_Telefono.Text.Trim(), "")
            datos.ClienteDireccion = If(Direccion IsNot Nothing, Direccion.Text.Trim(), "")

            ' Colores del sistema del usuario
            datos.ColorPrimario = Color_Form
            datos.ColorSecundario = Color_Form_Oscuro
            datos.ColorTextoHeader = Color_Label

            ' Items desde el DataGridView
            Dim subtotal As Decimal = 0
            ' Rows whose Producto cell is Nothing are skipped, such as an empty new row. Cantidad,
            ' Precio and Total cells that are Nothing become 0 before conversion.
            For Each row As DataGridViewRow In Ordenes.Rows
                If row.Cells("Producto").Value IsNot Nothing Then
                    Dim item As New ItemFactura()
                    item.Producto = row.Cells("Producto").Value.ToString()
                    item.Cantidad = CDec(If(row.Cells("Cantidad").Value, 0))
                    item.PrecioUnitario = CDec(If(row.Cells("Precio").Value, 0))
                    item.Total = CDec(If(row.Cells("Total").Value, 0))
                    ' ToLower makes the check ignore case, so "Descuento 10%" and "DESCUENTO" both
                    ' mark the item as a discount.
                    item.EsDescuento = item.Producto.ToLower().Contains("descuento")
                    datos.Items.Add(item)
                    ' The subtotal adds each included row's Total as stored in the grid, discount
                    ' rows included. datos.Total is taken separately from Total_Factura, so the
                    ' two are never reconciled here.
                    subtotal += item.Total
                End If
            Next
            datos.Subtotal = subtotal

            ' Propina, pago y cambio
            Dim pago As Decimal = 0
            Dim cambio As Decimal = 0
            ' The "$" and "," signs are stripped before parsing, so "$12,500" reads as 12500.
            ' Respuesta(2) gives the amount paid and Respuesta(3) the change. Text that still
            ' fails to parse leaves the value at 0.
            Decimal.TryParse((If(Respuesta(2), "0")).ToString().Replace("$", "").Replace(",", ""), pago)
            Decimal.TryParse((If(Respuesta(3), "0")).ToString().Replace("$", "").Replace(",", ""), cambio)

            datos.Efectivo = pago
            datos.Cambio = cambio
            datos.Propina = CDec(Total_Propina)
            datos.Total = CDec(Total_Factura)

            ' Estado y tipo de servicio
            If datos.Estado = "Credito" Then
                datos.TextoAdicional = "Pagado a credito"
            End If
            ' This check runs after the credit one, so a delivery sale on credit shows "DOMICILIO"
            ' instead of "Pagado a credito".
            If Domicilio = "Si" Then
                datos.TextoAdicional = "DOMICILIO"
            End If

            _cartaRenderer = New CartaFacturaRenderer(datos)
        End If

        ' Dibujar la página usando el renderer
        _cartaRenderer.PrintPage(Nothing, e)

        ' The renderer sets HasMorePages. Resetting only after the last page keeps a multi-page
        ' invoice from being rebuilt halfway through.
        If Not e.HasMorePages Then
            _cartaRenderer = Nothing
        End If
    End Sub

    ' El papel Carta va antes de la primera página: Mono hace la hoja con el papel del documento al empezar.
    Private Sub HojaImpresion_BeginPrint(sender As Object, e As PrintEventArgs) Handles HojaImpresion.BeginPrint
        ' Only the "Carta" format (any case) changes the paper. Other formats keep whatever paper
        ' size the document already has. PaperSize takes hundredths of an inch.
        If Formato_Impresion = "Carta" Then HojaImpresion.DefaultPageSettings.PaperSize = New Printing.PaperSize("Letter", 850, 1100) ' 8.5 x 11 pulgadas
    End Sub

    ''' <summary>
    ''' Prints the order ticket for every grid row meant for this printer, from top to bottom, with
    ''' posY advancing after each drawn line.
    ''' </summary>
    Private Sub HojaImpresion2_PrintPage(sender As Object, e As PrintPageEventArgs) Handles HojaImpresion2.PrintPage
        AjustarEscalaHoja(sender, e)
        Try
            Dim cantidad As Double
            Dim producto, hora As String
            Dim filas As Integer = Ordenes.RowCount
            Dim fila As Integer
            Dim fuente As New Font("Arial", 15, FontStyle.Bold)
            Dim posY As Integer = 0
            Dim palabras As Array = Nothing
            Dim linea, lineaPrueba As String
            ' Mid is 1-based and takes two characters from the fifth on, so "Mesa12" gives 12 and
            ' "Mesa 3" gives 3. A name without a number there throws, and the outer Catch then
            ' shows the error instead of the ticket.
            Dim numeroMesa As Integer = CInt(Mid(Nombre_Mesa, 5, 2))
            Dim fecha As String = DateTime.Now.ToShortDateString()
            Dim ancho As Integer = 0
            Dim formato As New StringFormat()
            formato.Alignment = StringAlignment.Center
            formato.LineAlignment = StringAlignment.Center
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            formato.FormatFlags = StringFormatFlags.NoClip
            ' ancho is the width of the rectangle the centred labels are drawn in: 180 when
            ' Limite_Impresion_2 is 21, otherwise 275.
            If Limite_Impresion_2 = 21 Then
                ancho = 180
            Else
                ancho = 275
            End If

            Dim impresora As String = ""
            ' If the printer name can't be read, it stays empty, no destination matches below, and
            ' the ticket prints unfiltered.
            Try
                impresora = CType(sender, PrintDocument).PrinterSettings.PrinterName
            Catch exImpresora As Exception
                impresora = ""
            End Try

            Dim destino As String = ""
            ' The empty-name checks stop an unset order printer from matching an empty printer
            ' name. Only "Orden" and "Orden 2" enable filtering by product.
            If impresora = Impresora_Orden AndAlso Impresora_Orden <> "" Then
                destino = "Orden"
            ElseIf impresora = Impresora_Orden_2 AndAlso Impresora_Orden_2 <> "" Then
                destino = "Orden 2"
            End If

            posY = posY + 30
            fuente = New Font("Arial", 12, FontStyle.Bold)
            If Modo_App = 4 Then
                e.Graphics.DrawString("Mesero: " & Cmb_Tecnico.Text, fuente, Brushes.Black, 10, posY)
            Else
                e.Graphics.DrawString("Orden Mesa: " & numeroMesa, fuente, Brushes.Black, 10, posY)
            End If
            posY = posY + 18
            fuente = New Font("Arial", 12, FontStyle.Regular)
            e.Graphics.DrawString(DateTime.Now.ToShortTimeString() & " - " & fecha, fuente, Brushes.Black, 10, posY)
            posY = posY + 30

            For fila = 0 To filas - 1
                producto = CStr(Ordenes.Rows(fila).Cells("Producto").Value)
                cantidad = CDbl(Ordenes.Rows(fila).Cells("Cantidad").Value)
                If IsDBNull(Ordenes.Rows(fila).Cells("Hora").Value) Then
                    hora = ""
                Else
                    hora = CStr(Ordenes.Rows(fila).Cells("Hora").Value)
                End If

                ' A row counts as already printed if it has a Hora value or, failing that, an
                ' Estado of "Impresa".
                Dim yaImpresa As Boolean = hora <> ""
                If Not yaImpresa Then
                    ' A grid without an Estado column, or a Nothing Estado value, throws here.
                    ' Swallowing the error leaves the row treated as not yet printed.
                    Try
                        If Not IsDBNull(Ordenes.Rows(fila).Cells("Estado").Value) AndAlso Ordenes.Rows(fila).Cells("Estado").Value.ToString() = "Impresa" Then
                            yaImpresa = True
                        End If
                    Catch exEstado As Exception
                    End Try
                End If

                ' In an addition, already-printed rows skip the destination filter. They then
                ' appear, struck out, on every order printer for context.
                Dim filtrar As Boolean = destino <> ""
                If Respuesta(5) = "Adicion" Then
                    If yaImpresa Then
                        filtrar = False
                    End If
                End If

                ' A row prints when there is no filtering or when ObtenerImpresoraProducto returns
                ' this printer's destination for the product.
                If Not filtrar OrElse ObtenerImpresoraProducto(producto) = destino Then
                    If Respuesta(5) = "Adicion" Then
                        If yaImpresa Then
                            fuente = New Font("Arial", 12, FontStyle.Strikeout)
                        Else
                            fuente = New Font("Arial", 12, FontStyle.Regular)
                        End If
                    Else
                        fuente = New Font("Arial", 12, FontStyle.Regular)
                    End If

                    ' For cantidad 2 and producto "Sopa" the line is "-2 Sopa".
                    linea = "-" & cantidad & " " & producto
                    If linea.Length > Limite_Impresion Then
                        palabras = linea.Split(" "c)
                        linea = ""
                        lineaPrueba = ""
                        ' The line is built word by word, flushing it when adding the next word
                        ' would pass the limit. With a limit of 10, "-2 Arroz con pollo" prints
                        ' "-2 Arroz" and then "con pollo". The last word is always printed,
                        ' because after a flush lineaPrueba is empty and so passes the final
                        ' check. A single word longer than the limit is drawn unbroken.
                        For palabra As Integer = 0 To UBound(palabras) - 1
                            linea = linea + (" " & palabras(palabra))
                            lineaPrueba = linea & " " & palabras(palabra + 1).ToString()
                            If lineaPrueba.Length > Limite_Impresion Then
                                e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                                posY = posY + 20
                                linea = ""
                                lineaPrueba = ""
                            End If
                            If palabra = UBound(palabras) - 1 And lineaPrueba.Length <= Limite_Impresion Then
                                linea = linea + (" " & palabras(palabra + 1))
                                e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                                posY = posY + 20
                                linea = ""
                            End If
                        Next
                    Else
                        e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                        posY = posY + 20
                    End If
                End If
            Next

            ' Long notes are wrapped at nine characters more than item lines, using this 10-point
            ' font. Notes that fit are drawn at 12 points instead.
            fuente = New Font("Arial", 10, FontStyle.Regular)
            If Anotaciones.Text <> "" Then
                posY = posY + 20
                ' Notes are printed in lower case.
                linea = LCase(Anotaciones.Text)
                If linea.Length > Limite_Impresion + 9 Then
                    palabras = linea.Split(" "c)
                    linea = ""
                    lineaPrueba = ""
                    For palabra As Integer = 0 To UBound(palabras) - 1
                        linea = linea + (" " & palabras(palabra))
                        lineaPrueba = linea & " " & palabras(palabra + 1).ToString()
                        If lineaPrueba.Length > Limite_Impresion + 9 Then
                            e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                            posY = posY + 20
                            linea = ""
                            lineaPrueba = ""
                        End If
                        If palabra = UBound(palabras) - 1 And lineaPrueba.Length <= Limite_Impresion + 9 Then
                            linea = linea + (" " & palabras(palabra + 1))
                            e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                            posY = posY + 20
                            linea = ""
                        End If
                    Next
                Else
                    fuente = New Font("Arial", 12, FontStyle.Regular)
                    e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                    posY = posY + 20
                End If
            End If

            If Modo_App = 0 Then
                ' Takeaway, pickup and delivery all print "LLEVAR". These labels, and "ADICION",
                ' appear only when Modo_App is 0.
                If Rdb_LLevar.Checked Or Rdb_Recoger.Checked Or Rdb_Domicilio.Checked Then
                    posY = posY + 20
                    fuente = New Font("Arial", 16, FontStyle.Bold)
                    e.Graphics.DrawString("LLEVAR", fuente, Brushes.Black, New RectangleF(0, posY, ancho, fuente.Height), formato)
                    posY = posY + 20
                ElseIf Rdb_Mesa.Checked Then
                    posY = posY + 20
                    fuente = New Font("Arial", 16, FontStyle.Bold)
                    e.Graphics.DrawString("MESA", fuente, Brushes.Black, New RectangleF(0, posY, ancho, fuente.Height), formato)
                    posY = posY + 20
                End If
                If Respuesta(5) = "Adicion" Then
                    posY = posY + 20
                    fuente = New Font("Arial", 16, FontStyle.Bold)
                    e.Graphics.DrawString("ADICION", fuente, Brushes.Black, New RectangleF(0, posY, ancho, fuente.Height), formato)
                    posY = posY + 20
                End If
            End If

            ' The ticket is padded to at least 180 before the final mark. Fun_Extender_Factura's
            ' result is then added as extra feed.
            If posY < 180 Then
                posY = 180
            Else
                posY = posY + 10
            End If
            posY = posY + Funciones.Fun_Extender_Factura()
            fuente = New Font("Arial", 8, FontStyle.Regular)
            e.Graphics.DrawString("_", fuente, Brushes.Black, 8, posY)
            ' The ticket is always a single page. Rows that don't fit are not carried over.
            e.HasMorePages = False
        Catch ex As Exception
            ' Any error stops drawing and shows the message, with the company name as the caption.
            MessageBox.Show("ERROR: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Prints a ticket for only the row selected in the grid, with no destination filter, no
    ''' service labels and no extra feed from Fun_Extender_Factura. With no current row, CurrentRow
    ''' is Nothing and the Catch shows the error.
    ''' </summary>
    Private Sub Hoja_Impresion3_PrintPage(sender As Object, e As PrintPageEventArgs) Handles HojaImpresion3.PrintPage
        AjustarEscalaHoja(sender, e)
        Try
            Dim filas As Integer = Ordenes.RowCount
            Dim cantidad As Double
            Dim producto As String
            Dim fuente As New Font("Arial", 15, FontStyle.Bold)
            Dim posY As Integer = 0
            Dim palabras As Array = Nothing
            Dim linea, lineaPrueba As String
            Dim numeroMesa As Integer = CInt(Mid(Nombre_Mesa, 5, 2))

            posY = posY + 30
            fuente = New Font("Arial", 12, FontStyle.Bold)
            If Modo_App = 4 Then
                e.Graphics.DrawString("Mesero: " & Cmb_Tecnico.Text, fuente, Brushes.Black, 10, posY)
            Else
                e.Graphics.DrawString("Orden Mesa: " & numeroMesa, fuente, Brushes.Black, 10, posY)
            End If
            posY = posY + 18
            fuente = New Font("Arial", 12, FontStyle.Regular)
            ' This ticket shows only the time, without the date.
            e.Graphics.DrawString(DateTime.Now.ToShortTimeString(), fuente, Brushes.Black, 10, posY)
            posY = posY + 30

            ' The row is read through CurrentRow.Index. The same single-row wrapping as the order
            ' ticket follows.
            producto = CStr(Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Producto").Value)
            cantidad = CDbl(Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Cantidad").Value)
            linea = "-" & cantidad & " " & producto
            If linea.Length > Limite_Impresion Then
                palabras = linea.Split(" "c)
                linea = ""
                lineaPrueba = ""
                For palabra As Integer = 0 To UBound(palabras) - 1
                    linea = linea + (" " & palabras(palabra))
                    lineaPrueba = linea & " " & palabras(palabra + 1).ToString()
                    If lineaPrueba.Length > Limite_Impresion Then
                        e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                        posY = posY + 20
                        linea = ""
                        lineaPrueba = ""
                    End If
                    If palabra = UBound(palabras) - 1 And lineaPrueba.Length <= Limite_Impresion Then
                        linea = linea + (" " & palabras(palabra + 1))
                        e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                        posY = posY + 20
                        linea = ""
                    End If
                Next
            Else
                e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                posY = posY + 20
            End If

            fuente = New Font("Arial", 10, FontStyle.Regular)
            If Anotaciones.Text <> "" Then
                posY = posY + 20
                linea = LCase(Anotaciones.Text)
                If linea.Length > Limite_Impresion + 9 Then
                    palabras = linea.Split(" "c)
                    linea = ""
                    lineaPrueba = ""
                    For palabra As Integer = 0 To UBound(palabras) - 1
                        linea = linea + (" " & palabras(palabra))
                        lineaPrueba = linea & " " & palabras(palabra + 1).ToString()
                        If lineaPrueba.Length > Limite_Impresion + 9 Then
                            e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                            posY = posY + 20
                            linea = ""
                            lineaPrueba = ""
                        End If
                        If palabra = UBound(palabras) - 1 And lineaPrueba.Length <= Limite_Impresion + 9 Then
                            linea = linea + (" " & palabras(palabra + 1))
                            e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                            posY = posY + 20
                            linea = ""
                        End If
                    Next
                Else
                    fuente = New Font("Arial", 12, FontStyle.Regular)
                    e.Graphics.DrawString(linea.Trim(), fuente, Brushes.Black, 1, posY)
                    posY = posY + 20
                End If
            End If

            If posY < 180 Then
                posY = 180
            Else
                posY = posY + 10
            End If
            fuente = New Font("Arial", 8, FontStyle.Regular)
            e.Graphics.DrawString("_", fuente, Brushes.Black, 8, posY)
            e.HasMorePages = False
        Catch ex As Exception
            MessageBox.Show("ERROR: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub Adicion_Orden_Click(sender As Object, e As EventArgs) Handles Adicion_Orden.Click
        ' The flag is set before Solo_Orden's click runs, so the ticket handlers that read
        ' Respuesta(5) see an addition. It is not reset here.
        Respuesta(5) = "Adicion"
        Solo_Orden.PerformClick()
    End Sub

End Class
