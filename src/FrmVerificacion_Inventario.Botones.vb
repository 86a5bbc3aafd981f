Option Compare Text

Imports System.Data.SQLite

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

    ' Variables de control para paginación

    ' Control de edición para evitar sobrescritura

    ' Controles de paginación

    Private Sub Verificar_Click(sender As Object, e As EventArgs) Handles Verificar.Click
        Dim Codigo As String
        Dim Metodo As String = "Total"

        Dim numero As Integer = 0

        Dim Fecha, Hora As New Date
        Fecha = Now().ToShortDateString
        Hora = Now().ToShortTimeString

        Dim Cantidad_Inventario, Verificacion, Dif_Entrada, Dif_Daño, Diferencia As Integer
        Dim Cantidad_Final As Integer
        Dim Cantidad_Actual As Integer
        Dim Diferencia_Total As Integer = 0

        ' *** OPTIMIZACIÓN: Cargar TODOS los productos en diccionarios ***
        Instruccion = "SELECT Insumo, Inventario FROM Insumos"
        ' Case-insensitive keys, so codes that differ only in case resolve to the same stock
        ' value.
        Dim diccionarioInventario As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        ' The query is taken from Instruccion, which must be set just before this call; only the
        ' database key is passed.
        Dim dataTableCompleto As DataTable = Fun_Cargar_Datos_Multiples("Datos")

        For Each row As DataRow In dataTableCompleto.Rows
            Dim insumo As String = row("Insumo").ToString().Trim()
            ' On duplicate codes the first row read wins.
            If Not diccionarioInventario.ContainsKey(insumo) Then
                ' Val reads the leading number and yields 0 for text that does not start with one.
                diccionarioInventario(insumo) = Val(row("Inventario").ToString())
            End If
        Next

        ' Recorre cada fila en el DataGridView "Inventario"
        For Each fila As DataGridViewRow In Inventario.Rows
            If Not fila.IsNewRow AndAlso fila.Cells("Insumo").Value IsNot Nothing Then
                Codigo = fila.Cells("Insumo").Value.ToString().Trim()

                If Not String.IsNullOrEmpty(Codigo) Then
                    ' *** BÚSQUEDA OPTIMIZADA ***
                    Dim Cantidad_Final_Value As Integer = 0
                    ' Items missing from Insumos are compared against a recorded stock of 0.
                    If diccionarioInventario.ContainsKey(Codigo) Then
                        Cantidad_Final_Value = diccionarioInventario(Codigo)
                    End If

                    ' Actualiza la columna "Inventario" con el valor correspondiente
                    fila.Cells("Inventario").Value = Cantidad_Final_Value

                    ' Establece valores iniciales de diferencias en 0
                    Dif_Entrada = 0
                    Dif_Daño = 0
                    Diferencia = 0

                    ' Verifica si la celda "Verificacion" tiene datos y lo guarda en la variable "Verificacion"
                    If fila.Cells("Verificacion").Value IsNot Nothing AndAlso fila.Cells("Verificacion").Value.ToString() <> "" Then
                        ' Difference is counted minus recorded: recorded 40 and counted 45 gives
                        ' +5 in Dif-Entrada; counted 37 gives -3 in Dif-Daño.
                        Verificacion = Val(fila.Cells("Verificacion").Value.ToString())

                        ' Calcula la diferencia entre "Verificacion" e "Inventario"
                        Diferencia = Verificacion - Cantidad_Final_Value
                    Else
                        Verificacion = 0
                    End If

                    ' Determina el tipo de diferencia y la asigna a la columna correspondiente
                    If fila.Cells("Verificacion").Value IsNot Nothing AndAlso fila.Cells("Verificacion").Value.ToString() <> "" Then
                        ' Both columns are reset first; a zero difference leaves both at 0.
                        fila.Cells("Dif-Entrada").Value = 0
                        fila.Cells("Dif-Daño").Value = 0
                        If Diferencia > 0 Then
                            fila.Cells("Dif-Entrada").Value = Diferencia
                        ElseIf Diferencia < 0 Then
                            fila.Cells("Dif-Daño").Value = Diferencia
                        End If

                        ' Cambia el color de la fila dependiendo de si hay una diferencia o no
                        fila.DefaultCellStyle.BackColor = If(Diferencia <> 0, Color.Red, Color.White)
                    End If

                    ' Verifica si la celda "Verificacion" tiene datos y 
                    If fila.Cells("Verificacion").Value IsNot Nothing AndAlso fila.Cells("Verificacion").Value.ToString() <> "" Then
                        ' Asigna el valor del inventario actual a la variable "Cantidad_Inventario"
                        Cantidad_Inventario = Cantidad_Final_Value

                        ' Asigna el valor de las diferencias a las variables correspondientes
                        Dif_Entrada = Val(If(fila.Cells("Dif-Entrada").Value IsNot Nothing, fila.Cells("Dif-Entrada").Value.ToString(), "0"))

                        Dif_Daño = Val(If(fila.Cells("Dif-Daño").Value IsNot Nothing, fila.Cells("Dif-Daño").Value.ToString(), "0"))

                        ' Construye y ejecuta una instruccion de inserción en la base de datos
                        Instruccion = "INSERT INTO Verificacion_Inventario (Insumo, Inventario, Verificacion, Ajuste_Entrada, Ajuste_Daño, Tipo, Fecha, Hora, Modo, Numero, Usuario)"
                        ' Fecha has no time part and Hora no date part, so each concatenates as
                        ' just the date or just the time in the current culture's format. Modo is
                        ' always "Total" and Numero always 0 here.
                        Instruccion &= "VALUES ('" & Codigo.Replace("'", "''") & "'," & Cantidad_Inventario & "," & Verificacion & "," & Dif_Entrada & "," & Dif_Daño & ",'Verificacion','" & Fecha & "','" & Hora & "','" & Metodo & "'," & numero & ",'" & Replace(Usuario, "'", "''") & "')"
                        ' Only rows with a count are logged; empty cells produce no record.
                        Fun_Ejecutar_Consulta("Registros")

                        ' Actualiza el contador de cambios
                        If Diferencia <> 0 Then
                            ' Counts rows with a difference, not the units involved.
                            Diferencia_Total += 1
                        End If
                    End If
                End If
            End If
        Next

        ' Determina y muestra el mensaje final
        If Diferencia_Total <> 0 Then
            MsgBox("La verificacion se ha realizado, por favor verifique las cantidades resaltadas en rojo", MsgBoxStyle.Exclamation + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)
        Else
            MsgBox("La verificacion se ha realizado de manera exitosa, proceda a confirmar la verificacion de inventario", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)
        End If

        LlenarGrid_Detalle()
        Verificacion_Boton()

        ' NO entrar en modo visualización aquí
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        Dim Codigo As String
        Dim Verificacion As Integer
        Dim Metodo As String = "Total"

        Dim numero As Integer = 0

        Dim Fecha, Hora As New Date
        Fecha = Now().ToShortDateString
        Hora = Now().ToShortTimeString

        ' Bloquear columnas No verificadas durante confirmación
        Inventario.Columns("Verificacion").ReadOnly = True

        ' Asegurar que las columnas de diferencias estén visibles
        If Inventario.Columns.Contains("Dif-Entrada") Then Inventario.Columns("Dif-Entrada").Visible = True
        If Inventario.Columns.Contains("Dif-Daño") Then Inventario.Columns("Dif-Daño").Visible = True
        If Inventario.Columns.Contains("Inventario") Then Inventario.Columns("Inventario").Visible = True
        AjustarAnchosColumnas()

        ' Guardar valores antes de procesar confirmación
        GuardarValoresPaginaActual()

        Dim Cantidad_Inventario, Dif_Entrada, Dif_Daño, Diferencia As Integer
        Dim Cantidad_Final As Integer
        Dim Cantidad_Actual As Integer

        ' *** OPTIMIZACIÓN: Cargar TODOS los productos en diccionarios ***
        Instruccion = "SELECT Insumo, Inventario FROM Insumos"
        Dim diccionarioInventario As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        Dim dataTableCompleto As DataTable = Fun_Cargar_Datos_Multiples("Datos")

        For Each row As DataRow In dataTableCompleto.Rows
            Dim insumo As String = row("Insumo").ToString().Trim()
            If Not diccionarioInventario.ContainsKey(insumo) Then
                diccionarioInventario(insumo) = Val(row("Inventario").ToString())
            End If
        Next

        '  Set para registrar productos procesados en esta página
        Dim productosProcesadosPagina As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Recorre cada fila en el DataGridView "Inventario"
        For Each fila As DataGridViewRow In Inventario.Rows
            If Not fila.IsNewRow AndAlso fila.Cells("Insumo").Value IsNot Nothing Then
                Codigo = fila.Cells("Insumo").Value.ToString().Trim()

                If Not String.IsNullOrEmpty(Codigo) Then
                    ' Registrar producto como procesado
                    productosProcesadosPagina.Add(Codigo)

                    ' BÚSQUEDA OPTIMIZADA
                    Dim Cantidad_Final_Value As Integer = 0
                    If diccionarioInventario.ContainsKey(Codigo) Then
                        Cantidad_Final_Value = diccionarioInventario(Codigo)
                    End If

                    ' Actualizar el valor de la columna "Inventario"
                    fila.Cells("Inventario").Value = Cantidad_Final_Value

                    ' Establece valores iniciales de diferencias en 0
                    Dif_Entrada = 0
                    Dif_Daño = 0
                    Diferencia = 0

                    ' Si la celda "Verificacion" no está vacía, obtiene su valor
                    If fila.Cells("Verificacion").Value IsNot Nothing AndAlso fila.Cells("Verificacion").Value.ToString() <> "" Then
                        Verificacion = Val(fila.Cells("Verificacion").Value.ToString())

                        ' Calcula la diferencia entre "Verificacion" e "Inventario"
                        Diferencia = Verificacion - Cantidad_Final_Value

                        ' Both columns are reset before one is set, so a value left from an
                        ' earlier run is never read back at the insert below.
                        fila.Cells("Dif-Entrada").Value = 0
                        fila.Cells("Dif-Daño").Value = 0

                        ' Ajusta el valor de las columnas segun la diferencia
                        If Diferencia > 0 Then
                            fila.Cells("Dif-Entrada").Value = Diferencia
                        ElseIf Diferencia < 0 Then
                            fila.Cells("Dif-Daño").Value = Diferencia
                        End If

                        fila.DefaultCellStyle.BackColor = If(Diferencia <> 0, Color.Red, Color.White)
                    End If

                    ' Si hay un valor en la celda "Verificacion", realiza una inserción y actualización en la base de datos
                    If fila.Cells("Verificacion").Value IsNot Nothing AndAlso fila.Cells("Verificacion").Value.ToString() <> "" Then
                        ' Actualiza la cantidad del inventario y los ajustes en la base de datos
                        Cantidad_Inventario = Cantidad_Final_Value
                        Dif_Entrada = Val(If(fila.Cells("Dif-Entrada").Value IsNot Nothing, fila.Cells("Dif-Entrada").Value.ToString(), "0"))
                        Dif_Daño = Val(If(fila.Cells("Dif-Daño").Value IsNot Nothing, fila.Cells("Dif-Daño").Value.ToString(), "0"))

                        Instruccion = "INSERT INTO Verificacion_Inventario (Insumo, Inventario, Verificacion, Ajuste_Entrada, Ajuste_Daño, Tipo, Fecha, Hora, Modo, Numero, Usuario)"
                        Instruccion &= "VALUES ('" & Codigo.Replace("'", "''") & "'," & Cantidad_Inventario & "," & Verificacion & "," & Dif_Entrada & "," & Dif_Daño & ",'Confirmacion','" & Fecha & "','" & Hora & "','" & Metodo & "'," & numero & ",'" & Replace(Usuario, "'", "''") & "')"
                        Fun_Ejecutar_Consulta("Registros")

                        ' Rows with no difference get only the confirmation record; stock and
                        ' movements stay untouched.
                        If Diferencia <> 0 Then
                            ' For recorded 40 and counted 37 the movement is -3 as "Ajuste-Daño"
                            ' and stock becomes 37; Ajuste-Daño quantities are always negative.
                            Instruccion = "INSERT INTO Movimientos_Inventario (Insumo, Fecha, Cantidad, Tipo, Usuario, Hora)"
                            If Dif_Entrada > 0 Then
                                Instruccion &= " VALUES ('" & Codigo.Replace("'", "''") & "','" & Fecha & "','" & Dif_Entrada & "','Ajuste-Entrada','" & Replace(Usuario, "'", "''") & "','" & Hora & "')"
                            Else
                                Instruccion &= " VALUES ('" & Codigo.Replace("'", "''") & "','" & Fecha & "','" & Dif_Daño & "','Ajuste-Daño','" & Replace(Usuario, "'", "''") & "','" & Hora & "')"
                            End If
                            Fun_Ejecutar_Consulta("Registros")

                            ' Actualiza el inventario en la base de datos
                            Instruccion = "UPDATE Insumos SET Inventario = '" & Verificacion & "' WHERE Insumo = '" & Codigo.Replace("'", "''") & "'"
                            Fun_Ejecutar_Consulta("Datos")
                        End If

                        ' Reasigna el valor verificado a la celda "Verificacion" después de la confirmación
                        fila.Cells("Verificacion").Value = Verificacion
                    End If
                End If
            End If
        Next

        '  Confirmar productos no contados en esta página
        Dim productosProcesadosOtrasPaginas As Integer = 0

        ' Recorrer productos del diccionario _valoresVerificacion
        For Each kvp As KeyValuePair(Of String, Integer) In _valoresVerificacion
            ' Trimmed to match the trimmed codes in the grid and in diccionarioInventario.
            Dim codigoBuscar As String = kvp.Key.Trim()

            ' Si el producto NO fue procesado en esta página
            If Not productosProcesadosPagina.Contains(codigoBuscar) Then
                ' Buscar el producto en el diccionario de inventario
                If diccionarioInventario.ContainsKey(codigoBuscar) Then
                    Dim cantidadInventario As Integer = diccionarioInventario(codigoBuscar)
                    Dim verificacionOtraPagina As Integer = kvp.Value
                    Dim diferenciaOtraPagina As Integer = verificacionOtraPagina - cantidadInventario

                    ' Calcular ajustes de entrada y daño
                    Dim difEntradaOtraPagina As Integer = If(diferenciaOtraPagina > 0, diferenciaOtraPagina, 0)
                    Dim difDañoOtraPagina As Integer = If(diferenciaOtraPagina < 0, diferenciaOtraPagina, 0)

                    ' Insertar registro de confirmación para este producto
                    Instruccion = "INSERT INTO Verificacion_Inventario (Insumo, Inventario, Verificacion, Ajuste_Entrada, Ajuste_Daño, Tipo, Fecha, Hora, Modo, Numero, Usuario)"
                    Instruccion &= "VALUES ('" & codigoBuscar.Replace("'", "''") & "'," & cantidadInventario & "," & verificacionOtraPagina & "," & difEntradaOtraPagina & "," & difDañoOtraPagina & ",'Confirmacion','" & Fecha & "','" & Hora & "','" & Metodo & "'," & numero & ",'" & Replace(Usuario, "'", "''") & "')"
                    Fun_Ejecutar_Consulta("Registros")

                    ' Si hay diferencia, actualizar inventario y registrar movimiento
                    If diferenciaOtraPagina <> 0 Then
                        Instruccion = "INSERT INTO Movimientos_Inventario (Insumo, Fecha, Cantidad, Tipo, Usuario, Hora)"
                        If difEntradaOtraPagina > 0 Then
                            Instruccion &= " VALUES ('" & codigoBuscar.Replace("'", "''") & "','" & Fecha & "','" & difEntradaOtraPagina & "','Ajuste-Entrada','" & Replace(Usuario, "'", "''") & "','" & Hora & "')"
                        Else
                            Instruccion &= " VALUES ('" & codigoBuscar.Replace("'", "''") & "','" & Fecha & "','" & difDañoOtraPagina & "','Ajuste-Daño','" & Replace(Usuario, "'", "''") & "','" & Hora & "')"
                        End If
                        Fun_Ejecutar_Consulta("Registros")

                        ' Actualizar inventario en la base de datos
                        Instruccion = "UPDATE Insumos SET Inventario = '" & verificacionOtraPagina & "' WHERE Insumo = '" & codigoBuscar.Replace("'", "''") & "'"
                        Fun_Ejecutar_Consulta("Datos")
                    End If

                    ' Counts every off-page item confirmed, including those with no difference.
                    productosProcesadosOtrasPaginas += 1
                End If
            End If
        Next

        ' Cargar_listado adds the nonzero-adjustment filter when Temporal is "Ajustes", then
        ' clears Temporal and Respuesta(0).
        Temporal = "Ajustes"
        Respuesta(0) = "Confirmacion"
        LlenarGrid_Detalle()
        Verificacion_Boton()

        ' Mensaje mejorado con información de procesamiento
        Dim MensajeExito As String = "La confirmacion se ha realizado de manera exitosa"
        If productosProcesadosOtrasPaginas > 0 Then
            MensajeExito &= vbCrLf & vbCrLf & String.Format("Se procesaron {0} items visibles + {1} items adicionales fuera de la pagina actual.", productosProcesadosPagina.Count, productosProcesadosOtrasPaginas)
        End If

        MsgBox(MensajeExito, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, Nombre_Empresa)

        Inventario_Realizado = "Si"

        ' ENTRAR EN MODO VISUALIZACIÓN después de confirmar
        _modoSoloLectura = True
        ' Counts are cleared once stored so they are not confirmed again from this dictionary.
        _valoresVerificacion.Clear()
        Cargar_listado(Fecha, "Confirmacion")
        AplicarColoreoDiferencias()
        EntrarModoVisualizacion()
    End Sub

    Private Sub Dtp_Fecha_ValueChanged(sender As Object, e As EventArgs) Handles Dtp_Fecha.ValueChanged
        LlenarGrid_Detalle()
        Verificacion_Boton()
        ' Both sides lose their time part, so only the calendar day is compared.
        Dim fechaActual As Date = Now().ToShortDateString
        Dim fechaSeleccionada As Date = Dtp_Fecha.Value.ToShortDateString

        ' Counts can be recorded only for today; any other day leaves just the review actions.
        If fechaSeleccionada <> fechaActual Then
            Verificar.Enabled = False
            Confirmar.Enabled = False
            Exit Sub
        End If
        If fechaSeleccionada = fechaActual Then
            Verificar.Enabled = True
            Confirmar.Enabled = True
        End If
    End Sub

    Private Sub Cargar_Click(sender As Object, e As EventArgs) Handles Cargar.Click
        ' MODIFICACIÓN: Permitir entrar en modo visualización sin pedir contraseña
        Verificar.Enabled = False
        Confirmar.Enabled = False

        If Verificaciones_Inventario.Rows.Count > 0 Then
            Dim Seleccion As String
            ' The Tipo of the selected record chooses which set of records is loaded for the
            ' picked day.
            Seleccion = Verificaciones_Inventario.Rows(Verificaciones_Inventario.CurrentRow.Index).Cells("Tipo").Value

            Cargar_listado(Dtp_Fecha.Value.ToShortDateString, Seleccion)
            ' The full listing is not printable; only the adjustments view below enables printing.
            Imprimir.Enabled = False

            ' Aplicar coloreo y modo visualización
            AplicarColoreoDiferencias()
            EntrarModoVisualizacion()
        End If
    End Sub

    Private Sub Cargar_Ajustes_Click(sender As Object, e As EventArgs) Handles Cargar_Ajustes.Click
        Temporal = "Ajustes"

        ' MODIFICACIÓN: Permitir entrar en modo visualización sin pedir contraseña
        Verificar.Enabled = False
        Confirmar.Enabled = False

        If Verificaciones_Inventario.Rows.Count > 0 Then
            Dim Seleccion As String
            Seleccion = Verificaciones_Inventario.Rows(Verificaciones_Inventario.CurrentRow.Index).Cells("Tipo").Value

            Cargar_listado(Dtp_Fecha.Value.ToShortDateString, Seleccion)
            Imprimir.Enabled = True
            Calcular_Daños()

            ' Aplicar coloreo y modo visualización
            AplicarColoreoDiferencias()
            EntrarModoVisualizacion()
        End If
    End Sub

    Private Sub Imprimir_Click(sender As Object, e As EventArgs) Handles Imprimir.Click
        ' Printing is allowed only while Verificar is disabled, that is, after loading past
        ' records or on a day other than today.
        If Verificar.Enabled = False Then
            ' USAR FUNCIÓN SEGURA DE IMPRESIÓN
            ImprimirDocumentoSeguro(HojaImpresion, Impresora_Factura, "la verificacion de inventario")
        Else
            Exit Sub
        End If
    End Sub

    Private Sub HojaImpresion_PrintPage(sender As Object, e As Printing.PrintPageEventArgs) Handles HojaImpresion.PrintPage
        AjustarEscalaHoja(sender, e)

        Try
            ' Variable para almacenar el número de filas.
            Dim limite As Integer = Inventario.RowCount
            ' Cadena para almacenar el nombre del insumo.
            Dim Insumo As String
            ' Enteros para almacenar ciertos valores.
            Dim Cantidad As Integer
            Dim Contador As Integer
            ' Variables para el ancho de columns y rows.
            Dim Col_Width(0 To 6) As Object
            Dim Row_width As Integer = 0
            Dim Y As Integer = 0

            ' Se establece el formato para el centrado.
            Dim formatoCentrado As New StringFormat()
            formatoCentrado.Alignment = StringAlignment.Center
            formatoCentrado.LineAlignment = StringAlignment.Center
            ' Sin recorte: en Mono (libgdiplus) el texto recortado al rectángulo no sale en la hoja impresa.
            formatoCentrado.FormatFlags = StringFormatFlags.NoClip
            ' Se establece el formato para justificar el texto.
            Dim formatoJustificado As New StringFormat()
            formatoJustificado.Alignment = StringAlignment.Near
            formatoJustificado.LineAlignment = StringAlignment.Near
            formatoJustificado.FormatFlags = StringFormatFlags.NoClip

            Dim Fuente As New Drawing.Font("Arial", 10, FontStyle.Bold)

            ' Limite_Impresion picks one of two width sets; Row_width is the drawing width used
            ' for the title and for each detail line.
            If Limite_Impresion = 21 Then
                'anchos de columnas
                Col_Width(0) = 5
                Col_Width(1) = 18
                Col_Width(2) = 39
                Col_Width(3) = 36
                Col_Width(4) = 25
                Col_Width(5) = 32
                Col_Width(6) = 15

                Row_width = 180
            Else
                Col_Width(0) = 45
                Col_Width(1) = 70
                Col_Width(2) = 80
                Col_Width(3) = 81
                Col_Width(4) = 70
                Col_Width(5) = 71
                Col_Width(6) = 60

                Row_width = 245
            End If

            Fuente.Dispose()
            Fuente = New Drawing.Font("Arial", 12, FontStyle.Bold)
            e.Graphics.DrawString("Reporte Inventario", Fuente, Brushes.Black, New RectangleF(0, Y, Row_width, Fuente.Height), formatoCentrado)

            Fuente.Dispose()
            Fuente = New Drawing.Font("Arial", 10, FontStyle.Bold)
            Y += 30

            ' Inicio del detalle.
            Fuente.Dispose()
            Fuente = New Drawing.Font("Arial", 10, FontStyle.Regular)

            ' HasMorePages is never set, so every row is drawn on a single page, 15 units apart,
            ' starting at 30.
            For Fila = 0 To limite - 1
                ' Obtener el insumo y el inventario del DataGridView "Inventario" en la fila actual del bucle.
                Insumo = Inventario.Rows(Fila).Cells("Insumo").Value
                ' The printed quantity is Ajuste_Entrada when it is at least 1, otherwise
                ' Ajuste_Daño, which is negative for losses.
                If Inventario.Rows(Fila).Cells("Ajuste_Entrada").Value >= 1 Then
                    Cantidad = Inventario.Rows(Fila).Cells("Ajuste_Entrada").Value
                Else
                    Cantidad = Inventario.Rows(Fila).Cells("Ajuste_Daño").Value
                End If

                e.Graphics.DrawString(Insumo & ": " & Cantidad, Fuente, Brushes.Black, New RectangleF(0, Y, Row_width, Fuente.Height), formatoJustificado)
                Y += 15
            Next

            ' Espacio para la firma.
            Y += 15
            Fuente.Dispose()
            Fuente = New Drawing.Font("Arial", 10, FontStyle.Bold)
            e.Graphics.DrawString("Firma:", Fuente, Brushes.Black, 8, Y)

            Y += 15
            Fuente.Dispose()
            Fuente = New Drawing.Font("Arial", 8, FontStyle.Regular)
            e.Graphics.DrawString("_", Fuente, Brushes.Black, 8, Y)
            Fuente.Dispose()
            formatoCentrado.Dispose()
            formatoJustificado.Dispose()

        Catch ex As Exception
            ' Mostrar un mensaje en caso de error.
            MessageBox.Show("ERROR: " & ex.Message, Nombre_Empresa, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Cargar_listado(Fecha As Date, Tipo As String)
        ' Si se confirma, continuar con la carga.
        If Not HayDatosSinGuardar() OrElse ConfirmarPérdidaDatos() Then

            ' Limpiar el diccionario cuando se cambia de página
            Comando.Dispose()
            _valoresVerificacion.Clear()

            ' LIMPIAR COLUMNS DESPUÉS DE liberar el comando
            Inventario.Columns.Clear()

            Instruccion = "SELECT Insumo, Inventario, Verificacion, Ajuste_Entrada, Ajuste_Daño FROM Verificacion_Inventario "
            ' Fecha goes to Fun_Consulta_Fecha for @FechaInicio; Tipo is embedded with quotes
            ' doubled.
            Instruccion &= " WHERE  Fecha = @FechaInicio AND Tipo = '" & Replace(Tipo, "'", "''") & "' "

            ' The adjustments view lists only items whose count differed from stock.
            If Temporal = "Ajustes" Then
                Instruccion &= " AND (Ajuste_Entrada <> 0 OR Ajuste_Daño <> 0)"
            End If

            Inventario.DataSource = Fun_Consulta_Fecha("Registros", Fecha)

            ' RENOMBRAR COLUMNS
            Inventario.Columns("Ajuste_Entrada").HeaderText = "Dif-Entrada"
            Inventario.Columns("Ajuste_Daño").HeaderText = "Dif-Daño"

            AjustarAnchosColumnas()

            ' Después de cargar los datos, asegura que las celdas de "Inventario" y "Ajuste_" tengan el formato de números.
            Inventario.Columns("Inventario").DefaultCellStyle.Format = "N0"
            Inventario.Columns("Ajuste_Entrada").DefaultCellStyle.Format = "N0"
            Inventario.Columns("Ajuste_Daño").DefaultCellStyle.Format = "N0"
            Inventario.Columns("Verificacion").DefaultCellStyle.Format = "N0"

            ' Clearing these makes the adjustments filter apply to a single load.
            Temporal = Nothing
            Respuesta(0) = Nothing
            ' Entrar en modo visualización al cargar
            _modoSoloLectura = True
        End If
    End Sub

    Private Sub Filtrar_Click(sender As Object, e As EventArgs) Handles Filtrar.Click
        Try

            ' Resetear página y configuración de paginación
            _pageIndex = 0

            ' Obtener filtros de los controles
            Dim filtroTexto As String = If(Txt_Filtro IsNot Nothing, Txt_Filtro.Text.Trim(), "")
            Dim filtroMetodo As String = If(Cmb_MetodoFiltro IsNot Nothing AndAlso Cmb_MetodoFiltro.SelectedItem IsNot Nothing, Cmb_MetodoFiltro.SelectedItem.ToString(), "Total")
            Dim filtroGrupo As String = If(Cmb_GrupoFiltro IsNot Nothing AndAlso Cmb_GrupoFiltro.SelectedItem IsNot Nothing, Cmb_GrupoFiltro.SelectedItem.ToString(), "Todos")
            ' Page size defaults to 50 when no quantity is chosen.
            Dim filtroCantidad As Integer = If(Cmb_CantidadFiltro IsNot Nothing AndAlso Cmb_CantidadFiltro.SelectedItem IsNot Nothing, CInt(Cmb_CantidadFiltro.SelectedItem), DEFAULT_PAGE_SIZE)

            ' Actualizar tamaño de página
            _pageSize = filtroCantidad
            If Cmb_PageSizeInventario IsNot Nothing Then
                Cmb_PageSizeInventario.SelectedItem = _pageSize
            End If

            ' Construir cláusula WHERE
            Dim condiciones As New List(Of String)

            ' Filtro de texto
            If Not String.IsNullOrWhiteSpace(filtroTexto) Then
                ' Quotes are doubled; % and _ typed in the filter still act as LIKE wildcards.
                condiciones.Add($"Insumo LIKE '%{filtroTexto.Replace("'", "''")}%'")
            End If

            ' Filtro de grupo
            If filtroGrupo <> "Todos" Then
                condiciones.Add($"Grupo = '{filtroGrupo.Replace("'", "''")}'")
            End If

            ' Filtro de método (Total/Parcial)
            If filtroMetodo = "Parcial" Then
                ' Solo mostrar productos con inventario > 0 (siguiente verificación)
                condiciones.Add("Inventario > 0")
            End If

            Dim whereClause As String = ""
            If condiciones.Count > 0 Then
                whereClause = "WHERE " & String.Join(" AND ", condiciones)
            End If

            ' Contar total de registros con filtros aplicados
            Instruccion = "SELECT COUNT(*) As Total FROM Insumos " & whereClause

            Dim dtCount As DataTable = Fun_Cargar_Datos_Multiples("Datos")
            If dtCount IsNot Nothing AndAlso dtCount.Rows.Count > 0 Then
                ' _totalItems holds the filtered count and is 0 when the query returns no rows.
                _totalItems = CInt(dtCount.Rows(0)("Total"))
            Else
                _totalItems = 0
            End If

            ' Cargar primera página con los filtros aplicados
            LoadPageInventario(0)

        Catch ex As Exception
            MsgBox("Error al aplicar filtros: " & ex.Message, MsgBoxStyle.Critical, If(Nombre_Empresa, "Sistema"))
        End Try
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        If HayDatosSinGuardar() Then
            If MsgBox("⚠️ Tiene datos de inventario sin guardar." & vbCrLf & vbCrLf &
                     "¿Seguro que desea salir? Los cambios se perderán.",
                     MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo,
                     Nombre_Empresa) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        LimpiarGridAlSalir()
        Dispose()
        Close()
    End Sub

    Private Sub FrmVerificacion_Inventario_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If HayDatosSinGuardar() Then
            If MsgBox("⚠️ Tiene datos de inventario sin guardar." & vbCrLf & vbCrLf &
                     "¿Seguro que desea salir? Los cambios se perderán.",
                     MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo,
                     Nombre_Empresa) = MsgBoxResult.No Then
                ' Cancelling keeps the form open; LimpiarGridAlSalir runs only when the form
                ' actually closes.
                e.Cancel = True
                Exit Sub
            End If
        End If
        LimpiarGridAlSalir()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Dtp_Fecha.KeyPress,
                                                                               Txt_Filtro.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Filtro.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub



    Private Sub Boton_Enter_Combo(sender As Object, ByVal e As KeyEventArgs)
        ' Acts only on the combo named "Cmb_Metodo"; every other sender is ignored.
        If sender IsNot Nothing AndAlso sender.GetType() Is GetType(ComboBox) AndAlso DirectCast(sender, ComboBox).Name = "Cmb_Metodo" Then
            Fun_Cmb_Enter(sender, e, Nothing)
        End If
    End Sub


    Private Sub Cmb_Leave(sender As Object, e As EventArgs)
        If sender IsNot Nothing AndAlso sender.GetType() Is GetType(ComboBox) AndAlso DirectCast(sender, ComboBox).Name = "Cmb_Metodo" Then
            Fun_Cmb_Leave(sender, e, "")
        End If
    End Sub


    Private Sub Solo_Numeros_DataGridView(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles Inventario.EditingControlShowing
        Fun_Solo_Numeros_Datgridview("Verificacion", sender, e)
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Codigo As String
        For Each fila As DataGridViewRow In Inventario.Rows
            Codigo = fila.Cells(0).Value
        Next
    End Sub

End Class
