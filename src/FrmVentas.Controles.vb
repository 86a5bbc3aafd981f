' Event handlers for the sales form's controls. They close the form and either keep or delete its
' Mesas row, load online orders through FrmConect, and save mechanic and vehicle data into
' Mesas.Informacion. They also look up one of three product prices, filter keystrokes, and draw
' centred text on a print page. The handlers share module-level state: each query is placed in
' Instruccion before Fun_Ejecutar_Consulta or Fun_Verificar_Consulta runs it, Nombre_Mesa selects
' the Mesas row, and Respuesta carries values between dialogs. Option Compare Text makes string
' comparisons such as Domicilio = "Si" ignore case.
Option Compare Text

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' If the order grid has rows, the table is saved through Actualizar_Mesas and marked green;
    ''' otherwise it is marked white and its Mesas row is deleted. A pending home delivery can then
    ''' be printed. Choosing Yes returns early, so the form stays open and its shared state is kept.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' This TextBox is never shown; it only carries the name "Domicilio" and the current
        ' Domicilio value into Actualizar_Mesas.
        Dim Mesa As New TextBox
        If Ordenes.Rows.Count > 0 Then
            Mesa.Name = "Domicilio"
            Mesa.Text = Domicilio
            Actualizar_Mesas(Mesa)
            Casilla.BackColor = Color.LawnGreen
        Else
            Casilla.BackColor = Color.White

            ' When Modo_App is 4, the row and any Informacion written by Confirmar_Mecanico are
            ' kept even when the grid is empty.
            If Modo_App <> 4 Then
                ' Single quotes are doubled so the name stays inside the SQL literal; for example,
                ' Mesa 'A' becomes Mesa ''A''.
                Instruccion = "DELETE FROM Mesas WHERE Mesa = '" & Replace(Nombre_Mesa, "'", "''") & "'"
                Fun_Ejecutar_Consulta("Datos")
            End If
        End If

        If Domicilio = "Si" Then
            Dim Imprimir As MsgBoxResult = MsgBox("Ha registrado un domicilio, ¿desea imprimirlo?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa)

            If Imprimir = MsgBoxResult.Yes Then
                Registrar.PerformClick()
                Return
            Else
                Domicilio = "No"
            End If
        End If
        ' Restricciones.Restriccion_Version reads the shared Restriccion field, so the field is
        ' set before each of the two calls.
        Restriccion = "Lista-Taller"
        Restricciones.Restriccion_Version()
        Restriccion = "Lista-Ventas"
        Restricciones.Restriccion_Version()

        ' Clears shared state so the next time a sale window opens it does not inherit this
        ' table's answers.
        Mesa_Abierta = 0
        Respuesta(0) = Nothing
        Respuesta(1) = Nothing
        Respuesta(2) = Nothing
        Respuesta(3) = Nothing
        Respuesta(4) = Nothing
        Temporal = Nothing
        ' Close before Dispose: a modal form disposed first leaves its owner disabled under Mono.
        Me.Close()
        Me.Dispose()
        GC.Collect()  'LIBERAR MEMORIA RAM
    End Sub

    ''' <summary>
    ''' Runs only on an empty grid. Respuesta(1) and (2) are cleared before the dialog so stale
    ''' values cannot be mistaken for its results, and cleared again afterwards. Values that come
    ''' back are trimmed, lowercased and placed in Mesa.Direccion and Mesa.Anotaciones before
    ''' LlenarGrid runs.
    ''' </summary>
    Private Sub Orden_Online_Click(sender As Object, e As EventArgs) Handles Orden_Online.Click
        If Ordenes.Rows.Count = 0 Then
            Respuesta(1) = Nothing
            Respuesta(2) = Nothing
            FrmConect.ShowDialog()
            If Not IsNothing(Respuesta(1)) Then Mesa.Direccion.Text = LCase(Trim(Respuesta(1).ToString))
            If Not IsNothing(Respuesta(2)) Then Mesa.Anotaciones.Text = LCase(Trim(Respuesta(2).ToString))

            LlenarGrid()
            Respuesta(1) = Nothing
            Respuesta(2) = Nothing
        Else
            MsgBox("La ventana de venta no debe tener informacion, para poder cargar las ordenes online", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Nombre_Empresa)
        End If
    End Sub

    ''' <summary>
    ''' Builds Datos and upserts it into Mesas.Informacion: a count query picks INSERT or UPDATE.
    ''' When Modo_App is 4, only the mechanic is needed. Otherwise all three fields are required and
    ''' joined with hyphens, so "T1", "X" and "ABC123" become "T1-X-ABC123". Afterwards the inputs
    ''' are locked and only Eliminar_Datos can unlock them.
    ''' </summary>
    Private Sub Confirmar_Mecanico(sender As Object, e As EventArgs) Handles Confirmar.Click
        Dim Mecanico = Cmb_Tecnico.Text
        Dim Linea = Txt_Modelo.Text
        Dim Placa = Txt_Placa.Text
        Dim Datos As String = ""

        If Modo_App = 4 Then

            If Mecanico <> "" Then
                Datos = Mecanico

                'VERIFICO SI EXISTE LA MESA EN LA BASE DE DATOS'
                Instruccion = "SELECT COUNT(Mesa) FROM Mesas WHERE Mesa= '" & Replace(Nombre_Mesa, "'", "''") & "'"
                ' A count of 0 means no row exists yet for this table.
                If Fun_Verificar_Consulta("Datos") = 0 Then

                    Instruccion = "INSERT INTO Mesas (Mesa, Informacion)"
                    Instruccion += "VALUES ('" & Replace(Nombre_Mesa, "'", "''") & "','" & Replace(Datos, "'", "''") & "')"

                    Fun_Ejecutar_Consulta("Datos")
                Else
                    Instruccion = "UPDATE Mesas SET "
                    Instruccion += "Informacion ='" & Replace(Datos, "'", "''") & "'"
                    Instruccion += "WHERE Mesa = '" & Replace(Nombre_Mesa, "'", "''") & "'"

                    Fun_Ejecutar_Consulta("Datos")
                End If

                Cmb_Tecnico.Enabled = False
                Confirmar.Enabled = False
                Eliminar_Datos.Enabled = True
                Cmb_Producto.Focus()
                ' Returning here keeps mode 4 away from the three-field path below.
                Return
            Else
                MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Nombre_Empresa)
                Cmb_Tecnico.Focus()
                Return
            End If
        End If

        If Mecanico <> "" And Linea <> "" And Placa <> "" Then
            Datos = Mecanico & "-" & Linea & "-" & Placa

            'VERIFICO SI EXISTE LA MESA EN LA BASE DE DATOS'
            Instruccion = "SELECT COUNT(Mesa) FROM Mesas WHERE Mesa= '" & Replace(Nombre_Mesa, "'", "''") & "'"
            If Fun_Verificar_Consulta("Datos") = 0 Then

                Instruccion = "INSERT INTO Mesas (Mesa, Informacion)"
                Instruccion += "VALUES ('" & Replace(Nombre_Mesa, "'", "''") & "','" & Replace(Datos, "'", "''") & "')"

                Fun_Ejecutar_Consulta("Datos")
            Else
                Instruccion = "UPDATE Mesas SET "
                Instruccion += "Informacion ='" & Replace(Datos, "'", "''") & "'"
                Instruccion += "WHERE Mesa = '" & Replace(Nombre_Mesa, "'", "''") & "'"

                Fun_Ejecutar_Consulta("Datos")
            End If

            Cmb_Tecnico.Enabled = False
            Txt_Modelo.Enabled = False
            Txt_Placa.Enabled = False
            Confirmar.Enabled = False
            Eliminar_Datos.Enabled = True
            Cmb_Producto.Focus()
        Else
            MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Nombre_Empresa)
            Cmb_Tecnico.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when a mechanic is filled in, then hands the work to
    ''' Borrar_Datos.
    ''' </summary>
    Private Sub Eliminar_Datos_Click(sender As Object, e As EventArgs) Handles Eliminar_Datos.Click
        If Cmb_Tecnico.Text <> "" Then
            Dim Datos As MsgBoxResult = MsgBox("¿Esta seguro que desea eliminar los datos ingresados?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa)

            If Datos = MsgBoxResult.Yes Then
                Borrar_Datos()
                Cmb_Tecnico.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets Informacion to Null but keeps the row, then returns the controls to their state before
    ''' Confirmar. If the query throws, the reset lines are skipped and the full exception text is
    ''' shown.
    ''' </summary>
    Private Sub Borrar_Datos()

        Try
            Instruccion = "UPDATE Mesas SET "
            Instruccion += "Informacion = Null "
            Instruccion += "WHERE Mesa = '" & Replace(Nombre_Mesa, "'", "''") & "'"
            Fun_Ejecutar_Consulta("Datos")

            Cmb_Tecnico.ResetText()
            Txt_Modelo.Clear()
            Txt_Placa.Clear()
            Cmb_Tecnico.Enabled = True
            Txt_Modelo.Enabled = True
            Txt_Placa.Enabled = True
            Confirmar.Enabled = True
            Eliminar_Datos.Enabled = False

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Nombre_Empresa)
            Exit Sub
        End Try

    End Sub

    Private Sub Cliente_Nuevo_Click(sender As Object, e As EventArgs) Handles Cliente_Nuevo.Click
        ' In "GM" installer mode, Restriccion_Version runs with "Clientes" in place of the client
        ' form; otherwise the Agregar button is made visible before the modal opens.
        If Modo_Instalador = "GM" Then
            Restriccion = "Clientes"
            Restricciones.Restriccion_Version()
        Else
            FrmClientes.Agregar.Visible = True
            FrmClientes.ShowDialog()
        End If
    End Sub

    Private Sub Cmb_Precio_Leave(sender As Object, e As EventArgs) Handles Cmb_Precio.Leave
        ' Typed text that matches no list item leaves SelectedIndex at -1, so the text is rejected
        ' and cleared.
        If Cmb_Precio.SelectedIndex = -1 And Cmb_Precio.Text <> "" Then
            MsgBox("Selecione una opcion valida", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Nombre_Empresa)
            Cmb_Precio.ResetText()
            Cmb_Precio.Focus()
        Else
            If Cmb_Precio.Text = "" Then Return
            If Cmb_Producto.Text = "" Then
                Cmb_Precio.ResetText()
                Return
            End If

            ' Comando is shared, so its parameters are cleared before and after use. Txt_ID must
            ' hold a number for CLng to succeed.
            Comando.CommandType = CommandType.Text
            Comando.Connection = Conexion_Datos
            Instruccion = "SELECT Precio, Precio_2, Precio_3 FROM Productos WHERE ID = @ID"
            Comando.CommandText = Instruccion
            Comando.Parameters.Clear()
            Dim ParametroID = Comando.CreateParameter()
            ParametroID.ParameterName = "@ID"
            ParametroID.Value = CLng(Txt_ID.Text)
            Comando.Parameters.Add(ParametroID)
            Lector = Comando.ExecuteReader

            If Lector.HasRows Then
                Do While Lector.Read
                    ' The combo text is converted to a number for this comparison, so "1" matches
                    ' 1. Levels 2 and 3 fall back to level 1 when their column fails
                    ' EsPrecioValido, and an invalid level 1 gives "0". For example, Precio 5000
                    ' with Precio_2 NULL at level 2 shows the tip, resets the combo to 1 and sets
                    ' Txt_Precio to "5000".
                    If Cmb_Precio.Text = 1 Then
                        Txt_Precio.Text = If(EsPrecioValido(Lector, 0), Lector.GetValue(0), "0")

                    ElseIf Cmb_Precio.Text = 2 Then
                        If EsPrecioValido(Lector, 1) Then
                            Txt_Precio.Text = Lector.GetValue(1)
                        Else
                            AvisarPrecioNoDisponible(2)
                            Cmb_Precio.Text = 1
                            Txt_Precio.Text = If(EsPrecioValido(Lector, 0), Lector.GetValue(0), "0")
                        End If

                    ElseIf Cmb_Precio.Text = 3 Then
                        If EsPrecioValido(Lector, 2) Then
                            Txt_Precio.Text = Lector.GetValue(2)
                        Else
                            AvisarPrecioNoDisponible(3)
                            Cmb_Precio.Text = 1
                            Txt_Precio.Text = If(EsPrecioValido(Lector, 0), Lector.GetValue(0), "0")
                        End If

                    Else
                        ' Any other level is forced to 1.
                        Cmb_Precio.Text = 1
                        Txt_Precio.Text = If(EsPrecioValido(Lector, 0), Lector.GetValue(0), "0")
                    End If
                Loop
            End If

            ' The reader is closed before Comando can run another query.
            Lector.Close()
            Comando.Parameters.Clear()
            Fun_Formato_Moneda(sender, e, "")
            Txt_Cantidad.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Returns False for DBNull, for text that is blank after trimming, or for text that
    ''' Decimal.TryParse rejects in the current culture. Any exception from the reader also yields
    ''' False.
    ''' </summary>
    Private Shared Function EsPrecioValido(lec As IDataReader, idx As Integer) As Boolean
        Try
            If lec.IsDBNull(idx) Then Return False
            Dim s As String = lec.GetValue(idx).ToString().Trim()
            If s = "" Then Return False
            Dim d As Decimal
            Return Decimal.TryParse(s, d)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Plays the asterisk sound and shows the tip 32 pixels above Cmb_Precio for 2500 ms. Errors
    ''' are swallowed so the price lookup continues.
    ''' </summary>
    Private Sub AvisarPrecioNoDisponible(nPrecio As Integer)
        Try
            Media.SystemSounds.Asterisk.Play()
            _tipPrecioNull.Show(
                "Este producto no tiene precio " & nPrecio & ". Se uso el precio 1.",
                Cmb_Precio, 0, -32, 2500)
        Catch
            ' ignora
        End Try
    End Sub

    ''' <summary>
    ''' Sets ID_Factura to 0, Respuesta(0) to "Pre-Venta" and Total_Factura to the displayed total
    ''' before printing Mesa.HojaImpresion on Impresora_Factura.
    ''' </summary>
    Private Sub Pre_Venta_Click(sender As Object, e As EventArgs) Handles Pre_Venta.Click
        ID_Factura = 0
        Respuesta(0) = "Pre-Venta"
        Total_Factura = Txt_Total.Text

        'PROCESO PARA IMPRIMIR'
        ImprimirDocumentoSeguro(Mesa.HojaImpresion, Impresora_Factura, "la pre-venta")
    End Sub

    Private Sub Boton_Enter_Esp(sender As Object, e As KeyPressEventArgs) Handles Direccion.KeyPress, Anotaciones.KeyPress, Txt_Telefono.KeyPress
        ' Enter moves focus from Txt_Telefono to Direccion to Anotaciones. It jumps to Registrar
        ' when the next field is disabled or focus is elsewhere. Handled stops the key from being
        ' processed further.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            If Me.ActiveControl.Name = "Direccion" And Anotaciones.Enabled = True Then
                Anotaciones.Focus()
            ElseIf Me.ActiveControl.Name = "Txt_Telefono" And Direccion.Enabled = True Then
                Direccion.Focus()
            Else
                Registrar.Focus()
            End If
        End If
    End Sub

    Private Sub Boton_Enter_Esp2(sender As Object, e As KeyPressEventArgs) Handles Txt_Codigo.KeyPress
        Fun_Boton_Enter(sender, e, Cmb_Producto)
    End Sub

    ''' <summary>
    ''' Txt_Precio also has Solo_Numeros_Textos_KeyPress attached, so both handlers run for each
    ''' key.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Placa.KeyPress, Txt_Modelo.KeyPress, Txt_Precio.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Cantidad.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Solo_Numeros_Textos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Precio.KeyPress
        ' Only digits and control keys such as Backspace reach Txt_Precio, so no separator or sign
        ' can be typed.
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Solo_Decimales(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress
        ' Txt_Cantidad also accepts "." for fractional quantities.
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And e.KeyChar <> "." Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The helper limits editing in the grid's "Cantidad" column.
    ''' </summary>
    Private Sub Solo_Numeros_DataGridView(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles Ordenes.EditingControlShowing
        Fun_Solo_Numeros_Datgridview("Cantidad", sender, e)
    End Sub

    Private Sub Cmb_Producto_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Producto.KeyDown, Cmb_TCliente.KeyDown, Cmb_Tecnico.KeyDown, Cmb_Precio.KeyDown, Cmb_Dato.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Txt_Total_TextChanged(sender As Object, e As EventArgs) Handles Txt_Total.TextChanged
        Fun_Formato_Moneda(sender, e, "")
    End Sub

    Private Sub Txt_Precio_Leave(sender As Object, e As EventArgs) Handles Txt_Precio.Leave
        Try
            ' CDec parses in the current culture and the format drops decimals; in an en-US
            ' culture, 12500 becomes "$12,500". On a parse failure the field is cleared and focus
            ' stays put.
            Txt_Precio.Text = Format(CDec(Txt_Precio.Text), "$#,##0")
            Txt_Cantidad.Focus()
        Catch ex As Exception
            Txt_Precio.Text = ""
        End Try
    End Sub

    Private Sub Cmb_TCliente_Leave(sender As Object, e As EventArgs) Handles Cmb_TCliente.Leave
        Fun_Cmb_Leave(sender, e, "Selecione una opción valida")

        ' Clients are loaded only if a value remains after Fun_Cmb_Leave validates the combo.
        If Cmb_TCliente.Text <> "" Then Llenar_Clientes()
    End Sub

    Private Sub Cmb_Tecnico_Leave(sender As Object, e As EventArgs) Handles Cmb_Tecnico.Leave
        Fun_Cmb_Leave(sender, e, "Selecione una opción valida")
    End Sub

    Private Sub Nup_Ordenes_Leave(sender As Object, e As EventArgs) Handles Nup_Ordenes.Leave
        ' The counter's value is written to Configuracion.Cantidad_Ordenes each time the control
        ' loses focus.
        Dim Valor As Integer = Nup_Ordenes.Value

        Instruccion = "UPDATE Configuracion SET "
        Instruccion += "Cantidad_Ordenes = " & Valor
        Fun_Ejecutar_Consulta("Datos")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub

    ''' <summary>
    ''' Dibuja "Prefijo Valor" centrado horizontalmente en la posicion Y indicada.
    ''' El prefijo se dibuja con fontBold y el valor con fontRegular (mantiene la jerarquia visual).
    ''' El centrado se calcula con el ancho total de ambos segmentos.
    ''' </summary>
    Private Sub DibujarPrefijoValorCentrado(g As Graphics, prefijo As String, valor As String, fontBold As Font, fontRegular As Font, longitud As Integer, posicionY As Integer)
        Dim TextoPrefijo As String = prefijo & " "
        ' GenericTypographic removes layout padding, so measured widths match drawn widths and the
        ' value starts exactly where the prefix ends. Integer.MaxValue as the width keeps
        ' measurement from wrapping.
        Dim ObjetoStringFormat As StringFormat = StringFormat.GenericTypographic
        Dim sizePrefijo As SizeF = g.MeasureString(TextoPrefijo, fontBold, Integer.MaxValue, ObjetoStringFormat)
        Dim sizeValor As SizeF = g.MeasureString(valor, fontRegular, Integer.MaxValue, ObjetoStringFormat)
        Dim anchoTotal As Single = sizePrefijo.Width + sizeValor.Width
        ' With longitud 300, a 60-wide prefix and a 90-wide value, anchoTotal is 150, posX is 75
        ' and the value starts at 135. Wider text is clamped to 0 and runs past the right edge.
        Dim posX As Single = (longitud - anchoTotal) / 2
        If posX < 0 Then posX = 0
        g.DrawString(TextoPrefijo, fontBold, Brushes.Black, posX, posicionY, ObjetoStringFormat)
        g.DrawString(valor, fontRegular, Brushes.Black, posX + sizePrefijo.Width, posicionY, ObjetoStringFormat)
    End Sub

End Class
