Public Module FormularioDataGridView
    ''' <summary>
    ''' Configura un DataGridView aplicando formato estándar de ordenamiento y colores
    ''' </summary>
    ''' <param name="grid">DataGridView a configurar</param>
    ''' <param name="columnaOrdenamiento">Columna para ordenar (generalmente ID)</param>
    ''' <remarks>Sustituye el uso de la función "ConfigurarDataGridView" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarDataGridView(ByVal grid As DataGridView, ByVal columnaOrdenamiento As String)
        grid.DefaultCellStyle.SelectionBackColor = Color_Form
        grid.ClearSelection()

        If Not String.IsNullOrEmpty(columnaOrdenamiento) Then
            grid.Sort(grid.Columns(columnaOrdenamiento), System.ComponentModel.ListSortDirection.Descending)
        End If

        grid.AutoResizeColumns()
    End Sub
    ''' <summary>
    ''' Aplica formato de moneda a columnas específicas de un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView que contiene las columnas</param>
    ''' <param name="columnas">Nombres de las columnas a formatear</param>
    ''' <remarks>Sustituye el uso de la función "AplicarFormatoMoneda" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub AplicarFormatoMoneda_dgv(ByVal grid As DataGridView, ByVal ParamArray columnas As String())
        For Each columna As String In columnas
            If grid.Columns.Contains(columna) Then
                grid.Columns(columna).DefaultCellStyle.Format = "c0"
            End If
        Next
    End Sub
    ''' <summary>
    ''' Aplica formato de hora a columnas específicas de un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView que contiene las columnas</param>
    ''' <param name="columnas">Nombres de las columnas a formatear</param>
    Public Sub AplicarFormatoHora_dgv(ByVal grid As DataGridView, ByVal ParamArray columnas As String())
        For Each columna As String In columnas
            If grid.Columns.Contains(columna) Then
                grid.Columns(columna).DefaultCellStyle.Format = "hh:mm tt"
            End If
        Next
    End Sub
    ''' <summary>
    ''' Aplica formato de fecha a columnas específicas de un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView que contiene las columnas</param>
    ''' <param name="columnas">Nombres de las columnas a formatear</param>
    Public Sub AplicarFormatoFecha_dgv(ByVal grid As DataGridView, ByVal ParamArray columnas As String())
        For Each columna As String In columnas
            If grid.Columns.Contains(columna) Then
                grid.Columns(columna).DefaultCellStyle.Format = "dd/MM/yyyy"
            End If
        Next
    End Sub
    ''' <summary>
    ''' Configura el ancho de las columnas de manera porcentual
    ''' </summary>
    ''' <param name="grid">DataGridView a configurar</param>
    ''' <param name="configuraciones">Pares de nombre de columna y porcentaje de ancho respecto al total</param>
    ''' <remarks>Sustituye el uso de la función "AnchoPorcentual_dgv" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarAnchosPorcentuales_dgv(ByVal grid As DataGridView, ByVal ParamArray configuraciones() As Object)
        Dim anchos As New Dictionary(Of String, Single)

        For i As Integer = 0 To configuraciones.Length - 1 Step 2
            If i + 1 < configuraciones.Length Then
                Dim nombreColumna As String = configuraciones(i).ToString()
                Dim porcentaje As Single = CSng(configuraciones(i + 1))
                anchos.Add(nombreColumna, porcentaje)
            End If
        Next

        Dim anchoTotal As Integer = grid.Width - 20

        For Each par As KeyValuePair(Of String, Single) In anchos
            If grid.Columns.Contains(par.Key) Then
                grid.Columns(par.Key).Width = CInt(anchoTotal * par.Value / 100.0F)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Configura la visibilidad de columnas en un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView a configurar</param>
    ''' <param name="columnasOcultas">Nombres de las columnas a ocultar</param>
    ''' <remarks>Sustituye el uso de la función "OcultarColumnas" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarVisibilidadColumnas_dgv(ByVal grid As DataGridView, ByVal ParamArray columnasOcultas As String())
        For Each columna As String In columnasOcultas
            If grid.Columns.Contains(columna) Then
                grid.Columns(columna).Visible = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Configura propiedades ReadOnly de columnas en un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView a configurar</param>
    ''' <param name="columnasReadOnly">Nombres de las columnas a establecer como solo lectura</param>
    ''' <remarks>Sustituye el uso de la función "ColumnasReadOnly_dgv" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarColumnasReadOnly_dgv(ByVal grid As DataGridView, ByVal ParamArray columnasReadOnly As String())
        For Each columna As String In columnasReadOnly
            If grid.Columns.Contains(columna) Then
                grid.Columns(columna).ReadOnly = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Configura los encabezados de columnas en un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView a configurar</param>
    ''' <param name="configuraciones">Pares de nombre de columna y texto de encabezado</param>
    Public Sub ConfigurarHeadersColumnas_dgv(ByVal grid As DataGridView, ByVal ParamArray configuraciones() As Object)
        For i As Integer = 0 To configuraciones.Length - 1 Step 2
            If i + 1 < configuraciones.Length Then
                Dim nombreColumna As String = configuraciones(i).ToString()
                Dim textoHeader As String = configuraciones(i + 1).ToString()

                If grid.Columns.Contains(nombreColumna) Then
                    grid.Columns(nombreColumna).HeaderText = textoHeader
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Configura la alineación de texto en columnas de un DataGridView
    ''' </summary>
    ''' <param name="grid">DataGridView a configurar</param>
    ''' <param name="columnasCentradas">Nombres de las columnas a centrar</param>
    Public Sub ConfigurarAlineacionColumnas_dgv(ByVal grid As DataGridView, ByVal ParamArray columnasCentradas As String())
        For Each columna As String In columnasCentradas
            If grid.Columns.Contains(columna) Then
                grid.Columns(columna).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
        Next
    End Sub
End Module
