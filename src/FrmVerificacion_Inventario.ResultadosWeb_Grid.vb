' Merges counted quantities from a web inventory session into the Inventario grid, and sets up the
' form's main and history grids. ProcesarResultadosInventarioWeb rebinds the grid to the filtered
' product list and turns the differences payload (a JArray or a list of dictionaries) into name
' and quantity pairs. It writes each quantity into the Verificacion column and keeps it in
' _valoresVerificacion, then reloads the saved page and writes the stored values again. Every exit
' from that function restores _pageIndex and _pageSize to their entry values and reloads that
' page. Option Compare Text makes string = and Select Case comparisons in this file
' case-insensitive.
Option Compare Text
Option Explicit On

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

    ' Variables para paginación optimizada

    ' Cantidades contadas por insumo, para reaplicarlas tras recargar la página

    ' Procesa los resultados del inventario web y actualiza el DataGridView
    ' Llena directamente la columna "Verificacion" del DataGridView con las cantidades contadas
    Private Function ProcesarResultadosInventarioWeb(resultados As Dictionary(Of String, Object)) As Boolean
        ' Guardar información de paginación actual para restaurar después
        Dim currentPage As Integer = _pageIndex
        ' The page index and size are captured before anything else, because each return path
        ' below restores them and reloads that page.
        Dim currentPageSize As Integer = _pageSize

        Try
            If resultados Is Nothing Then
                ' Restaurar paginación antes de salir
                _pageIndex = currentPage
                _pageSize = currentPageSize
                ' A Nothing payload is not an error message case: the grid is simply put back on
                ' its page and False tells the caller nothing was applied.
                _totalItems = GetTotalItemsConFiltro()
                LoadPageInventario(currentPage)
                Return False
            End If

            ' Recargamos los insumos aplicando el filtro actual
            Try
                Dim filtroWhere As String = ""
                Dim textoFiltro As String = Txt_Filtro.Text.Trim()
                ' When the method combo is missing or has nothing selected, the text filter falls
                ' back to a "Contiene" match.
                Dim metodoFiltro As String = If(Cmb_MetodoFiltro IsNot Nothing AndAlso Cmb_MetodoFiltro.SelectedItem IsNot Nothing, Cmb_MetodoFiltro.SelectedItem.ToString(), "Contiene")
                Dim grupoFiltro As String = If(Cmb_GrupoFiltro IsNot Nothing AndAlso Cmb_GrupoFiltro.SelectedItem IsNot Nothing, Cmb_GrupoFiltro.SelectedItem.ToString(), "")
                Dim tablaFiltrada As DataTable

                ' Each branch doubles single quotes before embedding the text, so O'Neil becomes
                ' O''Neil inside the quoted literal. Example: "har" with "Empieza con" gives WHERE
                ' Insumo LIKE 'har%'. A method outside the four cases leaves filtroWhere empty, so
                ' only the group clause, if any, applies.
                If Not String.IsNullOrEmpty(textoFiltro) Then
                    Select Case metodoFiltro
                        Case "Contiene"
                            filtroWhere = String.Format("WHERE Insumo LIKE '%{0}%'", textoFiltro.Replace("'", "''"))
                        Case "Empieza con"
                            filtroWhere = String.Format("WHERE Insumo LIKE '{0}%'", textoFiltro.Replace("'", "''"))
                        Case "Termina con"
                            filtroWhere = String.Format("WHERE Insumo LIKE '%{0}'", textoFiltro.Replace("'", "''"))
                        Case "Igual a"
                            filtroWhere = String.Format("WHERE Insumo = '{0}'", textoFiltro.Replace("'", "''"))
                    End Select
                End If

                If Not String.IsNullOrEmpty(grupoFiltro) AndAlso grupoFiltro <> "Todos" Then
                    If String.IsNullOrEmpty(filtroWhere) Then
                        filtroWhere = String.Format("WHERE Grupo = '{0}'", grupoFiltro.Replace("'", "''"))
                    Else
                        filtroWhere &= String.Format(" AND Grupo = '{0}'", grupoFiltro.Replace("'", "''"))
                    End If
                End If

                ' The query is placed in the shared Instruccion field rather than passed as an
                ' argument, so it is assigned immediately before the load call.
                Variables_Generales.Instruccion = String.Format("SELECT ID, Insumo, Inventario, Grupo FROM Insumos {0} ORDER BY Insumo ASC", filtroWhere)
                tablaFiltrada = Fun_Cargar_Datos_Multiples("Datos")

                ' The grid is rebound to the whole filtered table only when rows came back. With
                ' no rows or a Nothing table it keeps its current contents. Any failure in this
                ' reload is caught, and processing continues on the existing grid.
                If tablaFiltrada IsNot Nothing AndAlso tablaFiltrada.Rows.Count > 0 Then
                    Inventario.SuspendLayout()
                    Inventario.DataSource = tablaFiltrada
                    ConfigurarColumnasInventario()
                    Inventario.ResumeLayout(False)
                End If
            Catch ex As Exception
            End Try

            For Each key In resultados.Keys

            Next

            ' Buscamos las diferencias en diferentes claves posibles
            Dim claveDiferencias As String = Nothing
            ' Only the two spellings "diferencias" and "Diferencias" are accepted. Any other
            ' payload lists its keys in the error so the mismatch can be seen.
            If resultados.ContainsKey("diferencias") Then
                claveDiferencias = "diferencias"
            ElseIf resultados.ContainsKey("Diferencias") Then
                claveDiferencias = "Diferencias"
            Else
                MsgBox("Los resultados no contienen información de diferencias." & vbCrLf &
                      vbCrLf & "Claves disponibles: " & String.Join(", ", resultados.Keys),
                      MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                ' Restaurar paginación antes de salir
                _pageIndex = currentPage
                _pageSize = currentPageSize
                _totalItems = GetTotalItemsConFiltro()
                LoadPageInventario(currentPage)
                Return False
            End If

            Dim valorDiff = resultados(claveDiferencias)
            Dim diferencias As List(Of Dictionary(Of String, Object)) = Nothing

            ' Convertimos el JArray a un objeto que podamos procesar
            If TypeOf valorDiff Is JArray Then
                Dim arregloJson As JArray = DirectCast(valorDiff, JArray)
                diferencias = New List(Of Dictionary(Of String, Object))()

                For Each item As JToken In arregloJson
                    Dim dict As New Dictionary(Of String, Object)()
                    Dim jObj As JObject = DirectCast(item, JObject)

                    For Each prop As JProperty In jObj.Properties()
                        Dim propValue = prop.Value

                        If TypeOf propValue Is JValue Then
                            Dim valorJson As JValue = DirectCast(propValue, JValue)
                            dict.Add(prop.Name, valorJson.Value)
                        ElseIf TypeOf propValue Is JToken AndAlso DirectCast(propValue, JToken).Type = JTokenType.Null Then
                            dict.Add(prop.Name, Nothing)
                        Else
                            dict.Add(prop.Name, prop.Value.ToString())
                        End If
                    Next
                    diferencias.Add(dict)
                Next
            ElseIf TypeOf valorDiff Is List(Of Dictionary(Of String, Object)) Then
                diferencias = DirectCast(valorDiff, List(Of Dictionary(Of String, Object)))
            Else
                _pageIndex = currentPage
                _pageSize = currentPageSize
                _totalItems = GetTotalItemsConFiltro()
                LoadPageInventario(currentPage)
                Return False
            End If

            ' Manejo de diferencias vacías o nulas

            If diferencias Is Nothing OrElse diferencias.Count = 0 Then
                ' Verificar el estado de la sesión para dar un mensaje más específico
                Dim estadoSesion As String = ""
                ' The state text is compared in lower case against three spellings of an
                ' unfinished session. A missing "estado" leaves it empty, which falls to the
                ' generic message.
                If resultados.ContainsKey("estado") Then
                    estadoSesion = resultados("estado").ToString()
                End If

                If estadoSesion.ToLower() = "pendiente" OrElse estadoSesion.ToLower() = "en_proceso" OrElse estadoSesion.ToLower() = "en proceso" Then
                    MsgBox("El conteo de inventario aún no está completo." & vbCrLf & vbCrLf &
                           "No hay insumos contados aún. Por favor, completa el conteo desde la página web" & vbCrLf &
                           "y luego intenta descargar nuevamente.",
                           MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Else
                    MsgBox("No hay insumos contados en los resultados." & vbCrLf & vbCrLf &
                           "Estado de la sesión: " & estadoSesion,
                           MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                End If

                _pageIndex = currentPage
                _pageSize = currentPageSize
                _totalItems = GetTotalItemsConFiltro()
                LoadPageInventario(currentPage)
                Return False
            End If

            ' Verificamos que exista la columna de verificación
            If Not Inventario.Columns.Contains("Verificacion") Then
                Inventario.Columns.Add("Verificacion", "Verificacion")
                Inventario.Columns("Verificacion").DefaultCellStyle.Format = "N0"
                Inventario.Columns("Verificacion").Width = 120
            End If

            ' Verificar que la columna Dif-Entrada existe
            If Not Inventario.Columns.Contains("Dif-Entrada") Then
                Inventario.Columns.Add("Dif-Entrada", "Dif-Entrada")
                Inventario.Columns("Dif-Entrada").DefaultCellStyle.Format = "N0"
                Inventario.Columns("Dif-Entrada").Width = 70
            End If

            ' Verificar que la columna Dif-Daño existe
            If Not Inventario.Columns.Contains("Dif-Daño") Then
                Inventario.Columns.Add("Dif-Daño", "Dif-Daño")
                Inventario.Columns("Dif-Daño").DefaultCellStyle.Format = "N0"
                Inventario.Columns("Dif-Daño").Width = 70
            End If

            ' Formatear la columna Inventario si existe
            If Inventario.Columns.Contains("Inventario") Then
                Inventario.Columns("Inventario").DefaultCellStyle.Format = "N0"
            End If

            ' Contador para registros actualizados
            Dim recordsActualizados As Integer = 0

            ' Mapa para guardar la cantidad contada por insumo
            Dim mapaInventario As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

            ' Each item is wrapped in its own Try, so one malformed entry is skipped without
            ' stopping the rest.
            For Each item As Dictionary(Of String, Object) In diferencias
                Try

                    Dim nombreInsumo As String = ""
                    Dim cantidadContada As Integer = 0

                    ' Extraer el nombre del insumo (probamos varios campos)
                    If item.ContainsKey("insumo") AndAlso item("insumo") IsNot Nothing Then
                        nombreInsumo = item("insumo").ToString()
                    ElseIf item.ContainsKey("Insumo") AndAlso item("Insumo") IsNot Nothing Then
                        nombreInsumo = item("Insumo").ToString()
                    Else
                        Continue For
                    End If

                    ' Extraer la cantidad contada (probamos varios campos)
                    Dim campoCantidadContada As String = Nothing
                    If item.ContainsKey("cantidadContada") Then
                        campoCantidadContada = "cantidadContada"
                    ElseIf item.ContainsKey("CantidadContada") Then
                        campoCantidadContada = "CantidadContada"
                    End If

                    ' The count is converted from whatever numeric type the payload carries. Long
                    ' values from JSON go through CInt, and a value beyond Integer range throws
                    ' and skips the item. Double and Decimal round half to even, so 6.5 becomes 6
                    ' and 7.5 becomes 8. Text is accepted only if Integer.TryParse succeeds, so
                    ' "12" works but "12.5" skips the item.
                    If Not String.IsNullOrEmpty(campoCantidadContada) Then
                        Dim valor = item(campoCantidadContada)
                        If valor IsNot Nothing Then
                            Try
                                If TypeOf valor Is Integer Then
                                    cantidadContada = DirectCast(valor, Integer)
                                ElseIf TypeOf valor Is Long Then
                                    cantidadContada = CInt(DirectCast(valor, Long))
                                ElseIf TypeOf valor Is Decimal Then
                                    cantidadContada = Convert.ToInt32(DirectCast(valor, Decimal))
                                ElseIf TypeOf valor Is Double Then
                                    cantidadContada = CInt(DirectCast(valor, Double))
                                ElseIf TypeOf valor Is Int64 Then
                                    cantidadContada = CInt(DirectCast(valor, Int64))
                                ElseIf TypeOf valor Is Int16 Then
                                    cantidadContada = CInt(DirectCast(valor, Int16))
                                Else
                                    If Not Integer.TryParse(valor.ToString(), cantidadContada) Then
                                        Continue For
                                    End If
                                End If
                            Catch ex As Exception
                                Continue For
                            End Try
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If

                    ' Asegurar valores positivos
                    If cantidadContada < 0 Then cantidadContada = 0

                    Dim actualizado As Boolean = False
                    ' The trimmed name is the key. If two items share a name, the later one
                    ' overwrites the earlier in both maps. _valoresVerificacion is a form field,
                    ' so these values outlive the page reload below.
                    Dim insumoKey As String = nombreInsumo.Trim()

                    ' Guardamos la cantidad contada para reaplicarla después de recargar la página
                    mapaInventario(insumoKey) = cantidadContada
                    _valoresVerificacion(insumoKey) = cantidadContada

                    ' Buscamos el insumo en el DataGridView para actualizar la columna de verificación
                    For Each fila As DataGridViewRow In Inventario.Rows
                        If Not fila.IsNewRow AndAlso fila.Cells("Insumo").Value IsNot Nothing AndAlso
                           String.Equals(fila.Cells("Insumo").Value.ToString().Trim(), insumoKey, StringComparison.OrdinalIgnoreCase) Then

                            If fila.Cells("Verificacion") Is Nothing Then
                                Exit For
                            End If

                            Try
                                ' Obtenemos valor actual

                                Dim cellValue = fila.Cells("Verificacion").Value
                                If cellValue IsNot Nothing Then

                                End If

                                ' Establecemos el nuevo valor

                                fila.Cells("Verificacion").Value = cantidadContada

                                ' Forzamos actualización visual

                                Inventario.InvalidateCell(fila.Cells("Verificacion"))

                                recordsActualizados += 1
                                actualizado = True
                                Exit For

                            Catch ex As Exception
                                Exit For
                            End Try

                        End If
                    Next

                    ' Si no se actualizó, contar
                    If Not actualizado Then
                        Dim primeros3Insumos As Integer = 0
                        For Each fila As DataGridViewRow In Inventario.Rows
                            If Not fila.IsNewRow AndAlso fila.Cells("Insumo").Value IsNot Nothing AndAlso
                                primeros3Insumos < 3 Then
                                primeros3Insumos += 1
                            End If
                        Next
                    End If

                Catch ex As Exception
                End Try
            Next

            ' Forzar actualización del grid
            If Inventario IsNot Nothing AndAlso Not Inventario.IsDisposed Then
                Try
                    Inventario.Refresh()
                    Inventario.Invalidate()
                    Application.DoEvents()
                Catch ex As Exception
                End Try
            End If

            ' Procesamos resumen si existe (sin mostrarlo)

            If resultados.ContainsKey("resumen") Then
                Dim resumenVal = resultados("resumen")
                Dim resumen As Dictionary(Of String, Object) = Nothing
                If TypeOf resumenVal Is Dictionary(Of String, Object) Then
                    resumen = DirectCast(resumenVal, Dictionary(Of String, Object))
                ElseIf TypeOf resumenVal Is JObject Then
                    resumen = New Dictionary(Of String, Object)()
                    For Each prop As JProperty In DirectCast(resumenVal, JObject).Properties()
                        resumen.Add(prop.Name, prop.Value.ToString())
                    Next
                End If
            End If

            ' The success message appears before the page reload, and the two action buttons are
            ' only enabled on this path.
            MsgBox("Descarga exitosa", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
            Verificar.Enabled = True
            Confirmar.Enabled = True

            ' Restaurar paginación y recargar los datos
            _pageIndex = currentPage
            _pageSize = currentPageSize
            _totalItems = GetTotalItemsConFiltro()
            ' The grid was bound to the full filtered table earlier, so this reload is what
            ' returns it to the saved page and size.
            LoadPageInventario(currentPage)

            ' Aplicamos los valores de verificación guardados después de LoadPageInventario
            ' porque esa función puede limpiar las celdas de verificación
            If _valoresVerificacion.Count > 0 Then


                ' Verificar que la columna Verificacion existe antes de intentar llenarla
                If Not Inventario.Columns.Contains("Verificacion") Then
                    ' If the reload dropped the column, it is recreated editable so the user can
                    ' still correct counts by hand.
                    Inventario.Columns.Add("Verificacion", "Verificacion")
                    Inventario.Columns("Verificacion").DefaultCellStyle.Format = "N0"
                    Inventario.Columns("Verificacion").Width = 120
                    Inventario.Columns("Verificacion").ReadOnly = False
                End If

                Dim appliedVerificacionCount As Integer = 0


                ' Iteramos sobre las filas y aplicamos los valores
                For Each fila As DataGridViewRow In Inventario.Rows
                    If Not fila.IsNewRow AndAlso fila.Cells("Insumo").Value IsNot Nothing Then
                        Dim insumoNombre As String = fila.Cells("Insumo").Value.ToString().Trim()

                        ' Buscamos si este insumo está en nuestros valores guardados
                        Dim keyEncontrada As String = Nothing
                        For Each key As String In _valoresVerificacion.Keys
                            If String.Equals(key, insumoNombre, StringComparison.OrdinalIgnoreCase) Then
                                keyEncontrada = key
                                Exit For
                            End If
                        Next

                        If keyEncontrada IsNot Nothing Then
                            Dim valorVerif As Integer = _valoresVerificacion(keyEncontrada)

                            If fila.Cells("Verificacion") IsNot Nothing Then
                                Try
                                    ' Establecemos el valor de verificación
                                    fila.Cells("Verificacion").Value = valorVerif

                                    ' Forzamos actualización
                                    Inventario.InvalidateCell(fila.Cells("Verificacion"))

                                    appliedVerificacionCount += 1
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                Next

                ' Refrescamos el grid una vez más para asegurar actualización
                Inventario.Refresh()
                Inventario.Invalidate()
                Application.DoEvents()

            End If

            ' True is returned only after the page has been restored and the stored counts
            ' reapplied.
            Return True

        Catch ex As Exception
            ' Restaurar paginación en caso de excepción
            Try
                ' The restore has its own Try so a failing reload cannot hide the original error,
                ' which is still reported below.
                _pageIndex = currentPage
                _pageSize = currentPageSize
                _totalItems = GetTotalItemsConFiltro()
                LoadPageInventario(currentPage)

            Catch restoreEx As Exception
            End Try

            MsgBox("Error al procesar los resultados del inventario: " & ex.Message,
                  MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)

            Return False
        End Try
    End Function
    ' Configuración de columnas del grid
    Private Sub ConfigurarColumnasGrid()
        ' Ocultar columnas no necesarias
        Inventario.Columns("Dif-Entrada").Visible = False
        ' Columns are addressed by name without existence checks, so every column named here must
        ' already exist, as after LLenarGrid. Verificacion is left editable on purpose.
        Inventario.Columns("Dif-Daño").Visible = False

        ' Establecer anchos de columna
        Inventario.Columns("Insumo").Width = 160
        Inventario.Columns("Inventario").Width = 70
        Inventario.Columns("Verificacion").Width = 120

        ' Formatear columnas numéricas
        Inventario.Columns("Inventario").DefaultCellStyle.Format = "N0"
        Inventario.Columns("Verificacion").DefaultCellStyle.Format = "N0"

        ' Configurar solo lectura para columnas que no se deben editar
        Inventario.Columns("Insumo").ReadOnly = True
        Inventario.Columns("Inventario").ReadOnly = True
        ' La columna "Verificacion" queda editable
    End Sub
    Private Sub AjustarAnchosColumnas()
        ' Each width is set only if its column exists, so this can run at any stage of grid setup.
        ' Any exception is swallowed.
        Try
            ' Definir anchos para columnas específicas

            If Inventario.Columns.Contains("Insumo") Then
                Inventario.Columns("Insumo").Width = 200
            End If

            If Inventario.Columns.Contains("Inventario") Then
                Inventario.Columns("Inventario").Width = 90
            End If

            If Inventario.Columns.Contains("Verificacion") Then
                Inventario.Columns("Verificacion").Width = 120
            End If

            If Inventario.Columns.Contains("Dif-Entrada") Then
                Inventario.Columns("Dif-Entrada").Width = 100
            End If

            If Inventario.Columns.Contains("Ajuste_Entrada") Then
                Inventario.Columns("Ajuste_Entrada").Width = 100
            End If

            If Inventario.Columns.Contains("Dif-Daño") Then
                Inventario.Columns("Dif-Daño").Width = 100
            End If

            If Inventario.Columns.Contains("Ajuste_Daño") Then
                Inventario.Columns("Ajuste_Daño").Width = 100
            End If



        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CargarInsumosConFiltro is tried first. The unfiltered full-table load runs only if the grid
    ''' still has no DataSource afterwards.
    ''' </summary>
    Private Sub LLenarGrid()
        ' Usamos la paginación optimizada con aplicación de filtros
        ' Carga solo los datos necesarios para la página actual
        CargarInsumosConFiltro()

        ' Solo si no se cargaron datos (caso extremo), hacemos la carga estandar
        If Inventario.DataSource Is Nothing Then
            Variables_Generales.Instruccion = "SELECT Insumo, Inventario FROM Insumos"

            Variables_Generales.Instruccion &= " ORDER BY Insumo ASC"

            Fun_Cargar_Tabla(Inventario, "Datos")
        End If

        ' Agregamos las columnas de verificación y diferencias
        Inventario.Columns.Add("Verificacion", "Verificacion")
        Inventario.Columns.Add("Dif-Entrada", "Dif-Entrada")
        Inventario.Columns.Add("Dif-Daño", "Dif-Daño")

        ' Ocultamos las columnas que no necesitamos en la vista principal
        Inventario.Columns("Dif-Entrada").Visible = False
        Inventario.Columns("Dif-Daño").Visible = False
        Inventario.Columns("Inventario").Visible = False

        ' The widths are given as strings and rely on implicit conversion to Integer.
        Inventario.Columns("Insumo").Width = "160"
        Inventario.Columns("Inventario").Width = "70"
        Inventario.Columns("Verificacion").Width = "120"
        Inventario.Columns("Dif-Entrada").Width = "70"
        Inventario.Columns("Dif-Daño").Width = "70"

        Inventario.Columns("Insumo").ReadOnly = True
        Inventario.Columns("Inventario").ReadOnly = True
        Inventario.Columns("Dif-Entrada").ReadOnly = True
        Inventario.Columns("Dif-Daño").ReadOnly = True

        Inventario.Columns("Inventario").DefaultCellStyle.Format = "N0"
        Inventario.Columns("Verificacion").DefaultCellStyle.Format = "N0"
        Inventario.Columns("Dif-Entrada").DefaultCellStyle.Format = "N0"
        Inventario.Columns("Dif-Daño").DefaultCellStyle.Format = "N0"


        ' Asegurarse de que el DataGridView muestre los indicadores de curso
        ' Esto es importante para dar retroalimentación visual al usuario
        If Inventario IsNot Nothing Then
            ' Asegurarnos de que el RowHeadersVisible esté activado para mostrar los indicadores
            Inventario.RowHeadersVisible = True

            ' Forzar actualización de los indicadores de las filas
            For Each fila As DataGridViewRow In Inventario.Rows
                ' Row headers are numbered from 1 (row index 0 shows "1") for the rows present
                ' when this runs.
                If Not fila.IsNewRow Then
                    fila.HeaderCell.Value = (fila.Index + 1).ToString()
                End If
            Next
        End If
    End Sub

    Private Sub LlenarGrid_Detalle()

        ' Limpieza del grid y preparación para refrescar datos
        Dim fecha_Inicio As Date = Dtp_Fecha.Value.ToShortDateString
        Dim Tabla As DataTable
        Comando.Dispose()
        ' The grid is detached before the new table is bound so its old columns are cleared first.
        Verificaciones_Inventario.DataSource = Nothing

        ' Grouping by Tipo, Fecha, Modo, Usuario and Hora collapses each saved batch into one row.
        ' The adjustments are summed and the products are counted as Referencias.
        Instruccion = "SELECT Tipo, Fecha, SUM(Ajuste_Entrada) as Entradas, SUM(Ajuste_Daño) as Daños, Modo, COUNT(Insumo) As Referencias,  Usuario, Hora FROM Verificacion_Inventario"

        Instruccion &= " WHERE  Fecha = @FechaInicio "

        Instruccion &= " GROUP BY Tipo, Fecha, Modo,  Usuario, Hora"

        Instruccion &= " Order BY  Hora DESC"

        ' The date is passed separately from the SQL text, to be used for the @FechaInicio
        ' parameter.
        Tabla = Fun_Consulta_Fecha("Registros", fecha_Inicio)
        Verificaciones_Inventario.DataSource = Tabla

        Verificaciones_Inventario.Columns("Tipo").Width = "110"
        Verificaciones_Inventario.Columns("Fecha").Width = "90"
        Verificaciones_Inventario.Columns("Entradas").Width = "90"
        Verificaciones_Inventario.Columns("Daños").Width = "90"
        Verificaciones_Inventario.Columns("Modo").Width = "60"
        Verificaciones_Inventario.Columns("Referencias").Width = "70"

        Verificaciones_Inventario.Columns("Entradas").DefaultCellStyle.Format = "N0"
        Verificaciones_Inventario.Columns("Daños").DefaultCellStyle.Format = "N0"
        ' "hh:mm tt" shows a 12-hour clock with the culture's AM/PM designator, so 14:05 appears
        ' as 02:05 PM.
        Verificaciones_Inventario.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"

    End Sub
    Private Sub Verificacion_Boton()

    End Sub
    Private Sub Calcular_Daños()
        Dim Insumo_Actual As String
        Dim Cantidad As Integer
        Dim Costo_Insumo As Decimal
        Dim Total_Daños As Decimal

        ' One cost query runs per non-empty row, so the cost of this loop grows with the number of
        ' grid rows.
        For Each fila As DataGridViewRow In Inventario.Rows
            If Not fila.IsNewRow Then
                ' Verificamos que existe valor en la celda 0 (Insumo)
                If fila.Cells(0).Value IsNot Nothing Then
                    Insumo_Actual = fila.Cells(0).Value.ToString()
                    ' The quantity is read from the fifth cell by position, so column order
                    ' matters. Val reads only a leading number ("3 kg" gives 3, empty gives 0),
                    ' and assigning its Double to Integer rounds half to even, so "2.5" gives 2.
                    Cantidad = Val(If(fila.Cells(4).Value IsNot Nothing, fila.Cells(4).Value.ToString(), "0"))
                    Costo_Insumo = 0

                    ' Obtenemos costo
                    Try
                        ' The product name is embedded with its single quotes doubled, the same
                        ' quoting used in the filter above.
                        Instruccion = "SELECT Costo FROM Insumos WHERE Insumo = '" & Insumo_Actual.Replace("'", "''") & "'"
                        Dim tablaCosto As DataTable = Fun_Cargar_Variable_Unica("Datos")

                        If tablaCosto IsNot Nothing AndAlso tablaCosto.Rows.Count > 0 Then
                            ' Cost is held as a Decimal, so "12.75" from Val keeps its fraction.
                            Costo_Insumo = CDec(Val(Convert.ToString(tablaCosto.Rows(0)(0), System.Globalization.CultureInfo.InvariantCulture)))
                        End If

                        ' If this sum overflows Decimal, the Catch drops that row's amount and the
                        ' loop continues.
                        Total_Daños += Cantidad * Costo_Insumo
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next

        ' Actualizamos el control TextBox con el resultado final del total de daños
        If Total_Daños = 0 Then
            ' A zero total shows a bare "0". Otherwise "$#,##0" rounds to whole units with
            ' grouping, so 1234.56 shows as $1,235.
            Txt_Daños_Dia.Text = "0"
        Else
            Txt_Daños_Dia.Text = Format(Total_Daños, "$#,##0")
        End If
    End Sub


End Class
