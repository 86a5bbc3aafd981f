Option Compare Text

Imports System.Drawing.Printing
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Net.Http
Imports System.Text.Json

Partial Public Class FrmVentas
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Prints Nro_Copias copies of the order to the matching kitchen printers. In Modo_App 0 it
    ''' then stores the new lines in Control_Pedidos and marks the table as printed.
    ''' </summary>
    Private Sub Solo_Orden_Click(sender As Object, e As EventArgs) Handles Solo_Orden.Click

        Dim Hora_Entrante As Date
        'Mensaje de confirmacion para realizar el proceso

        Dim Nro_Copias = CInt(Nup_Ordenes.Value)

        ' On an auxiliary PC the version check is skipped and the connection dialog is shown
        ' instead of printing.
        If Pc_Auxiliar = "Si" Then
            Respuesta(0) = "Cargar"
        Else

            Restriccion = "Ventas-Cotizacion"
            Restriccion_Version()
        End If

        Select Case Respuesta(0)
            Case = "Cargar" 'No se terminó de cargar en la parte que carga el producto
                FrmConect.ShowDialog()
            Case = "Cotizacion"
            Case Else
                If Ordenes.Rows.Count > 0 Then
                    Dim i As Integer
                    Dim j As Integer

                    For j = 1 To Nro_Copias
                        If Modo_App = 0 Or Modo_App = 2 Then

                            ' Recomputes Lugar_Impresion from the current grid, so it must run
                            ' before the printer choice below.
                            Comprobacion_Impresoras()

                        End If

                        If Impresora_Orden <> "" And (Lugar_Impresion = "Todos" Or Lugar_Impresion = "Orden") Then
                            ImprimirDocumentoSeguro(HojaImpresion2, Impresora_Orden, $"la orden")
                        End If

                        If Impresora_Orden_2 <> "" And (Lugar_Impresion = "Todos" Or Lugar_Impresion = "Orden 2") Then
                            ImprimirDocumentoSeguro(HojaImpresion2, Impresora_Orden_2, $"la orden (impresora 2)")
                        End If

                    Next


                    If Modo_App = 0 Then

                        Instruccion = "SELECT MAX(ID_Comanda) As ID FROM Control_Pedidos"

                        ' Tabla de control de pedidos
                        Dim Comanda_Tabla As DataTable

                        ' Id que será el nuevo de acuerdo a la cantidad de registros existentes
                        Dim Id_Comanda As Integer
                        Dim Total_linea As Integer
                        Dim Producto As String
                        Dim Cant As String
                        Dim Precio As String
                        Dim Total As Integer
                        Dim Hora_Realizacion As String
                        Dim Nota As String
                        Dim Tipo_Impresion As String
                        Dim Estado As String

                        Comanda_Tabla = Fun_Cargar_Datos_Multiples("Registros")

                        ' MAX returns NULL on an empty Control_Pedidos, which reads as an empty
                        ' string; treating it as 0 makes the first order number 1.
                        If Comanda_Tabla.Rows(0).Item(0).ToString = "" Then
                            Comanda_Tabla.Rows(0).Item(0) = 0
                        End If

                        ' Obtener el numero de la comanda
                        Id_Comanda = CInt(Comanda_Tabla.Rows(0).Item(0).ToString)
                        Dim B_Suma = 0

                        ' If any row already has an Estado and an Id_Comanda (it was printed), the
                        ' table already holds an order, and its Id_Comanda is reused. Otherwise the
                        ' next number is MAX + 1, for example 41 becomes 42.
                        For Each Fila_Encontrada As DataGridViewRow In Ordenes.Rows
                            If Not IsDBNull(Fila_Encontrada.Cells("Estado").Value) AndAlso Not IsDBNull(Fila_Encontrada.Cells("Id_Comanda").Value) Then
                                B_Suma = 1
                                Id_Comanda = CInt(Fila_Encontrada.Cells("Id_Comanda").Value)
                                Exit For
                            End If
                        Next

                        ' Sumarle 1 al Id de la comanda
                        If B_Suma = 0 Then
                            Id_Comanda = Id_Comanda + 1
                        End If
                        ' Obteniendo la fecha actual

                        Dim Fecha_Actual As Date = Now.ToShortDateString()
                        Dim Ultima_Fecha As Date

                        If Hora_Entrante < Hora_Arqueo Then
                            Ultima_Fecha = DateAdd(DateInterval.Day, -1, Fecha_Actual).ToShortDateString

                        Else
                            Ultima_Fecha = Fecha_Actual
                        End If

                        Ultima_Fecha = Date.Now.ToShortDateString

                        Hora_Entrante = Date.Now.ToShortTimeString
                        Nota = Anotaciones.Text

                        If Rdb_LLevar.Checked = True Then
                            Tipo_Impresion = "Llevar"
                        ElseIf Rdb_Recoger.Checked = True Then
                            Tipo_Impresion = "Recoger"
                        ElseIf Rdb_Domicilio.Checked = True Then
                            Tipo_Impresion = "Domicilio"
                        ElseIf Rdb_Mesa.Checked = True Then
                            Tipo_Impresion = "Mesa"
                        Else
                            Tipo_Impresion = ""
                        End If

                        ' guardando las ordenes en control de pedidos
                        For Each Fila_Encontradas As DataGridViewRow In Ordenes.Rows
                            If IsDBNull(Fila_Encontradas.Cells("Estado").Value) Then
                                Estado = ""
                            Else
                                Estado = Fila_Encontradas.Cells("Estado").Value
                            End If

                            ' Option Compare Text makes this comparison case-insensitive. Only
                            ' lines still marked "Nueva" are inserted, so lines printed earlier
                            ' are not stored twice.
                            If Estado = "Nueva" Then
                                Producto = Fila_Encontradas.Cells("Producto").Value
                                Cant = Fila_Encontradas.Cells("Cantidad").Value
                                Precio = Fila_Encontradas.Cells("Precio").Value
                                ' Total_linea holds the line total. Because it is
                                ' an Integer, the product is rounded to a whole number with halves
                                ' going to even, for example 2 × 1.25 = 2.5 stored as 2.
                                Total_linea = CDbl(Cant) * CDbl(Precio)

                                ' Instruccion para almacenar informacion
                                Instruccion = "INSERT INTO Control_Pedidos (ID_Comanda, Fecha, Producto, Cantidad, Precio, Total,  Estado, Hora_Realizacion, Mesa, Usuario, Tipo, Id_Factura)"
                                ' The quantity is written with the invariant culture so its
                                ' decimal separator is always "."; text values have single quotes
                                ' doubled. Each line is stored as "Impresa" with Id_Factura 0.
                                Instruccion = Instruccion & " VALUES (" & Id_Comanda & ",'" & Ultima_Fecha & "','" & Replace(Producto, "'", "''") & "'," & CDbl(Cant).ToString(Globalization.CultureInfo.InvariantCulture) & ",'" & Replace(Precio, "'", "''") & "','" & Total_linea & "','" & "Impresa" & "','" & Hora_Entrante & "','" & Replace(Nombre_Mesa, "'", "''") & "','" & Replace(Usuario, "'", "''") & "','" & Tipo_Impresion & "',0)"

                                Fun_Ejecutar_Consulta("Registros")

                            End If
                        Next

                        Instruccion = "UPDATE Mesa SET "
                        Instruccion = Instruccion & "Hora = '" & Hora_Entrante & "', "
                        Instruccion = Instruccion & "Estado = '" & "Impresa" & "', "
                        Instruccion = Instruccion & "Tipo = '" & Tipo_Impresion & "', "
                        Instruccion = Instruccion & "Id_Comanda = " & Id_Comanda & ", "
                        Instruccion = Instruccion & "Usuario = '" & Replace(Usuario, "'", "''") & "', "
                        Instruccion = Instruccion & "Nota = '" & Replace(Nota, "'", "''") & "' "
                        ' Only the table row still in state "Nueva" is updated, and it receives
                        ' the same Id_Comanda as the inserted lines.
                        Instruccion = Instruccion & "WHERE Mesa = '" & Replace(Nombre_Mesa, "'", "''") & "' AND Estado= '" & "Nueva" & "' "
                        Fun_Ejecutar_Consulta("Datos")
                    End If

                    Respuesta(5) = ""

                    ' Characters 5 and 6 of Nombre_Mesa must be digits, for example "Mesa07" gives
                    ' 7; CInt throws otherwise.
                    Dim Aux = CInt(Mid(Nombre_Mesa, 5, 2))

                    Orden(Aux) = "Si"


                    If Domicilio = "Si" Then
                        ' This local Integer hides the Respuesta array until End If.
                        Dim Respuesta As Integer

                        Respuesta = MsgBox("Ha registrado un domicilio, ¿desea imprimirlo y registrar la venta?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Nombre_Empresa)

                        If Respuesta = MsgBoxResult.Yes Then

                            Registrar.PerformClick()
                            Exit Sub
                        End If

                    Else
                        Cerrar.PerformClick()
                    End If

                    Respuesta(0) = ""


                End If
        End Select

    End Sub

    Private Sub Comprobacion_Impresoras()

        Dim Grupo_Producto As String
        ' Esta variablew se usa para ir cargando la impresion de cada producto
        Dim Impresora_Encontrada As String
        Dim Impresora_Comparar As String

        Lugar_Impresion = ""
        _cacheImpresoraProducto.Clear()


        For Each Fila_Encontradas As DataGridViewRow In Ordenes.Rows


            Dim Producto_Encontrado As String = Fila_Encontradas.Cells("Producto").Value

            ' Obteniendo el grupo del producto
            Instruccion = "SELECT Grupo FROM Productos WHERE Producto = '" & Replace(Producto_Encontrado, "'", "''") & "'"
            ' Every product in the grid needs a row in Productos; with none, Rows(0) throws.
            Grupo_Producto = Fun_Cargar_Datos_Multiples("Datos").Rows(0).Item(0).ToString

            ' Obteniendo la impresora con la que se va a imprimir ese grupo
            If Grupo_Producto = "" Then
                Impresora_Encontrada = "Orden"
            Else
                Instruccion = "SELECT Impresora FROM Grupos_Productos WHERE Grupo = '" & Replace(Grupo_Producto, "'", "''") & "'"
                Dim Tabla_Impresora = Fun_Cargar_Datos_Multiples("Datos")
                If Tabla_Impresora.Rows.Count > 0 Then
                    Impresora_Encontrada = Tabla_Impresora.Rows(0).Item(0).ToString
                Else
                    Impresora_Encontrada = "Orden"
                End If

            End If

            ' Guardar en el caché para uso posterior al imprimir
            If Not _cacheImpresoraProducto.ContainsKey(Producto_Encontrado) Then
                _cacheImpresoraProducto(Producto_Encontrado) = Impresora_Encontrada
            End If

            ' Esta parte del comprobante verifica si la orden tiene productos para distintas impresoras
            ' Primero asignamos a la variable Lugar_Impresion el lugar donde se va a imprimir el primer producto que se consulto
            ' Si asi en las demas ordnes a comparar el lugar de impresion es diferente al de la variable se imprimira en todos
            If Lugar_Impresion = "" Then
                Lugar_Impresion = Impresora_Encontrada
                Impresora_Comparar = Impresora_Encontrada
            Else
                If Impresora_Comparar = Impresora_Encontrada Then

                Else
                    ' Lugar Impresion toma el valor de "todos" cuando los productos de la orden deben ser imprimidos 
                    ' en mas de una impresora diferente
                    Lugar_Impresion = "Todos"
                End If
            End If
        Next
    End Sub

    Private Sub Orden_Unica_Click(sender As Object, e As EventArgs) Handles Orden_Unica.Click

        ' With an empty grid no version check or single-order process starts.
        If Ordenes.Rows.Count > 0 Then
            Restriccion = "Orden-Unica"
            Restriccion_Version()
        Else
            Exit Sub
        End If

    End Sub

    Private Sub Imprimir_Factura_CheckedChanged(sender As Object, e As EventArgs) Handles Imprimir_Factura.CheckedChanged

        Instruccion = "UPDATE Principal SET "
        ' The Boolean is concatenated as "True" or "False". With no WHERE clause the setting
        ' applies to every row of Principal.
        Instruccion = Instruccion & "Factura = " & Imprimir_Factura.Checked & " "
        Fun_Ejecutar_Consulta("Datos")

        ' The address box is editable only while invoice printing is on.
        If Imprimir_Factura.Checked = True Then
            Direccion.Enabled = True
        Else
            Direccion.Enabled = False
        End If

    End Sub

    Private Sub Imprimir_Orden_CheckedChanged(sender As Object, e As EventArgs) Handles Imprimir_Orden.CheckedChanged
        Instruccion = "UPDATE Principal SET "
        Instruccion = Instruccion & "Orden = " & Imprimir_Orden.Checked & " "
        Fun_Ejecutar_Consulta("Datos")
    End Sub
    ''' <summary>
    ''' Builds a table cell from text, font, column span, horizontal alignment, background colour,
    ''' border colour and border width, so all cells of a printed document share one setup.
    ''' </summary>
    Private Function Fn_CrearCelda(texto As String, fuente As iTextSharp.text.Font, colspan As Integer, alineacion As Integer, colorFondo As BaseColor, colorBorde As BaseColor, anchoBorde As Single) As PdfPCell
        Dim celda As New PdfPCell(New Phrase(texto, fuente)) With {
            .Colspan = colspan,
            .HorizontalAlignment = alineacion
        }
        celda.BackgroundColor = colorFondo
        celda.BorderColor = colorBorde
        celda.BorderWidth = anchoBorde
        Return celda
    End Function

End Class
