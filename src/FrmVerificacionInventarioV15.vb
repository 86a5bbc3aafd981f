' Runs an inventory verification screen. The grid lists Insumos one page at a time. Counted
' quantities can be typed into it, pushed in by the download listener, or applied from a day of
' consolidated Panel sessions, and all of them land in the in-memory _estadoVerif map keyed by
' insumo ID. LoadPage rebuilds each page from the database plus that map, so counts survive paging
' and reloads. Confirmar turns each nonzero, categorized difference into a movimientos_inventario
' row and an Inventario update, then writes the session to verificacion_inventario. The Reportes
' tab groups those rows by date and time and can reload them read-only or print them, while the
' Configuracion tab stores the count type and user-to-group assignments locally or through the
' Panel API client.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Collections.Generic
Imports System.Windows.Forms

''' <summary>
''' Fills in the list-form base hooks. The detail, save, delete and validation hooks are empty or
''' return neutral values, because edits go through grid cells and the footer Confirmar button
''' rather than a detail panel.
''' </summary>
Public Class FrmVerificacionInventarioV15
    Inherits FrmBaseListadoVisual

    ' Catalogo canonico de categorias/motivos de ajuste de la verificacion.
    Private Shared ReadOnly CATEGORIAS_VERIFICACION() As String = New String() {
        "Sobrante", "Merma", "Danado"
    }

    ' Listener interno para descargas del Panel (mismo mecanismo que VerificacionInventario,
    ' pero poblando el grid V1.5 de estados en memoria).
    Private _descargaListener As InventarioDescargaListener

    ' =====================================================
    ' FOOTER
    ' Verificacion V1.5: SOLO el boton "Confirmar" en el footer.
    ' El flujo es: (1) Director carga/edita cantidades en el grid manualmente,
    ' o (2) se aplican conteos descargados del panel; luego el Director
    ' confirma con este boton y la app aplica los ajustes al inventario.
    ' "Descargar" y "Aplicar conteo" quedan en la pestana Reportes.
    ' =====================================================
    Private WithEvents BtnConfirmar As Button

    ' =====================================================
    ' PESTAÑA REPORTES
    ' =====================================================
    Private WithEvents BtnDescargar As Button
    Private WithEvents BtnAplicarConteo As Button
    Private WithEvents Dtp_FechaReporte As DateTimePicker
    ''' <summary>
    ''' Shows one row per stored verification session for the picked date. Its hidden HoraRaw column
    ''' is the key that CargarSesionHistorica uses to find the rows of the selected session.
    ''' </summary>
    Private Grid_ReporteDiario As DataGridView
    ''' <summary>
    ''' Shows one row per day of Panel sessions. The hidden RawJson cell carries that day's
    ''' consolidated JSON, which Aplicar conteo reads back.
    ''' </summary>
    Private Grid_ConteosPanel As DataGridView
    Private WithEvents BtnReporteCompleto As Button
    Private WithEvents BtnReporteAjustes As Button
    Private WithEvents BtnReporteImprimir As Button
    Private WithEvents BtnReporteVolver As Button
    ''' <summary>
    ''' True while ListaItems shows a stored session rather than the live count.
    ''' CargarSesionHistorica sets it, LoadPage clears it, and printing refuses to start while it is
    ''' False.
    ''' </summary>
    Private _modoHistorico As Boolean = False
    ''' <summary>
    ''' Index of the next ListaItems row to print. It carries over between PrintPage calls so that
    ''' each page resumes where the previous one stopped, and BeginPrint resets it to 0.
    ''' </summary>
    Private _printRowIdx As Integer = 0
    ''' <summary>
    ''' Chosen from Limite_Impresion at print time. When True, the page uses the compact layout,
    ''' which prints only rows with a nonzero difference, as name plus "Dif:" text.
    ''' </summary>
    Private _printEsPos As Boolean = False
    ''' <summary>
    ''' Holds the reason for the last failed token attempt, filled in by the auth helpers and
    ''' combined by ObtenerTokenPanelAsync when both attempts fail.
    ''' </summary>
    Private _lastAuthDiag As String = ""

    ' Filtro de grupo operativo (zona) del operador actual.
    Private _filtroGruposIds As List(Of Integer) = Nothing
    ''' <summary>
    ''' Zone names shown in the form title and in the incomplete-count dialog of
    ''' ValidarScopeCompleto. An empty string means no zone is being covered.
    ''' </summary>
    Private _filtroGruposNombres As String = ""

    ' =====================================================
    ' CONSTRUCTOR
    ' =====================================================
    Public Sub New()
        InitializeComponent()
    End Sub

    ' =====================================================
    ' PERSONALIZACIÓN UI (FrmBaseListadoVisual)
    ' =====================================================
    Protected Overrides Function ObtenerTituloFormulario() As String
        ' Appends the covered zones only when a filter has filled the names. After
        ' CargarFiltroGrupoOperador clears them, the plain title is returned.
        If Not String.IsNullOrEmpty(_filtroGruposNombres) Then
            Return "Verificacion de Inventario - Conteo  |  Cubriendo: " & _filtroGruposNombres
        End If
        Return "Verificacion de Inventario - Conteo"
    End Function

    ' Sin filtro de grupo operativo / cubrimiento.
    Private Sub CargarFiltroGrupoOperador()
        ' Setting the list to Nothing makes WhereFiltroGrupo return an empty string. Queries then
        ' cover every insumo, and BtnConfirmar_Click skips the incomplete-scope check that needs a
        ' non-empty list.
        _filtroGruposIds = Nothing
        _filtroGruposNombres = ""
    End Sub

    Private Function WhereFiltroGrupo(prefijoWhere As Boolean) As String
        If _filtroGruposIds Is Nothing OrElse _filtroGruposIds.Count = 0 Then
            Return ""
        End If
        ' Builds the group clause for appending to SQL. For ids {3, 7}, prefijoWhere True gives "
        ' WHERE grupo_id IN (3,7)" to start a WHERE, and False gives " AND grupo_id IN (3,7)" to
        ' extend one. A Nothing or empty list yields "" in both cases.
        Return If(prefijoWhere, " WHERE ", " AND ") & "grupo_id IN (" & String.Join(Of Integer)(",", _filtroGruposIds) & ")"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "insumo"
    End Function

    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    ' ----- Pestaña Reportes -----
    ' Visor del reporte por fecha, conteos descargados del panel y los
    ' botones Descargar / Aplicar conteo.

    Protected Overrides Sub ConfigurarCamposDetalle()
        ' Builds the Reportes tab: a date picker, the daily session grid with its four report
        ' buttons, the Panel-count grid, and a bottom bar with Descargar and Aplicar conteo. It
        ' then calls ConstruirTabConfiguracionV12, so the Configuracion tab is added after
        ' Reportes.
        Dim tabReportes As New TabPage("Reportes")
        tabReportes.BackColor = Color.White
        tabReportes.Padding = New Padding(8)

        ' TableLayout principal con 4 filas:
        '   0 = fecha (alto fijo)
        '   1 = grid del dia (50% del resto)
        '   2 = label de conteos del panel (alto fijo)
        '   3 = grid de conteos del panel (el otro 50%)
        Dim tlTabReportes As New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 4,
            .BackColor = Color.White
        }
        ' The date strip and the label row keep fixed heights of 44 and 32 pixels. The two grids
        ' share whatever height remains in equal halves, so resizing the form grows both grids
        ' alike.
        tlTabReportes.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        tlTabReportes.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
        tlTabReportes.RowStyles.Add(New RowStyle(SizeType.Absolute, 32))
        tlTabReportes.RowStyles.Add(New RowStyle(SizeType.Percent, 50))

        ' --- Selector de fecha del reporte ---
        Dim pnlFecha As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        Dim lblFechaReporte As New Label With {
            .Text = "Reporte del:", .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
            .AutoSize = False, .Size = New Size(150, 28), .Location = New Point(4, 8),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dtp_FechaReporte = New DateTimePicker With {
            .Format = DateTimePickerFormat.Short,
            .Font = New Font("Segoe UI", 9.5!), .Location = New Point(158, 8),
            .Size = New Size(150, 28), .Value = DateTime.Now
        }
        pnlFecha.Controls.Add(lblFechaReporte)
        pnlFecha.Controls.Add(Dtp_FechaReporte)
        tlTabReportes.Controls.Add(pnlFecha, 0, 0)

        ' --- Visor: grid de reporte del dia ---
        Dim pnlReporte As New Panel With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        ' Both report grids come from CrearGridReportes, so they share the read-only, full-row
        ' selection setup and the selected-row painting handler.
        Grid_ReporteDiario = CrearGridReportes()
        pnlReporte.Controls.Add(Grid_ReporteDiario)

        ' Panel inferior del grid con 4 botones del reporte
        Dim pnlReportesBotones As New Panel With {.Dock = DockStyle.Bottom, .Height = 84, .MinimumSize = New Size(0, 84), .BackColor = Color.White}
        BtnReporteCompleto = New Button With {
            .Text = "Completo",
            .Size = New Size(120, 56),
            .Location = New Point(4, 14),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        BtnReporteAjustes = New Button With {
            .Text = "Ajustes",
            .Size = New Size(120, 56),
            .Location = New Point(142, 14),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        BtnReporteImprimir = New Button With {
            .Text = "Imprimir",
            .Size = New Size(120, 56),
            .Location = New Point(280, 14),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        ' Volver starts disabled. CargarSesionHistorica enables it and LoadPage disables it again,
        ' so it can be clicked only while a stored session is on screen.
        BtnReporteVolver = New Button With {
            .Text = "Volver",
            .Size = New Size(120, 56),
            .Location = New Point(418, 14),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .Enabled = False
        }
        pnlReportesBotones.Controls.Add(BtnReporteCompleto)
        pnlReportesBotones.Controls.Add(BtnReporteAjustes)
        pnlReportesBotones.Controls.Add(BtnReporteImprimir)
        pnlReportesBotones.Controls.Add(BtnReporteVolver)
        ' A theming failure is swallowed, so the buttons still appear with their plain flat style.
        Try
            NxButtonHelper.ApplyTheme(BtnReporteCompleto, NxButtonHelper.NxButtonType.Primary)
            NxButtonHelper.ApplyTheme(BtnReporteAjustes, NxButtonHelper.NxButtonType.Primary)
            NxButtonHelper.ApplyTheme(BtnReporteImprimir, NxButtonHelper.NxButtonType.Primary)
            NxButtonHelper.ApplyTheme(BtnReporteVolver, NxButtonHelper.NxButtonType.Primary)
        Catch
        End Try
        pnlReporte.Controls.Add(pnlReportesBotones)
        tlTabReportes.Controls.Add(pnlReporte, 0, 1)

        ' --- Label separador del panel de conteos ---
        Dim lblConteosPanel As New Label With {
            .Text = "Conteos descargados del panel:",
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .ForeColor = Color.FromArgb(80, 80, 80)
        }
        tlTabReportes.Controls.Add(lblConteosPanel, 0, 2)

        ' --- Visor: grid de conteos a aplicar (descargados del panel) ---
        Grid_ConteosPanel = CrearGridReportes()
        tlTabReportes.Controls.Add(Grid_ConteosPanel, 0, 3)

        ' --- Barra de acciones: Descargar / Aplicar conteo ---
        Dim pnlReportesAcciones As New Panel With {.Dock = DockStyle.Bottom, .Height = 78, .BackColor = Color.White}
        BtnDescargar = New Button With {
            .Text = "Descargar",
            .Size = New Size(150, 56),
            .Location = New Point(4, 12),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        BtnAplicarConteo = New Button With {
            .Text = "Aplicar conteo",
            .Size = New Size(150, 56),
            .Location = New Point(162, 12),
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        pnlReportesAcciones.Controls.Add(BtnDescargar)
        pnlReportesAcciones.Controls.Add(BtnAplicarConteo)
        Try
            NxButtonHelper.ApplyTheme(BtnDescargar, NxButtonHelper.NxButtonType.Primary)
            NxButtonHelper.ApplyTheme(BtnAplicarConteo, NxButtonHelper.NxButtonType.Primary)
        Catch
        End Try

        tabReportes.Controls.Add(tlTabReportes)
        tabReportes.Controls.Add(pnlReportesAcciones)

        tabDetalle.TabPages.Add(tabReportes)

        ' The Configuracion tab is built here, during detail setup. Its combo and assignment grid
        ' therefore exist before Load calls CargarConfigV12Local, which fills them.
        ConstruirTabConfiguracionV12()
    End Sub

    ''' <summary>
    ''' Creates a read-only grid with single full-row selection and no user-added rows.
    ''' AutoGenerateColumns is False, so the matching ConfigurarColumnas method must add the columns
    ''' before any Rows.Add call.
    ''' </summary>
    Private Function CrearGridReportes() As DataGridView
        Dim gd As New DataGridView With {
            .Dock = DockStyle.Fill,
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .ReadOnly = True,
            .RowHeadersVisible = False,
            .MultiSelect = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .AutoGenerateColumns = False,
            .BackgroundColor = Color.White,
            .EnableHeadersVisualStyles = False,
            .Font = New Font("Segoe UI", 9.5!)
        }
        gd.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        gd.RowTemplate.Height = 30
        ' Doble buffer para evitar flicker al refrescar grilla
        Try
            ' DoubleBuffered is a protected DataGridView property and can only be set through
            ' reflection. If the lookup or the set fails, the grid still works, just without
            ' double buffering.
            Dim pi = GetType(System.Windows.Forms.DataGridView).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If pi IsNot Nothing Then pi.SetValue(gd, True, Nothing)
        Catch ex As Exception
        End Try
        ' Color SELECCION CANON sin flicker durante hover.
        ' SOLO pintamos la fila cuando tiene el flag "Selected" (no toca el hover).
        AddHandler gd.RowPrePaint, AddressOf OnGridReportesRowPrePaint
        Return gd
    End Function

    ' Pinta el background de la fila si tiene el flag "Selected" (es la fila activa
    ' en el grid, no el hover). Esto evita el flicker que ocurre cuando WinForms
    ' aplica transiciones de hover durante MouseMove rapido.
    Private Sub OnGridReportesRowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs)
        Try
            ' Rows without the Selected state fall through to default painting. Only the active
            ' row gets the custom fill, and hover transitions are left to WinForms.
            If (e.State And DataGridViewElementStates.Selected) = 0 Then Return
            Dim t As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim accent As Color = CallaviaStyleManager.Instance.ObtenerColor(t, TypeDefinitions.CallaviaElementType.Boton)
            ' Alpha is forced to 255, so a translucent theme color cannot blend with whatever was
            ' drawn underneath the row before.
            accent = Color.FromArgb(255, accent.R, accent.G, accent.B)
            Using br As New SolidBrush(accent)
                e.Graphics.FillRectangle(br, e.RowBounds)
            End Using
            ' Only the cell text is drawn over the accent fill. e.Handled = True suppresses the
            ' default painting of this row, so the normal background and selection colors never
            ' overwrite the fill.
            e.PaintCells(e.RowBounds, DataGridViewPaintParts.ContentForeground)
            e.Handled = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' FillWeight is a relative share of width under Fill auto-size. In the daily grid the visible
    ''' weights add up to 550, so Usuario, at 120, gets about 22% of the width. The hidden raw
    ''' column takes no space.
    ''' </summary>
    Private Shared Function CrearColReporte(nombre As String, encabezado As String, peso As Integer) As DataGridViewTextBoxColumn
        Return New DataGridViewTextBoxColumn With {
            .Name = nombre, .HeaderText = encabezado,
            .ReadOnly = True, .FillWeight = peso,
            .SortMode = DataGridViewColumnSortMode.NotSortable
        }
    End Function

    Private Sub ConfigurarColumnasReporteDiario()
        Grid_ReporteDiario.Columns.Clear()
        ' Column order here must match the positional values in the Rows.Add call of
        ' CargarReporteDiario: Tipo, Fecha, Entradas, Danos, Items, Usuario, Hora, then HoraRaw.
        Grid_ReporteDiario.Columns.AddRange({
            CrearColReporte("Tipo", "Tipo", 70),
            CrearColReporte("Fecha", "Fecha", 90),
            CrearColReporte("Entradas", "Entradas", 75),
            CrearColReporte("Danos", "Danos", 70),
            CrearColReporte("Items", "Items", 55),
            CrearColReporte("Usuario", "Usuario", 120),
            CrearColReporte("Hora", "Hora", 70)
        })
        ' HoraRaw keeps the unformatted stored time, for example "14:05:09". Hora shows the
        ' 12-hour form, and the session lookup needs the exact stored value.
        Dim colRaw = CrearColReporte("HoraRaw", "HoraRaw", 10)
        colRaw.Visible = False
        Grid_ReporteDiario.Columns.Add(colRaw)
    End Sub

    Private Sub ConfigurarColumnasConteosPanel()
        Grid_ConteosPanel.Columns.Clear()
        ' The order must match the Rows.Add call in CargarConteosPanel: day key, session count,
        ' joined user names, distinct insumos counted, then the hidden RawJson.
        Grid_ConteosPanel.Columns.AddRange({
            CrearColReporte("Fecha", "Fecha", 50),
            CrearColReporte("Sesiones", "Sesiones", 42),
            CrearColReporte("Colaboradores", "Colaboradores", 135),
            CrearColReporte("Insumos contados", "Insumos contados", 73)
        })
        ' Columna oculta con el JSON consolidado del dia (origen para "Aplicar conteo")
        Dim colRaw = CrearColReporte("RawJson", "RawJson", 10)
        colRaw.Visible = False
        Grid_ConteosPanel.Columns.Add(colRaw)
    End Sub

    ' Forzar SELECCION CANON en grids secundarios (Reportes/Config):
    ' escribe los colores de seleccion canon a nivel grid, columna y fila.
    Private Sub ForzarSeleccionCanon(grid As DataGridView)
        ' Selection colors are written at grid, column and row level because a more specific
        ' DataGridView style overrides a less specific one. Setting only the grid default could be
        ' hidden by a column or row style that already carries other colors.
        Try
            If grid Is Nothing OrElse grid.IsDisposed Then Return
            Dim t As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim accent As Color = CallaviaStyleManager.Instance.ObtenerColor(t, TypeDefinitions.CallaviaElementType.Boton)

            ' --- Nivel grid completo ---
            grid.DefaultCellStyle.SelectionBackColor = accent
            grid.DefaultCellStyle.SelectionForeColor = Color.White
            grid.RowsDefaultCellStyle.SelectionBackColor = accent
            grid.RowsDefaultCellStyle.SelectionForeColor = Color.White
            grid.AlternatingRowsDefaultCellStyle.SelectionBackColor = accent
            grid.AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.White

            ' --- Nivel por columna ---
            For Each col As DataGridViewColumn In grid.Columns
                col.DefaultCellStyle.SelectionBackColor = accent
                col.DefaultCellStyle.SelectionForeColor = Color.White
            Next

            ' --- Nivel por fila ---
            For Each row As DataGridViewRow In grid.Rows
                row.DefaultCellStyle.SelectionBackColor = accent
                row.DefaultCellStyle.SelectionForeColor = Color.White
            Next
        Catch ex As Exception
        End Try
    End Sub

    ' =====================================================
    ' ConfigurarColumnasGrid - Grid de verificacion v1.5.
    ' Columnas: # (contador visible), ID (oculta), Insumo, Cantidad_Sistema (oculta),
    ' Cantidad_Fisica (editable por el Director o cargada desde el panel),
    ' Diferencia (calculada), Categoria (combo Sobrante/Merma/Danado).
    ' =====================================================
    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Runs at the start of every page load and every historic load, so both start from this
        ' exact layout. Setting ReadOnly to False here undoes the read-only flag that the historic
        ' view sets.
        ListaItems.Columns.Clear()
        ListaItems.ReadOnly = False
        ListaItems.AutoGenerateColumns = False
        ListaItems.AllowUserToAddRows = False
        ListaItems.AllowUserToDeleteRows = False
        ListaItems.AllowUserToResizeRows = False
        ListaItems.MultiSelect = False
        ListaItems.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ListaItems.RowHeadersVisible = False
        ' Sin AutoSize para no chocar con SELECCION CANON (segoe font chica vs grande).
        ListaItems.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        ListaItems.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        ' Desactivar wrap de texto.
        ListaItems.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        ' Altura unificada con el resto del sistema para que el font 9.5pt
        ' (Segoe UI) entre sin cortarse.
        ListaItems.RowTemplate.Height = AlturaFilaGridCanonica()

        ' The seven columns are filled by position in Rows.Add calls: #, ID, Insumo,
        ' Cantidad_Sistema, Cantidad_Fisica, Diferencia, Categoria. Inserting or reordering a
        ' column shifts every value loaded after it.
        Dim colNum As New DataGridViewTextBoxColumn With {
            .Name = "#",
            .HeaderText = "#",
            .ReadOnly = True,
            .Width = 50
        }
        colNum.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        Dim colID As New DataGridViewTextBoxColumn With {
            .Name = "ID",
            .HeaderText = "ID",
            .Visible = False,
            .ReadOnly = True
        }

        Dim colInsumo As New DataGridViewTextBoxColumn With {
            .Name = "Insumo",
            .HeaderText = "Item",
            .ReadOnly = True,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        }

        Dim colCantSistema As New DataGridViewTextBoxColumn With {
            .Name = "Cantidad_Sistema",
            .HeaderText = "Sistema",
            .Visible = False,
            .ReadOnly = True
        }
        colCantSistema.DefaultCellStyle.Format = "N0"
        colCantSistema.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        ' This is the only editable column. Its numeric format applies only to Decimal values,
        ' such as those of the historic view. Counted values are stored as strings, so they show
        ' exactly as saved.
        Dim colCantFisica As New DataGridViewTextBoxColumn With {
            .Name = "Cantidad_Fisica",
            .HeaderText = "Verificacion",
            .ReadOnly = False,
            .Width = 160
        }
        colCantFisica.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        colCantFisica.DefaultCellStyle.Format = "#,##0.##"
        colCantFisica.DefaultCellStyle.BackColor = Color.FromArgb(255, 250, 215) ' Amarillo tenue = editable

        ' Columna oculta con la diferencia para persistir en estado (no se muestra al Director).
        Dim colDif As New DataGridViewTextBoxColumn With {
            .Name = "Diferencia",
            .HeaderText = "Diferencia",
            .Visible = False,
            .ReadOnly = True
        }
        colDif.DefaultCellStyle.Format = "#,##0.##"
        colDif.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        ' Categoria oculta; se autosugiere segun el signo de la diferencia.
        Dim colCategoria As New DataGridViewComboBoxColumn With {
            .Name = "Categoria",
            .HeaderText = "Categoria",
            .Visible = False,
            .ReadOnly = False,
            .FlatStyle = FlatStyle.Flat
        }
        ' The combo lists the same three category strings that BtnConfirmar_Click accepts, so a
        ' category outside this array blocks confirmation.
        colCategoria.Items.AddRange(CATEGORIAS_VERIFICACION)

        ListaItems.Columns.AddRange({colNum, colID, colInsumo, colCantSistema, colCantFisica, colDif, colCategoria})
    End Sub

    ' No aplica en este diseno corto de verificacion.
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        Return String.Empty
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
    End Sub

    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
    End Sub

    ' =====================================================
    ' PAGINACION Y CARGA DE DATOS
    ' =====================================================
    Protected Overrides Function GetTotalItems() As Integer
        ' The count must use the same filter as the page query in LoadPage, or the page count will
        ' not match the rows returned. Any failure or null result yields 0 items.
        Try
            Dim sql As String
            If DataService.DatabaseType = "SQLite" Then
                ' SQLite local: contar todos los insumos (filtrados por grupo si aplica).
                sql = "SELECT COUNT(*) FROM Insumos" & WhereFiltroGrupo(True)
            Else
                ' Outside SQLite, insumos flagged Inventario_Directo are left out of verification,
                ' both here and in the page query.
                sql = "SELECT COUNT(*) FROM Insumos WHERE Inventario_Directo = False"
            End If
            Dim result = DataService.ExecuteScalar(sql)
            If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                Return Convert.ToInt32(result)
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Resets to the live count view, recounts the items, clamps the requested page, fetches one
    ''' sorted page, and rebuilds the grid from those rows merged with _estadoVerif. Every
    ''' downloader and applier calls it to show new state.
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' Volver siempre al modo de conteo activo (desactiva el reporte historico).
            _modoHistorico = False
            If BtnConfirmar IsNot Nothing Then BtnConfirmar.Enabled = True
            If BtnReporteVolver IsNot Nothing Then BtnReporteVolver.Enabled = False
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            ' Clamps the page into range. With 4 total pages, a request for page 7 loads page 4
            ' and page 0 loads page 1. With 0 pages, the request only goes up to 1.
            If page < 1 Then page = 1
            If page > _totalPages AndAlso _totalPages > 0 Then page = _totalPages
            _pageIndex = page

            Dim whereClause As String
            If DataService.DatabaseType = "SQLite" Then
                whereClause = WhereFiltroGrupo(True)
            Else
                whereClause = " WHERE Inventario_Directo = False"
            End If

            Dim columnas As String = "ID, Insumo, Inventario AS Cantidad_Sistema"
            Dim sql As String = BuildPagedQuery(columnas, "Insumos", whereClause, "Insumo", _pageIndex, _pageSize)
            Dim dataTable As DataTable = DataService.ExecuteQuery(sql)
            ' Offset feeds the visible "#" numbering. With _pageSize 50, page 3 numbers its rows
            ' 101 to 150.
            Dim offset As Integer = (_pageIndex - 1) * _pageSize

            ' The grid rebuild is handed to CargarPaginaSinParpadeo as a lambda. The SQL has
            ' already run by this point, so a query error skips the rebuild and leaves the
            ' previous rows on screen.
            CargarPaginaSinParpadeo(
                    Sub()
                        ConfigurarColumnasGrid()
                        ' Grid de verificacion: cada fila muestra el estado en memoria
                        ' (cantidad fisica, diferencia y categoria) si ya existe.
                        ListaItems.Rows.Clear()
                        If dataTable IsNot Nothing Then
                            Dim contador As Integer = 0
                            For Each row As DataRow In dataTable.Rows
                                Dim idInsumo As Integer = Convert.ToInt32(row("ID"))
                                Dim nombreInsumo = If(row("Insumo")?.ToString(), "")
                                ' A NULL or missing inventory shows as 0, which makes the
                                ' difference equal the whole counted amount.
                                Dim cantSistema As Decimal = If(row("Cantidad_Sistema") IsNot Nothing AndAlso Not IsDBNull(row("Cantidad_Sistema")), Convert.ToDecimal(row("Cantidad_Sistema")), 0)

                                Dim fisica As String = ""
                                Dim diferencia As String = ""
                                Dim categoria As String = ""
                                Dim estado As VerifEstado = Nothing
                                ' A saved count for this ID is restored into the new row, so typed
                                ' or downloaded counts reappear after paging or reloads even
                                ' though the grid itself is rebuilt.
                                If _estadoVerif.TryGetValue(idInsumo, estado) Then
                                    fisica = estado.Fisica
                                    diferencia = estado.Diferencia
                                    categoria = estado.Categoria
                                End If

                                ' Values are added by position and must follow the column order of
                                ' ConfigurarColumnasGrid. The first value is the page-wide row
                                ' number.
                                Dim ri As Integer = ListaItems.Rows.Add(offset + contador + 1, idInsumo, nombreInsumo, cantSistema, fisica, diferencia, categoria)
                                Dim difVal As Decimal
                                ' Differences are stored as invariant text ("1,500", "-2.5"). The
                                ' Number style accepts the thousands separator, so positive values
                                ' get a green background and negative ones red, while zero keeps
                                ' the default.
                                If Not String.IsNullOrEmpty(diferencia) AndAlso Decimal.TryParse(diferencia, NumberStyles.Number, CultureInfo.InvariantCulture, difVal) Then
                                    Dim celdaDif As DataGridViewCell = ListaItems.Rows(ri).Cells("Diferencia")
                                    If difVal > 0 Then
                                        celdaDif.Style.BackColor = Color.FromArgb(220, 245, 220)
                                    ElseIf difVal < 0 Then
                                        celdaDif.Style.BackColor = Color.FromArgb(255, 230, 230)
                                    End If
                                End If
                                contador += 1
                            Next
                        End If
                        ' Estilo secundario canonico del grid.
                        AplicarEstiloDgvSecundario(ListaItems)
                        ' Override del font: el detalle del insumo se lee a 9.5pt Segoe UI
                        ' regular (no bold) para dar mas aire y legibilidad.
                        ListaItems.DefaultCellStyle.Font = New Font("Segoe UI", 9.5!, FontStyle.Regular)
                        ListaItems.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)
                        ' 36 px de encabezado.
                        ListaItems.ColumnHeadersHeight = 36
                        ForzarSeleccionCanon(ListaItems)
                    End Sub
                )

            ' Pagination controls are refreshed from the _totalItems, _totalPages and _pageIndex
            ' values set above.
            ActualizarPaginacion()
        Catch ex As Exception
            MessageBox.Show("Error cargando insumos: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Protected Overrides Sub LoadItemDetails(itemId As Integer)
    End Sub

    Protected Overrides Function SaveItem() As Integer
        Return -1
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
    End Sub

    ''' <summary>
    ''' Startup sequence. The group filter must be set before LoadPage builds its WHERE clause, the
    ''' grid handlers are attached only after the first page load, and the config tab is filled from
    ''' local data before any Panel refresh.
    ''' </summary>
    Private Sub FrmVerificacionInventarioV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' El orden es critico: filtro de grupo e inicializacion base antes de cargar la pagina.
            CargarFiltroGrupoOperador()
            InicializarFormularioBase()
            LoadPage(1)
            EnterViewMode()
            OcultarBotonesCRUD()
            CrearBotonesFooter()

            ' Suscribimos eventos del grid despues de InicializarFormularioBase
            ' para no chocar con handlers internos.
            AddHandler ListaItems.CellEndEdit, AddressOf ListaItems_CellEndEdit
            ' The three grid handlers together keep _estadoVerif in step with edits: one after a
            ' count is typed, one to commit combo changes at once, and one to save after a
            ' category change.
            AddHandler ListaItems.CurrentCellDirtyStateChanged, AddressOf ListaItems_CurrentCellDirtyStateChanged
            AddHandler ListaItems.CellValueChanged, AddressOf ListaItems_CellValueChanged

            ' Arrancar el listener de descargas del Panel: cuando llegue una
            ' lista de verificacion, se pre-carga el grid V1.5 con el inventario
            ' del sistema y las cantidades fisicas contadas.
            IniciarDescargaListener()

            ' Sin auto-descarga en la carga: el Director dispara la descarga
            ' manualmente con el boton "Descargar" cuando lo necesita.
            MostrarFormularioBase()

            ' Cargar reporte inicial (hoy) tras mostrar el formulario
            If Dtp_FechaReporte IsNot Nothing Then
                ' The report defaults to the date picker's initial value, which is the current
                ' day, and shows the sessions recorded then.
                CargarReporteDiario(Dtp_FechaReporte.Value.Date)
            End If

            ' Cargar configuracion local V1.2 (grupos, usuarios, asignaciones, tipo conteo)
            CargarConfigV12Local()
            ' Con negocio configurado, la del Panel la reemplaza en segundo plano.
            If Not String.IsNullOrWhiteSpace(BusinessIdActualV12()) Then CargarConfigV12EnBackground()
        Catch ex As Exception
            MessageBox.Show("Error inicializando Verificacion Inventario V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the base form's CRUD buttons and actions panel. Nothing here saves single items:
    ''' SaveItem returns -1 and DeleteItem is empty.
    ''' </summary>
    Private Sub OcultarBotonesCRUD()
        If BtnNuevo IsNot Nothing Then BtnNuevo.Visible = False
        If BtnGuardar IsNot Nothing Then BtnGuardar.Visible = False
        If BtnCancelar IsNot Nothing Then BtnCancelar.Visible = False
        If BtnEliminar IsNot Nothing Then BtnEliminar.Visible = False
        If pnlActions IsNot Nothing Then pnlActions.Visible = False
    End Sub

    ' =====================================================
    ' FOOTER: BOTON CONFIRMAR
    ' Se ocultan el total y el "Cerrar" del footer y se crea el boton
    ' Confirmar a la izquierda, con el tema canon de NxButtonHelper.
    ' =====================================================
    Private Sub CrearBotonesFooter()
        ' Ocultar el label de total y el boton Cerrar del footer (estetica V1.5).
        If lblTotal IsNot Nothing Then lblTotal.Visible = False
        If BtnCerrar IsNot Nothing Then BtnCerrar.Visible = False

        ' Assigning the WithEvents field wires the Handles BtnConfirmar.Click handler at this
        ' point, so the button responds as soon as it is created.
        BtnConfirmar = New Button With {
            .Text = "Confirmar",
            .Size = New Size(BTN_PRIMARY_W, BTN_HEIGHT),
            .Location = New Point(16, 12),
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold)
        }
        pnlFooter.Controls.Add(BtnConfirmar)

        Try
            NxButtonHelper.ApplyTheme(BtnConfirmar, NxButtonHelper.NxButtonType.Primary)
        Catch ex As Exception
        End Try
    End Sub

    ' =====================================================
    ' EVENTOS DEL GRID: calculo de diferencia, commit del combo y
    ' persistencia del estado por fila
    ' =====================================================
    Private Sub ListaItems_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Try
            ' Reacts only to edits of Cantidad_Fisica. It recomputes the difference against the
            ' hidden system quantity, fills in a category if empty, colors the cell and saves the
            ' row. For example, system 10 and typed "12.5" give "2.5", Sobrante and green.
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim colName = ListaItems.Columns(e.ColumnIndex).Name
            If colName <> "Cantidad_Fisica" Then Return
            Dim fila = ListaItems.Rows(e.RowIndex)
            Dim sistemaStr As String = Convert.ToString(fila.Cells("Cantidad_Sistema").Value, CultureInfo.InvariantCulture)
            Dim fisicaStr As String = If(fila.Cells("Cantidad_Fisica").Value?.ToString(), "").Trim()

            Dim sistema As Decimal = 0
            Dim fisica As Decimal = 0
            ' Cantidad_Sistema holds a Decimal. Converting it to invariant text and parsing it
            ' back yields the same number, and a failed parse leaves sistema at 0.
            Decimal.TryParse(sistemaStr, NumberStyles.Number, CultureInfo.InvariantCulture, sistema)

            ' Si la celda quedo vacia, limpiar diferencia y categoria
            If String.IsNullOrEmpty(fisicaStr) Then
                fila.Cells("Diferencia").Value = ""
                fila.Cells("Categoria").Value = ""
                fila.Cells("Diferencia").Style.BackColor = Color.White
                GuardarEstadoFila(fila)
                Return
            End If

            ' Invariant culture without group separators is tried first ("13", "12.5"), then the
            ' current culture, where the comma is the decimal separator ("12,5" is 12.5). Text
            ' rejected by both shows a warning and clears the count, difference and category of
            ' the row.
            If Not Decimal.TryParse(fisicaStr, NumberStyles.Float, CultureInfo.InvariantCulture, fisica) AndAlso
               Not Decimal.TryParse(fisicaStr, NumberStyles.Number, CultureInfo.CurrentCulture, fisica) Then
                MessageBox.Show("Cantidad fisica invalida. Use solo numeros.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                fila.Cells("Cantidad_Fisica").Value = ""
                fila.Cells("Diferencia").Value = ""
                fila.Cells("Categoria").Value = ""
                fila.Cells("Diferencia").Style.BackColor = Color.White
                GuardarEstadoFila(fila)
                Return
            End If

            ' Difference is physical minus system. A count of 1,000 against a system value of
            ' 1,200 gives -200, which Confirmar later adds to Inventario.
            Dim diferencia = fisica - sistema
            ' Normalizar el texto de fisica sin separador de miles.
            fila.Cells("Cantidad_Fisica").Value = fisica.ToString("0.##", CultureInfo.InvariantCulture)
            fila.Cells("Diferencia").Value = diferencia.ToString("#,##0.##", CultureInfo.InvariantCulture)

            ' Auto-sugerir categoria segun signo de la diferencia.
            If String.IsNullOrEmpty(If(fila.Cells("Categoria").Value?.ToString(), "")) Then
                If diferencia > 0 Then
                    fila.Cells("Categoria").Value = "Sobrante"
                ElseIf diferencia < 0 Then
                    fila.Cells("Categoria").Value = "Merma"
                Else
                    fila.Cells("Categoria").Value = ""
                End If
            End If

            ' Green marks a surplus, red a shortage, and white no difference. The same colors are
            ' used when LoadPage restores the row.
            If diferencia > 0 Then
                fila.Cells("Diferencia").Style.BackColor = Color.FromArgb(220, 245, 220)
            ElseIf diferencia < 0 Then
                fila.Cells("Diferencia").Style.BackColor = Color.FromArgb(255, 230, 230)
            Else
                fila.Cells("Diferencia").Style.BackColor = Color.White
            End If

            GuardarEstadoFila(fila)
        Catch ex As Exception
        End Try
    End Sub

    ' Forzar commit cuando el combo Categoria cambia, sin esperar a perder foco.
    Private Sub ListaItems_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        ' A combo cell change normally stays uncommitted until the cell loses focus. Committing
        ' here raises CellValueChanged at once, so the new category reaches _estadoVerif right
        ' away.
        Try
            If ListaItems.IsCurrentCellDirty AndAlso ListaItems.CurrentCell IsNot Nothing Then
                Dim colName = ListaItems.Columns(ListaItems.CurrentCell.ColumnIndex).Name
                If colName = "Categoria" Then
                    ListaItems.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Tambien persiste en estado cuando la Categoria cambia.
    Private Sub ListaItems_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' Only Categoria changes are saved here. Count edits are saved by ListaItems_CellEndEdit,
        ' which also sets Categoria and so passes through this handler before its own final save.
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim colName = ListaItems.Columns(e.ColumnIndex).Name
            If colName <> "Categoria" Then Return
            GuardarEstadoFila(ListaItems.Rows(e.RowIndex))
        Catch ex As Exception
        End Try
    End Sub

    ' =====================================================
    ' BOTONES PRIMARY V1.5: CONFIRMAR / DESCARGAR / APLICAR CONTEO
    ' =====================================================

    Private Sub GuardarEstadoFila(fila As DataGridViewRow)
        ' Copies one grid row into _estadoVerif, using the row's text values as they are. An empty
        ' count removes the ID. Otherwise the entry is replaced as a whole, including the system
        ' snapshot re-read from the hidden column.
        Try
            If fila Is Nothing OrElse fila.Cells("ID").Value Is Nothing Then Return
            Dim idInsumo As Integer = CInt(fila.Cells("ID").Value)

            Dim fisica As String = If(fila.Cells("Cantidad_Fisica").Value?.ToString(), "").Trim()
            If String.IsNullOrEmpty(fisica) Then
                ' Removing the entry rather than storing blanks makes an uncounted insumo
                ' indistinguishable from one never touched, both for Confirmar and for the
                ' incomplete-scope check.
                _estadoVerif.Remove(idInsumo)
                Return
            End If

            Dim sistema As Decimal = 0
            Decimal.TryParse(Convert.ToString(fila.Cells("Cantidad_Sistema").Value, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, sistema)
            _estadoVerif(idInsumo) = New VerifEstado With {
                .NombreInsumo = If(fila.Cells("Insumo").Value?.ToString(), ""),
                .Sistema = sistema,
                .Fisica = fisica,
                .Diferencia = If(fila.Cells("Diferencia").Value?.ToString(), ""),
                .Categoria = If(fila.Cells("Categoria").Value?.ToString(), "")
            }
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gathers adjustments from the whole of _estadoVerif, not just the visible page. It blocks on
    ''' missing categories, asks for confirmation, then writes a movement and an inventory update
    ''' per item, and records the session and resets only when every item succeeded.
    ''' </summary>
    Private Sub BtnConfirmar_Click(sender As Object, e As EventArgs) Handles BtnConfirmar.Click
        Try
            ' Antes de guardar, preguntar por insumos sin contar en el scope/grupo.
            If _filtroGruposIds IsNot Nothing AndAlso _filtroGruposIds.Count > 0 Then
                If Not ValidarScopeCompleto() Then Return
            End If

            ' Construir lista de ajustes a insertar
            Dim ajustes As New List(Of (IDInsumo As Integer, Nombre As String, Diferencia As Decimal, Categoria As String))
            Dim sinCategoria As New List(Of String)

            For Each kvp In _estadoVerif
                Dim idIns As Integer = kvp.Key
                Dim estado = kvp.Value
                Dim diffStr = If(estado.Diferencia, "").Trim()
                Dim diff As Decimal

                ' Differences come from the grid ("#,##0.##") or from downloads ("0.##"). The
                ' Number style with invariant culture reads both, so "-1,200" becomes -1200. Blank
                ' or unparseable text skips the item.
                If String.IsNullOrEmpty(diffStr) OrElse Not Decimal.TryParse(diffStr, NumberStyles.Number, CultureInfo.InvariantCulture, diff) Then
                    Continue For
                End If
                ' Items counted with no difference produce no movement or inventory update,
                ' although GuardarSesionVerificacion still records them in the session history.
                If diff = 0 Then Continue For

                Dim nombre = If(estado.NombreInsumo, "")
                Dim cat = If(estado.Categoria, "").Trim()
                ' Contains uses the default ordinal comparison, so only the exact strings
                ' Sobrante, Merma or Danado pass. Option Compare Text does not apply to this LINQ
                ' call, and "merma" counts as missing.
                If String.IsNullOrEmpty(cat) OrElse Not CATEGORIAS_VERIFICACION.Contains(cat) Then
                    sinCategoria.Add(nombre & " (diff=" & diff.ToString() & ")")
                    Continue For
                End If

                ajustes.Add((idIns, nombre, diff, cat))
            Next

            ' Si hay insumos sin categoria seleccionada, no se puede guardar en silencio
            If sinCategoria.Count > 0 Then
                MessageBox.Show(
                    "Las siguientes filas tienen Diferencia pero NO tienen Categoria seleccionada:" & vbCrLf & vbCrLf &
                    String.Join(vbCrLf, sinCategoria) & vbCrLf & vbCrLf &
                    "Seleccione Sobrante/Merma/Danado para cada una antes de Confirmar.",
                    "Categoria faltante", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Si no hay nada que ajustar, avisar y salir sin confirmar.
            If ajustes.Count = 0 Then
                MessageBox.Show("No hay diferencias para registrar. Ingrese Cantidad Fisica que difiera del Sistema.",
                                "Sin cambios", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If


            ' Confirmar la insercion.
            Dim sbConfirm As New Text.StringBuilder()
            sbConfirm.AppendLine("Se registraran " & ajustes.Count & " ajustes de verificacion:")
            sbConfirm.AppendLine()

            For Each a In ajustes
                ' Only positive values get an explicit "+". Negative ones already print their own
                ' "-", so the preview shows "+5" or "-3".
                Dim dirAjuste = If(a.Diferencia > 0, "+", "")
                sbConfirm.AppendLine("  " & a.Nombre & ": " & dirAjuste & a.Diferencia.ToString() & " (" & a.Categoria & ")")
            Next

            sbConfirm.AppendLine()
            sbConfirm.AppendLine("El inventario del sistema se actualizara con el conteo realizado.")
            sbConfirm.AppendLine()
            sbConfirm.AppendLine("¿Continuar?")

            Dim confirm As DialogResult = MessageBox.Show(
                sbConfirm.ToString(),
                "Confirmar Verificacion",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question)

            If confirm <> DialogResult.Yes Then Return

            ' Insertar ajustes en tabla movimientos_inventario y actualizar inventario
            Dim fechaSql As String = DateTime.Now.ToString("yyyy-MM-dd")
            Dim horaSql As String = DateTime.Now.ToString("HH:mm")
            Dim usuarioId As Integer = ObtenerUsuarioIdActualSafe()
            Dim ajustesInsertados As Integer = 0
            Dim errores As New List(Of String)

            ' Each item runs its INSERT and UPDATE as two separate statements. A failure in one
            ' item is recorded and the loop continues with the next. An item that succeeds keeps
            ' no pending difference, so a later Confirmar does not apply it again.
            For Each a In ajustes
                Try
                    ' The direction sets the movement type: a positive difference is an entry and
                    ' a negative one a damage adjustment. The chosen category appears only in the
                    ' note.
                    Dim tipoAjuste As String = If(a.Diferencia > 0, "Ajuste-Entrada", "Ajuste-Daño")
                    Dim notaMov As String = "Verificacion: " & a.Categoria

                    ' A user ID of 0 from ObtenerUsuarioIdActualSafe is stored as SQL NULL rather
                    ' than 0. Single quotes in the note are doubled.
                    Dim sqlMov As String = "INSERT INTO movimientos_inventario (insumo_id, tipo, cantidad, fecha, hora, usuario_id, nota) " &
                        "VALUES (" & a.IDInsumo & ",'" & tipoAjuste & "'," & a.Diferencia.ToString(CultureInfo.InvariantCulture) & ",'" & fechaSql & "','" & horaSql & "'," &
                        If(usuarioId > 0, usuarioId.ToString(), "NULL") & ",'" & notaMov.Replace("'", "''") & "')"
                    DataService.ExecuteNonQuery(sqlMov)

                    ' Adds the difference to the current stored value. A snapshot of 1,200 with a
                    ' count of 1,000 adds -200; if Inventario changed since the snapshot was
                    ' taken, the result moves by the same -200 from the new value.
                    Dim sqlInv As String = "UPDATE Insumos SET Inventario = Inventario + " & a.Diferencia.ToString(CultureInfo.InvariantCulture) &
                        " WHERE ID = " & a.IDInsumo
                    DataService.ExecuteNonQuery(sqlInv)
                    _estadoVerif(a.IDInsumo).Diferencia = "0"

                    ajustesInsertados += 1
                Catch ex As Exception
                    errores.Add(a.Nombre & ": " & ex.Message)
                End Try
            Next

            ' Session history is written and the in-memory count cleared only when every item
            ' succeeded. After a partial result, _estadoVerif keeps every counted item (the applied
            ' ones with no pending difference) and the grid is not reloaded.
            If errores.Count = 0 Then
                ' Registrar sesion de verificacion en historial
                GuardarSesionVerificacion(fechaSql, usuarioId)

                ' Runs only after a fully successful pass. Clearing _estadoVerif and reloading
                ' page 1 then starts a fresh count with no leftover values in the grid.
                MessageBox.Show($"{ajustesInsertados} ajuste(s) de verificacion registrados.",
                                "Exito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                _estadoVerif.Clear()
                LoadPage(1)
            Else
                MessageBox.Show($"Procesados: {ajustesInsertados}." & vbCrLf & vbCrLf &
                               $"Errores ({errores.Count}):" & vbCrLf & String.Join(vbCrLf, errores),
                               "Resultado parcial", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show("Error guardando verificacion: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lists every in-scope insumo whose count is missing or blank, by querying Insumos with the
    ''' group filter and checking _estadoVerif. Yes fills those items with a count of 0; No or
    ''' closing the dialog returns False.
    ''' </summary>
    Private Function ValidarScopeCompleto() As Boolean
        ' Retorna True si no hay pendientes o el usuario acepta marcarlos en 0.
        ' Retorna False si hay pendientes y el usuario decide volver al conteo.
        Try
            ' Trae todos los insumos del scope
            Dim query = "SELECT ID, Insumo, Inventario FROM Insumos" & WhereFiltroGrupo(True) & " ORDER BY Insumo"
            Dim dt = DataService.ExecuteQuery(query)
            ' A null query result is treated as nothing pending, and confirmation proceeds.
            If dt Is Nothing Then Return True

            ' Encuentra los que NO estan en _estadoVerif o no tienen cantidad fisica
            Dim pendientes As New List(Of DataRow)
            For Each r As DataRow In dt.Rows
                Dim idInsumo As Integer = Convert.ToInt32(r("ID"))
                Dim estado As VerifEstado = Nothing
                If _estadoVerif.TryGetValue(idInsumo, estado) Then
                    ' Si ya tiene cantidad fisica, no es pendiente.
                    If Not String.IsNullOrEmpty(If(estado?.Fisica, "").Trim()) Then
                        Continue For
                    End If
                End If
                pendientes.Add(r)
            Next

            If pendientes.Count = 0 Then Return True

            ' Mostrar dialogo con opciones
            Dim nombres As New List(Of String)
            ' At most ten names are listed. With 13 pending items the dialog shows ten names
            ' followed by "... y 3 mas."
            For Each r In pendientes.Take(10)
                nombres.Add("  - " & r("Insumo")?.ToString())
            Next
            Dim extra = If(pendientes.Count > 10, vbCrLf & "  ... y " & (pendientes.Count - 10).ToString() & " mas.", "")

            Dim msg = $"Te faltan {pendientes.Count} insumo(s) de tu zona ({_filtroGruposNombres}) por contar:" & vbCrLf & vbCrLf &
                      String.Join(vbCrLf, nombres) & extra & vbCrLf & vbCrLf &
                      "SI = marcar TODOS los pendientes en 0 (no estan fisicamente) y continuar." & vbCrLf &
                      "NO = volver al conteo (no se envia nada)."

            ' No is the default button, so pressing Enter returns to counting instead of zeroing
            ' items.
            Dim dr = MessageBox.Show(msg, "Conteo incompleto - " & _filtroGruposNombres,
                                     MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If dr <> DialogResult.Yes Then Return False

            ' SI: marcar pendientes en 0
            For Each r As DataRow In pendientes
                Dim idInsumo As Integer = Convert.ToInt32(r("ID"))
                Dim inventarioActual As Decimal = ToDec(r("Inventario"))
                ' Each pending item gets a count of 0 and a difference equal to minus its
                ' inventory. An inventory of 7 becomes "-7" with Merma. An inventory of 0 gives a
                ' difference of "0" and no category, so Confirmar skips it.
                Dim diff As Decimal = 0 - inventarioActual
                _estadoVerif(idInsumo) = New VerifEstado With {
                    .NombreInsumo = If(r("Insumo")?.ToString(), ""),
                    .Sistema = inventarioActual,
                    .Fisica = "0",
                    .Diferencia = diff.ToString("0.##", CultureInfo.InvariantCulture),
                    .Categoria = If(diff < 0, "Merma", "")
                }
            Next

            ' Reloads the current page so the zero counts become visible. The caller then goes on
            ' to gather adjustments from the now filled _estadoVerif.
            LoadPage(_pageIndex) ' refrescar grid para que vean los cambios
            Return True
        Catch ex As Exception
            ' Any failure is logged as a warning and the check returns True, so the confirmation
            ' continues as if nothing were pending.
            Try
                Dim fLogger As New Callavia.Infrastructure.Services.FileLogger("FrmVerificacionV15")
                fLogger.Warn("ScopeCompleto", "ValidarScopeCompleto fail (se permite continuar): " & ex.Message)
            Catch
            End Try
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns a positive user ID only when the active service is the SQLite V15 one and the helper
    ''' yields a value that parses as a positive integer. Every other path, including exceptions,
    ''' returns 0.
    ''' </summary>
    Private Function ObtenerUsuarioIdActualSafe() As Integer
        Try
            Dim sqliteService = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
            If sqliteService Is Nothing Then Return 0
            Dim valor = MovimientoInventarioService.UsuarioIdActivoODbNull(sqliteService.ConnectionString)
            Dim userId As Integer
            If valor IsNot Nothing AndAlso valor IsNot DBNull.Value Then
                If Integer.TryParse(valor.ToString(), userId) AndAlso userId > 0 Then Return userId
            End If
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ' Registra la sesion de verificacion en la tabla verificacion_inventario.
    ' Alimenta el reporte diario de la pestana Reportes.
    Private Sub GuardarSesionVerificacion(fechaSql As String, usuarioId As Integer)
        ' Writes one history row per entry in _estadoVerif, including entries with no difference.
        ' All rows share one date and second-level time, which is the key the Reportes tab groups
        ' on and later reloads by.
        Try
            If _estadoVerif.Count = 0 Then Return

            ' Seconds are included so that two confirmations within the same minute still form
            ' separate sessions in the report and in the HoraRaw lookup.
            Dim horaSql As String = DateTime.Now.ToString("HH:mm:ss")
            Dim esSQLite As Boolean = (DataService.DatabaseType = "SQLite")
            Dim nombreUsuario As String = If(Variables_Generales.Usuario, "")

            For Each kvp In _estadoVerif
                Try
                    Dim estado = kvp.Value
                    Dim invSistema As Decimal = estado.Sistema
                    Dim invFisico As Decimal
                    Decimal.TryParse(estado.Fisica, NumberStyles.Number, CultureInfo.InvariantCulture, invFisico)
                    ' The difference is recomputed from the count and the snapshot rather than
                    ' read from Diferencia, which Confirmar has already reset to "0". The history
                    ' therefore records the adjustment actually applied.
                    Dim diferencia As Decimal = invFisico - invSistema
                    ' The signed difference is split into two non-negative amounts. A difference
                    ' of 5 stores entrada 5 and dano 0, and -3 stores entrada 0 and dano 3.
                    ' CargarSesionHistorica rebuilds the sign as entrada minus dano.
                    Dim ajusteEntrada As Decimal = If(diferencia > 0, diferencia, 0)
                    Dim ajusteDano As Decimal = If(diferencia < 0, -diferencia, 0)
                    Dim categoria As String = If(estado.Categoria, "").Replace("'", "''")
                    Dim nombreIns As String = If(estado.NombreInsumo, "").Replace("'", "''")

                    Dim sql As String
                    ' The SQLite table stores the insumo ID and the user ID. The other schema
                    ' stores the insumo name and the user name instead. Both put the category into
                    ' the modo column and 0 into numero.
                    If esSQLite Then
                        sql = "INSERT INTO verificacion_inventario (insumo_id, nombre_insumo, inventario_sistema, inventario_fisico, ajuste_entrada, ajuste_dano, tipo, fecha, hora, modo, numero, usuario_id) " &
                              "VALUES (" & kvp.Key & ",'" & nombreIns & "'," & invSistema.ToString(CultureInfo.InvariantCulture) & "," & invFisico.ToString(CultureInfo.InvariantCulture) & "," &
                              ajusteEntrada.ToString(CultureInfo.InvariantCulture) & "," & ajusteDano.ToString(CultureInfo.InvariantCulture) & "," &
                              "'Verificacion','" & fechaSql & "','" & horaSql & "','" & categoria & "',0," & usuarioId & ")"
                    Else
                        sql = "INSERT INTO Verificacion_Inventario (Insumo, Inventario, Verificacion, Ajuste_Entrada, Ajuste_Daño, Tipo, Fecha, Hora, Modo, Numero, Usuario) " &
                              "VALUES ('" & nombreIns & "'," & invSistema.ToString(CultureInfo.InvariantCulture) & "," & invFisico.ToString(CultureInfo.InvariantCulture) & "," &
                              ajusteEntrada.ToString(CultureInfo.InvariantCulture) & "," & ajusteDano.ToString(CultureInfo.InvariantCulture) &
                              ",'Verificacion','" & fechaSql & "','" & horaSql & "','" & categoria & "',0,'" & nombreUsuario.Replace("'", "''") & "')"
                    End If
                    ' Each row has its own Try, so one failed insert does not stop the rest.
                    ' Failures here are not reported to the user.
                    DataService.ExecuteNonQuery(sql)
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

    ' =====================================================
    ' DESCARGA DESDE EL PANEL (InventarioDescargaListener)
    ' Cuando llega una lista, se pre-carga el estado de verificacion con el
    ' inventario del sistema y las cantidades fisicas contadas.
    ' =====================================================

    Private Sub IniciarDescargaListener()
        ' The listener is created once per form and raises DescargaRecibida for each download. A
        ' failure to start is ignored, and manual Descargar still works.
        Try
            _descargaListener = New InventarioDescargaListener()
            AddHandler _descargaListener.DescargaRecibida, AddressOf OnDescargaRecibida
            _descargaListener.Start()
        Catch ex As Exception
        End Try
    End Sub

    ' Handler de descarga: pre-carga _estadoVerif de cada insumo listado.
    ' Si llegan duplicados, el ULTIMO VENCE.
    Private Sub OnDescargaRecibida(insumos As List(Of InsumoDescarga))
        Try
            ' A download can arrive after the form starts closing. Returning early avoids touching
            ' a disposed grid or database state.
            If Me.IsDisposed OrElse Me.Disposing Then Return
            ' The event may come from a background thread. Invoke re-runs this handler on the UI
            ' thread and waits for it, because it reads and writes grid-bound state.
            If Me.InvokeRequired Then
                Me.Invoke(Sub() OnDescargaRecibida(insumos))
                Return
            End If

            ' Traer inventario del sistema para todos los insumos (para calcular diferencia)
            Dim scopeLocal As String = If(DataService.DatabaseType = "SQLite", "", " WHERE Inventario_Directo = False")
            Dim queryDb As String = "SELECT ID, Insumo, Inventario AS Cantidad_Sistema FROM Insumos" & scopeLocal
            Dim dt = DataService.ExecuteQuery(queryDb)
            Dim invSistemaMap As New System.Collections.Generic.Dictionary(Of Integer, Tuple(Of String, Decimal))
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim idIns As Integer = Convert.ToInt32(r("ID"))
                    Dim inv = r("Cantidad_Sistema")
                    Dim invDec As Decimal = If(inv Is Nothing OrElse IsDBNull(inv), 0, Convert.ToDecimal(inv))
                    invSistemaMap(idIns) = Tuple.Create(If(r("Insumo")?.ToString(), ""), invDec)
                Next
            End If

            ' Pre-cargar _estadoVerif con valor contado + diferencia + categoria sugerida
            Dim countCargados As Integer = 0
            ' Matches downloaded items to Insumos by ID. IDs not found are skipped silently. A
            ' count of 8 against a stored 10 gives a difference of "-2" and Merma.
            For Each ins In insumos
                Dim idIns As Integer = CInt(ins.Id)
                Dim dataInv As Tuple(Of String, Decimal) = Nothing
                If invSistemaMap.TryGetValue(idIns, dataInv) Then
                    Dim fisica As Decimal = ins.CantidadFisica
                    Dim sistema As Decimal = dataInv.Item2
                    Dim diff As Decimal = fisica - sistema
                    Dim cat As String = ""
                    If diff > 0 Then cat = "Sobrante"
                    If diff < 0 Then cat = "Merma"

                    ' Entries are merged into the current count. Items not in this download keep
                    ' their existing counts, unlike AplicarSesionPanel, which clears the map
                    ' first.
                    _estadoVerif(idIns) = New VerifEstado With {
                        .NombreInsumo = dataInv.Item1,
                        .Sistema = sistema,
                        .Fisica = fisica.ToString("0.##", CultureInfo.InvariantCulture),
                        .Diferencia = diff.ToString("0.##", CultureInfo.InvariantCulture),
                        .Categoria = cat
                    }
                    countCargados += 1
                End If
            Next

            ' The grid refreshes, the form is raised and a summary is shown only when at least one
            ' item matched. A download with no matches changes nothing visible.
            If countCargados > 0 Then
                ' Refrescar el grid con el estado pre-cargado.
                LoadPage(_pageIndex)
                ' Traer la ventana al frente
                Try
                    Me.Activate()
                Catch
                End Try
                MessageBox.Show($"Descarga recibida del Panel: {countCargados} insumos pre-cargados. Verifica las diferencias y presiona Confirmar.",
                                "Inventario - descarga panel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch
            ' Exceptions are rethrown to the caller, which is either the listener or the Invoke
            ' above, instead of being shown here.
            Throw
        End Try
    End Sub

    Private Sub FrmVerificacionInventarioV15_FormClosed(sender As Object, e As EventArgs) Handles MyBase.FormClosed, MyBase.Disposed
        ' Runs on both FormClosed and Disposed. Setting the field to Nothing after disposal makes
        ' the second call do nothing.
        Try
            ' Disposing the listener stops further downloads from reaching a closed (or only disposed) form.
            If _descargaListener IsNot Nothing Then
                _descargaListener.Dispose()
                _descargaListener = Nothing
            End If
        Catch
        End Try
    End Sub

    ' =====================================================
    ' PESTAÑA REPORTES: visor por dia y detalle de sesion
    ' =====================================================

    ' Carga el reporte diario agrupado por sesion (tipo+fecha+usuario+hora).
    ' Guarda HoraRaw (HH:mm:ss) en una columna oculta para identificar la sesion
    ' al pedir el detalle con los botones "Completo" o "Ajustes".
    Private Sub CargarReporteDiario(fecha As System.DateTime)
        ' Loads one row per stored session on the given date. The grid columns are rebuilt first,
        ' and any failure leaves the grid as it was.
        Try
            If Grid_ReporteDiario Is Nothing Then Return

            Dim sql As String
            If DataService.DatabaseType = "SQLite" Then
                ' On SQLite, rows are grouped by date, time and user ID, and the user's name is
                ' joined in, with "N/D" when no match exists. Sessions appear newest first.
                sql = "SELECT 'Verificacion' AS Tipo, v.fecha AS Fecha, " &
                      "SUM(v.ajuste_entrada) AS Entradas, SUM(v.ajuste_dano) AS Danos, " &
                      "COUNT(*) AS Items, " &
                      "COALESCE(u.nombre, 'N/D') AS Usuario, " &
                      "v.hora AS Hora " &
                      "FROM verificacion_inventario v " &
                      "LEFT JOIN usuarios u ON u.id = v.usuario_id " &
                      "WHERE date(v.fecha) = '" & fecha.ToString("yyyy-MM-dd") & "' " &
                      "GROUP BY v.fecha, v.hora, v.usuario_id " &
                      "ORDER BY v.hora DESC"
            Else
                ' The other schema groups by its stored user name. The date is passed as a
                ' #MM/dd/yyyy# literal, matching that engine's date literal syntax.
                sql = "SELECT Tipo, Fecha, SUM(Ajuste_Entrada) AS Entradas, SUM(Ajuste_Daño) AS Danos, " &
                      "COUNT(Insumo) AS Items, Usuario, Hora " &
                      "FROM Verificacion_Inventario " &
                      "WHERE Fecha = #" & fecha.ToString("MM/dd/yyyy") & "# " &
                      "GROUP BY Tipo, Fecha, Usuario, Hora " &
                      "ORDER BY Hora DESC"
            End If

            Dim dt = DataService.ExecuteQuery(sql)
            ConfigurarColumnasReporteDiario()
            Grid_ReporteDiario.Rows.Clear()
            If dt IsNot Nothing Then
                For Each row As DataRow In dt.Rows
                    Dim horaStr As String = If(row("Hora")?.ToString(), "")
                    ' Values are added by position in the column order of
                    ' ConfigurarColumnasReporteDiario. The same stored time goes both to Hora, in
                    ' 12-hour form, and to the hidden HoraRaw.
                    Grid_ReporteDiario.Rows.Add(
                        If(row("Tipo")?.ToString(), ""), If(row("Fecha")?.ToString(), ""),
                        If(row("Entradas")?.ToString(), ""), If(row("Danos")?.ToString(), ""),
                        If(row("Items")?.ToString(), ""), If(row("Usuario")?.ToString(), ""),
                        FormatearHora12(horaStr), horaStr
                    )
                Next
            End If
            Try
                AplicarEstiloDgvSecundario(Grid_ReporteDiario)
            Catch
            End Try
            ForzarSeleccionCanon(Grid_ReporteDiario)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Dtp_FechaReporte_ValueChanged(sender As Object, e As EventArgs) Handles Dtp_FechaReporte.ValueChanged
        CargarReporteDiario(Dtp_FechaReporte.Value.Date)
    End Sub

    Private Sub BtnReporteCompleto_Click(sender As Object, e As EventArgs) Handles BtnReporteCompleto.Click
        CargarSesionHistorica(False)
    End Sub

    Private Sub BtnReporteAjustes_Click(sender As Object, e As EventArgs) Handles BtnReporteAjustes.Click
        CargarSesionHistorica(True)
    End Sub

    ''' <summary>
    ''' Volver reloads page 1. This clears _modoHistorico, re-enables Confirmar, and redisplays the
    ''' count in progress from _estadoVerif, which the historic view leaves untouched.
    ''' </summary>
    Private Sub BtnReporteVolver_Click(sender As Object, e As EventArgs) Handles BtnReporteVolver.Click
        LoadPage(1)
    End Sub

    ''' <summary>
    ''' Reloads the rows of the selected session into ListaItems, read-only, showing system, count
    ''' and signed difference. soloAjustes limits the rows to those with a nonzero adjustment.
    ''' Confirmar is locked until Volver or another LoadPage.
    ''' </summary>
    Private Sub CargarSesionHistorica(soloAjustes As Boolean)
        Try
            If Grid_ReporteDiario Is Nothing OrElse Grid_ReporteDiario.CurrentRow Is Nothing Then
                MessageBox.Show("Seleccione una sesion del reporte para cargar su detalle.", "Reporte", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim fechaSeleccionada As String = If(Grid_ReporteDiario.CurrentRow.Cells("Fecha").Value?.ToString(), "")
            Dim horaRaw As String = If(Grid_ReporteDiario.CurrentRow.Cells("HoraRaw").Value?.ToString(), "")

            ' Without a date and an exact raw time, the session cannot be identified, so the
            ' method returns without a message.
            If fechaSeleccionada = "" OrElse horaRaw = "" Then Return

            Dim esSQLite As Boolean = (DataService.DatabaseType = "SQLite")
            Dim sqlHistorico As String

            If esSQLite Then
                ' Keeps a row only when either adjustment is nonzero. Items counted with no
                ' difference are left out of the Ajustes view.
                Dim filtroAjustes = If(soloAjustes, " AND (ajuste_entrada <> 0 OR ajuste_dano <> 0)", "")
                sqlHistorico = "SELECT insumo_id, nombre_insumo, inventario_sistema, inventario_fisico, ajuste_entrada, ajuste_dano " &
                               "FROM verificacion_inventario " &
                               "WHERE fecha = '" & fechaSeleccionada.Replace("'", "''") & "' AND hora = '" & horaRaw.Replace("'", "''") & "'" &
                               filtroAjustes & " ORDER BY nombre_insumo"
            Else
                Dim filtroAjustes = If(soloAjustes, " AND (Ajuste_Entrada <> 0 OR Ajuste_Daño <> 0)", "")
                sqlHistorico = "SELECT Insumo, Inventario, Verificacion, Ajuste_Entrada, Ajuste_Daño " &
                               "FROM Verificacion_Inventario " &
                               "WHERE Fecha = '" & fechaSeleccionada.Replace("'", "''") & "' AND Hora = '" & horaRaw.Replace("'", "''") & "'" &
                               filtroAjustes & " ORDER BY Insumo"
            End If

            Dim dt = DataService.ExecuteQuery(sqlHistorico)
            Dim countHistorico As Integer = If(dt IsNot Nothing, dt.Rows.Count, 0)

            _modoHistorico = True

            ' Reutilizar el mismo ensamblaje de columnas del flujo de conteo,
            ' cambiando solo el contenido. En modo historico se muestran las
            ' columnas "Cantidad_Sistema" y "Diferencia".
            CargarPaginaSinParpadeo(
                    Sub()
                        ConfigurarColumnasGrid()
                        ' Grid solo-lectura: el historico no es editable.
                        ListaItems.ReadOnly = True
                        If ListaItems.Columns.Contains("Cantidad_Sistema") Then
                            ListaItems.Columns("Cantidad_Sistema").Visible = True
                            ListaItems.Columns("Cantidad_Sistema").DefaultCellStyle.Format = "N0"
                        End If
                        If ListaItems.Columns.Contains("Diferencia") Then
                            ListaItems.Columns("Diferencia").Visible = True
                        End If
                        ListaItems.Rows.Clear()
                        If dt IsNot Nothing Then
                            Dim c As Integer = 0
                            For Each row As DataRow In dt.Rows
                                ' The non-SQLite schema stores no insumo ID, so those rows show ID
                                ' 0.
                                Dim vID As Object = If(esSQLite, row("insumo_id"), 0)
                                Dim vNom As String = If(esSQLite, If(row("nombre_insumo")?.ToString(), ""), If(row("Insumo")?.ToString(), ""))
                                Dim vSist As Decimal = ToDec(If(esSQLite, row("inventario_sistema"), row("Inventario")))
                                Dim vFis As Decimal = ToDec(If(esSQLite, row("inventario_fisico"), row("Verificacion")))
                                Dim vAE As Decimal = ToDec(If(esSQLite, row("ajuste_entrada"), row("Ajuste_Entrada")))
                                Dim vAD As Decimal = ToDec(If(esSQLite, row("ajuste_dano"), row("Ajuste_Daño")))
                                ' The signed difference is rebuilt from the split columns. Entrada
                                ' 0 and dano 3 give -3, shown in red.
                                Dim vDiff As Decimal = vAE - vAD
                                Dim ri As Integer = ListaItems.Rows.Add(c + 1, vID, vNom, vSist, vFis, vDiff, "")
                                If vDiff <> 0 Then
                                    ListaItems.Rows(ri).Cells("Diferencia").Style.BackColor = If(vDiff > 0, Color.FromArgb(220, 245, 220), Color.FromArgb(255, 230, 230))
                                End If
                                c += 1
                            Next
                        End If
                        ' Mismo orden visual del flujo de conteo.
                        AplicarEstiloDgvSecundario(ListaItems)
                        ListaItems.DefaultCellStyle.Font = New Font("Segoe UI", 9.5!, FontStyle.Regular)
                        ListaItems.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)
                        ListaItems.ColumnHeadersHeight = 36
                        ForzarSeleccionCanon(ListaItems)
                    End Sub
                )

            ' The historic view always fits on a single page of countHistorico rows, so paging
            ' controls show one page until LoadPage runs again.
            _pageIndex = 1
            _totalPages = 1
            _totalItems = countHistorico
            ActualizarPaginacion()

            ' SALIR del flujo de conteo mientras se ve un historico: se bloquea
            ' confirmar y solo se permite volver al conteo con el boton "Volver".
            If BtnConfirmar IsNot Nothing Then BtnConfirmar.Enabled = False
            If BtnReporteVolver IsNot Nothing Then BtnReporteVolver.Enabled = True

            If countHistorico = 0 Then
                MessageBox.Show(
                    If(soloAjustes, "La sesion seleccionada no tiene insumos con anomalias.",
                                    "La sesion seleccionada no tiene insumos registrados."),
                    "Reporte", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show("Error cargando el detalle de la sesion: " & ex.Message, "Reporte", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Tries invariant culture first, so "1,234.5" reads as 1234.5, then the current culture. Null,
    ''' DBNull or text that fails both parses yields 0.
    ''' </summary>
    Private Shared Function ToDec(valor As Object) As Decimal
        If valor Is Nothing OrElse IsDBNull(valor) Then Return 0
        Dim d As Decimal
        If Decimal.TryParse(Convert.ToString(valor, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, d) Then Return d
        Decimal.TryParse(valor.ToString(), NumberStyles.Number, CultureInfo.CurrentCulture, d)
        Return d
    End Function

    ''' <summary>
    ''' With invariant culture, "14:05:09" becomes "02:05 PM" and "7:30" becomes "07:30 AM". Text in
    ''' any other form, such as a full timestamp, is returned unchanged.
    ''' </summary>
    Private Shared Function FormatearHora12(hora24 As String) As String
        ' Convierte "HH:mm:ss" o "HH:mm" en "hh:mm tt" (12h con AM/PM).
        ' Si la cadena no parsea, la devuelve tal cual (no falla).
        If String.IsNullOrWhiteSpace(hora24) Then Return ""
        Dim t As DateTime
        If DateTime.TryParseExact(hora24.Trim(),
                                  New String() {"HH:mm:ss", "HH:mm", "H:mm:ss", "H:mm"},
                                  System.Globalization.CultureInfo.InvariantCulture,
                                  System.Globalization.DateTimeStyles.None,
                                  t) Then
            Return t.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return hora24
    End Function

    ''' <summary>
    ''' Finds the longest prefix that fits the width, then pulls the cut back to a word boundary
    ''' when one lies in the second half. For "Harina de trigo especial" with 14 characters fitting,
    ''' the space at index 9 is at least 7, so it returns 10.
    ''' </summary>
    Private Shared Function BuscarCorteAncho(g As System.Drawing.Graphics, f As System.Drawing.Font,
                                             texto As String, ancho As Single) As Integer
        ' Busqueda binaria: mayor numero de caracteres que entra en 'ancho'.
        If String.IsNullOrEmpty(texto) Then Return 0
        Dim lo As Integer = 1
        Dim hi As Integer = texto.Length
        Dim mejor As Integer = 0
        While lo <= hi
            Dim mid As Integer = (lo + hi) \ 2
            If g.MeasureString(texto.Substring(0, mid), f).Width <= ancho Then
                mejor = mid
                lo = mid + 1
            Else
                hi = mid - 1
            End If
        End While
        ' When not even one character fits, one is still returned (or 0 for empty text), so a
        ' caller splitting the text always moves forward.
        If mejor = 0 Then Return Math.Min(1, texto.Length)

        ' Preferir cortar entre palabras: si el corte cae en medio de un token,
        ' retroceder hasta el ultimo espacio en la segunda mitad del texto cortable.
        Dim ultimoEspacio As Integer = texto.LastIndexOf(" "c, Math.Max(0, mejor - 1))
        ' The space must be at or past half the fitted length. Otherwise the cut stays at the full
        ' fit, so one long early word does not leave most of the line empty.
        If ultimoEspacio > 0 AndAlso ultimoEspacio >= mejor \ 2 Then
            Return ultimoEspacio + 1
        End If
        Return mejor
    End Function

    ''' <summary>
    ''' Returns the text whole if it fits. Otherwise it cuts to fit the width minus the "..." width
    ''' and appends "...". A width smaller than the ellipsis itself returns just "...".
    ''' </summary>
    Private Shared Function TruncarConElipsis(g As System.Drawing.Graphics, f As System.Drawing.Font,
                                              texto As String, ancho As Single) As String
        If String.IsNullOrEmpty(texto) Then Return ""
        If g.MeasureString(texto, f).Width <= ancho Then Return texto
        Dim elipsis As String = "..."
        Dim wElipsis As Single = g.MeasureString(elipsis, f).Width
        If ancho <= wElipsis Then Return elipsis
        Dim n As Integer = BuscarCorteAncho(g, f, texto, ancho - wElipsis)
        If n <= 0 Then Return elipsis
        Return texto.Substring(0, n).TrimEnd() & elipsis
    End Function

    ''' <summary>
    ''' Printing needs a loaded stored session: it prints ListaItems rows, not the daily summary
    ''' grid. The picker date only names the document and fills the header.
    ''' </summary>
    Private Sub BtnReporteImprimir_Click(sender As Object, e As EventArgs) Handles BtnReporteImprimir.Click
        Try
            If Not _modoHistorico OrElse ListaItems Is Nothing OrElse ListaItems.Rows.Count = 0 Then
                MessageBox.Show("Cargue primero una sesion con Completo o Ajustes para imprimirla.",
                                "Imprimir", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' The compact layout is chosen when the configured print limit is 21 or more. Below
            ' that, the full layout prints every row with system, count and difference.
            _printEsPos = (Variables_Generales.Limite_Impresion >= 21)
            Dim pd As New System.Drawing.Printing.PrintDocument()
            pd.DocumentName = "Reporte verificacion " & Dtp_FechaReporte.Value.ToString("yyyy-MM-dd")
            ' Resetting the row index at BeginPrint makes each print run, including the preview
            ' render and a later real print, start again from the first row.
            AddHandler pd.BeginPrint, Sub(s As Object, ev As System.Drawing.Printing.PrintEventArgs) _printRowIdx = 0
            AddHandler pd.PrintPage, AddressOf ImprimirReportePagina
            Using vista As New PrintPreviewDialog()
                vista.Document = pd
                ImprimirDesdeVista(vista, Variables_Generales.Impresora_Factura, "el reporte de verificacion")
                vista.WindowState = FormWindowState.Maximized
                vista.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al imprimir: " & ex.Message, "Imprimir", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Draws rows from _printRowIdx until the next row would pass the bottom margin. It then sets
    ''' HasMorePages and returns, leaving the index at the first unprinted row for the next page.
    ''' </summary>
    Private Sub ImprimirReportePagina(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        AjustarEscalaHoja(sender, e)
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim x As Integer = e.MarginBounds.Left
        Dim w As Integer = e.MarginBounds.Width
        Dim y As Single = e.MarginBounds.Top
        Dim bottom As Single = e.MarginBounds.Bottom
        Using f As New Font("Segoe UI", 12.0!, FontStyle.Bold)
            Using fRow As New Font("Segoe UI", 8.5!, FontStyle.Regular)
                Using fRowBold As New Font("Segoe UI", 8.5!, FontStyle.Regular)
                    ' The title and date header appear only when printing starts at row 0, which
                    ' is the first page of a run.
                    If _printRowIdx = 0 Then
                        g.DrawString("Reporte de Verificacion de Inventario", f, Brushes.Black, x, y)
                        y += 24
                        Dim fechaStr As String = "Fecha: " & Dtp_FechaReporte.Value.ToString("dd/MM/yyyy")
                        If _printEsPos Then fechaStr &= "    (Solo ajustes)"
                        g.DrawString(fechaStr, fRow, Brushes.Black, x, y)
                        y += 22
                    End If

                    While _printRowIdx < ListaItems.Rows.Count
                        Dim drow As DataGridViewRow = ListaItems.Rows(_printRowIdx)
                        Dim difText As String = If(drow.Cells("Diferencia").Value?.ToString(), "")
                        Dim difVal As Decimal = ToDec(difText)
                        ' The compact layout skips zero-difference rows. The index still advances
                        ' so the loop does not stall on them.
                        If _printEsPos AndAlso difVal = 0 Then
                            _printRowIdx += 1
                            Continue While
                        End If

                        Dim nombre As String = If(drow.Cells("Insumo").Value?.ToString(), "")
                        If _printEsPos Then
                            Dim difStr As String = "Dif: " & difText
                            Dim difWidth As Single = g.MeasureString(difStr, fRowBold).Width
                            Dim nombreW As Single = w - difWidth - 8
                            ' A name that fits beside the "Dif:" text takes one 15-unit line. A
                            ' longer name takes two lines (30 units): the first at full width, the
                            ' second shortened to leave room for the difference on the right.
                            If g.MeasureString(nombre, fRowBold).Width <= nombreW Then
                                If y + 15 > bottom Then e.HasMorePages = True : Return
                                g.DrawString(nombre, fRowBold, Brushes.Black, x, y)
                                g.DrawString(difStr, fRowBold, Brushes.Black, x + w - difWidth, y)
                                y += 15
                            Else
                                If y + 30 > bottom Then e.HasMorePages = True : Return
                                ' The first line is cut at a word boundary found by
                                ' BuscarCorteAncho. Whatever is left is truncated with an
                                ' ellipsis, so a name never takes more than two lines.
                                Dim corte As Integer = BuscarCorteAncho(g, fRowBold, nombre, w - 4)
                                Dim linea1 As String = nombre.Substring(0, corte).TrimEnd()
                                Dim resto As String = nombre.Substring(corte).TrimStart()
                                Dim linea2 As String = TruncarConElipsis(g, fRowBold, resto, w - difWidth - 8)
                                g.DrawString(linea1, fRowBold, Brushes.Black, x, y)
                                g.DrawString(linea2, fRowBold, Brushes.Black, x, y + 15)
                                g.DrawString(difStr, fRowBold, Brushes.Black, x + w - difWidth, y + 15)
                                y += 30
                            End If
                        Else
                            ' Each full-layout row takes 18 units: a 16-unit text box plus 2 units
                            ' of spacing.
                            If y + 18 > bottom Then e.HasMorePages = True : Return
                            Dim sist As String = If(drow.Cells("Cantidad_Sistema").Value?.ToString(), "")
                            Dim fis As String = If(drow.Cells("Cantidad_Fisica").Value?.ToString(), "")
                            Dim linea As String = nombre & "    Sist: " & sist & "    Fis: " & fis & "    Dif: " & difText
                            ' The full layout keeps each row to the lines that fit a box 16 units high (Mono
                            ' loses text clipped to a rectangle on the printed page).
                            g.DrawString(linea, fRowBold, Brushes.Black, New RectangleF(x, y, w, 16), New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.LineLimit))
                            y += 18
                        End If
                        _printRowIdx += 1
                    End While

                    ' The signature line follows the last row on the final page, and HasMorePages
                    ' False ends the document.
                    y += 14
                    g.DrawString("Firma: ______________________", fRowBold, Brushes.Black, x, y)
                    e.HasMorePages = False
                End Using
            End Using
        End Using
    End Sub

    ' =====================================================
    ' PESTAÑA REPORTES: acciones Descargar / Aplicar conteo
    ' =====================================================
    Private Sub BtnDescargar_Click(sender As Object, e As EventArgs) Handles BtnDescargar.Click
        ' CargarConteosPanel is an Async Sub and handles its own errors, so the click returns
        ' right away while the download runs.
        CargarConteosPanel()
    End Sub

    ' Descarga del Panel las sesiones de verificacion publicadas para el negocio,
    ' las agrupa por dia y consolida cada dia en una fila del grid de conteos.
    Private Async Sub CargarConteosPanel()
        ' Checks configuration, gets a token, fetches the published verification sessions, groups
        ' them by local day, and fills Grid_ConteosPanel with one consolidated row per day.
        ' Nothing is applied to the count until Aplicar conteo.
        Try
            Dim businessId As String = ""
            Try
                businessId = ConfigurationService.Instance.GetConfigValue("Business_Id", "")
            Catch
            End Try
            ' A missing Business_Id, or the value "default", stops the download before any network
            ' call.
            If String.IsNullOrEmpty(businessId) OrElse businessId = "default" Then
                MessageBox.Show("Business ID no configurado. No se puede descargar del Panel.",
                                "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim apiUrl As String = ""
            Try
                ' The production URL is preferred. The general API_Url is used only when that
                ' value is blank, and a lookup error counts as blank.
                apiUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            Catch
            End Try
            If String.IsNullOrWhiteSpace(apiUrl) Then
                Try
                    apiUrl = ConfigurationService.Instance.GetConfigValue("API_Url", "")
                Catch
                End Try
            End If
            If String.IsNullOrWhiteSpace(apiUrl) Then
                MessageBox.Show("La URL del API no esta configurada. No se puede descargar del Panel.",
                                "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' The button is disabled while the request runs so it cannot start a second download.
            ' The Finally block restores it on every exit from this inner block, including the
            ' early Returns.
            BtnDescargar.Enabled = False
            BtnDescargar.Text = "Consultando..."
            Try
                Dim token As String = Await ObtenerTokenPanelAsync(apiUrl)
                ' An empty token means both the machine and the legacy attempts failed. The user
                ' gets a generic message with a code, not the stored diagnostic.
                If String.IsNullOrEmpty(token) Then
                    MessageBox.Show("No se han podido realizar las verificaciones necesarias para descargar los conteos del Panel." & vbCrLf & vbCrLf &
                                    "Revisa que el negocio tenga licencia activa, que el nombre de empresa este configurado y que haya conexion a internet." & vbCrLf & vbCrLf &
                                    "Codigo interno: E-AUTH-01",
                                    "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                Dim json As String = ""
                Using http As New System.Net.Http.HttpClient()
                    http.Timeout = TimeSpan.FromSeconds(20)
                    http.DefaultRequestHeaders.Add("Authorization", String.Format("Bearer {0}", token))
                    ' One request asks for at most 100 items, so sessions beyond that first page
                    ' are not fetched.
                    Dim url As String = String.Format("{0}/api/sync/verificacion_inventario?businessId={1}&pageSize=100", apiUrl.TrimEnd("/"c), businessId)
                    Dim resp As System.Net.Http.HttpResponseMessage = Await http.GetAsync(url)
                    If Not resp.IsSuccessStatusCode Then
                        MessageBox.Show(String.Format("El Panel respondio HTTP {0} al consultar las verificaciones.", CInt(resp.StatusCode)),
                                        "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    json = Await resp.Content.ReadAsStringAsync()
                End Using

                If String.IsNullOrWhiteSpace(json) Then
                    MessageBox.Show("El Panel no devolvio datos. Revise conexion e inicio de sesion.",
                                    "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                ' Cada sesion: dia (yyyy-MM-dd), fecha local, usuario y JSON crudo.
                Dim sesiones As New List(Of (Dia As String, Fecha As DateTime, Usuario As String, RawJson As String))
                Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(json)
                    ' GetProperty throws when "data" or "items" is missing. The outer Catch then
                    ' reports the error, and the Finally still restores the button.
                    Dim dataEl As System.Text.Json.JsonElement = doc.RootElement.GetProperty("data")
                    Dim itemsEl As System.Text.Json.JsonElement = dataEl.GetProperty("items")
                    For Each itemEl In itemsEl.EnumerateArray()
                        Dim sesionEl As System.Text.Json.JsonElement = itemEl.GetProperty("data")
                        Dim tmp As New System.Text.Json.JsonElement()
                        Dim fechaTxt As String = If(sesionEl.TryGetProperty("fecha", tmp), tmp.GetString(), "")
                        Dim usuario As String = If(sesionEl.TryGetProperty("usuario", tmp), tmp.GetString(), "?")
                        Dim fechaParsed As DateTime
                        Dim fechaLocal As DateTime = DateTime.MinValue
                        Dim dia As String = fechaTxt
                        ' Timestamps are read with their offset and converted to local time before
                        ' taking the day, so the grouping follows the local calendar. An
                        ' unparseable fecha becomes its own day key, with Fecha set to MinValue.
                        If DateTime.TryParse(fechaTxt, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, fechaParsed) Then
                            fechaLocal = fechaParsed.ToLocalTime()
                            dia = fechaLocal.ToString("yyyy-MM-dd")
                        End If
                        sesiones.Add((dia, fechaLocal, usuario, sesionEl.GetRawText()))
                    Next
                End Using

                ConfigurarColumnasConteosPanel()
                Grid_ConteosPanel.Rows.Clear()
                ' Day keys in yyyy-MM-dd form sort chronologically as strings, so descending order
                ' puts the newest day first.
                For Each grupoDia In sesiones.GroupBy(Function(s) s.Dia).OrderByDescending(Function(g) g.Key)
                    Dim sesionesDia = grupoDia.Select(Function(s) (s.Fecha, s.Usuario, s.RawJson)).ToList()
                    Dim resumen = ConsolidarSesionesDia(grupoDia.Key, sesionesDia)
                    Grid_ConteosPanel.Rows.Add(grupoDia.Key, resumen.Sesiones.ToString(), resumen.UsuariosTxt, resumen.InsumosContados.ToString(), resumen.RawJson)
                Next
                Try
                    AplicarEstiloDgvSecundario(Grid_ConteosPanel)
                Catch
                End Try
                ForzarSeleccionCanon(Grid_ConteosPanel)
                ' The first tab of tabDetalle is selected after the grid is filled.
                If tabDetalle IsNot Nothing AndAlso tabDetalle.TabPages.Count > 0 Then
                    tabDetalle.SelectedIndex = 0
                End If
                ' With no sessions, the grid is left empty and an informational message explains
                ' why.
                If sesiones.Count = 0 Then
                    MessageBox.Show("No hay sesiones de verificacion en el Panel para este negocio.",
                                    "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Finally
                BtnDescargar.Enabled = True
                BtnDescargar.Text = "Descargar"
            End Try
        Catch ex As Exception
            MessageBox.Show("Error descargando del Panel: " & ex.Message, "Descargar conteos", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Obtiene el token del Panel: primero por autenticacion de maquina (licencia)
    ' y, si falla, por el login legacy. Deja el diagnostico en _lastAuthDiag.
    Private Async Function ObtenerTokenPanelAsync(apiBaseUrl As String) As Task(Of String)
        ' The machine token is tried first. The legacy login runs only when it fails, and when
        ' both fail, the two reasons are combined in _lastAuthDiag.
        _lastAuthDiag = ""
        Dim tokenMaquina As String = Await IntentarMachineAuthAsync(apiBaseUrl)
        If Not String.IsNullOrEmpty(tokenMaquina) Then Return tokenMaquina
        Dim diagMaquina As String = _lastAuthDiag
        Dim tokenLegacy As String = Await IntentarLoginLegacyAsync(apiBaseUrl)
        If Not String.IsNullOrEmpty(tokenLegacy) Then Return tokenLegacy
        _lastAuthDiag = String.Format("[machine auth] {0}  ||  [login legacy] {1}", diagMaquina, _lastAuthDiag)
        Return ""
    End Function

    ''' <summary>
    ''' Posts the company name and the machine fingerprint as JSON and returns the "token" property.
    ''' A blank fingerprint or blank company returns "" without any request.
    ''' </summary>
    Private Async Function IntentarMachineAuthAsync(apiBaseUrl As String) As Task(Of String)
        Try
            Dim fingerprint As String = ""
            Try
                fingerprint = LicenseVerificationService.Instance.MachineFingerprint()
            Catch ex As Exception
                _lastAuthDiag = String.Format("error calculando fingerprint: {0}", ex.Message)
                Return ""
            End Try
            Dim empresa As String = If(Variables_Generales.Nombre_Empresa, "")
            If String.IsNullOrWhiteSpace(fingerprint) Then
                _lastAuthDiag = "fingerprint vacio"
                Return ""
            End If
            If String.IsNullOrWhiteSpace(empresa) Then
                _lastAuthDiag = "Nombre_Empresa vacio"
                Return ""
            End If
            Dim url As String = String.Format("{0}/api/v1/license/auth-token", apiBaseUrl.TrimEnd("/"c))
            Using http As New System.Net.Http.HttpClient()
                http.Timeout = TimeSpan.FromSeconds(15)
                Dim body As String = System.Text.Json.JsonSerializer.Serialize(New Dictionary(Of String, String) From {
                    {"empresa", empresa},
                    {"fingerprint", fingerprint}
                })
                Dim content As New System.Net.Http.StringContent(body, System.Text.Encoding.UTF8, "application/json")
                Dim resp As System.Net.Http.HttpResponseMessage = Await http.PostAsync(url, content)
                Dim respBody As String = ""
                Try
                    respBody = Await resp.Content.ReadAsStringAsync()
                Catch
                    respBody = "(sin body)"
                End Try
                If Not resp.IsSuccessStatusCode Then
                    ' Failure bodies are shortened for the diagnostic: a 400-character body keeps
                    ' its first 150 characters plus "...".
                    Dim resumen As String = If(respBody.Length > 150, respBody.Substring(0, 150) & "...", respBody)
                    _lastAuthDiag = String.Format("HTTP {0} resp={1}", CInt(resp.StatusCode), resumen)
                    Return ""
                End If
                Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(respBody)
                    Dim tokenEl As New System.Text.Json.JsonElement()
                    ' A success response without a "token" property falls through and is recorded
                    ' as "HTTP 200 sin campo token".
                    If doc.RootElement.TryGetProperty("token", tokenEl) Then
                        Return tokenEl.GetString()
                    End If
                End Using
                _lastAuthDiag = "HTTP 200 sin campo token"
            End Using
        Catch ex As Exception
            _lastAuthDiag = String.Format("excepcion: {0}", ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Posts an email, the password from application settings, and a business key derived from the
    ''' company name. It returns the "token" property of the response, or "" with a diagnostic.
    ''' </summary>
    Private Async Function IntentarLoginLegacyAsync(apiBaseUrl As String) As Task(Of String)
        Try
            Dim usuario As String = If(Variables_Generales.Usuario, "")
            Dim empresa As String = If(Variables_Generales.Nombre_Empresa, "")
            If String.IsNullOrWhiteSpace(usuario) Then
                _lastAuthDiag = "Usuario vacio"
                Return ""
            End If
            ' A user name without "@" becomes an address: spaces become dots, the text is
            ' lower-cased and a fixed local domain is appended, so "Caja Uno" becomes "caja.uno"
            ' plus that domain.
            Dim email As String = usuario.Trim()
            If Not email.Contains("@") Then
                email = email.Replace(" ", ".").ToLower() & "@callavia.local"
            End If
            ' The business key is the company name lower-cased, with spaces replaced by
            ' underscores: "Mi Tienda" becomes "mi_tienda".
            Dim negocioId As String = empresa.Replace(" ", "_").ToLower()
            Dim url As String = String.Format("{0}/api/auth/login", apiBaseUrl.TrimEnd("/"c))
            Using http As New System.Net.Http.HttpClient()
                http.Timeout = TimeSpan.FromSeconds(20)
                Dim body As String = System.Text.Json.JsonSerializer.Serialize(New Dictionary(Of String, String) From {
                    {"email", email},
                    {"password", My.Settings.API_Clave_Login_Legacy},
                    {"negocioId", negocioId}
                })
                Dim content As New System.Net.Http.StringContent(body, System.Text.Encoding.UTF8, "application/json")
                Dim resp As System.Net.Http.HttpResponseMessage = Await http.PostAsync(url, content)
                Dim respBody As String = ""
                Try
                    respBody = Await resp.Content.ReadAsStringAsync()
                Catch
                    respBody = "(sin body)"
                End Try
                If Not resp.IsSuccessStatusCode Then
                    Dim resumen As String = If(respBody.Length > 150, respBody.Substring(0, 150) & "...", respBody)
                    _lastAuthDiag = String.Format("HTTP {0} resp={1}", CInt(resp.StatusCode), resumen)
                    Return ""
                End If
                Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(respBody)
                    Dim tokenEl As New System.Text.Json.JsonElement()
                    If doc.RootElement.TryGetProperty("token", tokenEl) Then
                        Return tokenEl.GetString()
                    End If
                End Using
                _lastAuthDiag = "HTTP 200 sin campo token"
            End Using
        Catch ex As Exception
            _lastAuthDiag = String.Format("excepcion: {0}", ex.Message)
        End Try
        Return ""
    End Function

    ' Consolida las sesiones publicadas de un mismo dia (varios colaboradores
    ' contando por separado). Regla: por insumo gana el conteo de la sesion mas
    ' reciente. Cada conflicto (un insumo contado en mas de una sesion) queda
    ' documentado y luego se muestra al aplicar el conteo, para revision humana.
    Private Shared Function ConsolidarSesionesDia(fechaDia As String,
                                                  sesionesDia As List(Of (Fecha As DateTime, Usuario As String, RawJson As String))) _
            As (RawJson As String, Sesiones As Integer, UsuariosTxt As String, InsumosContados As Integer)

        ' Sorting oldest first makes later sessions overwrite earlier ones in the dictionary. The
        ' caller's list is sorted in place, and sessions with unparsed dates (MinValue) come
        ' first.
        sesionesDia.Sort(Function(a, b) a.Fecha.CompareTo(b.Fecha))

        ' Insumo names are matched case-insensitively after trimming, so "Azucar " and "azucar"
        ' are one item.
        Dim mejorPorInsumo As New Dictionary(Of String, (Contado As Decimal, Fecha As DateTime, Usuario As String, OwnerId As Integer))(StringComparer.OrdinalIgnoreCase)
        Dim conflictos As New List(Of String)
        Dim usuariosAcumulados As New List(Of String)

        Dim ownerId As Integer = 0
        For Each s In sesionesDia
            ' User names are collected once each, in session order, for the Colaboradores column.
            If Not String.IsNullOrWhiteSpace(s.Usuario) AndAlso Not usuariosAcumulados.Contains(s.Usuario) Then usuariosAcumulados.Add(s.Usuario)
            Try
                Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(s.RawJson)
                    Dim itemsArr As New System.Text.Json.JsonElement()
                    If doc.RootElement.TryGetProperty("items", itemsArr) AndAlso itemsArr.ValueKind = System.Text.Json.JsonValueKind.Array Then
                        For Each itEl In itemsArr.EnumerateArray()
                            Dim tmp As New System.Text.Json.JsonElement()
                            Dim insumo As String = If(itEl.TryGetProperty("insumo", tmp), If(tmp.GetString(), ""), "")
                            If String.IsNullOrWhiteSpace(insumo) Then Continue For
                            insumo = insumo.Trim()

                            Dim contado As Decimal = 0
                            Dim tieneValor As Boolean = False
                            ' contado may be a JSON number or a numeric string in invariant form.
                            ' Anything else, or a missing property, skips the item rather than
                            ' counting it as 0.
                            If itEl.TryGetProperty("contado", tmp) Then
                                If tmp.ValueKind = System.Text.Json.JsonValueKind.Number Then
                                    contado = tmp.GetDecimal()
                                    tieneValor = True
                                ElseIf tmp.ValueKind = System.Text.Json.JsonValueKind.String Then
                                    tieneValor = Decimal.TryParse(tmp.GetString(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, contado)
                                End If
                            End If
                            If Not tieneValor Then Continue For

                            Dim actual As (Contado As Decimal, Fecha As DateTime, Usuario As String, OwnerId As Integer) = Nothing
                            Dim yaExiste As Boolean = mejorPorInsumo.TryGetValue(insumo, actual)
                            ' Conflicto: el insumo ya habia sido contado en otra sesion del dia (Cord. 5).
                            If yaExiste AndAlso actual.OwnerId <> ownerId Then
                                conflictos.Add($"{insumo}: gana {s.Usuario} {s.Fecha.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)} ({contado.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture)}) sobre {actual.Usuario} {actual.Fecha.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)} ({actual.Contado.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture)})")
                            End If
                            ' La sesion mas reciente gana.
                            mejorPorInsumo(insumo) = (contado, s.Fecha, s.Usuario, ownerId)
                        Next
                    End If
                End Using
            Catch
            End Try
            ' ownerId increments for every session, including ones whose JSON failed to parse, so
            ' each session keeps a distinct owner number.
            ownerId += 1
        Next

        Dim itemsJson As New List(Of Dictionary(Of String, Object))
        For Each kv In mejorPorInsumo
            itemsJson.Add(New Dictionary(Of String, Object) From {{"insumo", kv.Key}, {"contado", kv.Value.Contado}})
        Next
        ' The consolidated JSON holds fecha, sesiones, usuarios, items (insumo and contado pairs)
        ' and conflictos. AplicarSesionPanel reads its items and conflictos.
        Dim raw As String = System.Text.Json.JsonSerializer.Serialize(New Dictionary(Of String, Object) From {
            {"fecha", fechaDia},
            {"sesiones", sesionesDia.Count},
            {"usuarios", usuariosAcumulados},
            {"items", itemsJson},
            {"conflictos", conflictos}
        })
        ' InsumosContados cuenta las lineas (productos) COMBINADAS en la consolidacion
        ' final del dia: si varios colaboradores cuentan el mismo producto, cuenta UNA.
        Return (raw, sesionesDia.Count, String.Join(", ", usuariosAcumulados), mejorPorInsumo.Count)
    End Function

    ' Aplica el conteo del dia seleccionado a la verificacion actual SIN guardar
    ' nada: llena el grid para que el Director revise y confirme con "Confirmar".
    Private Sub BtnAplicarConteo_Click(sender As Object, e As EventArgs) Handles BtnAplicarConteo.Click
        ' Needs a selected day row with non-empty RawJson, then hands the JSON to
        ' AplicarSesionPanel.
        Try
            If Grid_ConteosPanel Is Nothing OrElse Grid_ConteosPanel.CurrentRow Is Nothing OrElse Grid_ConteosPanel.CurrentRow.Index < 0 Then
                MessageBox.Show("Seleccione un dia de conteo de la lista para aplicarlo.",
                                "Aplicar conteo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim rawJson As String = ""
            If Grid_ConteosPanel.Columns.Contains("RawJson") Then
                rawJson = If(Grid_ConteosPanel.CurrentRow.Cells("RawJson").Value?.ToString(), "")
            End If
            If String.IsNullOrWhiteSpace(rawJson) Then
                MessageBox.Show("El dia seleccionado no tiene datos de conteo.",
                                "Aplicar conteo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            AplicarSesionPanel(rawJson)
        Catch ex As Exception
            MessageBox.Show("Error aplicando el conteo: " & ex.Message, "Aplicar conteo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Lleva el conteo consolidado del dia a la verificacion en curso, para los
    ' insumos que el panel reporto; el resto del inventario queda intacto.
    ' No guarda nada: el Director revisa el grid y confirma con "Confirmar".
    Private Sub AplicarSesionPanel(rawJson As String)
        ' Replaces the current count with a day's consolidated Panel counts, matching items by
        ' name rather than by ID. It then shows the result in the grid without writing anything to
        ' the database.
        Dim sql As String
        If DataService.DatabaseType = "SQLite" Then
            sql = "SELECT ID, Insumo, Inventario AS Cantidad_Sistema FROM Insumos"
        Else
            sql = "SELECT ID, Insumo, Inventario AS Cantidad_Sistema FROM Insumos WHERE Inventario_Directo = False"
        End If
        Dim dt As DataTable = DataService.ExecuteQuery(sql)
        ' The name map is case-insensitive and uses trimmed names. If two insumos share a name,
        ' the later row in the query result wins, and all counts for that name go to its ID.
        Dim invMap As New Dictionary(Of String, Tuple(Of Integer, Decimal))(StringComparer.OrdinalIgnoreCase)
        If dt IsNot Nothing Then
            For Each r As DataRow In dt.Rows
                Dim nom As String = If(r("Insumo")?.ToString(), "").Trim()
                If nom = "" Then Continue For
                Dim idIns As Integer = Convert.ToInt32(r("ID"))
                Dim invRaw = r("Cantidad_Sistema")
                Dim inv As Decimal = If(invRaw Is Nothing OrElse IsDBNull(invRaw), 0, Convert.ToDecimal(invRaw))
                invMap(nom) = Tuple.Create(idIns, inv)
            Next
        End If

        Dim aplicados As Integer = 0
        Dim ignorados As Integer = 0
        Dim avisoConflictos As String = ""

        Using doc As System.Text.Json.JsonDocument = System.Text.Json.JsonDocument.Parse(rawJson)
            Dim itemsArr As New System.Text.Json.JsonElement()
            ' JSON without an items array stops here, before the count in progress is cleared.
            If Not doc.RootElement.TryGetProperty("items", itemsArr) OrElse itemsArr.ValueKind <> System.Text.Json.JsonValueKind.Array Then
                MessageBox.Show("El conteo seleccionado no contiene items.", "Aplicar conteo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' An existing count is replaced only after the user agrees. Declining leaves
            ' _estadoVerif untouched.
            If _estadoVerif.Count > 0 Then
                If MessageBox.Show("Hay un conteo en curso con " & _estadoVerif.Count.ToString() & " insumo(s). Aplicar este conteo del panel lo reemplaza." & vbCrLf & vbCrLf & "¿Continuar?",
                                   "Aplicar conteo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return
                End If
                _estadoVerif.Clear()
            End If

            ' Conflictos resueltos en la consolidacion del dia (Cord. 5): se muestran
            ' para revision humana; en cada insumo gana el conteo mas reciente.
            Dim conflictsEl As New System.Text.Json.JsonElement()
            If doc.RootElement.TryGetProperty("conflictos", conflictsEl) AndAlso conflictsEl.ValueKind = System.Text.Json.JsonValueKind.Array Then
                Dim conflictos As New List(Of String)
                For Each c In conflictsEl.EnumerateArray()
                    If c.ValueKind = System.Text.Json.JsonValueKind.String Then conflictos.Add(c.GetString())
                Next
                If conflictos.Count > 0 Then
                    Dim extraC As String = ""
                    Dim muestraC As List(Of String) = conflictos
                    ' At most eight conflicts are listed. With 11, the message shows eight
                    ' followed by "... y 3 mas."
                    If conflictos.Count > 8 Then
                        muestraC = conflictos.GetRange(0, 8)
                        extraC = vbCrLf & "  ... y " & (conflictos.Count - 8).ToString() & " mas."
                    End If
                    avisoConflictos = vbCrLf & vbCrLf & "Conflictos resueltos (el conteo mas reciente gana):" & vbCrLf & "  " & String.Join(vbCrLf & "  ", muestraC) & extraC
                End If
            End If

            For Each el In itemsArr.EnumerateArray()
                Dim tmp As New System.Text.Json.JsonElement()
                Dim insumo As String = If(el.TryGetProperty("insumo", tmp), tmp.GetString(), "")
                If String.IsNullOrWhiteSpace(insumo) Then ignorados += 1 : Continue For

                Dim contado As Decimal = 0
                Dim tieneValor As Boolean = False
                If el.TryGetProperty("contado", tmp) Then
                    If tmp.ValueKind = System.Text.Json.JsonValueKind.Number Then
                        contado = tmp.GetDecimal()
                        tieneValor = True
                    ElseIf tmp.ValueKind = System.Text.Json.JsonValueKind.String Then
                        tieneValor = Decimal.TryParse(tmp.GetString(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, contado)
                    End If
                End If

                Dim dataInv As Tuple(Of Integer, Decimal) = Nothing
                ' Items with a blank name, no usable value, or a name not found in Insumos are
                ' counted as ignored in the summary.
                If Not tieneValor OrElse Not invMap.TryGetValue(insumo.Trim(), dataInv) Then
                    ignorados += 1
                    Continue For
                End If

                Dim diff As Decimal = contado - dataInv.Item2
                Dim cat As String = ""
                If diff > 0 Then cat = "Sobrante"
                If diff < 0 Then cat = "Merma"

                ' Entries are keyed by the matched insumo ID and use the same invariant "0.##"
                ' text as listener downloads. A count of 12 against 15 stores a difference of "-3"
                ' with Merma.
                _estadoVerif(dataInv.Item1) = New VerifEstado With {
                    .NombreInsumo = insumo.Trim(),
                    .Sistema = dataInv.Item2,
                    .Fisica = contado.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture),
                    .Diferencia = diff.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture),
                    .Categoria = cat
                }
                aplicados += 1
            Next
        End Using

        ' Solo llenar el grid; NO se guarda aqui. El Director revisa lo
        ' aplicado y presiona "Confirmar" (igual que en flujo normal).
        LoadPage(1)

        ' The summary counts applied and ignored items and appends the conflict list, if any.
        MessageBox.Show("Conteo aplicado a la verificacion: " & aplicados.ToString() & " insumos." & vbCrLf &
                        "Ignorados (sin valor o no encontrados): " & ignorados.ToString() & "." & vbCrLf & vbCrLf &
                        "Revise la columna Verificacion y presione Confirmar para guardar el ajuste." & avisoConflictos, "Aplicar conteo", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ' ============================================================
    ' Configuracion - Verificacion V1.5
    ' ============================================================

    Private WithEvents BtnGuardarTipoConteo As Button
    Private WithEvents BtnGuardarAsignacionesV12 As Button
    ''' <summary>
    ''' Count type in effect, loaded locally at startup and then replaced by the Panel's copy when a
    ''' business is configured.
    ''' </summary>
    Private _configV12 As New VerificacionConfigCanonica
    ''' <summary>
    ''' Groups bound to both group combo columns of the assignment grid. RefrescarGridUsuariosV12
    ''' checks group IDs against this list.
    ''' </summary>
    Private _gruposV12 As New List(Of GrupoCategoria)
    ''' <summary>
    ''' Users bound to the Usuario combo. BtnGuardarAsignacionesV12_Click also reads this list to
    ''' find assignments removed from the grid.
    ''' </summary>
    Private _usuariosV12 As New List(Of UsuarioColaborador)

    ''' <summary>
    ''' Builds the Configuracion tab: a count-type row, a caption, the editable assignment grid, and
    ''' a bottom save button. The grid's columns exist before AplicarConfigV12EnUI binds their data
    ''' sources.
    ''' </summary>
    Private Sub ConstruirTabConfiguracionV12()
        Dim tabConfig As New TabPage("Configuracion")
        tabConfig.BackColor = Color.White
        tabConfig.Padding = New Padding(8)

        Dim tl As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3, .BackColor = Color.White
        }
        ' Fixed 64 and 32 pixel rows hold the count-type controls and the caption, and the
        ' assignment grid takes the rest of the height.
        tl.RowStyles.Add(New RowStyle(SizeType.Absolute, 64))
        tl.RowStyles.Add(New RowStyle(SizeType.Absolute, 32))
        tl.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' --- Panel superior con label, combo y boton alineados horizontalmente ---
        Dim pnlTipoConteo As New FlowLayoutPanel With {
            .Dock = DockStyle.Fill, .BackColor = Color.White,
            .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False,
            .Padding = New Padding(4, 12, 0, 0)
        }
        Dim lblTipoConteo As New Label With {
            .Text = "Tipo de conteo:", .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold),
            .AutoSize = True, .Margin = New Padding(0, 9, 12, 0),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        _cmbTipoConteoV12 = New ComboBox With {
            .Font = New Font("Segoe UI", 10.0!), .Width = 340,
            .Margin = New Padding(0, 5, 14, 0), .IntegralHeight = False
        }
        ' The combo index doubles as the stored tipo_conteo value and the TipoConteoCanonico
        ' value, so these three items must stay in order 0, 1, 2.
        _cmbTipoConteoV12.Items.AddRange({"Total (todos los insumos)", "Parcial alfabetico", "Parcial aleatorio"})
        _cmbTipoConteoV12.SelectedIndex = 0
        Try
            AplicarEstiloComboLegible(_cmbTipoConteoV12)
        Catch
        End Try
        BtnGuardarTipoConteo = New Button With {
            .Text = "Guardar tipo", .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(18, 6, 18, 6), .MinimumSize = New Size(140, 36),
            .Margin = New Padding(0, 3, 0, 0),
            .TextAlign = ContentAlignment.MiddleCenter,
            .FlatStyle = FlatStyle.Flat, .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        Try
            NxButtonHelper.ApplyTheme(BtnGuardarTipoConteo, NxButtonHelper.NxButtonType.Primary)
        Catch
        End Try
        pnlTipoConteo.Controls.Add(lblTipoConteo)
        pnlTipoConteo.Controls.Add(_cmbTipoConteoV12)
        pnlTipoConteo.Controls.Add(BtnGuardarTipoConteo)
        tl.Controls.Add(pnlTipoConteo, 0, 0)

        Dim lblAsignacion As New Label With {
            .Text = "Asignacion de grupos a colaboradores (titular + reemplazo opcional):",
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
            .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft,
            .ForeColor = Color.FromArgb(80, 80, 80)
        }
        tl.Controls.Add(lblAsignacion, 0, 1)

        ' --- Grid de asignaciones (3 columnas: Usuario, Grupo titular, Grupo reemplazo) ---
        _gridAsignacionesV12 = New DataGridView With {
            .Dock = DockStyle.Fill, .AllowUserToAddRows = True,
            .AllowUserToDeleteRows = True, .AllowUserToResizeRows = False,
            .RowHeadersVisible = False, .MultiSelect = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .AutoGenerateColumns = False, .BackgroundColor = Color.White,
            .EnableHeadersVisualStyles = False, .Font = New Font("Segoe UI", 9.5!)
        }
        _gridAsignacionesV12.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        _gridAsignacionesV12.RowTemplate.Height = 34
        ' Columns are added before styling and before AplicarConfigV12EnUI sets the combo data
        ' sources.
        ConfigurarColumnasAsignacionesV12(_gridAsignacionesV12)
        Try
            Dim pi = GetType(System.Windows.Forms.DataGridView).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If pi IsNot Nothing Then pi.SetValue(_gridAsignacionesV12, True, Nothing)
        Catch
        End Try
        Try
            AplicarEstiloDgvSecundario(_gridAsignacionesV12)
        Catch
        End Try
        ' The formatting handler sets selection colors on every cell as it is formatted. The
        ' DataError handler keeps bad combo values from stopping the grid.
        AddHandler _gridAsignacionesV12.CellFormatting, AddressOf OnAsignacionesCellFormatting
        ' Manejador global de DataError: previene crash por combos con Value fuera
        ' del rango del DataSource (Cord. 4). Marca el error y permite que el
        ' usuario siga operando; el log queda en Logs\verificacion_v15.log.
        AddHandler _gridAsignacionesV12.DataError, AddressOf OnAsignacionesDataError
        tl.Controls.Add(_gridAsignacionesV12, 0, 2)

        ' --- Botonera inferior con el boton primary ---
        Dim pnlBtnAsig As New Panel With {.Dock = DockStyle.Bottom, .Height = 78, .BackColor = Color.White}
        BtnGuardarAsignacionesV12 = New Button With {
            .Text = "Guardar asignaciones",
            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(22, 0, 22, 0), .MinimumSize = New Size(220, 52),
            .Location = New Point(4, 12),
            .FlatStyle = FlatStyle.Flat, .Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        }
        Try
            NxButtonHelper.ApplyTheme(BtnGuardarAsignacionesV12, NxButtonHelper.NxButtonType.Primary)
        Catch
        End Try
        pnlBtnAsig.Controls.Add(BtnGuardarAsignacionesV12)

        tabConfig.Controls.Add(tl)
        tabConfig.Controls.Add(pnlBtnAsig)
        tabDetalle.TabPages.Add(tabConfig)
    End Sub

    ''' <summary>
    ''' Each combo shows Nombre and stores Id. Cell values must match the Id type of the bound list:
    ''' text for users, Integer for groups. Both the load and the save code rely on this.
    ''' </summary>
    Private Sub ConfigurarColumnasAsignacionesV12(dgv As DataGridView)
        dgv.Columns.Clear()

        Dim colUsuario = New DataGridViewComboBoxColumn With {
            .Name = "Usuario", .HeaderText = "Usuario", .FillWeight = 33,
            .FlatStyle = FlatStyle.Flat,
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
            .SortMode = DataGridViewColumnSortMode.NotSortable,
            .DisplayMember = "Nombre", .ValueMember = "Id"
        }
        dgv.Columns.Add(colUsuario)

        Dim colGrupoTitular = New DataGridViewComboBoxColumn With {
            .Name = "GrupoTitular", .HeaderText = "Grupo titular", .FillWeight = 33,
            .FlatStyle = FlatStyle.Flat,
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
            .SortMode = DataGridViewColumnSortMode.NotSortable,
            .DisplayMember = "Nombre", .ValueMember = "Id"
        }
        dgv.Columns.Add(colGrupoTitular)

        Dim colGrupoReemplazo = New DataGridViewComboBoxColumn With {
            .Name = "GrupoReemplazo", .HeaderText = "Grupo reemplazo (opcional)", .FillWeight = 34,
            .FlatStyle = FlatStyle.Flat,
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
            .SortMode = DataGridViewColumnSortMode.NotSortable,
            .DisplayMember = "Nombre", .ValueMember = "Id"
        }
        dgv.Columns.Add(colGrupoReemplazo)
    End Sub

    ''' <summary>
    ''' Reads groups, users and count type from the local database, then pushes them into the tab.
    ''' Each reader swallows its own errors and returns an empty or default result.
    ''' </summary>
    Private Sub CargarConfigV12Local()
        ' Equivalente a CargarConfigV12Async pero lee de SQLite local en vez
        ' de pedir al Panel.
        Try
            _gruposV12 = LeerGruposLocalV12()
            _usuariosV12 = LeerUsuariosLocalV12()
            _configV12 = LeerConfigLocalV12()
            AplicarConfigV12EnUI()
        Catch ex As Exception
        End Try
    End Sub

    Private Function LeerGruposLocalV12() As List(Of GrupoCategoria)
        Dim out As New List(Of GrupoCategoria)
        Try
            ' Only categories with rol 'grupo' that are active are used, and a NULL activo counts
            ' as active.
            Dim dt = DataService.ExecuteQuery("SELECT id, nombre FROM categorias WHERE rol = 'grupo' AND COALESCE(activo,1)=1 ORDER BY nombre")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    out.Add(New GrupoCategoria With {
                        .Id = Convert.ToInt32(r("id")), .Nombre = If(r("nombre")?.ToString(), "")
                    })
                Next
            End If
        Catch ex As Exception
        End Try
        Return out
    End Function

    Private Function LeerUsuariosLocalV12() As List(Of UsuarioColaborador)
        Dim out As New List(Of UsuarioColaborador)
        Try
            ' Asegurar columnas nuevas si todavia no existen (microfix dual =
            ' db_microfixes_schema aplicara esto en microfixes; aqui lo
            ' replicamos para uso local hasta sync con el server).
            EnsureUsuarioConteoColsV12()
            Dim dt As DataTable = Nothing
            Try
                ' If the query with group columns fails, users are read without them, and every
                ' user then loads with no assigned groups.
                dt = DataService.ExecuteQuery("SELECT id, nombre, grupo_conteo_id, grupo_conteo_reemplazo_id FROM usuarios ORDER BY nombre")
            Catch
                ' Fallback: leer sin grupos
                dt = DataService.ExecuteQuery("SELECT id, nombre FROM usuarios ORDER BY nombre")
            End Try
            If dt IsNot Nothing Then
                ' The presence of each group column is checked separately, so a schema with only
                ' the titular column still loads it.
                Dim hasGrupoCols As Boolean = dt.Columns.Contains("grupo_conteo_id")
                Dim hasReemplazoCol As Boolean = dt.Columns.Contains("grupo_conteo_reemplazo_id")
                For Each r As DataRow In dt.Rows
                    Dim gid As Integer? = Nothing
                    Dim rid As Integer? = Nothing
                    If hasGrupoCols Then gid = ToIntNullableV12(r("grupo_conteo_id"))
                    If hasReemplazoCol Then rid = ToIntNullableV12(r("grupo_conteo_reemplazo_id"))
                    ' User IDs are stored as text. Numeric text marks local users and other text
                    ' marks Panel users, a distinction the save handler relies on.
                    out.Add(New UsuarioColaborador With {
                        .Id = Convert.ToInt32(r("id")).ToString(),
                        .Nombre = If(r("nombre")?.ToString(), ""),
                        .GrupoConteoId = gid,
                        .GrupoConteoReemplazoId = rid
                    })
                Next
            End If
        Catch ex As Exception
        End Try
        Return out
    End Function

    ' Asegura que las columnas grupo_conteo_id y grupo_conteo_reemplazo_id
    ' existan en `usuarios` (mientras db_microfixes_schema no haya impactado
    ' a los clientes). Tambien agrega columnas del bloque V1.2 de colaboradores
    ' por si la app corre aislada (dev o instalacion fresca sin MicrofixesRunner).
    Private Sub EnsureUsuarioConteoColsV12()
        ' Runs on every local user read. ALTER TABLE fails when a column already exists, and each
        ' statement has its own Try, so existing columns are skipped and the missing ones are
        ' still added.
        Dim cols As String() = {
            "grupo_conteo_id", "grupo_conteo_reemplazo_id"
        }
        For Each c As String In cols
            Try
                DataService.ExecuteNonQuery(String.Format("ALTER TABLE usuarios ADD COLUMN {0} INTEGER", c))
            Catch
            End Try
        Next
        ' Bloque V1.2 (campos colaborador extendido) por si no los aplico MicrofixesRunner
        Dim colsColab As String() = {"documento", "pin_hash", "cargo", "telefono", "nombre_completo", "colaborador_uuid"}
        For Each c As String In colsColab
            Try
                DataService.ExecuteNonQuery(String.Format("ALTER TABLE usuarios ADD COLUMN {0} TEXT", c))
            Catch
            End Try
        Next
    End Sub

    ' Manejador global de DataError del grid de asignaciones. Cord. 4 (blindaje):
    ' captura combos con Value fuera del rango del DataSource, falta de claves,
    ' tipos mismatch y otros errores de celda. Marca "cancel" en el evento para
    ' que el grid NO propague el error al usuario ni al thread UI; loguea al
    ' archivo verificacion_v15.log en <Ruta>\Logs\ para diagnostico.
    Private Sub OnAsignacionesDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        ' Logs the column, row, raw value and context of any cell error in the assignment grid.
        Try
            Dim columnName As String = ""
            Dim valorActual As String = ""
            Dim gridView = TryCast(sender, DataGridView)
            If gridView IsNot Nothing AndAlso e.ColumnIndex >= 0 AndAlso e.ColumnIndex < gridView.Columns.Count Then
                columnName = gridView.Columns(e.ColumnIndex).Name
                If e.RowIndex >= 0 AndAlso e.RowIndex < gridView.Rows.Count Then
                    Dim raw = gridView.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                    valorActual = If(raw IsNot Nothing, raw.ToString(), "(null)")
                End If
            End If
            LogErrorV15("GridAsignaciones.DataError", $"col={columnName} fila={e.RowIndex} valor={valorActual} contexto={e.Context} ex={If(e.Exception IsNot Nothing, e.Exception.Message, "")}")
        Catch
            ' Silencio total: no queremos crash dentro del handler.
        Finally
            ' Set in Finally so they apply even if logging throws: the grid neither raises the
            ' exception nor shows its default error dialog, and the edit is cancelled.
            e.ThrowException = False
            e.Cancel = True
        End Try
    End Sub

    ' Log de errores del modulo Verificacion V1.5 a archivo dedicado.
    ' Path: <Ruta_instalacion>\Logs\verificacion_v15.log
    Private Shared Sub LogErrorV15(accion As String, mensaje As String)
        Try
            ' Uses the configured install path, without trailing slashes, or the application base
            ' directory when that path is empty. The Logs folder is created on demand.
            Dim basePath As String = If(Not String.IsNullOrEmpty(Variables_Generales.Ruta),
                                        Variables_Generales.Ruta.TrimEnd("\"c, "/"c),
                                        AppDomain.CurrentDomain.BaseDirectory)
            Dim logsDir As String = IO.Path.Combine(basePath, "Logs")
            If Not IO.Directory.Exists(logsDir) Then IO.Directory.CreateDirectory(logsDir)
            Dim logFile As String = IO.Path.Combine(logsDir, "verificacion_v15.log")
            Dim linea As String = String.Format("[{0:yyyy-MM-dd HH:mm:ss.fff}] [ERROR] [FrmVerificacionInventarioV15] {1} | {2}{3}",
                                                DateTime.Now, accion, mensaje, Environment.NewLine)
            IO.File.AppendAllText(logFile, linea)
        Catch
        End Try
    End Sub

    ' Forzar en cada celda del grid el color SELECCION CANON al setear
    ' CellStyle.SelectionBackColor explicitamente: un CellStyle a nivel celda
    ' tiene prioridad sobre RowsDefaultCellStyle, asi las filas con combos
    ' vacios tambien se pintan al seleccionarse.
    Private Sub OnAsignacionesCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        ' Runs for every formatted cell and reads the theme color each time, so a theme change
        ' shows up on the next repaint without rebinding.
        Try
            Dim t As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim accent As Color = CallaviaStyleManager.Instance.ObtenerColor(t, TypeDefinitions.CallaviaElementType.Boton)
            e.CellStyle.SelectionBackColor = Color.FromArgb(255, accent.R, accent.G, accent.B)
            e.CellStyle.SelectionForeColor = Color.White
        Catch
        End Try
    End Sub

    Private Function LeerConfigLocalV12() As VerificacionConfigCanonica
        Dim cfg As New VerificacionConfigCanonica
        Try
            Dim v = DataService.ExecuteScalar("SELECT tipo_conteo FROM verificacion_config WHERE id = 1")
            Dim i As Integer
            ' Only values 0 to 2 are accepted. Anything else, NULL or a read error keeps the
            ' default of a new VerificacionConfigCanonica.
            If v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Integer.TryParse(v.ToString, i) AndAlso i >= 0 AndAlso i <= 2 Then
                cfg.TipoConteo = CType(i, TipoConteoCanonico)
            End If
        Catch ex As Exception
        End Try
        Return cfg
    End Function

    ' Helper: convierte un valor DB (puede ser DBNull/Long/Int32/String) a Integer?
    Private Shared Function ToIntNullableV12(v As Object) As Integer?
        ' Reads through the value's text: 3L or "3" give 3, while "3.0", "" or DBNull give
        ' Nothing.
        If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
        Dim r As Integer
        If Integer.TryParse(v.ToString(), r) Then Return r
        Return Nothing
    End Function

    ''' <summary>
    ''' Selects the stored count type and rebinds the three combo columns, then reloads the rows. It
    ''' runs after local loading and again after the Panel data arrives.
    ''' </summary>
    Private Sub AplicarConfigV12EnUI()
        If _cmbTipoConteoV12 IsNot Nothing Then
            Dim i = CInt(_configV12.TipoConteo)
            If i >= 0 AndAlso i < _cmbTipoConteoV12.Items.Count Then _cmbTipoConteoV12.SelectedIndex = i
        End If
        If _gridAsignacionesV12 IsNot Nothing Then
            ' Configurar DataSource de las columnas combo (idempotente).
            Dim colUsuario As DataGridViewComboBoxColumn = TryCast(_gridAsignacionesV12.Columns("Usuario"), DataGridViewComboBoxColumn)
            If colUsuario IsNot Nothing Then
                ' Clearing the DataSource and binding a fresh copy of the list makes each combo
                ' column pick up the current users or groups, even when the list object is the
                ' same as before.
                colUsuario.DataSource = Nothing
                colUsuario.DataSource = _usuariosV12.ToList()
            End If
            Dim colGT As DataGridViewComboBoxColumn = TryCast(_gridAsignacionesV12.Columns("GrupoTitular"), DataGridViewComboBoxColumn)
            Dim colGR As DataGridViewComboBoxColumn = TryCast(_gridAsignacionesV12.Columns("GrupoReemplazo"), DataGridViewComboBoxColumn)
            If colGT IsNot Nothing Then
                colGT.DataSource = Nothing
                colGT.DataSource = _gruposV12.ToList()
            End If
            If colGR IsNot Nothing Then
                colGR.DataSource = Nothing
                colGR.DataSource = _gruposV12.ToList()
            End If
            ' Rows are loaded after the data sources are set, so each cell value can be matched
            ' against its combo's items.
            RefrescarGridUsuariosV12()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid with one row per user who has a titular group. Users without a group get
    ''' no row and are added by hand through the new-row line.
    ''' </summary>
    Private Sub RefrescarGridUsuariosV12()
        If _gridAsignacionesV12 Is Nothing Then Return
        _gridAsignacionesV12.Rows.Clear()
        ' Cargar cada usuario con sus grupos. Los valores de celda deben
        ' coincidir con ValueMember="Id" de cada combo.
        Dim gruposIdsValidos As New HashSet(Of Integer)(_gruposV12.Select(Function(g) g.Id))
        ' Conjunto de Ids de usuarios validos, para omitir filas "fantasma"
        ' cuando el grupo_conteo_id del usuario apunta a un grupo ausente (Cord. 4).
        Dim usuariosIdsValidos As New HashSet(Of String)(
            _usuariosV12.Where(Function(x) x.Id IsNot Nothing).Select(Function(x) x.Id))
        For Each u In _usuariosV12
            If u.GrupoConteoId IsNot Nothing AndAlso u.Id IsNot Nothing AndAlso usuariosIdsValidos.Contains(u.Id) Then
                ' A titular group missing from the group list would fail to match any combo item,
                ' so that user's row is skipped and logged instead.
                If Not gruposIdsValidos.Contains(u.GrupoConteoId.Value) Then
                    LogErrorV15("RefrescarGridUsuariosV12",
                                $"usuario id={u.Id} '{u.Nombre}' tiene grupo_conteo_id={u.GrupoConteoId.Value} ausente en categorias rol=grupo -> fila omitida")
                    Continue For
                End If
                Dim idx = _gridAsignacionesV12.Rows.Add()
                Dim row = _gridAsignacionesV12.Rows(idx)
                row.Cells("Usuario").Value = u.Id
                row.Cells("GrupoTitular").Value = u.GrupoConteoId.Value
                ' A substitute group is set only when it exists in the group list. Otherwise the
                ' cell stays empty.
                If u.GrupoConteoReemplazoId.HasValue AndAlso gruposIdsValidos.Contains(u.GrupoConteoReemplazoId.Value) Then
                    row.Cells("GrupoReemplazo").Value = u.GrupoConteoReemplazoId.Value
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves the selected count type locally and starts the Panel update without awaiting it, so
    ''' the success message does not wait for or reflect the Panel call.
    ''' </summary>
    Private Sub BtnGuardarTipoConteo_Click(sender As Object, e As EventArgs) Handles BtnGuardarTipoConteo.Click
        Try
            ' A missing selection (-1) is saved as 0, the first count type.
            Dim idx As Integer = Math.Max(0, _cmbTipoConteoV12.SelectedIndex)
            Dim tipo As TipoConteoCanonico = CType(idx, TipoConteoCanonico)
            ' INSERT OR IGNORE creates row 1 when absent and the UPDATE then sets it, so the pair
            ' works whether or not the row exists.
            DataService.ExecuteNonQuery($"INSERT OR IGNORE INTO verificacion_config (id, tipo_conteo) VALUES (1, {idx})")
            DataService.ExecuteNonQuery($"UPDATE verificacion_config SET tipo_conteo = {idx} WHERE id = 1")
            _configV12.TipoConteo = tipo
            ' Tambien en el Panel (sin negocio configurado el cliente no envia nada).
            Dim envioPanel As Task(Of Boolean) = VerificacionConfigV12ApiClient.Instance.PatchVerificacionConfigAsync(BusinessIdActualV12(), tipo)
            MessageBox.Show($"Tipo de conteo actualizado: {tipo}.", "Configuracion verificacion v1.2",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show($"Error guardando tipo de conteo: {ex.Message}", "Configuracion verificacion v1.2",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Requires SQLite. Saves each grid row's groups, then clears the groups of users who had a
    ''' titular group before but no longer have a row. The count shown includes both local updates
    ''' and Panel requests.
    ''' </summary>
    Private Sub BtnGuardarAsignacionesV12_Click(sender As Object, e As EventArgs) Handles BtnGuardarAsignacionesV12.Click
        ' Construye un Dictionary desde el grid: lo que esta en el grid queda
        ' en BD; los usuarios con grupo que ya NO estan en el grid (fila
        ' eliminada) se ponen a NULL.
        Try
            If DataService.DatabaseType <> "SQLite" Then
                MessageBox.Show("La asignacion de grupos requiere base local SQLite.",
                                "No disponible", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim actualizadas As Integer = 0
            ' 1) Guardar filas del grid.
            Dim aEnGrid As New Dictionary(Of String, Tuple(Of Integer?, Integer?))
            For Each row As DataGridViewRow In _gridAsignacionesV12.Rows
                If row.IsNewRow Then Continue For
                If row.Cells("Usuario").Value Is Nothing Then Continue For
                ' The Usuario cell holds the text ID from the combo's ValueMember, and the group
                ' cells hold Integer IDs, which the casts below expect.
                Dim hid As String = CType(row.Cells("Usuario").Value, String)
                If String.IsNullOrWhiteSpace(hid) Then Continue For
                Dim gT As Integer? = Nothing
                If row.Cells("GrupoTitular").Value IsNot Nothing Then gT = CType(row.Cells("GrupoTitular").Value, Integer)
                Dim gR As Integer? = Nothing
                If row.Cells("GrupoReemplazo").Value IsNot Nothing Then gR = CType(row.Cells("GrupoReemplazo").Value, Integer)
                ' If two rows name the same user, the later row wins, because the dictionary is
                ' keyed by user ID.
                aEnGrid(hid) = Tuple.Create(gT, gR)
            Next
            For Each kv In aEnGrid
                Dim uid As Integer
                ' Numeric IDs are updated in the local usuarios table. Other IDs are sent to the
                ' Panel client, whose task is not awaited.
                If Integer.TryParse(kv.Key, uid) Then
                    ' Persistir como NULL si la columna esta vacia, sino como valor.
                    Dim gTStr = If(kv.Value.Item1.HasValue, kv.Value.Item1.Value.ToString(), "NULL")
                    Dim gRStr = If(kv.Value.Item2.HasValue, kv.Value.Item2.Value.ToString(), "NULL")
                    DataService.ExecuteNonQuery($"UPDATE usuarios SET grupo_conteo_id = {gTStr}, grupo_conteo_reemplazo_id = {gRStr} WHERE id = {uid}")
                    actualizadas += 1
                Else
                    ' Colaborador del Panel (uid de CargarConfigV12Async): se guarda alla.
                    Dim envioPanel As Task(Of Boolean) = VerificacionConfigV12ApiClient.Instance.PatchUsuarioGrupoConteoAsync(kv.Key, kv.Value.Item1, kv.Value.Item2)
                    actualizadas += 1
                End If
            Next
            ' 2) Limpiar BD de usuarios que YA NO estan en el grid (fila eliminada).
            ' Buscamos en _usuariosV12 (la fuente pre-save) y los que no aparecen
            ' en aEnGrid y tenian un grupo_conteo_id NO nulo, los seteamos a NULL.
            For Each u In _usuariosV12
                ' Compares against the user list loaded before editing. A user who had a titular
                ' group and whose row was deleted gets both groups set to NULL, locally or through
                ' the Panel.
                If u.GrupoConteoId IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(u.Id) AndAlso
                   Not aEnGrid.ContainsKey(u.Id) Then
                    Dim uid As Integer
                    If Integer.TryParse(u.Id, uid) Then
                        DataService.ExecuteNonQuery($"UPDATE usuarios SET grupo_conteo_id = NULL, grupo_conteo_reemplazo_id = NULL WHERE id = {uid}")
                        actualizadas += 1
                    Else
                        Dim envioPanel As Task(Of Boolean) = VerificacionConfigV12ApiClient.Instance.PatchUsuarioGrupoConteoAsync(u.Id, Nothing, Nothing)
                        actualizadas += 1
                    End If
                End If
            Next
            ' After saving, only the user list is re-read. The grid keeps its current rows rather
            ' than being rebuilt.
            MessageBox.Show($"Asignaciones guardadas: {actualizadas} usuario(s) modificado(s).",
                            "Configuracion verificacion v1.2",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Refrescar estado interno desde BD para mantener _usuariosV12 sincronizada
            _usuariosV12 = LeerUsuariosLocalV12()
        Catch ex As Exception
            MessageBox.Show($"Error guardando asignaciones: {ex.Message}", "Configuracion verificacion v1.2",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the configuration lookup throws, which callers treat as no business
    ''' configured.
    ''' </summary>
    Private Function BusinessIdActualV12() As String
        Try
            Return ConfigurationService.Instance.GetConfigValue("Business_Id", "")
        Catch
            Return ""
        End Try
    End Function

    ' Carga la configuracion V1.2 desde el Panel en segundo plano.
    Private Async Sub CargarConfigV12EnBackground()
        ' Async Sub wrapper that swallows any failure of the Panel load, so the locally loaded
        ' configuration simply stays in place.
        Try
            Await CargarConfigV12Async()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The three Panel lists are fetched one after another and replace the fields before the UI is
    ''' refreshed. The InvokeRequired check covers a continuation that resumes off the UI thread.
    ''' </summary>
    Private Async Function CargarConfigV12Async() As Task
        Dim businessId As String = BusinessIdActualV12()
        Dim api As VerificacionConfigV12ApiClient = VerificacionConfigV12ApiClient.Instance
        _gruposV12 = Await api.ListarGruposCategoriaAsync(businessId)
        _usuariosV12 = Await api.ListarUsuariosColaboradoresAsync(businessId)
        _configV12 = Await api.GetVerificacionConfigAsync(businessId)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(AddressOf AplicarConfigV12EnUI))
        Else
            AplicarConfigV12EnUI()
        End If
    End Function

    ' =====================================================
    ' Estado en memoria por insumo_id durante la sesion de verificacion.
    ' Vive solo en RAM; se vacia al confirmar.
    ' =====================================================
    Private NotInheritable Class VerifEstado
        ''' <summary>
        ''' Keeping the name and snapshot inside the entry lets Confirmar, the history writer and
        ''' the incomplete-scope dialog work from _estadoVerif alone, without rereading Insumos.
        ''' </summary>
        Public Property NombreInsumo As String
        ' Fotografia del inventario (sistema) capturada al cargar el estado.
        ' Es el referente del confirm.
        Public Property Sistema As Decimal
        ' Cantidad fisica reportada (texto del grid).
        Public Property Fisica As String
        ' Diferencia calculada al guardar la fila (texto del grid).
        Public Property Diferencia As String
        ' Categoria de verificacion seleccionada (Sobrante / Merma / Danado).
        Public Property Categoria As String
    End Class

    ' Estado de la verificacion en curso: insumo_id -> estado. Solo memoria.
    Private ReadOnly _estadoVerif As New Dictionary(Of Integer, VerifEstado)

End Class
