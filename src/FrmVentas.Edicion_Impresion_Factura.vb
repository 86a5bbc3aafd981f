' Handles editing, deleting and ticket printing for the open table's order, which the Ordenes grid
' shows. The edit and delete handlers put SQL into the shared Instruccion and Comando pair, run it
' with Fun_Ejecutar_Consulta("Datos"), then call LlenarGrid. Each change therefore reaches the
' Mesa table before the grid is redrawn. Rows are limited to the open table through the @Mesa
' parameter bound to Nombre_Mesa, and characters 5–6 of that name are read as its number. The
' PrintPage handler either passes the work to ImprimirFacturaCarta or draws a narrow receipt from
' the grid rows, the customer fields and the Respuesta array. Option Compare Text makes every =
' and <> string comparison here ignore case, including the checks for "Descuento", "Nueva" and the
' payment types.
Option Compare Text

Imports System.Drawing.Printing

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Runs after any cell edit in Ordenes and always reads the current row, not e.RowIndex. The
    ''' numeric and greater-than-zero check is on the cell at index 1, while the values below are
    ''' read by column name.
    ''' </summary>
    Private Sub Modificar_Orden(sender As Object, e As DataGridViewCellEventArgs) Handles Ordenes.CellValueChanged

        If IsNumeric(Ordenes.Rows(Ordenes.CurrentRow.Index).Cells(1).Value) AndAlso Ordenes.Rows(Ordenes.CurrentRow.Index).Cells(1).Value > 0 Then
            Dim Producto As String = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Producto").Value
            ' Precio and Total are Integer, so the cell value is converted on assignment and the
            ' product is rounded by CInt, which rounds halves to even. For example, 1.5 x 3 = 4.5
            ' gives 4, and 2.5 x 3 = 7.5 gives 8.
            Dim Cantidad As Double = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Cantidad").Value
            Dim Precio As Integer = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Precio").Value
            Dim Total As Integer
            Dim ID As Integer = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("ID").Value
            ' A discount line is stored with a negative quantity, so its total subtracts from the
            ' order. For example, Cantidad 1 and Precio 5000 become Cantidad -1 and Total -5000.
            If Producto = "Descuento" Then
                Cantidad *= (-1)
            End If
            Total = CInt(Cantidad * Precio)
            Instruccion = "UPDATE Mesa SET "
            Instruccion += "CANTIDAD = @Cantidad, "
            Instruccion += "TOTAL = @Total "
            ' The row ID is joined into the SQL text, while the quantity, total and table name are
            ' bound as parameters. Matching on Mesa as well keeps the update inside the open
            ' table.
            Instruccion += "WHERE ID = " & ID & " AND Mesa = @Mesa"
            With Comando
                .CommandText = Instruccion
                ' Comando is shared by every query in the form, so old parameters are cleared
                ' before new ones are added.
                .Parameters.Clear()
                .Parameters.AddWithValue("@Cantidad", Cantidad)
                .Parameters.AddWithValue("@Total", Total)
                .Parameters.AddWithValue("@Mesa", Nombre_Mesa)
            End With
            Fun_Ejecutar_Consulta("Datos")
            LlenarGrid()
        Else
            ' A rejected value is not saved; LlenarGrid is still called, as in the success branch.
            MsgBox("Estas ingresando un valor no valido", MsgBoxStyle.Critical, Nombre_Empresa)
            LlenarGrid()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected grid row from Mesa after a Yes/No confirmation. Which columns the WHERE
    ''' clause matches depends on Modo_App and on the row's Estado.
    ''' </summary>
    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        Dim Respuesta As MsgBoxResult
        Dim ID As Integer
        Dim precio As Integer
        Dim ID_Venta As Integer
        Dim Sw_Producto As String
        Dim Estado_Producto As String
        Dim Hora_Ord As Date

        If Ordenes.Rows.Count > 0 Then
            Respuesta = MsgBox("¿Esta seguro que desea eliminar el registro?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa)
            If Respuesta = MsgBoxResult.Yes Then
                Sw_Producto = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Producto").Value
                ' Deleting a delivery line also clears the delivery flag and unchecks its radio
                ' button, so the order no longer counts as a delivery. String.Contains is an
                ' ordinal method, so this test is case-sensitive despite Option Compare Text.
                If Sw_Producto.Contains("Domicilio") Then
                    Domicilio = "No"
                    Rdb_Domicilio.Checked = False
                End If

                ID = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("ID").Value
                precio = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Precio").Value
                Estado_Producto = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Estado").Value

                ' The order time is read only in mode 0 and only when the cell is not DBNull.
                ' Otherwise Hora_Ord keeps the default Date value.
                If CDbl(Modo_App) = 0 Then
                    If Not IsDBNull(Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Hora").Value) Then
                        Hora_Ord = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Hora").Value
                    End If
                End If

                Dim Cantidad As String = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("Cantidad").Value
                ' Comparing a Date with Nothing compares it with the default Date. So the deletion
                ' notice is sent only when an order time was actually read above.
                If Hora_Ord <> Nothing Then
                    Notificacion_Accion("Modificacion Orden", "Eliminada", Sw_Producto, "", precio, Hora_Ord, "", Nothing, Cantidad, Nothing)
                End If

                ' In mode 4, rows are matched by ID_Venta and price instead of by row ID.
                If CDbl(Modo_App) = 4 Then
                    ID_Venta = Ordenes.Rows(Ordenes.CurrentRow.Index).Cells("ID_Venta").Value
                    Instruccion = "DELETE ID_Venta FROM Mesa WHERE ID_Venta = " & ID_Venta & " AND Precio = " & precio & " AND Mesa = @Mesa"
                    With Comando
                        .CommandText = Instruccion
                        .Parameters.Clear()
                        .Parameters.AddWithValue("@Mesa", Nombre_Mesa)
                    End With
                Else
                    ' Rows whose Estado is "Nueva" are matched without the Hora column. Any other
                    ' Estado also has to match the order time.
                    If Estado_Producto = "Nueva" Then
                        Instruccion = "DELETE ID FROM Mesa WHERE ID = " & ID & " AND Precio = " & precio & " AND Mesa = @Mesa AND Estado = @Estado "
                        With Comando
                            .CommandText = Instruccion
                            .Parameters.Clear()
                            .Parameters.AddWithValue("@Mesa", Nombre_Mesa)
                            .Parameters.AddWithValue("@Estado", Estado_Producto)
                        End With
                    Else
                        ' Outside mode 0, Hora_Ord was never assigned, so @Hora is bound to the
                        ' default Date value.
                        Instruccion = "DELETE ID FROM Mesa WHERE ID = " & ID & " AND Precio = " & precio & " AND Mesa = @Mesa AND Estado = @Estado AND Hora = @Hora  "
                        With Comando
                            .CommandText = Instruccion
                            .Parameters.Clear()
                            .Parameters.AddWithValue("@Mesa", Nombre_Mesa)
                            .Parameters.AddWithValue("@Estado", Estado_Producto)
                            .Parameters.AddWithValue("@Hora", Hora_Ord)
                        End With
                    End If
                End If

                Fun_Ejecutar_Consulta("Datos")
                LlenarGrid()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Clears the whole open order. It sends one deletion notice per timed row, deletes every Mesa
    ''' row for this table, then resets the delivery state and the table's entry in Orden.
    ''' </summary>
    Private Sub Eliminar_Todo_Click(sender As Object, e As EventArgs) Handles Eliminar_Todo.Click
        Dim Respuesta As MsgBoxResult
        Dim precio As Integer
        ' Hora_Ord starts as Nothing, which VB treats as equal to "", so no notice is sent until a
        ' row's Hora has been read.
        Dim Hora_Ord As String = Nothing
        Dim sw_Producto As String
        Dim Cantidad As String
        Dim Nro_Mesa As Integer

        If Ordenes.Rows.Count > 0 Then
            Respuesta = MsgBox("¿Esta seguro que desea eliminar todos los registros?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa)
            If Respuesta = MsgBoxResult.Yes Then
                For Each row As DataGridViewRow In Ordenes.Rows
                    sw_Producto = row.Cells("Producto").Value
                    precio = row.Cells("Precio").Value

                    If CDbl(Modo_App) = 0 Then
                        If Not IsDBNull(row.Cells("Hora").Value) Then
                            Hora_Ord = row.Cells("Hora").Value
                        End If
                    End If

                    Cantidad = row.Cells("Cantidad").Value
                    If Hora_Ord <> "" Then
                        Notificacion_Accion("Modificacion Orden", "Eliminada", sw_Producto, "", precio, Hora_Ord, "", Nothing, Cantidad, Nothing)
                        ' Hora_Ord is reset after each notice. A later row with a DBNull Hora then
                        ' does not reuse the previous row's time.
                        Hora_Ord = ""
                    End If
                Next

                ' A single statement removes every row for the table, after the loop has sent the
                ' per-row notices.
                Instruccion = "DELETE FROM Mesa WHERE Mesa = @Mesa"
                With Comando
                    .CommandText = Instruccion
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@Mesa", Nombre_Mesa)
                End With
                Fun_Ejecutar_Consulta("Datos")

                Domicilio = "No"
                Rdb_Domicilio.Checked = False

                ' Characters 5–6 of the table name are taken as its number. For a name such as
                ' "Mesa07", Mid gives "07" and CInt gives 7, so Orden(7) is set to "No".
                Nro_Mesa = CInt(Mid(Nombre_Mesa, 5, 2))
                Orden(Nro_Mesa) = "No"

                LlenarGrid()
                ' The total box is cleared here because the order is now empty.
                Txt_Total.Text = ""
            End If

        End If
    End Sub
    ''' <summary>
    ''' Removes a product everywhere it appears. It deletes the Productos row by ID, then deletes by
    ''' name from Insumos_Asignados, from Mesa in all tables, and from Insumos where the supply name
    ''' equals the product name. Each statement runs separately through Fun_Ejecutar_Consulta before
    ''' the next one is built.
    ''' </summary>
    Private Sub Eliminar_Venta_Unica(ID_Producto As Integer, Producto As String)
        Instruccion = "DELETE ID FROM Productos WHERE ID = " & ID_Producto & " "
        With Comando
            .CommandText = Instruccion
            .Parameters.Clear()
        End With
        Fun_Ejecutar_Consulta("Datos")

        Instruccion = "DELETE Producto FROM Insumos_Asignados WHERE Producto = @Producto "
        With Comando
            .CommandText = Instruccion
            .Parameters.Clear()
            .Parameters.AddWithValue("@Producto", Producto)
        End With
        Fun_Ejecutar_Consulta("Datos")

        Instruccion = "DELETE Producto FROM Mesa WHERE Producto = @Producto "
        With Comando
            .CommandText = Instruccion
            .Parameters.Clear()
            .Parameters.AddWithValue("@Producto", Producto)
        End With
        Fun_Ejecutar_Consulta("Datos")

        Instruccion = "DELETE Insumo FROM Insumos WHERE Insumo = @Producto "
        With Comando
            .CommandText = Instruccion
            .Parameters.Clear()
            .Parameters.AddWithValue("@Producto", Producto)
        End With
        Fun_Ejecutar_Consulta("Datos")

        ' The product combo is reloaded so the deleted product no longer appears in it.
        Llenar_Cmb_Productos()
        Cmb_Producto.ResetText()
    End Sub

    ''' <summary>
    ''' Draws the whole receipt on one page, because e.HasMorePages is never set. Tamaño_Linea is
    ''' the running vertical position, and each block below moves it down before or after it draws.
    ''' </summary>
    Private Sub HojaImpresion_PrintPage(sender As Object, e As PrintPageEventArgs) Handles HojaImpresion.PrintPage
        ' Scaling is applied before anything is drawn, so it covers both the letter-size layout
        ' and the ticket layout.
        AjustarEscalaHoja(sender, e)
        Try
            ' The letter-size format is drawn entirely by ImprimirFacturaCarta. Nothing below runs
            ' for it.
            If Formato_Impresion = "Carta" Then
                ImprimirFacturaCarta(e)
                Exit Sub
            End If

            Dim Cantidad As Double
            Dim Producto, Precio, Total As String
            Dim Nro_Filas As Integer = Ordenes.RowCount
            Dim Cont_Filas As Integer
            Dim Fuente As Font = New Font("Arial", 10, FontStyle.Bold)
            Dim Tamaño_Linea As Integer
            Dim Arreglo As Array = Nothing
            Dim Contador As Integer
            Dim Textounido As String = Nothing
            Dim TextoAntes As String = Nothing
            Dim Posición_X() As Object
            ' Characters 5–6 of the table name are taken as the order number. A value of 0 (for
            ' example "00") prints as "Caja" instead.
            Dim N_Mesa As String = Mid(Nombre_Mesa, 5, 2)
            Dim Numero As String
            Dim ancho_util As Integer = Nothing
            Dim caracteres As Integer
            Dim formato As New StringFormat
            formato.Alignment = StringAlignment.Center
            formato.LineAlignment = StringAlignment.Center
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            formato.FormatFlags = StringFormatFlags.NoClip

            If CDbl(N_Mesa) = 0 Then
                N_Mesa = "Caja"
            End If
            Tamaño_Linea += 80

            ' A print limit of 21 selects the narrower layout. ancho_util is the width used to
            ' center the header text.
            If Limite_Impresion = 21 Then
                Tamaño_Linea = 170

                ' Posición_X(0) is the logo's x position and Posición_X(6) is the x position of
                ' the thank-you lines. The other entries are not read in this method.
                Posición_X = {5, 18, 39, 36, 25, 32, 15}
                ancho_util = 180
            Else
                Tamaño_Linea = 170
                Posición_X = {45, 70, 80, 81, 70, 71, 60}
                ancho_util = 245
            End If

            ' The logo fills y 5 to 155. The header text therefore starts at y 170, set in both
            ' branches above.
            e.Graphics.DrawImage(PictureBox1.Image, Posición_X(0), 5, 180, 150)

            Dim letraTitulo As New Font("Arial", 10, FontStyle.Bold)
            Dim letraNormal As New Font("Arial", 10, FontStyle.Regular)

            Fuente = letraTitulo

            ' Centred text is drawn in a rectangle from x 0 to ancho_util. The centre is 90 in the
            ' narrow layout and 122.5 in the wide one.
            e.Graphics.DrawString(Nombre_Empresa.Trim, letraTitulo, Brushes.Black, New RectangleF(0, Tamaño_Linea, ancho_util, letraTitulo.Height), formato)

            ' Each optional header line, such as NIT, phone, city or address, adds 18 units only
            ' when its value is not blank. Missing fields therefore leave no gap.
            If Not String.IsNullOrWhiteSpace(Nit_Empresa) Then
                Tamaño_Linea += 18
                DibujarPrefijoValorCentrado(e.Graphics, "NIT:", Nit_Empresa.Trim, letraTitulo, letraNormal, ancho_util, Tamaño_Linea)
            End If

            If Not String.IsNullOrWhiteSpace(Telefono) Then
                Tamaño_Linea += 18
                DibujarPrefijoValorCentrado(e.Graphics, "Tel:", Telefono.Trim, letraTitulo, letraNormal, ancho_util, Tamaño_Linea)
            End If

            If Not String.IsNullOrWhiteSpace(Ciudad_Empresa) Then
                Tamaño_Linea += 18
                e.Graphics.DrawString(Ciudad_Empresa.Trim, letraNormal, Brushes.Black, New RectangleF(0, Tamaño_Linea, ancho_util, letraNormal.Height), formato)
            End If

            If Not String.IsNullOrWhiteSpace(Direccion_Empresa) Then
                Tamaño_Linea += 18
                e.Graphics.DrawString(Direccion_Empresa.Trim, letraNormal, Brushes.Black, New RectangleF(0, Tamaño_Linea, ancho_util, letraNormal.Height), formato)
            End If

            Tamaño_Linea += 30

            Fuente = New Font("Arial", 6, FontStyle.Bold)
            e.Graphics.DrawString("No responsable de IVA", Fuente, Brushes.Black, New RectangleF(0, Tamaño_Linea, ancho_util, Fuente.Height), formato)
            Fuente = New Font("Arial", 8, FontStyle.Regular)

            Tamaño_Linea += 15
            e.Graphics.DrawString("Factura #:" & ID_Factura, Fuente, Brushes.Black, 5, Tamaño_Linea)

            Tamaño_Linea += 15
            e.Graphics.DrawString("Orden: " & N_Mesa, Fuente, Brushes.Black, 5, Tamaño_Linea)

            Tamaño_Linea += 15
            e.Graphics.DrawString(Date.Now.ToShortDateString() & " " & Date.Now.ToShortTimeString, Fuente, Brushes.Black, 5, Tamaño_Linea)

            Tamaño_Linea += 20

            ' Each grid row takes 30 units: the product name in bold, then "quantity x price =
            ' total" 15 units lower. For example, 2, 3500 and 7000 print as "2x$3,500=$7,000",
            ' using the current culture's group separator.
            For Cont_Filas = 0 To Nro_Filas - 1
                Producto = Ordenes.Rows(Cont_Filas).Cells("Producto").Value
                Cantidad = Ordenes.Rows(Cont_Filas).Cells("Cantidad").Value
                Precio = Ordenes.Rows(Cont_Filas).Cells("Precio").Value
                Total = Ordenes.Rows(Cont_Filas).Cells("Total").Value
                Precio = Format(CDec(Precio), "$#,##0")
                Total = Format(CDec(Total), "$#,##0")

                Fuente = New Font("Arial", 10, FontStyle.Bold)

                e.Graphics.DrawString("-" & Producto, Fuente, Brushes.Black, 1, Tamaño_Linea)

                Fuente = New Font("Arial", 10, FontStyle.Regular)

                e.Graphics.DrawString(Cantidad & "x" & Precio & "=" & Total, Fuente, Brushes.Black, 10, Tamaño_Linea + 15)

                Tamaño_Linea = Tamaño_Linea + 30
            Next

            Tamaño_Linea += 10
            ' Respuesta(2) and Respuesta(3) hold the amount paid and the change. When they are
            ' empty, the paid amount falls back to the displayed total and the change falls back
            ' to "$0".
            Dim Efectivo As String = Respuesta(2)
            Dim Cambio As String = Respuesta(3)
            If Efectivo = "" Then
                Efectivo = Txt_Total.Text
            End If
            If Cambio = "" Then
                Cambio = "$0"
            End If

            ' Respuesta(0) selects the footer. A quote shows only the quoted total, and a pre-sale
            ' may add a tip. Any other value is a sale, which shows the payment lines.
            If Respuesta(0) = "Cotizacion" Then
                Fuente = New Font("Arial", 10, FontStyle.Regular)
                e.Graphics.DrawString("Cotizacion= " & Txt_Total.Text, Fuente, Brushes.Black, 20, Tamaño_Linea)
                Tamaño_Linea += 20
                Fuente = New Font("Arial", 10, FontStyle.Regular)
                e.Graphics.DrawString("¡Gracias por su Visita!", Fuente, Brushes.Black, Posición_X(6), Tamaño_Linea)

            ElseIf Respuesta(0) = "Pre-Venta" Then

                ' A tip applies to pre-sales unless the Propina setting is "0". It is 10% of
                ' Total_Factura and is added into Total_Factura itself; for example, 50000 becomes
                ' a 5000 tip and 55000. The field holds the tipped amount after this page is
                ' drawn.
                If Tabla_Configuracion.Rows(0)("Propina").ToString <> "0" Then
                    Total_Propina = Total_Factura * 0.1
                    Total_Factura += Total_Propina
                    Fuente = New Font("Arial", 10, FontStyle.Regular)
                    e.Graphics.DrawString("Subtotal= " & Txt_Total.Text, Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Tamaño_Linea += 15
                    e.Graphics.DrawString("Propina= " & Format(CDec(Total_Propina), "$#,##0"), Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Tamaño_Linea += 30
                    Fuente = New Font("Arial", 10, FontStyle.Regular)
                    e.Graphics.DrawString("Pre-Venta= " & Format(CDec(Total_Factura), "$#,##0"), Fuente, Brushes.Black, 20, Tamaño_Linea)
                    Tamaño_Linea += 30
                Else
                    Fuente = New Font("Arial", 10, FontStyle.Regular)
                    e.Graphics.DrawString("Pre-Venta= " & Txt_Total.Text, Fuente, Brushes.Black, 20, Tamaño_Linea)
                    Tamaño_Linea += 30
                End If

                Fuente = New Font("Arial", 10, FontStyle.Regular)
                e.Graphics.DrawString("¡Gracias por su Visita!", Fuente, Brushes.Black, Posición_X(6), Tamaño_Linea)
            Else
                ' For a sale, a non-zero Total_Propina from earlier shows the subtotal, tip and
                ' tipped total. A zero tip shows the displayed total only.
                If Total_Propina <> Nothing Then
                    Fuente = New Font("Arial", 10, FontStyle.Regular)
                    e.Graphics.DrawString("Subtotal= " & Txt_Total.Text, Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Tamaño_Linea += 15
                    e.Graphics.DrawString("Propina= " & Format(CDec(Total_Propina), "$#,##0"), Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Tamaño_Linea += 30
                    Fuente = New Font("Arial", 10, FontStyle.Bold)
                    e.Graphics.DrawString("Total= " & Format(CDec(Total_Factura), "$#,##0"), Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Tamaño_Linea += 15
                    ' For a transfer, the paid amount is labelled "Transferencia" and no change
                    ' line is drawn. For "Multiple", the second value is labelled "Transferencia"
                    ' instead of "Cambio".
                    If Respuesta(0) = "Transferencia" Then
                        e.Graphics.DrawString("Transferencia= " & Efectivo, Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Else
                        e.Graphics.DrawString("Efectivo= " & Efectivo, Fuente, Brushes.Black, 40, Tamaño_Linea)
                        Tamaño_Linea += 15
                        If Respuesta(0) = "Multiple" Then
                            e.Graphics.DrawString("Transferencia= " & Cambio, Fuente, Brushes.Black, 40, Tamaño_Linea)
                        Else
                            e.Graphics.DrawString("Cambio= " & Cambio, Fuente, Brushes.Black, 40, Tamaño_Linea)
                        End If
                    End If
                Else
                    Fuente = New Font("Arial", 10, FontStyle.Regular)
                    e.Graphics.DrawString("Total= " & Txt_Total.Text, Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Tamaño_Linea += 15
                    If Respuesta(0) = "Transferencia" Then
                        e.Graphics.DrawString("Transferencia= " & Efectivo, Fuente, Brushes.Black, 40, Tamaño_Linea)
                    Else
                        e.Graphics.DrawString("Efectivo= " & Efectivo, Fuente, Brushes.Black, 40, Tamaño_Linea)
                        Tamaño_Linea += 15
                        If Respuesta(0) = "Multiple" Then
                            e.Graphics.DrawString("Transferencia= " & Cambio, Fuente, Brushes.Black, 40, Tamaño_Linea)
                        Else
                            e.Graphics.DrawString("Cambio= " & Cambio, Fuente, Brushes.Black, 40, Tamaño_Linea)
                        End If
                    End If

                End If
            End If

            ' The "Datos Cliente:" heading appears only when at least one of the name, phone or
            ' address fields is filled in.
            If Txt_Cliente.Text <> "" Or Txt_Telefono.Text <> "" Or Direccion.Text <> "" Then
                Tamaño_Linea += 40
                Fuente = New Font("Arial", 10, FontStyle.Bold)
                e.Graphics.DrawString("Datos Cliente:", Fuente, Brushes.Black, 1, Tamaño_Linea)
            End If

            Fuente = New Font("Arial", 10, FontStyle.Regular)

            If Txt_Cliente.Text <> "" Then
                Tamaño_Linea += 15

                e.Graphics.DrawString("Nombre: " & Txt_Cliente.Text, Fuente, Brushes.Black, 1, Tamaño_Linea)

                Tamaño_Linea += 15

                ' The extra customer datum is skipped only when its type is "Telefono" and a phone
                ' number is present. That phone is then printed once, in the block below.
                If Cmb_TCliente.Text <> "Telefono" Or Txt_Telefono.Text = "" Then
                    e.Graphics.DrawString(Cmb_TCliente.Text & ": " & Cmb_Dato.Text, Fuente, Brushes.Black, 1, Tamaño_Linea)
                End If
            End If

            If Txt_Telefono.Text <> "" Then
                caracteres = 19
                ' The phone number is grouped 3-3-4. For example, "3001234567" prints as "300 123
                ' 4567"; characters past the tenth are not printed.
                Numero = Mid(Txt_Telefono.Text, 1, 3) & " " & Mid(Txt_Telefono.Text, 4, 3) & " " & Mid(Txt_Telefono.Text, 7, 4)
                Tamaño_Linea += 15

                e.Graphics.DrawString("Telefono:" & Numero, Fuente, Brushes.Black, 1, Tamaño_Linea)
            End If

            If Direccion.Text <> "" Then
                Tamaño_Linea += 15

                e.Graphics.DrawString("Direccion:", Fuente, Brushes.Black, 1, Tamaño_Linea)

                Tamaño_Linea += 15

                Textounido = LCase(Direccion.Text)

                ' An address longer than Limite_Impresion + 9 characters (30 when the limit is 21)
                ' is wrapped word by word. A shorter one is printed on a single line.
                If Textounido.Length > Limite_Impresion + 9 Then

                    Arreglo = Textounido.Split(" ")
                    Textounido = ""
                    TextoAntes = ""

                    ' The loop adds one word at a time and looks ahead at the next word. When
                    ' adding it would pass the limit, the line built so far is printed and a new
                    ' one begins. An address with no spaces gives UBound 0, so the loop body never
                    ' runs and no address line is drawn.
                    For Contador = 0 To UBound(Arreglo) - 1
                        Textounido += " " & Arreglo(Contador)
                        TextoAntes = Textounido & " " & (Arreglo(Contador + 1)).ToString
                        If TextoAntes.Length > Limite_Impresion + 9 Then

                            e.Graphics.DrawString(Textounido.Trim, Fuente, Brushes.Black, 1, Tamaño_Linea)
                            Tamaño_Linea += 15
                            Textounido = ""
                            TextoAntes = ""

                        End If

                        ' On the last pass, the final word is appended and printed. After a flush
                        ' TextoAntes is "", so the final word is printed on its own line.
                        If Contador = UBound(Arreglo) - 1 And TextoAntes.Length <= Limite_Impresion + 9 Then
                            Textounido = Textounido + " " + Arreglo(Contador + 1)
                            e.Graphics.DrawString(Textounido.Trim, Fuente, Brushes.Black, 1, Tamaño_Linea)
                            Tamaño_Linea += 15
                            Textounido = ""
                        End If
                    Next
                Else
                    e.Graphics.DrawString(Textounido.Trim, Fuente, Brushes.Black, 1, Tamaño_Linea)
                    Tamaño_Linea += 15
                End If
            End If

            Tamaño_Linea += 20

            ' Pre-sales get no purchase thank-you line. A quote gets both the visit thank-you and
            ' this one.
            If Respuesta(0) <> "Pre-Venta" Then
                Fuente = New Font("Arial", 10, FontStyle.Regular)
                e.Graphics.DrawString("¡Gracias por su Compra!", Fuente, Brushes.Black, Posición_X(6), Tamaño_Linea)
                Tamaño_Linea += 20
            End If

            Fuente = New Font("Arial", 5, FontStyle.Regular)
            e.Graphics.DrawString("Factura impresa por software Callavia Digital", Fuente, Brushes.Black, 8, Tamaño_Linea)
            Fuente = New Font("Arial", 8, FontStyle.Regular)

            ' The space returned by Fun_Extender_Factura moves the closing "_" mark further down
            ' the page.
            Tamaño_Linea += Fun_Extender_Factura()
            e.Graphics.DrawString("_", Fuente, Brushes.Black, 8, Tamaño_Linea)

        Catch ex As Exception

            ' Any drawing error is shown in a message box. The page is left as far as it had been
            ' drawn.
            MessageBox.Show("ERROR: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


End Class
