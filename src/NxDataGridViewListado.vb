' Subclasses DataGridView so that every listing grid starts with the same read-only,
' single-row-selection look: the constructor runs ConfigurarDefaults, which fixes row and header
' heights, fonts, colors and behavior flags. It also hooks DataBindingComplete so that each new
' bind leaves no row highlighted. The ConfigurarColumna* methods style one column at a time by
' name, so callers use them after the columns exist, usually after setting DataSource.
' LimpiarSeleccionInicial does the same deselection on demand and also clears the current cell.
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' DataGridView estilizado para listados con datos de negocio.
''' Configuración centralizada de DataGridView para tablas.
''' Aplica el estilo consistente del sistema CALLAVIA a todos los listados.
''' </summary>
Public Class NxDataGridViewListado
    Inherits DataGridView

    ''' <summary>
    ''' Defaults are applied during construction, so any property a caller or the designer sets
    ''' after New overrides them.
    ''' </summary>
    Public Sub New()
        ConfigurarDefaults()
    End Sub

    Private Sub ConfigurarDefaults()
        ' ====== FILAS ======
        RowTemplate.Height = 40
        ' The DisableResizing mode keeps the header at exactly 36 pixels; with AutoSize the grid
        ' would compute the header height itself and ignore this value.
        ColumnHeadersHeight = 36
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        ' ====== FUENTES ======
        ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10.0F, FontStyle.Bold)
        DefaultCellStyle.Font = New Font("Segoe UI", 9.5F)
        ' ====== WordWrap fijo (evita que las filas se hagan más altas al renderizar textos largos) ======
        ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
        DefaultCellStyle.WrapMode = DataGridViewTriState.False

        ' ====== PROPIEDADES COMPORTAMIENTO ======
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeRows = False
        RowHeadersVisible = False
        SelectionMode = DataGridViewSelectionMode.FullRowSelect
        MultiSelect = False
        ' Me is required because ReadOnly is also a Visual Basic keyword.
        Me.ReadOnly = True
        ' None keeps the widths assigned by the ConfigurarColumna* methods; a fill or auto-size
        ' mode would recompute column widths and override them.
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' ====== VISUAL ======
        BackgroundColor = Color.White
        GridColor = Color.FromArgb(220, 220, 220)
        BorderStyle = BorderStyle.FixedSingle
        ' Header BackColor and ForeColor only take effect when header visual styles are off;
        ' otherwise the system theme draws the headers.
        EnableHeadersVisualStyles = False

        ' ====== CABECERA ======
        ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(44, 62, 80)
        ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        ' Matching the selection color to the normal header color keeps a header from changing
        ' color when its column is selected.
        ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.FromArgb(44, 62, 80)

        ' ====== FILAS ALTERNATIVAS ======
        AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(248, 249, 250)
        ' ====== EVENTO ======
        AddHandler DataBindingComplete, AddressOf OnDataBindingCompleteInternal
    End Sub

    ''' <summary>
    ''' Runs after every bind, including rebinding, so a freshly loaded list never shows the first
    ''' row preselected; any exception is swallowed so a failed deselect cannot break loading.
    ''' </summary>
    Private Sub OnDataBindingCompleteInternal(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs)
        Try
            ClearSelection()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Configura una columna de fecha con formato yyyy-MM-dd.
    ''' </summary>
    Public Sub ConfigurarColumnaFecha(ByVal columnName As String, Optional ByVal width As Integer = 100)
        ' Unknown column names are ignored silently. A call made before the columns exist
        ' therefore does nothing.
        If Columns.Contains(columnName) Then
            Dim col = Columns(columnName)
            col.Width = width
            ' The format applies only to values that are dates; a column bound to strings displays
            ' them unchanged.
            col.DefaultCellStyle.Format = "yyyy-MM-dd"
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            col.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        End If
    End Sub

    ''' <summary>
    ''' Configura una columna monetaria.
    ''' </summary>
    Public Sub ConfigurarColumnaMonto(ByVal columnName As String, Optional ByVal width As Integer = 100,
                                       Optional ByVal decimales As Integer = 0)
        If Columns.Contains(columnName) Then
            Dim col = Columns(columnName)
            col.Width = width
            ' For example, decimales = 2 yields "N2", so 1234.5 shows as 1,234.50 with the current
            ' culture's separators. A value of 0 yields "N0", which rounds to a whole number.
            col.DefaultCellStyle.Format = If(decimales = 0, "N0", $"N{decimales}")
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            col.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        End If
    End Sub

    ''' <summary>
    ''' Configura una columna de texto.
    ''' </summary>
    Public Sub ConfigurarColumnaTexto(ByVal columnName As String, Optional ByVal width As Integer = 150,
                                       Optional ByVal alineacion As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft)
        If Columns.Contains(columnName) Then
            Dim col = Columns(columnName)
            col.Width = width
            col.DefaultCellStyle.Alignment = alineacion
            col.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        End If
    End Sub

    ''' <summary>
    ''' Configura una columna numérica/cantidad.
    ''' </summary>
    Public Sub ConfigurarColumnaCantidad(ByVal columnName As String, Optional ByVal width As Integer = 80,
                                          Optional ByVal decimales As Integer = 0)
        If Columns.Contains(columnName) Then
            Dim col = Columns(columnName)
            col.Width = width
            ' Uses the same format rule as ConfigurarColumnaMonto; only the default width differs.
            col.DefaultCellStyle.Format = If(decimales = 0, "N0", $"N{decimales}")
            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            col.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        End If
    End Sub

    ''' <summary>
    ''' Deselecciona todas las filas y limpia la celda actual.
    ''' </summary>
    Public Sub LimpiarSeleccionInicial()
        Try
            ClearSelection()
            ' Setting CurrentCell to Nothing removes the focus rectangle that ClearSelection
            ' leaves. The row-count guard skips this on an empty grid.
            If Rows.Count > 0 Then CurrentCell = Nothing
        Catch
        End Try
    End Sub

End Class
