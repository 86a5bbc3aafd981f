' Draws an invoice onto printed pages, one page per call of PrintPage, whose signature matches the
' PrintDocument.PrintPage event handler. Each page is stacked from top to bottom: a gradient
' header with the logo and issuer data, a three-column banner, the customer box on the first page
' only, the table header, as many item rows as fit, and a footer. The totals box is added only
' after every item has been drawn. The field _itemIndex is the state shared across calls:
' DibujarItems advances it row by row, and PrintPage reads it to decide whether the client box
' appears and whether HasMorePages is set. The height kept free for totals comes from AltoTotales,
' which applies the same hide-zero-amount rule as DibujarTotales, so the reserved space and the
' drawn rows agree.
Option Compare Text
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Text

''' <summary>
''' Renderiza una factura en papel Carta.
''' Diseño moderno y fiel a la identidad visual del POS:
'''   - Degradado del color primario al secundario en el header
'''   - Tabla con columnas calibradas al 100%
'''   - Soporte multipágina automático
'''   - Logo y colores cargados desde los datos de la factura
''' </summary>
Public Class CartaFacturaRenderer

    ' ── Márgenes y medidas base (en puntos 72/pulgada) ──────────
    Private Const MARGEN_H As Integer = 40
    ''' <summary>
    ''' MARGEN_V is both the top offset where drawing starts and the gap kept below the footer, so
    ''' the footer line sits at the page height minus MARGEN_V minus ALTO_FOOTER.
    ''' </summary>
    Private Const MARGEN_V As Integer = 30
    ''' <summary>
    ''' The header always advances the cursor by this height plus 6, however many issuer lines are
    ''' drawn inside it.
    ''' </summary>
    Private Const ALTO_HEADER As Integer = 110   ' header con info dentro del gradiente
    ''' <summary>
    ''' The banner advances the cursor by this height plus 8; its labels sit at offset 4 and its
    ''' values at offset ALTO_FILA from its top.
    ''' </summary>
    Private Const ALTO_BANNER As Integer = 44    ' nro factura / fecha / total
    ''' <summary>
    ''' The client box keeps this fixed height even when only some of its rows appear, and the
    ''' cursor moves by this height plus 6.
    ''' </summary>
    Private Const ALTO_CLIENTE As Integer = 68  ' cliente
    Private Const ALTO_COL_HEADER As Integer = 22     ' fila "Cant  Descripción  P.Unit  Total"
    ''' <summary>
    ''' ALTO_FILA sets the height of each item row and of each row inside the totals box, feeds
    ''' AltoTotales, and is also the vertical offset of the banner values.
    ''' </summary>
    Private Const ALTO_FILA As Integer = 18     ' alto de cada fila de item
    ''' <summary>
    ''' Space kept at the bottom of every page for the footer line, the message row at +6 and the
    ''' signature row at +26, each 18 high.
    ''' </summary>
    Private Const ALTO_FOOTER As Integer = 50
    ''' <summary>
    ''' Minimum height of the totals box; AltoTotales goes past it only with three or more visible
    ''' rows (6 + 3×18 + 4 + 18 + 8 + 6 = 96).
    ''' </summary>
    Private Const ALTO_TOTALES As Integer = 90

    ' Los StringFormat van con NoClip: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.

    ' Anchos relativos de columna (deben sumar 1.0)
    ' CANT=7% | DESCRIPCION=55% | P.UNIT=19% | TOTAL=19%
    Private ReadOnly _colWidths As Single() = {0.07F, 0.55F, 0.19F, 0.19F}

    ''' <summary>
    ''' Invoice data read by every section; it is set in the constructor and is not reassigned
    ''' anywhere else.
    ''' </summary>
    Private _datos As FacturaDatos
    ''' <summary>
    ''' Index of the next item to draw; it persists between PrintPage calls so each page resumes
    ''' where the previous one stopped, and PrintPage treats the value zero as the first page.
    ''' </summary>
    Private _itemIndex As Integer = 0   ' páginas multi: ítem donde continúa

    ' Fuentes
    Private _fntTitulo As Font    ' nombre empresa (bold grande)
    Private _fntSubtitulo As Font ' datos empresa (regular pequeño)
    Private _fntNormal As Font    ' texto normal
    Private _fntPequena As Font   ' texto muy pequeño
    Private _fntBold As Font   ' texto en negrita
    Private _fntBoldSm As Font   ' texto en negrita pequeño

    Public Sub New(datos As FacturaDatos)
        _datos = datos
        _itemIndex = 0

        ' All fonts use GraphicsUnit.Point, so their sizes do not depend on the Graphics page
        ' unit; they live as long as the renderer and are shared by every page.
        _fntTitulo = New Font("Segoe UI", 13, FontStyle.Bold, GraphicsUnit.Point)
        _fntSubtitulo = New Font("Segoe UI", 8, FontStyle.Regular, GraphicsUnit.Point)
        _fntNormal = New Font("Segoe UI", 8, FontStyle.Regular, GraphicsUnit.Point)
        _fntPequena = New Font("Segoe UI", 7, FontStyle.Regular, GraphicsUnit.Point)
        _fntBold = New Font("Segoe UI", 9, FontStyle.Bold, GraphicsUnit.Point)
        _fntBoldSm = New Font("Segoe UI", 8, FontStyle.Bold, GraphicsUnit.Point)
    End Sub

#Region "Manejador de pintado de página"

    ''' <summary>
    ''' Renders a single page: the fixed sections come first, then the window of items, then either
    ''' totals plus footer or the footer alone, and HasMorePages tells the print engine whether to
    ''' call again.
    ''' </summary>
    Public Sub PrintPage(sender As Object, e As PrintPageEventArgs)
        AjustarEscalaHoja(sender, e)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        ' Layout uses the full page bounds rather than the printer's margin bounds; the class
        ' constants supply the margins.
        Dim pageW As Integer = e.PageBounds.Width
        Dim pageH As Integer = e.PageBounds.Height
        Dim x As Integer = MARGEN_H
        Dim w As Integer = pageW - (MARGEN_H * 2)
        ' footerY is the same on every page, so the footer stays at the bottom however many rows
        ' were drawn above it.
        Dim footerY As Integer = pageH - MARGEN_V - ALTO_FOOTER

        Dim y As Integer = MARGEN_V

        ' ── 1. Encabezado con degradado ──────────────────────────
        Dim cPrim As Color = _datos.ColorPrimario
        Dim cSec As Color = _datos.ColorSecundario
        Dim cTxt As Color = _datos.ColorTextoHeader

        ' Each section method returns the y just below itself, so the order of these calls is the
        ' vertical order on the page.
        y = DibujarHeader(g, x, y, w, cPrim, cSec, cTxt)

        ' ── 2. Banner nro / fecha / total ────────────────────────
        y = DibujarBanner(g, x, y, w, cSec, cTxt)

        ' ── 3. Cliente (recuadro suave, solo si aplica) ───────
        If _itemIndex = 0 AndAlso TieneDatosCliente() Then
            ' Runs only on the first page (_itemIndex still 0) and only if some client field is
            ' filled; later pages start the table right under the banner and gain ALTO_CLIENTE + 6
            ' of item space.
            y = DibujarClienteBox(g, x, y, w, cPrim)
        End If

        ' ── 4. Cabecera de tabla ─────────────────────────────────
        y = DibujarCabeceraTabla(g, x, y, w, cPrim, cTxt)

        ' ── 5. Ítems (ventana en página actual) ──────────────────
        Dim altoCuerpoDisponible As Integer = (pageH - y - MARGEN_V - ALTO_FOOTER) -
                                          AltoTotales()

        ' altoCuerpoDisponible reserves the footer and the totals on every page, not only the
        ' last. Example with a page height of 1100 and a client box: y goes 30→146→198→272→294, so
        ' 1100−294−30−50 = 726; with two nonzero amounts AltoTotales is 96, leaving 630, which
        ' holds 35 rows of 18.
        y = DibujarItems(g, x, y, w, altoCuerpoDisponible)

        ' ── 6. Totales (solo en última página) ───────────────────
        If _itemIndex >= _datos.Items.Count Then
            ' Última página: mostrar totales
            y = DibujarTotales(g, x, y, w, cPrim, cSec)

            ' ── 7. Footer ────────────────────────────────────────────
            DibujarFooter(g, x, footerY, w, cPrim)

            ' Reached once DibujarItems has consumed the last item; the totals are drawn right
            ' below the final row, not anchored to the footer.
            e.HasMorePages = False
        Else
            ' Intermediate pages still get the footer; the totals area below the rows stays blank
            ' because the item loop stopped at the reserved height.
            DibujarFooter(g, x, footerY, w, cPrim)

            ' Quedan ítems: continuar en siguiente página
            e.HasMorePages = True
        End If
    End Sub

#End Region

#Region "Secciones"

    ''' <summary>
    ''' Fills a left-to-right gradient (angle 0, primary to secondary) across the header, puts the
    ''' logo or a placeholder in the left quarter, and right-aligns the issuer lines in the rest;
    ''' the returned y does not depend on how many lines were drawn.
    ''' </summary>
    Private Function DibujarHeader(g As Graphics, x As Integer, y As Integer, w As Integer,
                                   cPrim As Color, cSec As Color, cTxt As Color) As Integer
        ' Fondo degradado
        Dim rect As New Rectangle(x, y, w, ALTO_HEADER)
        Using grad As New LinearGradientBrush(rect, cPrim, cSec, 0.0F)
            g.FillRectangle(grad, rect)
        End Using

        ' Ancho respectivo para logo
        Dim anchoLogoZone As Integer = CInt(w * 0.25)

        ' ── Logo: bloque a la izquierda ───────────────────────────
        Dim logoRect As New Rectangle(x + 10, y + 8, anchoLogoZone - 15, ALTO_HEADER - 16)

        ' Example: with w = 700 the logo zone is 175 wide and logoRect is 160 × 94 at (x+10, y+8);
        ' DrawImage stretches the image to that rectangle without keeping its aspect ratio.
        If _datos.LogoImage IsNot Nothing Then
            ' Superficie blanca redondeada detrás del logo
            Dim casingOffset As Integer = 6
            ' The white backing extends 6 beyond logoRect on each side, 172 × 106 in the example,
            ' spanning y+2 to y+108, still inside the 110-high header.
            Dim sombraRect As New Rectangle(logoRect.X - casingOffset, logoRect.Y - casingOffset, logoRect.Width + casingOffset * 2, logoRect.Height + casingOffset * 2)

            Using shadowPath As New GraphicsPath()
                Dim radius As Integer = 8
                ' Four 90° arcs of radius 8 go clockwise from the top-left corner, and CloseFigure
                ' joins them into a rounded rectangle.
                shadowPath.AddArc(sombraRect.X, sombraRect.Y, radius * 2, radius * 2, 180, 90)
                shadowPath.AddArc(sombraRect.Right - radius * 2, sombraRect.Y, radius * 2, radius * 2, 270, 90)
                shadowPath.AddArc(sombraRect.Right - radius * 2, sombraRect.Bottom - radius * 2, radius * 2, radius * 2, 0, 90)
                shadowPath.AddArc(sombraRect.X, sombraRect.Bottom - radius * 2, radius * 2, radius * 2, 90, 90)
                shadowPath.CloseFigure()
                Using shadowBrush As New SolidBrush(Color.White)
                    g.FillPath(shadowBrush, shadowPath)
                End Using
            End Using

            g.DrawImage(_datos.LogoImage, logoRect)
        Else
            ' Sin logo: recuadro suave semi-transparente con el texto "LOGO"
            Using rectBrush As New SolidBrush(Color.FromArgb(60, 255, 255, 255))
                ' The semi-transparent white lets the gradient show through the placeholder box.
                g.FillRectangle(rectBrush, logoRect)
            End Using
            Using borderTextBr As New SolidBrush(Color.FromArgb(180, 255, 255, 255))
                Dim sf As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString("LOGO", _fntBold, borderTextBr, logoRect, sf)
            End Using
        End If

        ' ── Textos: Empresa a la derecha basada en el área Restante ─────────────────────
        Dim textoX As Integer = x + anchoLogoZone + 10
        ' The text area starts 10 to the right of the logo zone and ends 10 before the header's
        ' right edge.
        Dim textoW As Integer = w - anchoLogoZone - 20
        Dim textoY As Integer = y + 12

        Using brush As New SolidBrush(cTxt)
            Dim sfDer As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far}
            Dim sfIzq As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Near}
            Dim zoneTxt As New RectangleF(textoX, textoY, textoW, ALTO_HEADER - 16)

            ' Nombre empresa
            Dim sz = g.MeasureString(_datos.NombreEmpresa, _fntTitulo)
            ' The measured height of the name sets both its drawing rectangle and where the NIT
            ' line starts.
            g.DrawString(_datos.NombreEmpresa, _fntTitulo, brush, New RectangleF(textoX, textoY, textoW, sz.Height), sfDer)
            textoY += CInt(sz.Height) + 4

            ' NIT 
            DibujarPrefijoValorDerecha(g, "NIT:", _datos.Nit, brush, textoX, textoW, textoY)

            ' Telefono 
            DibujarPrefijoValorDerecha(g, "Tel:", _datos.Telefono, brush, textoX, textoW, textoY)

            ' Blank address or city lines are skipped without advancing textoY, as the helper does
            ' for NIT and phone, so no gaps appear.
            If Not String.IsNullOrWhiteSpace(_datos.Direccion) Then
                g.DrawString(_datos.Direccion.Trim(), _fntSubtitulo, brush, New RectangleF(textoX, textoY, textoW, _fntSubtitulo.Height + 4), sfDer)
                ' textoY advances by the font's line height on this Graphics plus 2, not by the
                ' height of the rectangle used to draw.
                textoY += CInt(_fntSubtitulo.GetHeight(g)) + 2
            End If

            ' Ciudad
            If Not String.IsNullOrWhiteSpace(_datos.Ciudad) Then
                g.DrawString(_datos.Ciudad.Trim(), _fntSubtitulo, brush, New RectangleF(textoX, textoY, textoW, _fntSubtitulo.Height + 4), sfDer)
                textoY += CInt(_fntSubtitulo.GetHeight(g)) + 2
            End If
        End Using

        Return y + ALTO_HEADER + 6
    End Function

    Private Function DibujarBanner(g As Graphics, x As Integer, y As Integer, w As Integer,
                               cSec As Color, cTxt As Color) As Integer
        Dim rect As New Rectangle(x, y, w, ALTO_BANNER)

        ' Fondo sólido
        Using brush As New SolidBrush(cSec)
            g.FillRectangle(brush, rect)
        End Using

        ' Integer division gives three equal columns; with w = 700 each is 233 wide and starts at
        ' x, x+233 and x+466, leaving 1 unit unused at the right.
        Dim divisor As Integer = w \ 3
        Dim sfCentro As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Center,
                                                 .LineAlignment = StringAlignment.Near}

        Using brushTxt As New SolidBrush(cTxt)
            Dim etiquetas() As String = {"N° FACTURA", "FECHA", "TOTAL A PAGAR"}
            Dim valores() As String = {
            _datos.NumeroFactura,
            _datos.Fecha,
            Format(_datos.Total, "$#,##0")
        }

            For col As Integer = 0 To 2
                Dim cx As Integer = x + divisor * col
                Dim labelRect As New RectangleF(cx, y + 5, divisor, 39)

                ' Separador vertical entre columnas (excepto la primera)
                If col > 0 Then
                    ' Separators sit on the left edge of the second and third columns, inset 4
                    ' from the banner's top and bottom.
                    Using pen As New Pen(Color.FromArgb(80, 255, 255, 255), 1.0F)
                        g.DrawLine(pen, cx, y + 4, cx, y + ALTO_BANNER - 4)
                    End Using
                End If

                ' Etiqueta superior (pequeña, semi-transparente)
                Using brushEtiq As New SolidBrush(Color.FromArgb(180, 255, 255, 255))
                    ' Labels go at y+4 and values at y+ALTO_FILA, so both rows fit inside the
                    ' 44-high banner.
                    g.DrawString(etiquetas(col), _fntPequena, brushEtiq,
                             New RectangleF(cx, y + 4, divisor, 14), sfCentro)
                End Using

                ' Valor (bold)
                g.DrawString(valores(col), _fntBold, brushTxt,
                         New RectangleF(cx, y + ALTO_FILA, divisor, 24), sfCentro)
            Next
        End Using

        Return y + ALTO_BANNER + 8
    End Function

    ''' <summary>
    ''' Draws a tinted, outlined box of fixed height and stacks the client rows inside it; each row
    ''' is drawn only when its source is non-blank, and only then moves yText down, so missing
    ''' fields leave no gaps.
    ''' </summary>
    Private Function DibujarClienteBox(g As Graphics, x As Integer, y As Integer, w As Integer,
                                       cPrim As Color) As Integer
        Dim rect As New Rectangle(x, y, w, ALTO_CLIENTE)

        ' Fondo suave con el color primario al 5% de opacidad
        Using brush As New SolidBrush(Color.FromArgb(14, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)))
            g.FillRectangle(brush, rect)
        End Using
        ' The border uses the primary's RGB at alpha 55, darker than the alpha-14 fill.
        Using pen As New Pen(Color.FromArgb(55, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)), 1.0F)
            g.DrawRectangle(pen, rect)
        End Using

        Dim pad As Integer = 10
        Dim xTexto As Integer = x + pad
        Dim yText As Integer = y + 6
        Dim wTexto As Integer = w - pad * 2

        Dim sfIzq As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Near}

        ' Titulo pequeño
        Using brushEtiq As New SolidBrush(Color.FromArgb(110, 110, 110))
            g.DrawString("CLIENTE:", _fntBoldSm, brushEtiq,
                     New RectangleF(xTexto, yText, wTexto, _fntBoldSm.Height + 2), sfIzq)
        End Using
        yText += CInt(_fntBoldSm.GetHeight(g)) + 2

        Using brushTxt As New SolidBrush(Color.FromArgb(40, 40, 40))
            ' Nombre del cliente
            If Not String.IsNullOrWhiteSpace(_datos.ClienteNombre) Then
                g.DrawString(_datos.ClienteNombre, _fntBold, brushTxt,
                         New RectangleF(xTexto, yText, wTexto, _fntBold.Height + 2), sfIzq)
                yText += CInt(_fntBold.GetHeight(g)) + 1
            End If

            ' Segunda fila: NIT | Teléfono
            Dim partes As New List(Of String)
            ' NIT and phone share one row joined by a middle dot; if only one is present it
            ' appears alone without the separator.
            If Not String.IsNullOrWhiteSpace(_datos.ClienteNit) Then partes.Add("NIT: " & _datos.ClienteNit)
            If Not String.IsNullOrWhiteSpace(_datos.ClienteTelefono) Then partes.Add("Tel: " & _datos.ClienteTelefono)

            If partes.Count > 0 Then
                g.DrawString(String.Join("  ·  ", partes), _fntNormal, brushTxt,
                             New RectangleF(xTexto, yText, wTexto, _fntNormal.Height + 2), sfIzq)
                yText += CInt(_fntNormal.GetHeight(g)) + 1
            End If

            ' Tercera fila: Dirección (si existe)
            If Not String.IsNullOrWhiteSpace(_datos.ClienteDireccion) Then
                g.DrawString(_datos.ClienteDireccion, _fntNormal, brushTxt,
                             New RectangleF(xTexto, yText, wTexto, _fntNormal.Height + 2), sfIzq)
                yText += CInt(_fntNormal.GetHeight(g)) + 1
            End If
        End Using

        ' The returned y ignores yText, so the box keeps ALTO_CLIENTE whatever the rows actually
        ' took.
        Return y + ALTO_CLIENTE + 6
    End Function

    ''' <summary>
    ''' True when any of the four client fields has non-whitespace text; it uses the same
    ''' IsNullOrWhiteSpace test as the per-row checks in DibujarClienteBox.
    ''' </summary>
    Private Function TieneDatosCliente() As Boolean
        Return Not String.IsNullOrWhiteSpace(_datos.ClienteNombre) OrElse
               Not String.IsNullOrWhiteSpace(_datos.ClienteNit) OrElse
               Not String.IsNullOrWhiteSpace(_datos.ClienteTelefono) OrElse
               Not String.IsNullOrWhiteSpace(_datos.ClienteDireccion)
    End Function

    ''' <summary>
    ''' Fills the table header band with the primary color at alpha 220 and writes the four titles
    ''' with the same alignments as the item rows, so each title lines up with its values.
    ''' </summary>
    Private Function DibujarCabeceraTabla(g As Graphics, x As Integer, y As Integer, w As Integer,
                                         cPrim As Color, cTxt As Color) As Integer
        Dim rect As New Rectangle(x, y, w, ALTO_COL_HEADER)
        Using brush As New SolidBrush(Color.FromArgb(220, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)))
            g.FillRectangle(brush, rect)
        End Using

        Dim encabez() As String = {"CANT", "DESCRIPCION", "P. UNIT.", "TOTAL"}
        Dim aligns() As StringAlignment = {
        StringAlignment.Center,
        StringAlignment.Near,
        StringAlignment.Far,
        StringAlignment.Far
    }

        Using brushEncabez As New SolidBrush(cTxt)
            DibujarFilaTabla(g, x, y, w, encabez, aligns, _fntBoldSm, brushEncabez, ALTO_COL_HEADER)
        End Using
        Return y + ALTO_COL_HEADER
    End Function

    ''' <summary>
    ''' Draws rows starting at _itemIndex until the next row would cross y + altoCuerpo or the items
    ''' run out, advancing _itemIndex for each drawn row; it returns the y just below the last drawn
    ''' row.
    ''' </summary>
    Private Function DibujarItems(g As Graphics, x As Integer, y As Integer, w As Integer,
                              altoCuerpo As Integer) As Integer
        ' Colores de filas alternas
        Dim colorPar As Color = Color.FromArgb(245, 247, 250)
        Dim colorImpar As Color = Color.White
        Dim colorDescuento As Color = Color.FromArgb(255, 240, 240)

        Dim yActual As Integer = y
        Dim filasEnPagina As Integer = 0

        While _itemIndex < _datos.Items.Count
            Dim item As ItemFactura = _datos.Items(_itemIndex)

            Dim altoItem As Integer = ALTO_FILA

            ' The check comes before drawing, so a row is drawn only if it fits wholly; with
            ' altoCuerpo 630, exactly 35 rows fit because 35 × 18 = 630 reaches the limit without
            ' passing it.
            If yActual + altoItem > y + altoCuerpo Then Exit While

            ' Color de fondo de la fila
            Dim colorFila As Color
            ' Discount rows always get the reddish background. Other rows alternate on
            ' filasEnPagina, which restarts at 0 on each page, so every page begins with the light
            ' grey stripe; discount rows still count toward the alternation.
            If item.EsDescuento Then
                colorFila = colorDescuento
            ElseIf filasEnPagina Mod 2 = 0 Then
                colorFila = colorPar
            Else
                colorFila = colorImpar
            End If

            Using fondoBr As New SolidBrush(colorFila)
                g.FillRectangle(fondoBr, x, yActual, w, altoItem)
            End Using

            ' Línea divisora inferior
            Using pen As New Pen(Color.FromArgb(30, 0, 0, 0), 0.5F)
                ' The divider sits on the row's last line, inside its own height, so rows do not
                ' overlap.
                g.DrawLine(pen, x, yActual + altoItem - 1, x + w, yActual + altoItem - 1)
            End Using

            ' Columnas
            Dim dato() As String = {
            Format(item.Cantidad, "#,##0.##"),
            item.Producto,
            If(item.EsDescuento, "", Format(item.PrecioUnitario, "$#,##0")),
            Format(item.Total, "$#,##0")
        }
            Dim aligns() As StringAlignment = {
            StringAlignment.Center,
            StringAlignment.Near,
            StringAlignment.Far,
            StringAlignment.Far
        }

            ' Discount rows leave the unit price empty and get a new italic copy of the normal
            ' font; other rows reuse the shared _fntNormal.
            Dim fontItem As Font = If(item.EsDescuento,
            New Font(_fntNormal.FontFamily, _fntNormal.Size, FontStyle.Italic, GraphicsUnit.Point),
            _fntNormal)

            Using brushItem As New SolidBrush(If(item.EsDescuento,
            Color.FromArgb(180, 60, 60),
            Color.FromArgb(40, 40, 40)))

                DibujarFilaTabla(g, x, yActual, w, dato, aligns, fontItem, brushItem, altoItem)
            End Using
            ' Only the italic copy is disposed, because _fntNormal is shared by every row and by
            ' other sections.
            If item.EsDescuento Then fontItem.Dispose()

            yActual += altoItem
            filasEnPagina += 1
            ' Advancing the shared index here is what makes the next PrintPage call resume at the
            ' first undrawn item.
            _itemIndex += 1
        End While

        Return yActual
    End Function

    ''' <summary>
    ''' Draws a right-hand box holding the payment row and each nonzero amount, then a separator and
    ''' a filled TOTAL bar; any additional text goes in the free space to the left of the box.
    ''' </summary>
    Private Function DibujarTotales(g As Graphics, x As Integer, y As Integer, w As Integer,
                                    cPrim As Color, cSec As Color) As Integer
        y += 8

        ' Example: with w = 700 the box is 294 wide and starts at x + 406, flush with the right
        ' edge.
        Dim boxW As Integer = CInt(w * 0.42)
        Dim boxX As Integer = x + w - boxW
        Dim boxTop As Integer = y

        ' Fondo de totales
        Using brush As New SolidBrush(Color.FromArgb(18, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)))
            g.FillRectangle(brush, boxX, boxTop, boxW, ALTO_TOTALES)
        End Using
        Using pen As New Pen(Color.FromArgb(60, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)), 1.0F)
            g.DrawRectangle(pen, boxX, boxTop, boxW, ALTO_TOTALES)
        End Using

        Dim sfEtiq As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Near,
                                           .LineAlignment = StringAlignment.Center}
        Dim sfVal As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far,
                                          .LineAlignment = StringAlignment.Center}

        Dim hFila As Integer = ALTO_FILA
        Dim pad As Integer = 8
        Dim yActual As Integer = boxTop + 6

        ' ── FORMA PAGO ────────────────────────────────
        Dim Etiqueta As String = If(Not String.IsNullOrWhiteSpace(_datos.MetodoPago), _datos.MetodoPago, _datos.Estado)

        ' ── SUBTOTAL ────────────────────────────────
        ' ── DESCUENTO ──────────────────────────────
        ' ── PROPINA ──────────────────────────────
        ' ── EFECTIVO ─────────────────────────────
        ' ── CAMBIO ─────────────────────────────
        Dim filas() As (String, String, Boolean) = {
        ("Pago:", Etiqueta.ToUpper(), True),
        ("Subtotal:", Format(_datos.Subtotal, "$#,##0"), False),
        ("Descuento:", Format(_datos.Descuento, "$#,##0"), False),
        ("Propina:", Format(_datos.Propina, "$#,##0"), False),
        ("Efectivo:", Format(_datos.Efectivo, "$#,##0"), False),
        ("Cambio:", Format(_datos.Cambio, "$#,##0"), False)
    }

        ' The payment row (third element True) is always drawn. Each amount row is drawn only when
        ' its formatted text is not "$0", so an amount such as 0.4, which formats as "$0", is
        ' hidden too; Option Compare Text governs this comparison.
        For Each fila In filas
            If fila.Item2 <> "$0" Or fila.Item3 Then

                Using brushEtiq As New SolidBrush(Color.FromArgb(80, 80, 80))
                    g.DrawString(fila.Item1, _fntNormal, brushEtiq,
                 New RectangleF(boxX + pad, yActual, boxW - pad * 2, hFila), sfEtiq)
                End Using
                Using brushVal As New SolidBrush(Color.FromArgb(40, 40, 40))
                    g.DrawString(fila.Item2, _fntNormal, brushVal,
                 New RectangleF(boxX + pad, yActual, boxW - pad * 2, hFila), sfVal)
                End Using
                ' Each drawn row adds 18, so the position of the separator and the bar depends on
                ' how many rows passed the filter, counted the same way in AltoTotales.
                yActual += hFila
            End If
        Next

        ' ── Separador ────────────────────────────────
        Using pen As New Pen(Color.FromArgb(120, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)), 1.5F)
            g.DrawLine(pen, boxX + pad, yActual, boxX + boxW - pad, yActual)
        End Using
        yActual += 4

        ' ── TOTAL  ────────────────────────────────
        Dim rectTotal As New Rectangle(boxX, yActual, boxW, hFila + 8)
        ' The TOTAL bar is ALTO_FILA + 8 = 26 high, filled with the primary color, with white text
        ' right-aligned inside the padding.
        Using brushTot As New SolidBrush(cPrim)
            g.FillRectangle(brushTot, rectTotal)
        End Using
        Using brushTxtTot As New SolidBrush(Color.White)
            Dim sfTotal As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far,
                                                .LineAlignment = StringAlignment.Center}
            g.DrawString("TOTAL  " & Format(_datos.Total, "$#,##0"), _fntBold, brushTxtTot, New RectangleF(boxX + pad, yActual, boxW - pad * 2, hFila + 8), sfTotal)
        End Using

        ' ── Texto adicional (izquierda, dentro de la sección) ────
        If Not String.IsNullOrWhiteSpace(_datos.TextoAdicional) Then
            ' Free text is confined to the column left of the box, starting 4 below its top and 90
            ' high; LineLimit lays out only whole lines within that height.
            Using brushGris As New SolidBrush(Color.FromArgb(90, 90, 90))
                g.DrawString(_datos.TextoAdicional, _fntPequena, brushGris,
                             New RectangleF(x, boxTop + 4, w - boxW - 10, 90),
                             New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.LineLimit))
            End Using
        End If


        ' Advances by the height the rows and the total bar take, at least ALTO_TOTALES.
        Return y + AltoTotales() + 12
    End Function

    ''' <summary>
    ''' Draws an 80 × 22 rounded pill at (x, y+2) colored by the state name, falling back to the
    ''' primary color for names not in the table, with the name upper-cased and centered in white.
    ''' </summary>
    Private Sub DibujarBadgeEstado(g As Graphics, x As Integer, y As Integer,
                                estado As String, cPrim As Color)

        ' Color del badge según estado
        Dim coloresEstado As New Dictionary(Of String, Color) From {
            {"Efectivo", Color.FromArgb(39, 174, 96)},    ' verde
            {"Transferencia", Color.FromArgb(41, 128, 185)},  ' azul
            {"Credito", Color.FromArgb(231, 76, 60)},   ' rojo
            {"Cotizacion", Color.FromArgb(243, 156, 18)},   ' naranja
            {"Pre-Venta", Color.FromArgb(52, 152, 219)},  ' celeste
            {"Multiple", Color.FromArgb(155, 89, 182)}   ' morado
        }

        ' The dictionary uses the default ordinal, case-sensitive string comparer, so a key must
        ' match exactly; Option Compare Text does not affect dictionary lookups.
        Dim colorBadge As Color = If(coloresEstado.ContainsKey(estado),
                                 coloresEstado(estado), cPrim)

        Dim badgeW As Integer = 80
        Dim badgeH As Integer = 22
        Dim badgeX As Integer = x
        Dim badgeY As Integer = y + 2

        Dim rect As New Rectangle(badgeX, badgeY, badgeW, badgeH)

        ' Fondo pill redondeado
        Using path As New GraphicsPath()
            ' Radius-4 corners built with the same four-arc sequence as the logo backing.
            Dim radius As Integer = 4
            path.AddArc(rect.X, rect.Y, radius * 2, radius * 2, 180, 90)
            path.AddArc(rect.Right - radius * 2, rect.Y, radius * 2, radius * 2, 270, 90)
            path.AddArc(rect.Right - radius * 2, rect.Bottom - radius * 2, radius * 2, radius * 2, 0, 90)
            path.AddArc(rect.X, rect.Bottom - radius * 2, radius * 2, radius * 2, 90, 90)
            path.CloseFigure()

            Using brBadge As New SolidBrush(colorBadge)
                g.FillPath(brBadge, path)
            End Using
        End Using

        ' Texto del badge
        Dim sfBadge As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Center,
                                            .LineAlignment = StringAlignment.Center}
        Using brTxt As New SolidBrush(Color.White)
            g.DrawString(estado.ToUpper(), _fntPequena, brTxt,
                     New RectangleF(badgeX, badgeY, badgeW, badgeH), sfBadge)
        End Using
    End Sub

    ''' <summary>
    ''' Draws a thin line at the given y, the footer message and the company name on one row 6 below
    ''' it, and a fixed signature row 26 below the line.
    ''' </summary>
    Private Sub DibujarFooter(g As Graphics, x As Integer, y As Integer,
                           w As Integer, cPrim As Color)
        Dim lineY As Integer = y
        Using pen As New Pen(Color.FromArgb(80, CInt(cPrim.R), CInt(cPrim.G), CInt(cPrim.B)), 1.0F)
            g.DrawLine(pen, x, lineY, x + w, lineY)
        End Using

        Dim sfCentro As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Center,
                                             .LineAlignment = StringAlignment.Center}
        Dim sfDerecha As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip, .Alignment = StringAlignment.Far,
                                              .LineAlignment = StringAlignment.Center}

        ' The message is centered in a box that ends 80 before the right edge, so its center sits
        ' 40 left of the content's center, away from the right-aligned company name.
        Using brush As New SolidBrush(Color.FromArgb(100, 100, 100))
            ' Mensaje de pie
            g.DrawString(_datos.MensajePie, _fntNormal, brush,
                         New RectangleF(x, lineY + 6, w - 80, 18), sfCentro)

            ' Nombre empresa (derecha)
            g.DrawString(_datos.NombreEmpresa, _fntPequena, brush,
                         New RectangleF(x, lineY + 6, w, 18), sfDerecha)
        End Using

        ' Firma de Impresión del Sistema Callavia (centrado, debajo)
        Using brushFirma As New SolidBrush(Color.FromArgb(140, 140, 140))
            ' At lineY + 26 with a height of 18, this row ends 44 below the line, inside the 50
            ' reserved by ALTO_FOOTER.
            g.DrawString("Impreso por software Callavia — www.callavia.example",
                         _fntPequena, brushFirma,
                         New RectangleF(x, lineY + 26, w, 18), sfCentro)
        End Using
    End Sub

    ''' <summary>Dibuja una fila de tabla con alineaciones por columna.</summary>
    Private Sub DibujarFilaTabla(g As Graphics, x As Integer, y As Integer, w As Integer,
                                 valores() As String, alineaciones() As StringAlignment,
                                 fuente As Font, brTexto As SolidBrush, altoFila As Integer)
        ' Walks the four column fractions, giving each column CInt(w × fraction) and insetting its
        ' text by 5 on each side; text is vertically centered, limited to whole lines and trimmed
        ' with an ellipsis. Example: w = 700 gives 49, 385, 133 and 133, which sum to 700; for
        ' other widths, rounding can make the sum differ from w by a unit.
        Dim pad As Integer = 5
        Dim xActual As Integer = x
        For col As Integer = 0 To _colWidths.Length - 1
            Dim cw As Integer = CInt(w * _colWidths(col))
            Dim sf As New StringFormat() With {.FormatFlags = StringFormatFlags.NoClip Or StringFormatFlags.LineLimit, .Alignment = alineaciones(col),
                                               .LineAlignment = StringAlignment.Center,
                                               .Trimming = StringTrimming.EllipsisCharacter}
            Dim rect As New RectangleF(xActual + pad, y, cw - pad * 2, altoFila)
            ' With fewer values than columns, the extra columns stay blank while xActual still
            ' advances, so later columns keep their positions.
            If col < valores.Length Then
                g.DrawString(valores(col), fuente, brTexto, rect, sf)
            End If
            xActual += cw
        Next
    End Sub

    ''' <summary>
    ''' Same condition PrintPage uses to choose the last-page branch: true once every item has been
    ''' drawn, and true at once when the list is empty.
    ''' </summary>
    Private Function EsUltimaPagina() As Boolean
        Return _itemIndex >= _datos.Items.Count
    End Function

    ''' <summary>
    ''' Height the totals take: ALTO_TOTALES, or more when the visible rows and the total bar need it.
    ''' </summary>
    Private Function AltoTotales() As Integer
        ' visibles starts at 1 for the payment row, which DibujarTotales always draws; each amount
        ' whose "$#,##0" text is not "$0" adds one, matching that method's filter.
        Dim visibles As Integer = 1
        For Each monto As String In {Format(_datos.Subtotal, "$#,##0"), Format(_datos.Descuento, "$#,##0"),
                                     Format(_datos.Propina, "$#,##0"), Format(_datos.Efectivo, "$#,##0"),
                                     Format(_datos.Cambio, "$#,##0")}
            If monto <> "$0" Then visibles += 1
        Next
        ' The sum mirrors DibujarTotales: 6 of top padding, 18 per row, 4 after the separator, 26
        ' for the TOTAL bar and 6 below it. With no nonzero amounts this is 60, so 90 applies;
        ' with four nonzero amounts (5 rows) it is 6+90+4+18+8+6 = 132.
        Return Math.Max(ALTO_TOTALES, 6 + visibles * ALTO_FILA + 4 + ALTO_FILA + 8 + 6)
    End Function
    ''' <summary>
    ''' Right-aligns a bold prefix and its value as one unit: both widths are measured with the
    ''' typographic format and unlimited width, and the pair starts at the right edge minus their
    ''' sum. A blank value draws nothing and leaves datosY unchanged; otherwise datosY advances by
    ''' one subtitle line plus 2, which is why it is passed ByRef.
    ''' </summary>
    Private Sub DibujarPrefijoValorDerecha(g As Graphics, prefijo As String, valor As String, brush As Brush, datosX As Integer, datosW As Integer, ByRef datosY As Integer)
        If String.IsNullOrWhiteSpace(valor) Then Return

        Dim prefijoText As String = prefijo & " "
        Dim sf As StringFormat = StringFormat.GenericTypographic
        Dim sizePrefijo As SizeF = g.MeasureString(prefijoText, _fntBold, Integer.MaxValue, sf)
        Dim sizeValor As SizeF = g.MeasureString(valor, _fntSubtitulo, Integer.MaxValue, sf)

        Dim totalWidth As Single = sizePrefijo.Width + sizeValor.Width
        Dim startX As Single = datosX + datosW - totalWidth
        ' Clamping keeps an overlong pair from starting left of the text area, so it runs past the
        ' right edge instead of into the logo zone.
        If startX < datosX Then startX = datosX

        ' The value is drawn right after the prefix's measured width, using the same typographic
        ' format, so the spacing matches the measurement.
        g.DrawString(prefijoText, _fntBold, brush, startX, datosY, sf)
        g.DrawString(valor.Trim(), _fntSubtitulo, brush, startX + sizePrefijo.Width, datosY, sf)

        datosY += CInt(_fntSubtitulo.GetHeight(g)) + 2
    End Sub

#End Region

End Class
