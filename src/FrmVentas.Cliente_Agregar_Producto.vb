Option Compare Text

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' On leaving the client-ID combo, a listed ID loads the client's name and address and links
    ''' that client to the current table's row in Mesas, inserting the row if needed. It then runs
    ''' the "Ventas-2" restriction check.
    ''' </summary>
    Private Sub Cmb_Dato_Leave(sender As Object, e As EventArgs) Handles Cmb_Dato.Leave
        ' Typed text that is in the list selects it, as the list's autocomplete does.
        If Cmb_Dato.SelectedIndex = -1 Then Cmb_Dato.SelectedIndex = Cmb_Dato.FindStringExact(Cmb_Dato.Text)
        ' Text that still matches no item after the exact lookup is rejected; FindStringExact
        ' ignores case.
        If Cmb_Dato.SelectedIndex = -1 And Cmb_Dato.Text <> "" Then
            MsgBox("Selecione una opcion valida", MsgBoxStyle.Information, Nombre_Empresa)
            Cmb_Dato.ResetText()
            Txt_Cliente.Clear()
            Direccion.Clear()
            Cmb_Dato.Focus()
            Exit Sub
        End If
        ' Clearing the box clears the name and address without touching Mesas, so a client already
        ' linked to the table stays stored.
        If Cmb_Dato.Text = "" Then
            Txt_Cliente.Clear()
            Direccion.Clear()
            Exit Sub
        End If

        ' Always true at this point, since empty text exited above.
        If Cmb_Dato.Text <> "" Then

            Dim Tipo_ID = Cmb_TCliente.Text
            Dim ID_Cliente = Cmb_Dato.Text
            ' The Cmb_TCliente text becomes the column name, bracketed with "]" doubled, and the
            ' ID's quotes are doubled. For example, type Cedula and ID A'1 give WHERE [Cedula] =
            ' 'A''1'.
            Instruccion = "SELECT Nombre, Direccion, Anexo FROM Clientes WHERE [" & Tipo_ID.Replace("]", "]]") & "] = '" & ID_Cliente.Replace("'", "''") & "'"
            Dim Tabla = Fun_Cargar_Datos_Multiples("Datos")
            ' Rows(0) needs at least one matching client; with none, it throws an exception that
            ' this method does not catch.
            Dim Nombre_Cliente = Tabla.Rows(0)("Nombre").ToString
            Txt_Cliente.Text = Nombre_Cliente
            ' Temporal gets the address and annex joined by a dash, e.g. "Calle 5" and "Apto 2"
            ' give "Calle 5-Apto 2"; Cerrar_Click resets it to Nothing.
            Temporal = Tabla.Rows(0)("Direccion").ToString & "-" & Tabla.Rows(0)("Anexo").ToString

            Instruccion = "SELECT COUNT(Mesa) FROM Mesas WHERE Mesa= '" & Nombre_Mesa & "'"
            ' A count of 0 means the table has no Mesas row yet, so one is inserted; otherwise
            ' only its three client columns are overwritten.
            If Fun_Verificar_Consulta("Datos") = 0 Then
                Instruccion = "INSERT INTO Mesas (Mesa,Tipo_ID_Cliente, ID_Cliente, Cliente)"
                Instruccion = Instruccion & "VALUES ('" & Nombre_Mesa & "','" & Tipo_ID.Replace("'", "''") & "','" & ID_Cliente.Replace("'", "''") & "','" & Nombre_Cliente.Replace("'", "''") & "')"
                Fun_Ejecutar_Consulta("Datos")
            Else
                Instruccion = "UPDATE Mesas SET "
                Instruccion = Instruccion & "Tipo_ID_Cliente ='" & Tipo_ID.Replace("'", "''") & "', "
                Instruccion = Instruccion & "ID_Cliente ='" & ID_Cliente.Replace("'", "''") & "', "
                Instruccion = Instruccion & "Cliente ='" & Nombre_Cliente.Replace("'", "''") & "' "
                Instruccion = Instruccion & "WHERE Mesa = '" & Nombre_Mesa & "'"
                Fun_Ejecutar_Consulta("Datos")
            End If
            ' Restriccion selects which check Restriccion_Version runs.
            Restriccion = "Ventas-2"
            Restriccion_Version()
        End If

    End Sub

    Private Sub Txt_Codigo_Leave(sender As Object, e As EventArgs) Handles Txt_Codigo.Leave
        Dim Codigo As String = Txt_Codigo.Text
        If Codigo = "" Then
            Exit Sub
        End If
        ' Comando, Conexion_Datos and Lector are shared, so the reader is closed at the end before
        ' the command can be reused.
        Comando.CommandType = CommandType.Text
        Comando.Connection = Conexion_Datos
        Instruccion = "SELECT Producto FROM Productos WHERE Codigo = '" & Codigo.Replace("'", "''") & "'"
        Comando.CommandText = Instruccion
        Lector = Comando.ExecuteReader
        ' An unknown code clears the product fields and reselects the code for retyping.
        If Not Lector.HasRows Then
            Txt_Precio.Clear()
            Txt_ID.Clear()
            Txt_Cantidad.Clear()
            Txt_Inventario.Clear()
            Cmb_Producto.ResetText()
            Txt_Codigo.Focus()
            Txt_Codigo.SelectAll()

        Else
            ' Each row sets the product name and sends Tab to move focus on. If several products
            ' share a code, the last name remains and Tab is sent once per row.
            Do While Lector.Read
                Cmb_Producto.Text = Lector.GetValue(0)
                SendKeys.Send("{TAB}")
            Loop
        End If
        Lector.Close()

    End Sub

    ''' <summary>
    ''' Enter in the quantity box, with a quantity and a product present, adds the line to the
    ''' table's Mesa rows and refreshes the grid. Enter without them goes to Fun_Boton_Enter
    ''' instead.
    ''' </summary>
    Private Sub Agregar(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress
        If Txt_Cantidad.Text <> "" And e.KeyChar = Chr(13) And Cmb_Producto.Text <> "" Then
            Try
                ' These conversions throw on empty or non-numeric boxes; the Catch below then
                ' reports missing data.
                Dim Cant_Producto As Double = CDbl(Txt_Cantidad.Text)
                Dim Precio As Integer = CInt(Txt_Precio.Text)
                Dim Producto As String = Cmb_Producto.Text
                Dim Id_Producto As Integer = CInt(Txt_ID.Text)
                Dim Inventario_Actual As Integer = CInt(Txt_Inventario.Text)
                Dim Filas As Integer = Ordenes.RowCount
                Dim Total As Integer
                Dim Hora_Actual As Date = Now.ToShortTimeString
                If Ordenes.Rows.Count = 0 Then
                    Txt_Total.Text = 0
                End If

                ' Discount products get a negative quantity, so their total subtracts from the
                ' bill. For example, 1 × 5000 stores −5000.
                If Producto = "Descuento" Then
                    Cant_Producto = Cant_Producto * -1
                End If
                If Producto = "Descuento Promo" Then
                    Cant_Producto = Cant_Producto * -1
                End If

                ' A Double result assigned to an Integer rounds to even at .5. For example, 1.5 ×
                ' 3333 = 4999.5 stores 5000.
                Total = Cant_Producto * Precio

                ' In mode 2, a directly stocked "Venta Unica" item, when that setting is on, must
                ' be sold in exactly the stock quantity. The comparison is of text, so "2" and
                ' "2.0" differ.
                If CDbl(Modo_App) = 2 Then
                    Instruccion = "SELECT Inventario_Directo, Estado  FROM Productos WHERE Id = " & Id_Producto & " "
                    Dim Tabla_Auxiliar = Fun_Cargar_Datos_Multiples("Datos")
                    If Tabla_Auxiliar.Rows(0)("Inventario_Directo") = True Then
                        If Tabla_Configuracion.Rows(0)("Venta_Unica").ToString = "Si" AndAlso Tabla_Auxiliar.Rows(0)("Estado").ToString = "Venta Unica" AndAlso Txt_Cantidad.Text <> Txt_Inventario.Text Then
                            MsgBox("Debe ingresar una cantidad igual a la que esta en el inventario", MsgBoxStyle.Critical, Nombre_Empresa)
                            Txt_Cantidad.Focus()
                            Exit Sub
                        End If
                    End If
                End If

                If Tabla_Configuracion.Rows(0)("Restriccion_Inventario").ToString = "Si" Then
                    Instruccion = "SELECT Inventario_Directo FROM Productos WHERE Id = " & Id_Producto & " "
                    Dim Tabla_Auxiliar = Fun_Cargar_Datos_Multiples("Datos")
                    If Tabla_Auxiliar.Rows(0)("Inventario_Directo") = True Then
                        ' Stock of 0 or less, or a quantity above stock, is refused. For example,
                        ' stock 3 and quantity 4 is rejected, while negative discount quantities
                        ' never exceed stock.
                        If (Inventario_Actual <= 0) Or Cant_Producto > Inventario_Actual Then
                            MsgBox("Este producto no cuenta con existencias en el Inventario", MsgBoxStyle.Critical, Nombre_Empresa)
                            Exit Sub
                        End If
                    End If
                End If

                ' With grouping on, an existing 'Nueva' line with the same product, price and
                ' table is increased rather than duplicated; otherwise every Enter inserts a new
                ' line.
                If Agrupacion_Ventas <> "No" Then
                    Instruccion = "SELECT Count(Producto) FROM Mesa WHERE PRODUCTO = '" & Producto.Replace("'", "''") & "' AND PRECIO = " & Precio & " AND Mesa = '" & Nombre_Mesa & "' AND Estado = 'Nueva' "
                    If Fun_Verificar_Consulta("Datos") = 0 Then
                        Instruccion = "INSERT INTO Mesa (PRODUCTO, CANTIDAD, PRECIO, TOTAL, ID, Mesa"
                        Instruccion = Instruccion & ", Estado"
                        ' Agrupacion_Ventas is never "No" inside this branch, so the Hora column
                        ' is added only by the ungrouped insert below.
                        If CDbl(Modo_App) = 2 And Agrupacion_Ventas = "No" Then
                            Instruccion = Instruccion & ", Hora"
                        End If
                        Instruccion = Instruccion & ")"
                        Instruccion = Instruccion & "VALUES ('" & Producto.Replace("'", "''") & "','" & Cant_Producto & "','" & Precio & "','" & Total & "'," & Id_Producto & ",'" & Nombre_Mesa & "'"
                        Instruccion = Instruccion & ",'" & "Nueva" & "'"
                        If CDbl(Modo_App) = 2 And Agrupacion_Ventas = "No" Then
                            Instruccion = Instruccion & ",'" & Hora_Actual & "'"
                        End If
                        Instruccion = Instruccion & ")"
                        Fun_Ejecutar_Consulta("Datos")
                    Else
                        Instruccion = "UPDATE Mesa SET "
                        ' Invariant culture writes a fractional quantity with ".", e.g. 0.5 gives
                        ' "Cantidad + 0.5".
                        Instruccion = Instruccion & "CANTIDAD = Cantidad + " & Cant_Producto.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
                        Instruccion = Instruccion & "TOTAL = Total + '" & Total & "' "
                        Instruccion = Instruccion & "WHERE PRODUCTO = '" & Producto.Replace("'", "''") & "' AND PRECIO = " & Precio & " AND Mesa = '" & Nombre_Mesa & "' AND Estado = 'Nueva' "
                        Fun_Ejecutar_Consulta("Datos")
                    End If
                Else
                    Instruccion = "INSERT INTO Mesa (PRODUCTO, CANTIDAD, PRECIO, TOTAL, ID, Mesa"
                    Instruccion = Instruccion & ", Estado"
                    ' Here Agrupacion_Ventas is "No", so in mode 2 each line records the time it
                    ' was added.
                    If CDbl(Modo_App) = 2 And Agrupacion_Ventas = "No" Then
                        Instruccion = Instruccion & ", Hora"
                    End If
                    Instruccion = Instruccion & ")"
                    Instruccion = Instruccion & "VALUES ('" & Producto.Replace("'", "''") & "','" & Cant_Producto & "','" & Precio & "','" & Total & "'," & Id_Producto & ",'" & Nombre_Mesa & "'"
                    Instruccion = Instruccion & ",'" & "Nueva" & "'"
                    If CDbl(Modo_App) = 2 And Agrupacion_Ventas = "No" Then
                        Instruccion = Instruccion & ",'" & Hora_Actual & "'"
                    End If
                    Instruccion = Instruccion & ")"
                    Fun_Ejecutar_Consulta("Datos")
                End If

                Cmb_Producto.ResetText()
                Txt_Cantidad.Clear()
                Txt_Precio.Clear()
                Txt_ID.Clear()
                Cmb_Precio.ResetText()
                ' The grid is rebuilt from the database after the inputs are reset, so it shows
                ' the stored rows.
                LlenarGrid()
                Cmb_Producto.Focus()
                e.Handled = True
                ' A product name longer than 8 characters that contains "Domicilio" switches the
                ' sale to delivery. The earlier print choice is kept in Respuesta(1), invoice
                ' printing is forced on, and focus moves to the phone box.
                If Producto.Length > 8 Then
                    If Producto.Contains("Domicilio") Then
                        Respuesta(1) = Imprimir_Factura.CheckState
                        Imprimir_Factura.CheckState = CheckState.Checked
                        Domicilio = "Si"
                        Rdb_Domicilio.Checked = True
                        Txt_Telefono.Focus()
                    End If
                End If

                Txt_Precio.ReadOnly = True
                Txt_Inventario.Clear()

                ' In mode 0 the code box keeps its text.
                If CDbl(Modo_App) <> 0 Then
                    Txt_Codigo.Clear()
                End If

            Catch ex As Exception
                ' Any exception in the block, including database errors, shows this same message.
                MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
            End Try
        ElseIf e.KeyChar = Chr(13) Then
            Fun_Boton_Enter(sender, e, Nothing)

        End If
    End Sub

End Class
