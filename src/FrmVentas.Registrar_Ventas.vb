Option Compare Text

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

#Region "Registrar Ventas"

    ''' <summary>
    ''' Records the sale shown in the Ordenes grid, and does nothing when the grid is empty. On the
    ''' main PC it opens the change dialog, takes the next invoice number, updates customer
    ''' frequency, takes supplies out of stock, writes one INGRESOS row per line, syncs
    ''' Control_Pedidos and prints. Both branches then delete the table's pending rows, refresh the
    ''' grid and close the form (except in mode 1). Most values pass between steps through Respuesta
    ''' and shared fields such as Total_Factura, ID_Factura and Domicilio.
    ''' </summary>
    Private Sub Registrar_Click(sender As Object, e As EventArgs) Handles Registrar.Click
        Dim Cliente As String = Txt_Cliente.Text
        Dim Estado_Mesa, Tipo, ID_Cliente As String, ID As Long
        Dim Total As Integer, Cantidad As Double, Precio, _Id As Integer
        Dim Actualizar_Frecuencia As String = "No"
        Dim Producto As String, Auxiliar_Fecha As Date
        ' Turning the short strings back into Date keeps only the calendar day in Ultima_Venta and
        ' only the time of day in Tiempo_Actual. The time goes into the HORA columns and is
        ' compared against Hora_Arqueo.
        Dim Ultima_Venta As Date = Now.ToShortDateString
        Dim Tiempo_Actual As Date = Now.ToShortTimeString
        ' This starts out unset. Once any grid row has an Estado it becomes "Si" and keeps that
        ' value for the rest of the loop, so it affects every later row that has no Estado.
        Dim Imprimir_Orden_SN As String


        ' An auxiliary PC keeps "Activa". On the main PC this is replaced by Respuesta(4) once the
        ' dialog closes.
        Estado_Mesa = "Activa"
        If Ordenes.Rows.Count > 0 Then

            If Pc_Auxiliar = "Si" Then

                ' An auxiliary PC hands the order off and skips the dialog, the invoice number,
                ' the stock changes and the printing. It still reaches the table cleanup after
                ' this block.
                Agregar_Orden_Online()

            Else

                ' Total_Factura and Respuesta(0) are filled before the dialog opens. After it
                ' closes, this method reads Respuesta(0), (2), (3) and (4) from it.
                Total_Factura = Txt_Total.Text
                Respuesta(0) = Cliente
                FrmCambio.ShowDialog()
                FrmCambio.Dispose()

                ' The sale is cancelled before any database write, so no invoice number is used
                ' up.
                If Respuesta(0) = "No" Then Exit Sub

                ' This state is stored in each INGRESOS row and decides below whether the cash
                ' drawer opens.
                Estado_Mesa = Respuesta(4)

                '------------------------------------------- CLIENTE --------------------------------------------
                If Modo_App = 1 Or Modo_App = 4 Then
                    ' Tipo holds the user name written to the Usuario columns. Modes 1 and 4 take
                    ' it from the combo box, and other modes take the logged-in user.
                    Tipo = Cmb_Tecnico.Text
                Else
                    Tipo = Ventana_Principal.Txt_Usuario.Text
                End If

                ' The delivery list shows Respuesta(2) when it has a value and otherwise falls
                ' back to the invoice total text.
                Dim Total_linea As String = Respuesta(2)
                If Total_linea = "" Then
                    Total_linea = Txt_Total.Text
                End If

                If Domicilio = "Si" Then
                    ' Each delivery adds a row to the main window's list, labeled with the current
                    ' time.
                    Ventana_Principal.Lista_Domicilios.Rows.Add()
                    Dim _Fila As Integer = Ventana_Principal.Lista_Domicilios.Rows.Count
                    Ventana_Principal.Lista_Domicilios.Rows(_Fila - 1).Cells(0).Value = "Domicilio " & Date.Now.ToShortTimeString()
                    Ventana_Principal.Lista_Domicilios.Rows(_Fila - 1).Cells(1).Value = Total_linea
                End If


                ' The client ID is set only when Txt_Cliente has text. "Telefono" mode looks the
                ' ID up by the phone in Cmb_Dato, and "ID" mode uses Cmb_Dato as the ID. In every
                ' other case ID_Cliente stays Nothing and is concatenated as an empty string.
                If Cmb_TCliente.Text = "Telefono" And Txt_Cliente.Text <> "" Then
                    Instruccion = "SELECT ID FROM Clientes "
                    Instruccion = Instruccion + " WHERE Telefono  = '" + Cmb_Dato.Text.Replace("'", "''") + "'"
                    Dim _Tabla_Cliente As DataTable = Fun_Cargar_Datos_Multiples("Datos")
                    If _Tabla_Cliente.Rows.Count > 0 Then
                        ID_Cliente = _Tabla_Cliente.Rows(0).Item(0).ToString
                    End If
                ElseIf Cmb_TCliente.Text = "ID" And Txt_Cliente.Text <> "" Then
                    ID_Cliente = Cmb_Dato.Text
                End If

                '------------------------------------------- CLIENTE --------------------------------------------

                '----------------------------------------- ID VENTA ---------------------------------------------

                Instruccion = "SELECT ID FROM PRINCIPAL "
                ' The string counter plus 1 is computed as a number. If PRINCIPAL holds 41, this
                ' sale gets 42 and 42 is written back. ID_Factura then carries the number to the
                ' letter-size invoice, which prints it.
                ID = Fun_Cargar_Datos_Multiples("Datos").Rows(0).Item(0).ToString + 1
                ID_Factura = ID
                Instruccion = "UPDATE PRINCIPAL SET ID = '" & ID & "'"
                Fun_Ejecutar_Consulta("Datos")

                '----------------------------------------- ID VENTA ---------------------------------------------

                If Tiempo_Actual < Hora_Arqueo Then
                    ' Sales made before Hora_Arqueo are dated the day before. With a cutoff of
                    ' 4:00, a sale at 1:30 on the 10th is recorded on the 9th.
                    Auxiliar_Fecha = DateAdd(DateInterval.Day, -1, Ultima_Venta).ToShortDateString
                Else
                    Auxiliar_Fecha = Ultima_Venta
                End If

                '----------------------------------------- Frecuencia -------------------------------------------

                If Modo_App = 0 Then

                    ' This flag marks to-go, pickup and delivery sales. It adds the Nota column to
                    ' INGRESOS and turns on the extra supply deduction below.
                    If Rdb_LLevar.Checked = True Or Rdb_Recoger.Checked = True Or Rdb_Domicilio.Checked Then Actualizar_Frecuencia = "Si"

                    Dim _Telefono As String = Txt_Telefono.Text.Replace("'", "''")
                    Dim _Direccion As String = Direccion.Text.Replace("'", "''")

                    ' Frequency is tracked for any mode-0 sale that has a phone number. The first
                    ' sale inserts a count of 1 with Primer_Venta, and later sales add 1 and set
                    ' Ultima_Venta. A blank address is never written, so it cannot overwrite a
                    ' stored one.
                    If _Telefono <> "" Then

                        Instruccion = "SELECT COUNT(Telefono) FROM Frecuencia_Clientes WHERE Telefono = '" & _Telefono & "'"
                        Dim _resultado As Integer = Fun_Verificar_Consulta("Registros")

                        If _resultado = 0 Then
                            Instruccion = "INSERT INTO Frecuencia_Clientes (Telefono, Frecuencia, Primer_Venta "
                            If _Direccion <> "" Then
                                Instruccion += ",Direccion"
                            End If
                            Instruccion += ")"

                            Instruccion = Instruccion + " VALUES ('" + _Telefono + "', 1, '" & Auxiliar_Fecha & "' "
                            If _Direccion <> "" Then
                                Instruccion = Instruccion + ",'" + _Direccion + "'"
                            End If
                            Instruccion += ")"
                            Fun_Ejecutar_Consulta("Registros")
                        Else
                            Instruccion = "UPDATE Frecuencia_Clientes SET "
                            Instruccion += " Frecuencia = Frecuencia + 1, "
                            Instruccion = Instruccion + " Ultima_Venta = '" & Auxiliar_Fecha & "' "
                            If _Direccion <> "" Then
                                Instruccion = Instruccion + ", Direccion = '" + _Direccion + "'"
                            End If
                            Instruccion = Instruccion + " WHERE Telefono = '" + _Telefono + "' "
                            Fun_Ejecutar_Consulta("Registros")
                        End If
                    End If
                End If

                '----------------------------------------- Frecuencia -------------------------------------------

                Dim _Lugar_Comanda As String
                ' Outside mode 0 this stays Nothing, which matches none of the comparisons below.
                If Modo_App = 0 Then
                    If Rdb_LLevar.Checked Then
                        _Lugar_Comanda = "Llevar"
                    ElseIf Rdb_Recoger.Checked Then
                        _Lugar_Comanda = "Recoger"
                    ElseIf Rdb_Domicilio.Checked Then
                        _Lugar_Comanda = "Domicilio"
                    ElseIf Rdb_Mesa.Checked Then
                        _Lugar_Comanda = "Mesa"
                    Else
                        _Lugar_Comanda = ""
                    End If
                End If

                '----------------------------------------- Registro de Venta ------------------------------------
                Dim Contador As Integer = 0
                ' Contador counts the rows handled so far, so the last row can be recognized when
                ' the tip is written.
                For Each _Fila_Tabla As DataGridViewRow In Ordenes.Rows

                    Producto = _Fila_Tabla.Cells("Producto").Value
                    Cantidad = _Fila_Tabla.Cells("Cantidad").Value
                    Precio = _Fila_Tabla.Cells("Precio").Value
                    _Id = _Fila_Tabla.Cells("ID").Value
                    ' The line total is an Integer, so a fractional product is rounded. For
                    ' example, 1.5 × 2500 gives 3750.
                    Total = Cantidad * Precio

                    Contador += 1
                    Comando.Connection = Conexion_Datos

                    Try

                        ' A product with Inventario_Directo is itself a stock item and has the
                        ' sold quantity taken from the Insumos row of the same name. With
                        ' Venta_Unica on, a "Venta Unica" product goes to Eliminar_Venta_Unica
                        ' instead. Any other product takes each recipe supply from
                        ' Insumos_Asignados, times the quantity sold.
                        Instruccion = "SELECT Inventario_Directo, Estado " & " FROM Productos WHERE Id = " & _Id & " "
                        Dim Tabla_Productos As DataTable = Fun_Cargar_Datos_Multiples("Datos")

                        ' If no product matches the ID, Rows(0) throws and control goes to the
                        ' handler below.
                        If Tabla_Productos.Rows(0).Item("Inventario_Directo") = True Then

                            If Tabla_Configuracion.Rows(0)("Venta_Unica").ToString = "Si" Then

                                If Tabla_Productos.Rows(0)("Estado").ToString = "Venta Unica" Then
                                    Eliminar_Venta_Unica(_Id, Producto)
                                Else

                                    Instruccion = "UPDATE Insumos SET "
                                    Instruccion = Instruccion + "Inventario = Inventario - '" & Cantidad & "' "
                                    Instruccion = Instruccion + "WHERE Insumo = '" & Producto.Replace("'", "''") & "' "
                                    Fun_Ejecutar_Consulta("Datos")

                                End If
                            Else

                                Instruccion = "UPDATE Insumos SET "
                                Instruccion = Instruccion + "Inventario = Inventario - '" & Cantidad & "' "
                                Instruccion = Instruccion + "WHERE Insumo = '" & Producto.Replace("'", "''") & "' "
                                Fun_Ejecutar_Consulta("Datos")

                            End If

                        Else

                            Instruccion = "SELECT Insumo, Cantidad" &
                                    " FROM Insumos_Asignados" &
                                    " WHERE Producto = '" & Producto.Replace("'", "''") & "' "
                            Dim Tabla_Composicion As DataTable = Fun_Cargar_Datos_Multiples("Datos")

                            For Each _Fila As DataRow In Tabla_Composicion.Rows
                                Dim _Insumo As String = _Fila.Item("Insumo")
                                ' A recipe amount of 0.2 for 3 units takes 0.6 from stock. The
                                ' invariant culture writes "0.6" whatever the regional decimal
                                ' separator is.
                                Dim _Cantidad As Double = _Fila.Item("Cantidad") * Cantidad

                                Instruccion = "UPDATE Insumos SET "
                                Instruccion = Instruccion + "Inventario = Inventario - " & _Cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                                Instruccion = Instruccion + "WHERE Insumo = '" & _Insumo.Replace("'", "''") & "' "
                                Fun_Ejecutar_Consulta("Datos")

                            Next

                        End If

                    Catch ex As Exception
                        ' An error stops the whole registration. Statements already run, such as
                        ' the ID update and earlier rows' inserts, are not reversed here, and
                        ' nothing is printed.
                        MsgBox(ex.ToString, vbCritical, Nombre_Empresa)
                        Exit Sub
                    End Try

                    ' Llevar and Recoger are both stored as "Llevar", Domicilio as "Domicilio",
                    ' and anything else defaults to "Llevar". Mode 2 stores the table name. The
                    ' value is written only when the Nota column is included.
                    Dim _Lugar_Comanda_Temp As String = "Llevar"
                    If (_Lugar_Comanda = "Llevar" Or _Lugar_Comanda = "Recoger") Then
                        _Lugar_Comanda_Temp = "Llevar"
                    ElseIf (_Lugar_Comanda = "Domicilio") Then
                        _Lugar_Comanda_Temp = "Domicilio"
                    End If
                    If Modo_App = 2 Then
                        _Lugar_Comanda_Temp = Nombre_Mesa
                    End If

                    ' Every line of one sale shares the same ID, so the invoice number groups the
                    ' rows.
                    Instruccion = "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, ID_Cliente, Usuario"
                    If Actualizar_Frecuencia = "Si" Or Modo_App = 2 Then
                        Instruccion += ", Nota"
                    End If
                    Instruccion += ")"

                    Instruccion = Instruccion + " VALUES ('" & ID & "','" & Auxiliar_Fecha & "','" & Producto.Replace("'", "''") & "','" & Cantidad & "','" & Precio & "','" & Total & "','" & Tiempo_Actual & "', '" & Estado_Mesa & "','" & Cliente.Replace("'", "''") & "','" & ID_Cliente & "','" & Tipo & "'"

                    If Actualizar_Frecuencia = "Si" Or Modo_App = 2 Then
                        Instruccion = Instruccion + " ,'" + _Lugar_Comanda_Temp + "'"
                    End If
                    Instruccion += ")"
                    Fun_Ejecutar_Consulta("Registros")

                    '----------------------------------------- Registro de Propina ------------------------------------

                    If Total_Propina > 0 Then 'Agregue esta condicion porque la propina se estaba registrando N cantidad de veces, depediendo del numero de lineas de venta

                        ' The tip is written once, as a "Propina" line with quantity 1 on the last
                        ' grid row. It is skipped when an earlier row stopped the loop. Unlike
                        ' product lines, it gets a Nota only for to-go, pickup and delivery sales,
                        ' not in mode 2.
                        If Contador = Ordenes.RowCount Then
                            Instruccion = "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, ID_Cliente, Usuario"
                            If Actualizar_Frecuencia = "Si" Then
                                Instruccion += ", Nota"
                            End If
                            Instruccion += ")"

                            Instruccion = Instruccion + " VALUES ('" & ID & "','" & Auxiliar_Fecha & "','Propina','1','" & Total_Propina & "','" & Total_Propina & "','" & Tiempo_Actual & "', '" & Estado_Mesa & "','" & Cliente.Replace("'", "''") & "','" & ID_Cliente & "','" & Tipo & "'"

                            If Actualizar_Frecuencia = "Si" Then
                                Instruccion = Instruccion + " ,'" + _Lugar_Comanda_Temp + "'"
                            End If
                            Instruccion += ")"
                            Fun_Ejecutar_Consulta("Registros")
                        End If

                    End If


                    'Registro de Insumos domicilio
                    If Modo_App = 0 Then
                        ' Delivery and to-go lines also take the Configuracion_Inventario supplies
                        ' for the item. Each per-unit amount is read as an Integer and multiplied
                        ' by the quantity sold, so 2 units × 1 takes 2.
                        If Domicilio = "Si" Or Actualizar_Frecuencia = "Si" Then

                            Instruccion = "SELECT Insumo, Cantidad FROM Configuracion_Inventario WHERE Item = '" & Producto.Replace("'", "''") & "' "
                            Dim _Tabla_Directa As DataTable = Fun_Cargar_Datos_Multiples("Datos")

                            If _Tabla_Directa.Rows.Count > 0 Then
                                For Each _Fila_Tabla_Directa As DataRow In _Tabla_Directa.Rows
                                    Dim _Insumo As String = _Fila_Tabla_Directa("Insumo")
                                    Dim _Cantidad As Integer = _Fila_Tabla_Directa("Cantidad")

                                    Instruccion = "UPDATE Insumos SET "
                                    Instruccion = Instruccion + "Inventario = Inventario - " & (Cantidad * _Cantidad).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                                    Instruccion = Instruccion + "WHERE Insumo = '" & _Insumo.Replace("'", "''") & "' "
                                    Fun_Ejecutar_Consulta("Datos")
                                Next

                            End If
                        End If

                        'Registro de Insumos domicilio

                        Dim Tipo_Mesa As String
                        ' A row with no Estado never went through a kitchen ticket. It is tagged
                        ' "Registrada" only if order printing is checked and no earlier row had a
                        ' state, and "Registrada-SO" otherwise.
                        Dim Estado_Comando As String
                        If IsDBNull(_Fila_Tabla.Cells("Estado").Value) Then
                            Estado_Comando = ""
                            If Imprimir_Orden.Checked And Imprimir_Orden_SN <> "Si" Then
                                Tipo_Mesa = "Registrada"
                            Else
                                Tipo_Mesa = "Registrada-SO"
                            End If
                        Else
                            Estado_Comando = _Fila_Tabla.Cells("Estado").Value
                            Tipo_Mesa = "Registrada"
                            Imprimir_Orden_SN = "Si"
                        End If

                        ' En caso de que no exista mesa, o esta se haya registrado sin pasar por cocina
                        If Estado_Comando = "" Then

                            ' An untracked line gets its own comanda number, MAX+1, or 1 when the
                            ' table is empty. It is linked to the sale through Id_Factura. The
                            ' Tipo column receives the service place and Usuario the user name.
                            Dim Id_Comanda As Integer
                            Instruccion = "SELECT MAX(ID_Comanda) As ID FROM Control_Pedidos"

                            Dim _Tabla_Mesa As DataTable = Fun_Cargar_Datos_Multiples("Registros")

                            If _Tabla_Mesa.Rows(0).Item(0).ToString = "" Then
                                _Tabla_Mesa.Rows(0).Item(0) = 0
                            End If

                            Id_Comanda = _Tabla_Mesa.Rows(0).Item(0).ToString
                            Id_Comanda = Id_Comanda + 1

                            Instruccion = "INSERT INTO Control_Pedidos (ID_Comanda, Fecha, Producto, Cantidad, Precio, Total, Estado, Hora_Realizacion, Mesa, Usuario, Tipo, Id_Factura)"
                            Instruccion = Instruccion + " VALUES (" & Id_Comanda & ",'" & Auxiliar_Fecha & "','" & Producto.Replace("'", "''") & "'," & Cantidad.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & Precio & "','" & Total & "','" & Tipo_Mesa & "','" & Tiempo_Actual & "','" & Nombre_Mesa & "','" & Tipo & "','" & _Lugar_Comanda & "'," & ID & ")"
                            Fun_Ejecutar_Consulta("Registros")
                        ElseIf Estado_Comando = "Impresa" Then
                            ' A line already sent to the kitchen is found by table, product,
                            ' comanda number and Estado 'Impresa', then promoted to 'Registrada'
                            ' with the invoice ID. Any other non-blank Estado leaves
                            ' Control_Pedidos as it is.
                            Dim Id_Comanda As Integer = _Fila_Tabla.Cells("Id_Comanda").Value

                            'Como extra Actualizamos el ID de la venta en el registro de control de pedido
                            Try
                                Instruccion = "UPDATE Control_Pedidos SET "
                                Instruccion = Instruccion + " Estado = 'Registrada', "

                                Instruccion = Instruccion + " Id_Factura = '" & ID & "' "

                                Instruccion = Instruccion + " WHERE Mesa = '" & Nombre_Mesa & "' "
                                Instruccion = Instruccion + " AND Producto = '" & Producto.Replace("'", "''") & "' "
                                Instruccion = Instruccion + " AND ID_Comanda = " & Id_Comanda & " "
                                Instruccion += " AND Estado = 'Impresa' "
                                Fun_Ejecutar_Consulta("Registros")
                            Catch ex As Exception
                                ' A failure here only shows a message, and the loop goes on with
                                ' the next line.
                                MsgBox(ex.ToString, vbCritical, Nombre_Empresa)
                            End Try
                        End If
                    End If
                Next

                If Respuesta(4) = "Multiple" Then

                    ' For a split payment, Respuesta(2) is the cash part and Respuesta(3) the
                    ' transfer part. A split of 30000 and 20000 adds two Creditos rows with those
                    ' totals under the same invoice ID.
                    Dim Cambio_Efectivo As Integer = Respuesta(2)
                    Dim Cambio_Transferencia As Integer = Respuesta(3)

                    Instruccion = "INSERT INTO Creditos (ID, Fecha, Cantidad, Total, Estado, Hora, Cliente)"
                    Instruccion = Instruccion + "VALUES ('" & ID & "','" & Auxiliar_Fecha & "','" & 1 & "','" & Cambio_Efectivo & "','" & "Efectivo-Parcial" & "','" & Tiempo_Actual & "','" & "Pago-Multiple" & "')"
                    Fun_Ejecutar_Consulta("Registros")

                    Instruccion = "INSERT INTO Creditos (ID, Fecha, Cantidad, Total, Estado, Hora, Cliente)"
                    Instruccion = Instruccion + "VALUES ('" & ID & "','" & Auxiliar_Fecha & "','" & 1 & "','" & Cambio_Transferencia & "','" & "Transferencia-Parcial" & "','" & Tiempo_Actual & "','" & "Pago-Multiple" & "')"
                    Fun_Ejecutar_Consulta("Registros")
                End If

                '----------------------------------------- Impresiones ------------------------------------------
                Dim Numero_Mesa As Integer = Mid(Nombre_Mesa, 5, 2)
                ' The letter-size invoice reads Respuesta(0) as its state. "Activa" prints as
                ' cash, and "Credito" adds "Pagado a credito".
                Respuesta(0) = Estado_Mesa
                If Imprimir_Factura.CheckState = Windows.Forms.CheckState.Checked Or Domicilio = "Si" Then
                    ' The tip is added before printing, so the printed total includes it. For
                    ' example, 50000 plus a 5000 tip prints 55000.
                    Total_Factura = Total_Factura + Total_Propina
                    ImprimirDocumentoSeguro(HojaImpresion, Impresora_Factura, "la factura")

                    ' The prompt appears only when a kitchen order will also print, so the paper
                    ' can be cut between the two tickets.
                    If Imprimir_Orden.CheckState = Windows.Forms.CheckState.Checked And Orden(Numero_Mesa) <> "Si" Then
                        MsgBox("Factura impresa, cortar para Imprimir Orden", vbInformation + vbMsgBoxSetForeground, Nombre_Empresa)
                    End If

                    ' The delivery flag is cleared here, and this branch is always entered when it
                    ' was "Si". Respuesta(1), when set, restores the invoice checkbox.
                    Domicilio = "No"
                    If Not IsNothing(Respuesta(1)) Then
                        Imprimir_Factura.CheckState = Respuesta(1)
                    End If
                End If

                If Imprimir_Orden.CheckState = Windows.Forms.CheckState.Checked And Orden(Numero_Mesa) <> "Si" Then
                    ' The order-ticket handler chooses which lines to print by comparing the
                    ' printer name with the order printers.
                    ImprimirDocumentoSeguro(HojaImpresion2, Impresora_Orden, "la orden de cocina")
                End If

                ' The flag for this table number is reset, so the next sale at this table can
                ' print its kitchen order again.
                Orden(Numero_Mesa) = "No"
                '----------------------------------------- Impresiones ------------------------------------------

            End If

19:         Instruccion = "DELETE FROM Mesa WHERE Mesa='" & Nombre_Mesa & "'"
            ' The table's pending lines are removed after both branches. The Mesas entry stays in
            ' mode 4.
            Fun_Ejecutar_Consulta("Datos")

            If Modo_App <> 4 Then
                Instruccion = "DELETE FROM Mesas WHERE Mesa='" & Nombre_Mesa & "'"
                Fun_Ejecutar_Consulta("Datos")
            End If

            LlenarGrid()
            Txt_Total.Clear()
            Casilla.BackColor = Color.White

            ' The drawer opens only for "Activa" or "Multiple" sales when a printer is configured
            ' and this is not an auxiliary PC. A "Credito" sale leaves it closed.
            If Impresora = "Si" And (Estado_Mesa = "Activa" Or Estado_Mesa = "Multiple") And Pc_Auxiliar <> "Si" Then
                Abrir_Cajon()
            End If

            If Modo_App = 1 Then
                Borrar_Datos()
                Restriccion = "Lista-Taller"
                Restriccion_Version()
            End If

            Restriccion = "Lista-Ventas"
            Restriccion_Version()

            MsgBox("Venta registrada satisfactoriamente", vbInformation + vbMsgBoxSetForeground, Nombre_Empresa)

            ' Mode 1 stays open for the next job, and every other mode closes the sales form.
            If Modo_App = 1 Then
                Restriccion = "Ventas-4"
                Restriccion_Version()
            Else
                Me.Close()
            End If

        End If

    End Sub
#End Region

End Class
