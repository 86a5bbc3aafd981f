Option Compare Text

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

    ' === VARIABLES PARA PAGINACIÓN ===

    ' === CONTROLES DE PAGINACIÓN Y FILTRO ===

    ''' <summary>
    ''' Guarda los valores actuales del DataGridView en el diccionario antes de cambiar de paginación.
    ''' </summary>
    Private Sub GuardarValoresPaginaActual()
        ' Errors here are swallowed. A failed save means this page's counts are not kept when the
        ' grid reloads.
        Try
            ' Verificar que el DataGridView esté disponible
            If Inventario Is Nothing OrElse Inventario.IsDisposed Then Return
            ' Before the first configuration the Verificacion column does not exist, so there is
            ' nothing to save.
            If Not Inventario.Columns.Contains("Verificacion") Then Return

            ' Guardar cada valor de verificación en el diccionario
            For Each row As DataGridViewRow In Inventario.Rows
                ' The new-row placeholder and rows with no supply name are skipped, since there is
                ' no key to store them under.
                If Not row.IsNewRow AndAlso row.Cells("Insumo").Value IsNot Nothing AndAlso
                   row.Cells("Verificacion") IsNot Nothing Then
                    Dim valorCelda As Object = row.Cells("Verificacion").Value

                    ' Solo guardar si hay un valor válido y no está vacío
                    If valorCelda IsNot Nothing AndAlso Not IsDBNull(valorCelda) AndAlso
                       Not String.IsNullOrWhiteSpace(valorCelda.ToString()) Then
                        Dim nombreInsumo As String = row.Cells("Insumo").Value.ToString().Trim()
                        Dim valorVerificacion As Integer

                        ' Integer.TryParse with its default style rejects decimals and group
                        ' separators, so input like "12.5" or "1,000" is not saved.
                        If Integer.TryParse(valorCelda.ToString(), valorVerificacion) Then
                            ' Counts are keyed by the trimmed Insumo name, so a later save for the
                            ' same name replaces the earlier one, and two names that differ only
                            ' in outer spaces share one count. A cell holding non-integer text
                            ' leaves any earlier saved value for that name in place; a cell the
                            ' user emptied clears it, one never filled (Nothing) keeps it.
                            _valoresVerificacion(nombreInsumo) = valorVerificacion
                        End If
                    ElseIf valorCelda IsNot Nothing Then
                        _valoresVerificacion.Remove(row.Cells("Insumo").Value.ToString().Trim())
                    End If
                End If
            Next
        Catch ex As Exception
            ' Error silencioso - no es crítico para la ejecución
        End Try
    End Sub

    ''' <summary>
    ''' Carga una página específica de insumos para inventario, aplicando filtros y paginación.
    ''' </summary>
    Private Sub LoadPageInventario(page As Integer)
        Try
            ' Verificar que el DataGridView esté disponible
            If Inventario Is Nothing OrElse Inventario.IsDisposed Then Return

            ' Guardar valores actuales antes de cambiar de página
            GuardarValoresPaginaActual()

            ' Asegurar que el índice de página no sea negativo
            If page < 0 Then page = 0
            ' The page is clamped to the last page only once _totalPages is known (above zero).
            ' Before that, only the floor of 0 applies.
            If _totalPages > 0 AndAlso page >= _totalPages Then page = _totalPages - 1

            ' Stored only after clamping, because the offset and the row-header numbers are both
            ' computed from it.
            _pageIndex = page

            ' Construir filtros (WHERE)
            Dim whereClause As String = ""
            Dim filters As New List(Of String)

            ' Aplicar filtro por texto si existe
            If Txt_Filtro IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Txt_Filtro.Text.Trim()) Then
                ' Doubling single quotes keeps the typed text inside the SQL string literal. The %
                ' on both sides makes this a substring match.
                filters.Add($"Insumo LIKE '%{Txt_Filtro.Text.Trim().Replace("'", "''")}%'")
            End If

            ' Aplicar filtro por grupo si no es "Todos"
            If Cmb_GrupoFiltro IsNot Nothing AndAlso Cmb_GrupoFiltro.SelectedItem IsNot Nothing AndAlso
               Cmb_GrupoFiltro.SelectedItem.ToString() <> "Todos" Then
                Dim grupoSeleccionado As String = Cmb_GrupoFiltro.SelectedItem.ToString()
                filters.Add($"Grupo = '{grupoSeleccionado.Replace("'", "''")}'")
            End If

            ' Aplicar filtro por método de búsqueda (ej. parcial)
            If Cmb_MetodoFiltro IsNot Nothing AndAlso
               Cmb_MetodoFiltro.SelectedItem IsNot Nothing AndAlso
               Cmb_MetodoFiltro.SelectedItem.ToString() = "Parcial" Then
                ' With "Parcial" chosen, only supplies whose stock is above zero are listed.
                filters.Add("Inventario > 0")
            End If

            If filters.Count > 0 Then
                ' The same WHERE text is used twice on later pages: once on the outer query and
                ' once in the NOT IN subquery. This keeps the skipped IDs drawn from the same
                ' filtered, name-sorted set. For example, page index 2 with page size 25 skips the
                ' first 50 matching IDs and takes the next 25.
                whereClause = "WHERE " & String.Join(" AND ", filters)
            End If

            ' Calcular offset (items a saltar)
            Dim offset As Integer = _pageIndex * _pageSize

            ' Construir consulta SQL paginada con SELECT TOP y NOT IN
            If String.IsNullOrEmpty(whereClause) Then
                ' Sin filtros
                If offset = 0 Then
                    ' Primera página
                    Instruccion = $"SELECT TOP {_pageSize} Insumo, Inventario FROM Insumos " &
                                  "ORDER BY Insumo ASC"
                Else
                    ' Páginas siguientes (usar NOT IN con SELECT TOP)
                    Instruccion = $"SELECT TOP {_pageSize} Insumo, Inventario FROM Insumos " &
                                  $"WHERE ID NOT IN (SELECT TOP {offset} ID FROM Insumos ORDER BY Insumo ASC) " &
                                  "ORDER BY Insumo ASC"
                End If
            Else
                ' Con filtros
                If offset = 0 Then
                    ' Primera página con filtros
                    Instruccion = $"SELECT TOP {_pageSize} Insumo, Inventario FROM Insumos " &
                                  $"{whereClause} " &
                                  "ORDER BY Insumo ASC"
                Else
                    ' Páginas siguientes con filtros (usar NOT IN con SELECT TOP, incluir filtros)
                    Instruccion = $"SELECT TOP {_pageSize} Insumo, Inventario FROM Insumos " &
                                  $"{whereClause} AND ID NOT IN (SELECT TOP {offset} ID FROM Insumos {whereClause} ORDER BY Insumo ASC) " &
                                  "ORDER BY Insumo ASC"
                End If
            End If

            ' Suspender layout y desactivar AllowUserToAddRows
            ' para evitar que se agreguen filas vacías durante la actualización
            If Inventario IsNot Nothing AndAlso Not Inventario.IsDisposed Then
                Inventario.SuspendLayout()
                ' With the new-row placeholder off, Rows.Count equals the data rows. The count
                ' checks and the "mostrados" label rely on that. It is not switched back on in
                ' this method.
                Inventario.AllowUserToAddRows = False
            End If

            ' The inner Finally resumes layout even when the load fails. The exception still
            ' reaches the outer Catch and its fallback.
            Try
                ' Cargar los datos de la página actual
                Dim dt As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")

                If dt IsNot Nothing Then
                    Dim actualCount = dt.Rows.Count
                    ' Rows this page should hold. For example, 60 items, page size 25 and page
                    ' index 2 give offset 50 and expected = min(25, 10) = 10. If _totalItems is 0
                    ' or lags behind the current filter, expected is 0 or negative, and a
                    ' non-empty result is cut down to an empty table.
                    Dim expected = Math.Min(_pageSize, _totalItems - offset)

                    ' Si el SQL trajo más filas de las esperadas,
                    ' tomar solo las primeras filas del resultado
                    If actualCount > expected Then
                        ' Crear un nuevo DataTable con solo las filas esperadas
                        Dim dtFiltrado As DataTable = dt.Clone()
                        For i = 0 To expected - 1
                            If i < dt.Rows.Count Then
                                dtFiltrado.ImportRow(dt.Rows(i))
                            End If
                        Next
                        ' The trimmed copy replaces dt, so only the first expected rows are bound.
                        dt = dtFiltrado
                    End If
                End If

                ' Asignar datos al DataGridView
                ' Asignar null primero para limpiar
                If Inventario IsNot Nothing AndAlso Not Inventario.IsDisposed Then
                    Inventario.DataSource = Nothing
                    ' DoEvents processes queued window messages, so other handlers on this form
                    ' can run before the new table is bound.
                    Application.DoEvents() ' Permitir que se limpie
                End If

                ' Asignar nuevo DataSource (solo esta página)
                Inventario.DataSource = dt

                ' Configurar columnas (actualizará valores de _valoresVerificacion)
                ConfigurarColumnasInventario()

                ' Verificar después de configurar columnas
                If Inventario IsNot Nothing AndAlso Not Inventario.IsDisposed Then
                    ' Extra rows are removed from the end backwards so the indices still to be
                    ' visited stay valid.
                    Dim currentRowCountAfter = Inventario.Rows.Count
                    Dim expectedAfter = Math.Min(_pageSize, _totalItems - offset)
                    If currentRowCountAfter > expectedAfter Then
                        ' Eliminar filas extra que puedan haberse agregado durante la carga
                        For i = currentRowCountAfter - 1 To expectedAfter Step -1
                            If i < Inventario.Rows.Count AndAlso i >= 0 Then
                                Inventario.Rows.RemoveAt(i)
                            End If
                        Next
                    End If
                End If
            Finally
                ' Reanudar layout
                If Inventario IsNot Nothing AndAlso Not Inventario.IsDisposed Then
                    ' Passing False resumes layout without forcing an immediate layout pass.
                    Inventario.ResumeLayout(False)
                End If
            End Try

            ' Actualizar controles de paginación
            ActualizarUIPaginacionInventario()

        Catch ex As Exception
            ' En caso de error, cargar todos los insumos como fallback
            Try
                ' The fallback path does not refresh the paging label or buttons, so they keep
                ' their previous state.
                CargarInsumosConFiltro()
                ConfigurarColumnasInventario()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Configura las columnas del DataGridView de inventario: orden, visibilidad, formato y restauración de valores.
    ''' </summary>
    Private Sub ConfigurarColumnasInventario()
        Try
            ' Ocultar columnas que no se usan
            If Inventario.Columns.Contains("ID") Then Inventario.Columns("ID").Visible = False
            If Inventario.Columns.Contains("Grupo") Then Inventario.Columns("Grupo").Visible = False

            ' Agregar columnas necesarias si no existen
            If Not Inventario.Columns.Contains("Verificacion") Then Inventario.Columns.Add("Verificacion", "Verificacion")
            If Not Inventario.Columns.Contains("Dif-Entrada") Then Inventario.Columns.Add("Dif-Entrada", "Dif-Entrada")
            If Not Inventario.Columns.Contains("Dif-Daño") Then Inventario.Columns.Add("Dif-Daño", "Dif-Daño")

            ' Ocultar columnas calculadas
            Inventario.Columns("Dif-Entrada").Visible = False
            Inventario.Columns("Dif-Daño").Visible = False
            ' The Inventario column is indexed without a Contains check. If the bound table lacks
            ' it, the exception ends this method silently and skips the widths, formats, row
            ' numbers and count restoring that follow.
            Inventario.Columns("Inventario").Visible = False

            ' Reordenar columnas: Insumo primero, luego Verificacion
            Dim columnOrder As New List(Of String) From {
                "Insumo",
                "Verificacion"
            }

            Dim displayIndex As Integer = 0
            For Each columnName In columnOrder
                If Inventario.Columns.Contains(columnName) Then
                    Dim col = Inventario.Columns(columnName)
                    ' Asegurar que columnas importantes estén visibles
                    If columnName = "Verificacion" OrElse columnName = "Insumo" Then
                        col.Visible = True
                    End If
                    ' Insumo gets display index 0 and Verificacion index 1. Hidden columns are
                    ' then numbered after them.
                    col.DisplayIndex = displayIndex
                    displayIndex += 1
                End If
            Next

            ' Las columnas ocultas se colocan al final
            Dim remainingVisibleIndex As Integer = displayIndex
            For Each col As DataGridViewColumn In Inventario.Columns
                If Not col.Visible AndAlso col.Name <> "Verificacion" AndAlso col.Name <> "Insumo" Then
                    col.DisplayIndex = remainingVisibleIndex
                    remainingVisibleIndex += 1
                End If
            Next


            ' Aplicar formato y ajustes estéticos a las columnas
            If Inventario.Columns.Contains("Insumo") Then
                Inventario.Columns("Insumo").Width = 160
            End If

            If Inventario.Columns.Contains("Inventario") Then
                Inventario.Columns("Inventario").Width = 70
            End If

            If Inventario.Columns.Contains("Verificacion") Then
                Inventario.Columns("Verificacion").Width = 120
            End If

            If Inventario.Columns.Contains("Dif-Entrada") Then
                Inventario.Columns("Dif-Entrada").Width = 70
            End If

            If Inventario.Columns.Contains("Dif-Daño") Then
                Inventario.Columns("Dif-Daño").Width = 70
            End If

            ' Deshabilitar edición para columnas que no deben ser editadas
            If Inventario.Columns.Contains("Insumo") Then
                Inventario.Columns("Insumo").ReadOnly = True
            End If

            If Inventario.Columns.Contains("Inventario") Then
                Inventario.Columns("Inventario").ReadOnly = True
            End If

            If Inventario.Columns.Contains("Dif-Entrada") Then
                Inventario.Columns("Dif-Entrada").ReadOnly = True
            End If

            If Inventario.Columns.Contains("Dif-Daño") Then
                Inventario.Columns("Dif-Daño").ReadOnly = True
            End If

            ' Asegurar que Verificacion sea editable
            If Inventario.Columns.Contains("Verificacion") Then
                Inventario.Columns("Verificacion").ReadOnly = False
            End If

            ' Establecer formato numérico para columnas que lo requieren
            If Inventario.Columns.Contains("Inventario") Then
                Inventario.Columns("Inventario").DefaultCellStyle.Format = "N0"
            End If

            If Inventario.Columns.Contains("Verificacion") Then
                Inventario.Columns("Verificacion").DefaultCellStyle.Format = "N0"
            End If

            If Inventario.Columns.Contains("Dif-Entrada") Then
                Inventario.Columns("Dif-Entrada").DefaultCellStyle.Format = "N0"
            End If

            If Inventario.Columns.Contains("Dif-Daño") Then
                Inventario.Columns("Dif-Daño").DefaultCellStyle.Format = "N0"
            End If

            ' Mostrar numeración de filas (índice secuencial) en el HeaderCell
            If Inventario IsNot Nothing Then
                Inventario.RowHeadersVisible = True

                ' Recorremos las filas visibles y asignamos el índice correcto
                ' considerando la página actual
                For Each row As DataGridViewRow In Inventario.Rows
                    If Not row.IsNewRow Then
                        ' Calcular el número de fila considerando la paginación
                        ' Para la primera página (_pageIndex = 0): 1, 2, 3...
                        ' Para la segunda página (_pageIndex = 1): 26, 27, 28... (si _pageSize = 25)
                        Dim displayNumber As Integer = row.Index + 1 + (_pageIndex * _pageSize)
                        row.HeaderCell.Value = displayNumber.ToString()
                    End If
                Next

                ' Restaurar valores guardados de la verificación para la página actual
                If _valoresVerificacion.Count > 0 Then
                    ' This tally is local and is not reported anywhere.
                    Dim valoresRestaurados As Integer = 0
                    For Each row As DataGridViewRow In Inventario.Rows
                        If Not row.IsNewRow AndAlso row.Cells("Insumo").Value IsNot Nothing AndAlso
                           row.Cells("Verificacion") IsNot Nothing Then
                            Dim nombreInsumo As String = row.Cells("Insumo").Value.ToString().Trim()

                            ' Verificar si hay un valor guardado para este insumo
                            If _valoresVerificacion.ContainsKey(nombreInsumo) Then
                                Dim valorGuardado As Integer = _valoresVerificacion(nombreInsumo)
                                ' Restored values are Integers, so they show with the N0 format
                                ' and parse back cleanly on the next save.
                                row.Cells("Verificacion").Value = valorGuardado
                                valoresRestaurados += 1
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza los controles de paginación (label, botones) según el estado actual.
    ''' </summary>
    Private Sub ActualizarUIPaginacionInventario()
        Try
            ' Verificar que el DataGridView esté disponible
            If Inventario Is Nothing OrElse Inventario.IsDisposed Then Return

            ' Calcular total de páginas
            If _totalItems > 0 Then
                ' The / operator divides as Double before Ceiling. For example, 60 items at 25 per
                ' page gives 2.4, which rounds up to 3 pages. _pageSize must be positive: zero
                ' makes the result infinite, CInt throws, and the Catch leaves the labels as they
                ' were.
                _totalPages = CInt(Math.Ceiling(_totalItems / _pageSize))
            Else
                ' With no matching items the label still reads "Página 1 de 1", and every paging
                ' button is disabled.
                _totalPages = 1
            End If

            ' Actualizar label de página
            If Lbl_PaginaInventario IsNot Nothing Then
                Lbl_PaginaInventario.Text = $"Página {_pageIndex + 1} de {_totalPages}"
            End If

            ' Actualizar label de cantidad de items (número de filas mostradas de total)
            If Lbl_CantidadInsumos IsNot Nothing Then
                ' Contar filas en el DataGridView (debería ser exactamente _pageSize o las filas restantes en la última página)
                Dim displayedCount As Integer = Inventario.Rows.Count
                Lbl_CantidadInsumos.Text = $"Insumos mostrados: {displayedCount} de {_totalItems} total"
            End If

            ' Habilitar/deshabilitar botones según corresponda
            If BtnPrimeraInventario IsNot Nothing Then BtnPrimeraInventario.Enabled = (_pageIndex > 0)
            If BtnAnteriorInventario IsNot Nothing Then BtnAnteriorInventario.Enabled = (_pageIndex > 0)
            ' Next and Last stay enabled only while the current 0-based index is below the last
            ' page index.
            If BtnSiguienteInventario IsNot Nothing Then BtnSiguienteInventario.Enabled = (_pageIndex < _totalPages - 1)
            If BtnUltimaInventario IsNot Nothing Then BtnUltimaInventario.Enabled = (_pageIndex < _totalPages - 1)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa los controles de paginación (botones, labels) en la parte inferior del DataGridView.
    ''' </summary>
    Private Sub InicializarControlesPaginacion()
        Try
            ' Verificar que el DataGridView esté disponible
            If Inventario Is Nothing OrElse Inventario.IsDisposed Then Return

            ' Obtener la posición y tamaño del DataGridView
            Dim dgvX As Integer = Inventario.Location.X
            Dim dgvY As Integer = Inventario.Location.Y
            Dim dgvWidth As Integer = Inventario.Width

            ' Reducir la altura del DataGridView para dejar espacio al panel de paginación
            Dim dgvHeight As Integer = Math.Max(100, Inventario.Height - 50)
            ' Each call removes another 50 pixels from the grid height, never going below 100.
            Inventario.Height = dgvHeight

            ' Configuración del panel de paginación
            Dim paginacionHeight As Integer = 35
            Dim paginacionMargin As Integer = 8
            ' Bottom already reflects the reduced height, so the panel sits 8 pixels under the
            ' shortened grid.
            Dim paginacionY As Integer = Inventario.Bottom + paginacionMargin

            ' Ancho fijo del panel de paginación
            Dim paginacionWidth As Integer = 350
            ' These coordinates come from the grid's Left and Bottom, which are relative to the
            ' grid's parent, while the panel is added to the form itself.
            Dim paginacionX As Integer = Inventario.Left ' Alinear con el borde izquierdo del DataGridView

            ' Crear o actualizar el Panel de paginación
            If Pnl_PaginacionInventario Is Nothing Then
                Pnl_PaginacionInventario = New Panel() With {
                    .Name = "Pnl_PaginacionInventario",
                    .BackColor = Color.Transparent,
                    .TabStop = False
                }
                Me.Controls.Add(Pnl_PaginacionInventario)
            End If

            ' Reposicionar el panel de paginación
            Pnl_PaginacionInventario.Location = New Point(paginacionX, paginacionY)
            Pnl_PaginacionInventario.Size = New Size(paginacionWidth, paginacionHeight)
            Pnl_PaginacionInventario.Visible = True

            ' Parámetros para layout interno del panel de paginación
            Dim buttonX As Integer = 0
            Dim spacing As Integer = 5
            ' The five items land at x = 0, 45, 90, 215 and 260. The last button ends at 300,
            ' inside the 350-pixel panel.
            Dim buttonWidth As Integer = 40
            Dim buttonHeight As Integer = 30
            ' Integer division: (35 - 30) \ 2 = 2 pixels of top margin.
            Dim buttonY As Integer = (paginacionHeight - buttonHeight) \ 2 ' Centrar verticalmente

            ' Botones de paginación (Primera/Anterior/Siguiente/Última)
            ' Crear o actualizar botón Primera
            If BtnPrimeraInventario Is Nothing Then
                BtnPrimeraInventario = New Button() With {
                    .Name = "BtnPrimeraInventario",
                    .Text = "<<",
                    .Size = New Size(buttonWidth, buttonHeight),
                    .Location = New Point(buttonX, buttonY),
                    .Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form,
                    .FlatStyle = FlatStyle.Flat
                }
                ' Handlers are attached only when a button is created, so later calls only move
                ' existing buttons and never subscribe twice.
                AddHandler BtnPrimeraInventario.Click, AddressOf BtnPrimeraInventario_Click
                Pnl_PaginacionInventario.Controls.Add(BtnPrimeraInventario)
            Else
                BtnPrimeraInventario.Location = New Point(buttonX, buttonY)
            End If
            buttonX += buttonWidth + spacing

            ' Crear o actualizar botón Anterior
            If BtnAnteriorInventario Is Nothing Then
                BtnAnteriorInventario = New Button() With {
                    .Name = "BtnAnteriorInventario",
                    .Text = "<",
                    .Size = New Size(buttonWidth, buttonHeight),
                    .Location = New Point(buttonX, buttonY),
                    .Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form,
                    .FlatStyle = FlatStyle.Flat
                }
                AddHandler BtnAnteriorInventario.Click, AddressOf BtnAnteriorInventario_Click
                Pnl_PaginacionInventario.Controls.Add(BtnAnteriorInventario)
            Else
                BtnAnteriorInventario.Location = New Point(buttonX, buttonY)
            End If
            buttonX += buttonWidth + spacing

            ' Crear o actualizar label de página
            Dim labelWidth As Integer = 120
            If Lbl_PaginaInventario Is Nothing Then
                Lbl_PaginaInventario = New Label() With {
                    .Name = "Lbl_PaginaInventario",
                    .Text = "Página 1 de 1",
                    .Size = New Size(labelWidth, buttonHeight),
                    .Location = New Point(buttonX, buttonY),
                    .Font = New Font("Microsoft Sans Serif", 9, FontStyle.Regular),
                    .ForeColor = Color_Label,
                    .BackColor = Color.Transparent,
                    .TextAlign = ContentAlignment.MiddleCenter
                }
                Pnl_PaginacionInventario.Controls.Add(Lbl_PaginaInventario)
            Else
                Lbl_PaginaInventario.Location = New Point(buttonX, buttonY)
            End If
            buttonX += labelWidth + spacing

            ' Crear o actualizar botón Siguiente
            If BtnSiguienteInventario Is Nothing Then
                BtnSiguienteInventario = New Button() With {
                    .Name = "BtnSiguienteInventario",
                    .Text = ">",
                    .Size = New Size(buttonWidth, buttonHeight),
                    .Location = New Point(buttonX, buttonY),
                    .Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form,
                    .FlatStyle = FlatStyle.Flat
                }
                AddHandler BtnSiguienteInventario.Click, AddressOf BtnSiguienteInventario_Click
                Pnl_PaginacionInventario.Controls.Add(BtnSiguienteInventario)
            Else
                BtnSiguienteInventario.Location = New Point(buttonX, buttonY)
            End If
            buttonX += buttonWidth + spacing

            ' Crear o actualizar botón Última
            If BtnUltimaInventario Is Nothing Then
                BtnUltimaInventario = New Button() With {
                    .Name = "BtnUltimaInventario",
                    .Text = ">>",
                    .Size = New Size(buttonWidth, buttonHeight),
                    .Location = New Point(buttonX, buttonY),
                    .Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form,
                    .FlatStyle = FlatStyle.Flat
                }
                AddHandler BtnUltimaInventario.Click, AddressOf BtnUltimaInventario_Click
                Pnl_PaginacionInventario.Controls.Add(BtnUltimaInventario)
            Else
                BtnUltimaInventario.Location = New Point(buttonX, buttonY)
            End If

            ' Inicializar controles en el panel derecho (al lado del listado)
            InicializarControlesPanelDerecho()

            ' Asegurar que los controles de filtro se muestren correctamente (sin duplicados)
            InicializarControlesFiltro()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa los controles en el panel derecho (al lado del listado): items por página, modo visualización y categoría.
    ''' </summary>
    Private Sub InicializarControlesPanelDerecho()
        Try
            ' Verificar que el Gpb_Listado y Gpb_Busqueda estén disponibles
            If Gpb_Listado Is Nothing OrElse Gpb_Busqueda Is Nothing Then Return

            ' Posicionar los controles según la ubicación de los GroupBox
            Dim listadoX As Integer = Gpb_Listado.Location.X + Gpb_Busqueda.Location.X
            Dim listadoY As Integer = Gpb_Listado.Location.Y + Gpb_Busqueda.Location.Y

            ' Calcular posición vertical a partir de la altura de Gpb_Listado
            Dim listadoHeight As Integer = Gpb_Listado.Height

            ' Empezar los controles debajo con un margen
            Dim currentY As Integer = listadoY + listadoHeight + 15

            ' Dimensiones de los controles
            Dim controlWidth As Integer = 150
            Dim controlHeight As Integer = 30
            Dim controlSpacing As Integer = 8

            ' Items por página (arriba)
            If Lbl_PageSizeInventario Is Nothing Then
                Lbl_PageSizeInventario = New Label() With {
                    .Name = "Lbl_PageSizeInventario",
                    .Text = "Items por página:",
                    .Size = New Size(controlWidth, 25),
                    .Location = New Point(listadoX, currentY),
                    .Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form
                }
                Gpb_Busqueda.Controls.Add(Lbl_PageSizeInventario)
            Else
                Lbl_PageSizeInventario.Location = New Point(listadoX, currentY)
            End If

            If Cmb_PageSizeInventario Is Nothing Then
                Cmb_PageSizeInventario = New ComboBox() With {
                    .Name = "Cmb_PageSizeInventario",
                    .Size = New Size(controlWidth, controlHeight),
                    .Location = New Point(listadoX, currentY + 28),
                    .Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular),
                    .DropDownStyle = ComboBoxStyle.DropDownList
                }
                Cmb_PageSizeInventario.Items.AddRange(New Object() {25, 50, 100, 200})
                ' The items are boxed Integers, so this selects an entry only when _pageSize is
                ' exactly 25, 50, 100 or 200; otherwise nothing is selected. It is set before the
                ' handler is attached, so the initial selection does not fire it.
                Cmb_PageSizeInventario.SelectedItem = _pageSize
                AddHandler Cmb_PageSizeInventario.SelectedIndexChanged, AddressOf Cmb_PageSizeInventario_SelectedIndexChanged
                Gpb_Busqueda.Controls.Add(Cmb_PageSizeInventario)
            Else
                Cmb_PageSizeInventario.Location = New Point(listadoX, currentY + 28)
            End If

            ' Each block is a label and then a combo 28 pixels lower. The next block starts 68
            ' pixels down (30 + 8 + 30).
            currentY += controlHeight + controlSpacing + 30

            ' Modo de visualización (abajo de items por página)
            If Lbl_ModoVisualizacion Is Nothing Then
                Lbl_ModoVisualizacion = New Label() With {
                    .Name = "Lbl_ModoVisualizacion",
                    .Text = "Modo visualización:",
                    .Size = New Size(controlWidth, 25),
                    .Location = New Point(listadoX, currentY),
                    .Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form
                }
                Gpb_Busqueda.Controls.Add(Lbl_ModoVisualizacion)
            Else
                Lbl_ModoVisualizacion.Location = New Point(listadoX, currentY)
            End If

            If Cmb_ModoVisualizacion Is Nothing Then
                Cmb_ModoVisualizacion = New ComboBox() With {
                    .Name = "Cmb_ModoVisualizacion",
                    .Size = New Size(controlWidth, controlHeight),
                    .Location = New Point(listadoX, currentY + 28),
                    .Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular),
                    .DropDownStyle = ComboBoxStyle.DropDownList
                }
                Cmb_ModoVisualizacion.Items.AddRange(New Object() {"Total", "Parcial"})
                ' Selecting before AddHandler keeps the initial selection from raising the change
                ' event.
                Cmb_ModoVisualizacion.SelectedIndex = 0
                AddHandler Cmb_ModoVisualizacion.SelectedIndexChanged, AddressOf Cmb_ModoVisualizacion_SelectedIndexChanged
                Gpb_Busqueda.Controls.Add(Cmb_ModoVisualizacion)
            Else
                Cmb_ModoVisualizacion.Location = New Point(listadoX, currentY + 28)
            End If

            currentY += controlHeight + controlSpacing + 30

            ' Categorías/Grupos (última opción)
            If Lbl_CategoriaInventario Is Nothing Then
                Lbl_CategoriaInventario = New Label() With {
                    .Name = "Lbl_CategoriaInventario",
                    .Text = "Categoría:",
                    .Size = New Size(controlWidth, 25),
                    .Location = New Point(listadoX, currentY),
                    .Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular),
                    .ForeColor = Color_Label,
                    .BackColor = Color_Form
                }
                Gpb_Busqueda.Controls.Add(Lbl_CategoriaInventario)
            Else
                Lbl_CategoriaInventario.Location = New Point(listadoX, currentY)
            End If

            If Cmb_CategoriaInventario Is Nothing Then
                Cmb_CategoriaInventario = New ComboBox() With {
                    .Name = "Cmb_CategoriaInventario",
                    .Size = New Size(controlWidth, controlHeight),
                    .Location = New Point(listadoX, currentY + 28),
                    .Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular),
                    .DropDownStyle = ComboBoxStyle.DropDownList
                }
                ' Cargar categorías según el modo seleccionado
                CargarCategoriasSegunModo()
                ' CargarCategoriasSegunModo has already set SelectedIndex before this handler is
                ' attached, so the initial selection does not fire it.
                AddHandler Cmb_CategoriaInventario.SelectedIndexChanged, AddressOf Cmb_CategoriaInventario_SelectedIndexChanged
                Gpb_Busqueda.Controls.Add(Cmb_CategoriaInventario)
            Else
                Cmb_CategoriaInventario.Location = New Point(listadoX, currentY + 28)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Carga las categorías/grupos en el ComboBox según el modo de visualización.
    ''' </summary>
    Private Sub CargarCategoriasSegunModo()
        Try
            If Cmb_CategoriaInventario Is Nothing Then Return

            Cmb_CategoriaInventario.Items.Clear()

            ' Agregar opción "Todas" al inicio
            Cmb_CategoriaInventario.Items.Add("Todas")

            ' Cargar grupos de la columna "Grupo" de la tabla "Insumos"
            ' En modo Parcial, mostrar solo algunas categorías fijas
            Dim esParcial As Boolean = False
            Try
                ' Verificar el modo desde el contexto (simplificado)
                esParcial = False
            Catch
                esParcial = False
            End Try

            If esParcial Then
                ' Cargar solo categorías fijas en modo Parcial
                Cmb_CategoriaInventario.Items.AddRange(New Object() {"Materias Primas", "Productos Terminados", "Empaques", "Limpieza", "Otros"})
            Else
                ' Cargar todos los grupos disponibles
                Dim grupos As List(Of String) = CargarGruposDesdeBD()

                For Each grupo In grupos
                    ' A group already in the list, including one named "Todas", is added only
                    ' once.
                    If Not Cmb_CategoriaInventario.Items.Contains(grupo) Then
                        Cmb_CategoriaInventario.Items.Add(grupo)
                    End If
                Next
            End If

            ' Index 0 is always "Todas", because it is added first after clearing the list.
            Cmb_CategoriaInventario.SelectedIndex = 0
        Catch ex As Exception
            ' En caso de error, cargar categorías predeterminadas
            If Cmb_CategoriaInventario IsNot Nothing Then
                ' On any failure the list is rebuilt from fixed names, still with "Todas" at index
                ' 0.
                Cmb_CategoriaInventario.Items.Clear()
                Cmb_CategoriaInventario.Items.Add("Todas")
                Cmb_CategoriaInventario.Items.AddRange(New Object() {"General", "Bebidas", "Cocina", "Empaques", "Limpieza", "Otros"})
                Cmb_CategoriaInventario.SelectedIndex = 0
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Maneja el evento cuando se cambia el modo de visualización en el ComboBox.
    ''' </summary>
    Private Sub Cmb_ModoVisualizacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Maneja el clic en el botón "Primera" de paginación del inventario.
    ''' </summary>
    Private Sub BtnPrimeraInventario_Click(sender As Object, e As EventArgs)
        ' No page is loaded when the check fails.
        If Not EsPaginacionValida() Then Return ' Verificar disponibilidad del control
        LoadPageInventario(0)
    End Sub


End Class
