' Impresiones: facturas, ordenes, comandas, reimpresiones y hojas de arqueo/conteo, cada una a la cola PDF de
' CUPS (Entorno.ImpresoraPdf); la impresora inexistente muestra FrmNotificacionImpresora.
Public Class ImpresionTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and disposes it afterwards, so
    ''' Entorno.Limpiar runs after every test, including one whose assertions failed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ''' <summary>
    ''' Builds a fresh environment for one test. Configuration and permissions are loaded first, and
    ''' the business globals assigned afterwards replace what was loaded, so the printed headers are
    ''' predictable. The optional queue name goes to both the invoice printer and the order printer,
    ''' which lets the missing-printer test point everything at a queue that does not exist.
    ''' </summary>
    Private Sub Preparar(Optional impresora As String = Entorno.ImpresoraPdf)
        Entorno.Preparar()
        Carga_Configuracion()
        Permisos_Usuario()
        ' Los datos del negocio que Carga_Incial lee de PRINCIPAL.
        Nombre_Empresa = "Callavia Pruebas" : Nit_Empresa = "900123" : Telefono = "3001112233"
        Ciudad_Empresa = "Bogota" : Direccion_Empresa = "Calle 1"
        Color_Fondo = Color.White : Color_Form = Color.SteelBlue : Color_Form_Oscuro = Color.MidnightBlue : Color_Label = Color.White
        ' Gives the main window's logo a blank 180x150 bitmap, so code that reads Logo.Image finds
        ' an image instead of Nothing.
        Callavia.My.MyProject.Forms.Ventana_Principal.Logo.Image = New Bitmap(180, 150)
        Impresora_Factura = impresora
        Impresora_Orden = impresora
        ' The second order printer starts empty; only the kitchen-and-bar test assigns a queue to
        ' it.
        Impresora_Orden_2 = ""
        ' POS is the default format; the letter-size tests switch Formato_Impresion to "Carta"
        ' after calling Preparar.
        Formato_Impresion = "POS"
        Pc_Auxiliar = "Principal"
        Domicilio = "No"
        For i = 0 To 50 : Orden(i) = "No" : Next
        ' These prices drive every total asserted for a table order: 2 x 12000 + 1 x 4500 = 28500.
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Hamburguesa', 12000, False, '')")
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Limonada', 4500, False, '')")
        ' Runs after both inserts, so the product list it fills already contains the two new
        ' products.
        Llenar_Cmb_Productos()
    End Sub

    ' Una mesa con su pedido, tomado como lo toma el usuario, lista para cobrar en efectivo.
    Private Shared Function MesaConPedido(nombre As String) As FrmVentas
        ' Sets the shared globals Nombre_Mesa, Casilla and Mesa before FrmVentas is created.
        ' Controls.Find searches child controls recursively, and indexing (0) throws if no control
        ' carries that name.
        Nombre_Mesa = nombre
        Casilla = Callavia.My.MyProject.Forms.Ventana_Principal.Controls.Find(nombre, True)(0)
        Mesa = New FrmVentas
        Mesa.Show()
        ' Each line is entered the way a user would: type the product, leave the combo, type the
        ' quantity, then press Enter (character 13) in the quantity box.
        For Each linea In {({"Hamburguesa", "2"}), ({"Limonada", "1"})}
            Mesa.Cmb_Producto.Text = linea(0)
            Disparar(Mesa.Cmb_Producto, "OnLeave", EventArgs.Empty)
            Mesa.Txt_Cantidad.Text = linea(1)
            Disparar(Mesa.Txt_Cantidad, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Next
        ' Only the invoice is requested here; the orders test prints through Solo_Orden instead.
        Mesa.Imprimir_Factura.Checked = True
        Mesa.Imprimir_Orden.Checked = False
        ' When FrmCambio appears it is answered with cash of 30000. That covers the 28500 total,
        ' leaving 1500 in change, and the confirmation lets the sale continue without a person at
        ' the screen.
        Entorno.AlMostrar("FrmCambio") = Sub(f)
                                             Dim c = CType(f, FrmCambio)
                                             c.Cmb_Metodo.Text = "Efectivo"
                                             c.Txt_Efectivo.Text = "30000"
                                             c.Confirmar.PerformClick()
                                         End Sub
        ' Returns the shared Mesa global, so the caller and the global refer to the same form.
        Return Mesa
    End Function

    <Fact>
    Public Sub Factura_carta_de_la_venta_lleva_productos_y_totales()
        Preparar()
        Try
            ' Set after Preparar, because Preparar resets the format to "POS".
            Formato_Impresion = "Carta"
            Dim frm = MesaConPedido("Mesa03")
            ' Captured just before the click, so only jobs printed by this sale are collected.
            Dim desde = DateTime.Now
            frm.Registrar.PerformClick()
            ' Commas become dots and runs of spaces collapse to one, so "Hamburguesa   $12,000"
            ' compares as "Hamburguesa $12.000" whatever the thousands separator or column
            ' padding.
            Dim texto = Text.RegularExpressions.Regex.Replace(String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", "."), " +", " ")
            Assert.True(texto.Contains("Hamburguesa $12.000 $24.000"), texto & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("Limonada $4.500 $4.500", texto)
            Assert.Contains("Callavia Pruebas", texto)
            ' 2 x 12000 + 1 x 4500 = 28500.
            Assert.Contains("TOTAL $28.500", texto)
            ' Pago y cambio van en el recuadro translucido de totales, que el PostScript de Mono pasa a imagen.
            ' La hoja es Carta; la cabecera blanca y el TOTAL van dentro de su franja de color: a 72 ppp un pixel es un punto de la hoja.
            Dim pdf = PdfCarta(desde)
            ' pdftotext -bbox writes every word with its box coordinates in points; "-" sends the
            ' result to standard output instead of a file.
            Dim cajas = Entorno.Salida("pdftotext", $"-bbox ""{pdf}"" -")
            ' Captures the bottom-right corner (xMax, yMax) of "Pruebas", the second word of the
            ' company name.
            Dim nombre = Text.RegularExpressions.Regex.Match(cajas, "xMax=""([\d.]+)"" yMax=""([\d.]+)"">Pruebas<")
            ' Finds the word that follows TOTAL, matching either $28.500 or $28,500, and captures
            ' its yMin, xMax and yMax.
            Dim total = Text.RegularExpressions.Regex.Match(cajas, ">TOTAL</word>\s*<word xMin=""[\d.]+"" yMin=""([\d.]+)"" xMax=""([\d.]+)"" yMax=""([\d.]+)"">\$28[.,]500<")
            Dim png = IO.Path.Combine(IO.Path.GetTempPath(), "carta")
            ' Rendering at 72 dpi makes one pixel equal one point, so the pdftotext coordinates
            ' index the bitmap directly. pdftoppm adds ".png" to the given name.
            Entorno.Salida("pdftoppm", $"-png -r 72 -singlefile ""{pdf}"" ""{png}""")
            Using hoja As New Bitmap(png & ".png")
                ' Samples 3 px right of and 3 px above the word's bottom-right corner; that pixel
                ' must be dark, i.e. the coloured band behind the white text. For example, xMax
                ' 300.2 and yMax 60.2 give pixel (303, 57).
                Assert.True(hoja.GetPixel(CInt(Val(nombre.Groups(1).Value)) + 3, CInt(Val(nombre.Groups(2).Value)) - 3).GetBrightness() < 0.5F, nombre.Value)
                ' Samples 2 px right of the amount at its vertical middle; for example, yMin 700
                ' and yMax 712 give row 706. Brightness below 0.9 means that spot is not white
                ' paper.
                Assert.True(hoja.GetPixel(CInt(Val(total.Groups(2).Value)) + 2, CInt((Val(total.Groups(1).Value) + Val(total.Groups(3).Value)) / 2)).GetBrightness() < 0.9F, total.Value)
            End Using
        Finally
            ' In Finally, so the environment is closed even when an assertion fails.
            Entorno.Cerrar()
        End Try
    End Sub

    ' El PDF impreso desde "desde", en hoja Carta (8.5 x 11 pulgadas: 612 x 792 puntos).
    Private Shared Function PdfCarta(desde As DateTime) As String
        Entorno.Impresos(desde)
        ' Takes the PDFs in the user's PDF folder written at or after desde and keeps the largest
        ' one. Last throws if none was written.
        Dim pdf = New IO.DirectoryInfo(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")).GetFiles("*.pdf").Where(Function(a) a.LastWriteTime >= desde).OrderBy(Function(a) a.Length).Last().FullName
        ' pdfinfo reports page size in points; 612 x 792 is 8.5 x 11 inches at 72 points per inch.
        Assert.Contains("612 x 792", Entorno.Salida("pdfinfo", $"""{pdf}"""))
        Return pdf
    End Function

    ' Segunda impresora de ordenes (barra). La cola "Callavia_PDF_2" la agrega .ci/run como la primera.
    <Fact>
    Public Sub Orden_va_a_cocina_y_a_barra_segun_el_grupo_del_producto()
        Preparar()
        Try
            ' The bar queue is the PDF queue's name with "_2" appended.
            Impresora_Orden_2 = Entorno.ImpresoraPdf & "_2"
            ' Maps the group Bebidas to "Orden 2". Only Limonada is moved into it; Hamburguesa
            ' keeps its empty group.
            Ejecutar("Datos", "INSERT INTO Grupos_Productos (Grupo, Impresora) VALUES ('Bebidas', 'Orden 2')")
            Ejecutar("Datos", "UPDATE Productos SET Grupo = 'Bebidas' WHERE Producto = 'Limonada'")
            Dim frm = MesaConPedido("Mesa06")
            Dim desde = DateTime.Now
            frm.Solo_Orden.PerformClick()
            ' One sale with one product for each printer should produce two separate jobs.
            Dim ordenes = Entorno.Impresos(desde, 2)
            Assert.True(ordenes.Count = 2, String.Join(vbLf, ordenes.Concat(Entorno.Dialogos)))
            ' Each job must hold its own product and not the other's, which shows the items were
            ' split by group.
            Assert.Single(ordenes, Function(t) t.Contains("-2 Hamburguesa") AndAlso Not t.Contains("Limonada"))
            Assert.Single(ordenes, Function(t) t.Contains("-1 Limonada") AndAlso Not t.Contains("Hamburguesa"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Hoja_de_arqueo_lleva_saldos_del_dia()
        Preparar()
        Try
            ' The row is dated today in short date format. Its amounts are consistent: 150000
            ' initial plus a 23000 difference gives the 173000 balance.
            Ejecutar("Registros", $"INSERT INTO Arqueo (Fecha, Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario, Hora) VALUES ('{Now.ToShortDateString}', '150000', '0', '0', '173000', '23000', 'Admin', '10:00')")
            Dim desde = DateTime.Now
            Dim frm As New FrmArqueo
            frm.Show()
            frm.Imprimir.PerformClick()
            Dim texto = String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", ".")
            Assert.True(texto.Contains("Saldo Inicial: $150.000"), texto & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("Saldo Actual: $173.000", texto)
            Assert.Contains("Diferencia: $23.000", texto)
            frm.Close()
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Sin la impresora configurada la venta queda registrada y se avisa con FrmNotificacionImpresora.
    <Fact>
    Public Sub Impresora_inexistente_avisa_y_la_venta_queda()
        ' Both the invoice and order printers point at a queue that does not exist.
        Preparar("Impresora_Que_No_Existe")
        Try
            Dim frm = MesaConPedido("Mesa04")
            Dim aviso As Boolean = False
            ' Records that the notice appeared and accepts it, so the sale can go on past the
            ' failed print.
            Entorno.AlMostrar("FrmNotificacionImpresora") = Sub(f)
                                                                aviso = True
                                                                CType(f, FrmNotificacionImpresora).BtnAceptar.PerformClick()
                                                            End Sub
            Dim desde = DateTime.Now
            frm.Registrar.PerformClick()
            Assert.True(aviso, String.Join(vbLf, Entorno.Dialogos))
            ' No job may reach the PDF output after the click.
            Assert.Empty(Entorno.Impresos(desde, 0, 2))
            ' The sale is still recorded: 2 x 12000 + 4500 = 28500 in Ingresos.
            Assert.Equal("28500", Convert.ToString(Valor("Registros", "SELECT SUM(Total) FROM Ingresos")))
            ' The table holds no rows in Mesa after registering, even though printing failed.
            Assert.Equal("0", Convert.ToString(Valor("Datos", "SELECT COUNT(*) FROM Mesa WHERE Mesa = 'Mesa04'")))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Una factura de dos lineas como la escribe FrmVentas.Registrar.
    Private Shared Sub Factura(id As Integer, estado As String, cliente As String)
        ' Writes two lines under the same ID: Almuerzo 2 x 12000 = 24000 and Jugo 1 x 5000 = 5000,
        ' for an invoice total of 29000. Each TOTAL is quantity times price.
        For Each l In {({"Almuerzo", "2", "12000"}), ({"Jugo", "1", "5000"})}
            Ejecutar("Registros", "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, ID_Cliente, Usuario) VALUES ('" &
                id & "','" & Date.Today.ToShortDateString & "','" & l(0) & "','" & l(1) & "','" & l(2) & "','" & CInt(l(1)) * CInt(l(2)) & "','" & Now.ToShortTimeString & "','" & estado & "','" & cliente & "','','Administrador')")
        Next
    End Sub

    <Fact>
    Public Sub Copia_de_factura_desde_ingresos_lleva_lineas_y_total()
        Preparar()
        Try
            Factura(7, "Activa", "")
            Dim frm = Callavia.My.MyProject.Forms.FrmIngresos
            frm.Show()
            ' Day range and invoice view are selected before printing, and the invoice inserted
            ' above is dated today.
            frm.Rdb_Dia.Checked = True
            frm.Rdb_Factura.Checked = True
            Dim desde = DateTime.Now
            frm.Imprimir.PerformClick()
            Dim texto = String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", ".")
            ' The POS copy shows each line as quantity x price = amount under a "-" product line.
            Assert.True(texto.Contains("-Almuerzo") AndAlso texto.Contains("2x$12.000=$24.000"), texto & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("1x$5.000=$5.000", texto)
            Assert.Contains("Total= $29.000", texto)
            ' Reprints the same invoice in letter format; PdfCarta then checks that a letter-size
            ' PDF was written.
            Formato_Impresion = "Carta" : desde = DateTime.Now
            frm.Imprimir.PerformClick()
            PdfCarta(desde)
            frm.Close()
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Comprobante_de_abono_lleva_abonos_y_saldo()
        Preparar()
        Try
            ' An invoice on credit for 29000. With the 9000 payment inserted next, the pending
            ' balance is 29000 - 9000 = 20000.
            Factura(8, "Credito", "Ana Ruiz")
            Ejecutar("Registros", "INSERT INTO Creditos (ID, Fecha, Cantidad, Total, Estado, Hora, Cliente) VALUES ('8','" & Date.Today.ToShortDateString & "','1','9000','Abono','" & Now.ToShortTimeString & "','Ana Ruiz')")
            Dim frm = Callavia.My.MyProject.Forms.FrmCreditos
            frm.Show()
            ' Clearing the current cell first makes the next assignment a real change, even if row
            ' 0 was already current.
            frm.Creditos.CurrentCell = Nothing
            frm.Creditos.CurrentCell = frm.Creditos.Rows(0).Cells("ID")
            Dim desde = DateTime.Now
            frm.Imprimir.PerformClick()
            Dim texto = Text.RegularExpressions.Regex.Replace(String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", "."), " +", " ")
            ' Txt_ID is included in the failure message to show which record the form had loaded.
            Assert.True(texto.Contains("COMPROBANTE DE ABONO") AndAlso texto.Contains("Ana Ruiz"), texto & frm.Txt_ID.Text & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("$9.000 Abono", texto)
            Assert.Contains("Total Factura: $29.000", texto)
            Assert.Contains("Saldo pendiente: $20.000", texto)
            Formato_Impresion = "Carta" : desde = DateTime.Now
            frm.Imprimir.PerformClick()
            PdfCarta(desde)
            frm.Close()
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' La vista previa de la factura Carta de FrmConfiguracionGeneral y la impresion desde ella (el boton Imprimir de su barra).
    <Fact>
    Public Sub Vista_previa_carta_imprime_los_productos_de_ejemplo()
        Preparar()
        Try
            Dim desde = DateTime.Now
            Using frm As New FrmConfiguracionGeneral()
                frm.Show()
                ' The handler is registered before the click, because the preview opens during it.
                Entorno.AlMostrar("") = AddressOf ImprimirConLaPaginaDibujada
                ' BtnImpresionPreview is a non-public instance property, so it is read through
                ' reflection and its OnClick is raised directly.
                Dim boton = CType(GetType(FrmConfiguracionGeneral).GetProperty("BtnImpresionPreview", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), Button)
                Disparar(boton, "OnClick", EventArgs.Empty)
            End Using
            Dim texto = Text.RegularExpressions.Regex.Replace(String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", "."), " +", " ")
            Assert.True(texto.Contains("Producto de ejemplo 1"), texto & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("Producto de ejemplo 5", texto)
            Assert.Contains("Callavia Pruebas", texto)
            ' Only the "TOTAL $" prefix is checked, since the amount comes from the form's sample
            ' products.
            Assert.Contains("TOTAL $", texto)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Reporte_del_conteo_fisico_lleva_los_ajustes()
        Preparar()
        Try
            ' Every confirmation dialog is answered Yes, so the count is applied without a prompt
            ' stopping it.
            Entorno.RespuestaDialogos = DialogResult.Yes
            ' Recorded stock is Harina 10 and Azucar 4. Counts of 8 and 5 below give adjustments
            ' of 8 - 10 = -2 and 5 - 4 = 1.
            Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
            Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Azucar', 4, 300)")
            Using frm As New FrmVerificacion_Inventario()
                frm.Show()
                For Each fila As DataGridViewRow In frm.Inventario.Rows
                    If CStr(fila.Cells("Insumo").Value) = "Harina" Then fila.Cells("Verificacion").Value = 8
                    If CStr(fila.Cells("Insumo").Value) = "Azucar" Then fila.Cells("Verificacion").Value = 5
                Next
                ' Confirms the count; the first row of the verifications grid is then selected and
                ' its adjustments loaded before printing.
                frm.Confirmar.PerformClick()
                frm.Verificaciones_Inventario.CurrentCell = frm.Verificaciones_Inventario.Rows(0).Cells("Tipo")
                frm.Cargar_Ajustes.PerformClick()
                Dim desde = DateTime.Now
                frm.Imprimir.PerformClick()
                Dim texto = String.Join(vbLf, Entorno.Impresos(desde))
                Assert.True(texto.Contains("Reporte Inventario") AndAlso texto.Contains("Harina: -2"), texto & String.Join(vbLf, Entorno.Dialogos))
                Assert.Contains("Azucar: 1", texto)
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' El reporte de una sesion de conteo V1.5 (vista previa e impresion desde el boton Imprimir de su barra).
    <Fact>
    Public Sub Reporte_de_conteo_v15_lleva_las_diferencias()
        PrepararV15()
        Try
            Dim hoy = Date.Today.ToString("yyyy-MM-dd")
            Dim ds = V15DataServiceFactory.GetService()
            ' Harina drops from 10 to 7 with 3 recorded as damage (Dif -3). Azucar rises from 4 to
            ' 6 with 2 recorded as entry (Dif 2). Both rows share date and time.
            ds.ExecuteNonQuery("INSERT INTO verificacion_inventario (insumo_id, nombre_insumo, inventario_sistema, inventario_fisico, ajuste_entrada, ajuste_dano, tipo, fecha, hora) VALUES (1, 'Harina', 10, 7, 0, 3, 'Verificacion', '" & hoy & "', '10:15:00')")
            ds.ExecuteNonQuery("INSERT INTO verificacion_inventario (insumo_id, nombre_insumo, inventario_sistema, inventario_fisico, ajuste_entrada, ajuste_dano, tipo, fecha, hora) VALUES (2, 'Azucar', 4, 6, 2, 0, 'Verificacion', '" & hoy & "', '10:15:00')")
            Using frm As New FrmVerificacionInventarioV15()
                frm.Show()
                Dim fecha = CType(GetType(FrmVerificacionInventarioV15).GetProperty("Dtp_FechaReporte", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), DateTimePicker)
                ' Moving to yesterday first ensures setting today is a change, even when the
                ' picker already showed today.
                fecha.Value = Date.Today.AddDays(-1)
                fecha.Value = Date.Today
                Dim sesiones = CType(GetType(FrmVerificacionInventarioV15).GetField("Grid_ReporteDiario", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), DataGridView)
                ' The two rows must appear as a single session.
                Assert.Equal(1, sesiones.Rows.Count)
                ' The first visible cell is used, because WinForms refuses a hidden cell as the
                ' current cell.
                sesiones.CurrentCell = sesiones.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
                ' Builds the full report first; the preview handler is registered afterwards, so
                ' it only handles the preview opened by the print button.
                Llamar(frm, "BtnReporteCompleto_Click", frm, EventArgs.Empty)
                Dim desde = DateTime.Now
                Entorno.AlMostrar("") = AddressOf ImprimirConLaPaginaDibujada
                Llamar(frm, "BtnReporteImprimir_Click", frm, EventArgs.Empty)
                Dim texto = Text.RegularExpressions.Regex.Replace(String.Join(vbLf, Entorno.Impresos(desde)), " +", " ")
                Assert.True(texto.Contains("Harina Dif: -3"), texto & String.Join(vbLf, Entorno.Dialogos))
                Assert.Contains("Azucar Dif: 2", texto)
                frm.Close()
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Como el usuario: pulsa Imprimir (primer boton de la barra de la vista previa) cuando la vista ya dibujo su pagina.
    Private Shared Sub ImprimirConLaPaginaDibujada(f As Form)
        ' The form must be a PrintPreviewDialog; any other form shown while this handler is
        ' registered makes the cast throw.
        Dim vista = CType(f, PrintPreviewDialog)
        Dim paginas = GetType(PrintPreviewControl).GetField("page_infos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Waits until the non-public page_infos field of the preview control is set, i.e. the page
        ' has been laid out, before printing.
        Assert.True(Esperar(Function() paginas.GetValue(vista.PrintPreviewControl) IsNot Nothing), "La vista previa no dibujo su pagina")
        Dim barra = f.Controls.OfType(Of ToolBar)().Single()
        ' Single throws unless there is exactly one ToolBar. Button 0 is the print button, and it
        ' is clicked by raising OnButtonClick.
        Disparar(barra, "OnButtonClick", New ToolBarButtonClickEventArgs(barra.Buttons(0)))
        f.Close()
    End Sub

    ''' <summary>
    ''' Sets up only what the V15 forms read. Reset runs before any GetService call in a test, so
    ''' the service each test gets is a new one.
    ''' </summary>
    Private Shared Sub PrepararV15()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        Impresora_Factura = Entorno.ImpresoraPdf
        Impresora_Orden = Entorno.ImpresoraPdf
        Nombre_Empresa = "Callavia Pruebas"
    End Sub

    <Fact>
    Public Sub Comandas_v15_salen_una_por_impresora_y_la_factura_lleva_el_total()
        PrepararV15()
        Try
            Dim ds = V15DataServiceFactory.GetService()
            ' Section 7 prints to the PDF queue. Hamburguesa belongs to it, while Gaseosa is
            ' inserted without a section.
            ds.ExecuteNonQuery("INSERT INTO categorias (id, nombre, rol, impresora) VALUES (7, 'Cocina', 'seccion', '" & Entorno.ImpresoraPdf & "')")
            ds.ExecuteNonQuery("INSERT INTO productos (id, nombre, precio, seccion_id) VALUES (1, 'Hamburguesa', 15000, 7)")
            ds.ExecuteNonQuery("INSERT INTO productos (id, nombre, precio) VALUES (2, 'Gaseosa', 4000)")
            ' With the order printer emptied, the test still expects two comandas, one for each
            ' product.
            Impresora_Orden = ""
            Using frm As New FrmVentaV15()
                frm.Show()
                Llamar(frm, "AgregarProducto", New VentaV15Service.ProductoItem With {.Id = 1, .Nombre = "Hamburguesa", .Precio1 = 15000}, 2D, 1)
                Llamar(frm, "AgregarProducto", New VentaV15Service.ProductoItem With {.Id = 2, .Nombre = "Gaseosa", .Precio1 = 4000}, 1D, 1)
                Dim desde = DateTime.Now
                ' Each comanda must hold only its own product: 2 x Hamburguesa on one and 1 x
                ' Gaseosa on the other.
                Llamar(frm, "ImprimirComanda", False)
                Dim comandas = Entorno.Impresos(desde, 2)
                Assert.True(comandas.Count = 2, String.Join(vbLf, comandas.Concat(Entorno.Dialogos)))
                Assert.Single(comandas, Function(t) t.Contains("2 x Hamburguesa") AndAlso Not t.Contains("Gaseosa"))
                Assert.Single(comandas, Function(t) t.Contains("1 x Gaseosa") AndAlso Not t.Contains("Hamburguesa"))

                desde = DateTime.Now
                ' Confirming the sale prints the invoice. Its total is 2 x 15000 + 4000 = 34000.
                Llamar(frm, "ConfirmarVenta")
                Dim factura = String.Join(vbLf, Entorno.Impresos(desde))
                Assert.True(factura.Contains("Hamburguesa"), factura & String.Join(vbLf, Entorno.Dialogos))
                Assert.Contains("Gaseosa", factura)
                Assert.Contains("34.000", factura.Replace(",", "."))
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' La impresora de una seccion que no existe: la comanda avisa y las lineas quedan por enviar.
    <Fact>
    Public Sub Comanda_v15_a_impresora_inexistente_avisa_y_no_marca_las_lineas()
        PrepararV15()
        Try
            Dim ds = V15DataServiceFactory.GetService()
            ' Section 7 points at a queue that does not exist.
            ds.ExecuteNonQuery("INSERT INTO categorias (id, nombre, rol, impresora) VALUES (7, 'Cocina', 'seccion', 'Impresora_Que_No_Existe')")
            ds.ExecuteNonQuery("INSERT INTO productos (id, nombre, precio, seccion_id) VALUES (1, 'Hamburguesa', 15000, 7)")
            Using frm As New FrmVentaV15()
                frm.Show()
                Llamar(frm, "AgregarProducto", New VentaV15Service.ProductoItem With {.Id = 1, .Nombre = "Hamburguesa", .Precio1 = 15000}, 1D, 1)
                Llamar(frm, "ImprimirComanda", False)
                Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no es válida (Impresora_Que_No_Existe)"))
                ' Reads the form's private line list. Its single line must have no ImpresoAt
                ' value, and comanda_log must stay empty, so the line is still pending to be sent.
                Dim lineas = CType(GetType(FrmVentaV15).GetField("_lineas", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), IEnumerable(Of VentaV15Service.LineaVenta))
                Assert.True(String.IsNullOrEmpty(lineas.Single().ImpresoAt))
                Assert.Equal(0L, Convert.ToInt64(ds.ExecuteScalar("SELECT COUNT(*) FROM comanda_log")))
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Hoja_de_arqueo_v15_lleva_saldo_inicial_e_ingresos()
        PrepararV15()
        Try
            Dim ds = V15DataServiceFactory.GetService()
            Dim hoy = Date.Today.ToString("yyyy-MM-dd")
            ' One active sale of 27000 today, and an arqueo whose figures add up: 50000 + 27000 -
            ' 0 = 77000.
            ds.ExecuteNonQuery("INSERT INTO ventas (fecha, hora, total, estado) VALUES ('" & hoy & "', '10:00', 27000, 'activa')")
            ds.ExecuteNonQuery("INSERT INTO arqueos (fecha, hora, caja, saldo_inicial, total_ingresos, total_egresos, saldo_final, diferencia) VALUES ('" & hoy & "', '18:00', 'Principal', 50000, 27000, 0, 77000, 0)")
            Using frm As New FrmArqueoV15()
                frm.Show()
                ' Antes de las 5 am el arqueo abre el dia anterior; la hoja es la de hoy.
                DirectCast(GetType(FrmArqueoV15).GetField("_dtpFecha", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), DateTimePicker).Value = Date.Today
                Dim desde = DateTime.Now
                ' The print handler is called directly with the form as sender.
                Llamar(frm, "OnImprimirClick", frm, EventArgs.Empty)
                Dim texto = String.Join(vbLf, Entorno.Impresos(desde))
                Assert.True(texto.Contains("Arqueo de Caja"), texto & String.Join(vbLf, Entorno.Dialogos))
                Assert.Contains("50.000", texto.Replace(",", "."))
                Assert.Contains("27.000", texto.Replace(",", "."))
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

End Class
