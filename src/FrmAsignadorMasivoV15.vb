Option Compare Text

Imports System.Data.SQLite

''' <summary>
''' Inventario · Asignación masiva: asigna insumos (con su cantidad por unidad) a varios
''' productos a la vez en la tabla recetas, la que RecipeService descuenta al vender.
''' Una asignación que ya existe toma la nueva cantidad.
''' </summary>
Public Class FrmAsignadorMasivoV15

    ''' <summary>
    ''' Light grey form background; ClrNavy is shared by the title, the button and the status text.
    ''' </summary>
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(240, 242, 245)
    Private Shared ReadOnly ClrNavy As Color = Color.FromArgb(44, 62, 80)

    ''' <summary>
    ''' BuildLayout creates the grids, button and labels in code, so it must run after
    ''' InitializeComponent and before the Load event fills the grids.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        BackColor = ClrFondo
        Me.Text = "Asignación Masiva"
        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        SuspendLayout()
        LblTitulo = New Label() With {
            .Text = "Inventario · Asignación masiva de insumos", .Dock = DockStyle.Top, .Height = 48,
            .Font = New Font("Segoe UI", 15, FontStyle.Bold), .ForeColor = ClrNavy,
            .Padding = New Padding(16, 12, 0, 0)}

        ' Only the insumo grid gets the editable Cantidad column, typed Double so the grid parses
        ' what is typed as a number; products only need the Sel mark.
        GridInsumos = CrearGrid("GridInsumos", "Insumo")
        GridInsumos.Columns.Add(New DataGridViewTextBoxColumn() With {
            .Name = "Cantidad", .HeaderText = "Cantidad por producto", .ValueType = GetType(Double)})
        GridProductos = CrearGrid("GridProductos", "Producto")

        BtnAsignar = New Button() With {
            .Name = "BtnAsignar", .Text = "Asignar a los productos marcados", .AutoSize = True,
            .FlatStyle = FlatStyle.Flat, .BackColor = ClrNavy, .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 10, FontStyle.Bold), .Padding = New Padding(8, 4, 8, 4)}
        BtnAsignar.FlatAppearance.BorderSize = 0
        LblEstado = New Label() With {
            .Name = "LblEstado", .AutoSize = True, .Font = New Font("Segoe UI", 10),
            .ForeColor = ClrNavy, .Margin = New Padding(12, 10, 0, 0)}

        Dim pie As New FlowLayoutPanel() With {.Dock = DockStyle.Fill}
        pie.Controls.Add(BtnAsignar)
        pie.Controls.Add(LblEstado)

        ' Two equal columns for the grids above a fixed 52-pixel footer row that spans both.
        Dim tabla As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 2, .Padding = New Padding(16, 0, 16, 8)}
        tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        tabla.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50.0!))
        tabla.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        tabla.RowStyles.Add(New RowStyle(SizeType.Absolute, 52.0!))
        tabla.Controls.Add(GridInsumos, 0, 0)
        tabla.Controls.Add(GridProductos, 1, 0)
        tabla.Controls.Add(pie, 0, 1)
        tabla.SetColumnSpan(pie, 2)

        ' The Fill panel is added before the Top label because WinForms docks controls from the
        ' back of the z-order; in this order the title takes the top 48 pixels and the table fills
        ' what remains.
        Controls.Add(tabla)
        Controls.Add(LblTitulo)
        ResumeLayout(False)
    End Sub

    ' Columnas: Id (oculta), Sel (marca) y el nombre
    Private Function CrearGrid(nombre As String, titulo As String) As DataGridView
        ' With AllowUserToAddRows off there is no empty new-row line, so the loops in
        ' BtnAsignar_Click only see loaded rows, each with an Id.
        Dim grid As New DataGridView() With {
            .Name = nombre, .Dock = DockStyle.Fill, .BackgroundColor = Color.White,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Id", .Visible = False})
        grid.Columns.Add(New DataGridViewCheckBoxColumn() With {.Name = "Sel", .HeaderText = "", .FillWeight = 15})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = titulo, .HeaderText = titulo, .ReadOnly = True})
        Return grid
    End Function

    ''' <summary>
    ''' DirectCast throws if the factory returns another service type; both callers call this inside
    ''' a Try, so the error reaches the user as a message.
    ''' </summary>
    Private Function ConnString() As String
        Return DirectCast(V15DataServiceFactory.GetService(), SQLiteV15DataService).ConnectionString
    End Function

    Private Sub FrmAsignadorMasivoV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Using conn As New SQLiteConnection(ConnString())
                conn.Open()
                ' COALESCE treats a NULL activo as active, so rows without that value still
                ' appear.
                Llenar(conn, GridInsumos, "SELECT id, nombre FROM insumos WHERE COALESCE(activo, 1) = 1 ORDER BY nombre")
                ' Como en FrmAsignados, los productos de inventario directo no llevan receta
                Llenar(conn, GridProductos, "SELECT id, nombre FROM productos WHERE COALESCE(activo, 1) = 1 AND COALESCE(inventario_directo, 0) = 0 ORDER BY nombre")
            End Using
        Catch ex As Exception
            MessageBox.Show("Error cargando insumos y productos: " & ex.Message, "Asignacion Masiva V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Values go in column order: Id, Sel unchecked, then the name; in the insumo grid Cantidad
    ''' stays empty until typed.
    ''' </summary>
    Private Sub Llenar(conn As SQLiteConnection, grid As DataGridView, sql As String)
        Using cmd As New SQLiteCommand(sql, conn)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    grid.Rows.Add(Convert.ToInt64(r("id")), False, r("nombre").ToString())
                End While
            End Using
        End Using
    End Sub

    Private Sub BtnAsignar_Click(sender As Object, e As EventArgs) Handles BtnAsignar.Click
        ' EndEdit commits the cell still in edit mode, so a checkbox just clicked or a quantity
        ' still being typed is counted.
        GridInsumos.EndEdit()
        GridProductos.EndEdit()

        Dim insumos As New List(Of Tuple(Of Long, Double))
        For Each fila As DataGridViewRow In GridInsumos.Rows
            Dim cantidad As Object = fila.Cells("Cantidad").Value
            ' An insumo counts only when marked and with a quantity above zero; a marked row with
            ' a blank or 0 quantity is dropped silently.
            If CBool(If(fila.Cells("Sel").Value, False)) AndAlso cantidad IsNot Nothing AndAlso Not IsDBNull(cantidad) AndAlso CDbl(cantidad) > 0 Then
                insumos.Add(Tuple.Create(CLng(fila.Cells("Id").Value), CDbl(cantidad)))
            End If
        Next
        Dim productos As New List(Of Long)
        For Each fila As DataGridViewRow In GridProductos.Rows
            If CBool(If(fila.Cells("Sel").Value, False)) Then productos.Add(CLng(fila.Cells("Id").Value))
        Next
        ' Nothing is written unless at least one insumo and one product qualify.
        If insumos.Count = 0 OrElse productos.Count = 0 Then
            MessageBox.Show("Marque al menos un insumo con su cantidad y un producto.", "Asignacion Masiva V1.5", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            Dim cs As String = ConnString()
            Using conn As New SQLiteConnection(cs)
                conn.Open()
                ' One transaction covers every product × insumo pair, so either all assignments
                ' are saved or none. Example: 3 products and 2 insumos give 6 pairs.
                Using tx = conn.BeginTransaction()
                    For Each productoId In productos
                        For Each insumo In insumos
                            ' The update runs first, and an insert follows only when it touched no
                            ' row. An existing assignment therefore takes the new cantidad and a
                            ' missing one is created. If a pair has several recetas rows, all of
                            ' them get the new cantidad.
                            Using upd As New SQLiteCommand("UPDATE recetas SET cantidad = @c WHERE producto_id = @p AND insumo_id = @i", conn, tx)
                                upd.Parameters.AddWithValue("@c", insumo.Item2)
                                upd.Parameters.AddWithValue("@p", productoId)
                                upd.Parameters.AddWithValue("@i", insumo.Item1)
                                If upd.ExecuteNonQuery() = 0 Then
                                    Using ins As New SQLiteCommand("INSERT INTO recetas (producto_id, insumo_id, cantidad) VALUES (@p, @i, @c)", conn, tx)
                                        ins.Parameters.AddWithValue("@p", productoId)
                                        ins.Parameters.AddWithValue("@i", insumo.Item1)
                                        ins.Parameters.AddWithValue("@c", insumo.Item2)
                                        ins.ExecuteNonQuery()
                                    End Using
                                End If
                            End Using
                        Next
                    Next
                    tx.Commit()
                End Using
            End Using

            ' El costo del producto sale de su receta
            Dim recetas As New RecipeService(cs)
            ' Costs are recalculated after the commit, outside the transaction, one product at a
            ' time; if this throws partway the assignments stay saved and only the error message
            ' shows.
            For Each productoId In productos
                recetas.UpdateProductCost(productoId)
            Next
            ' The counts are of the marked items, e.g. '2 insumo(s) asignado(s) a 3 producto(s).'
            LblEstado.Text = $"{insumos.Count} insumo(s) asignado(s) a {productos.Count} producto(s)."
        Catch ex As Exception
            MessageBox.Show("Error guardando la asignacion: " & ex.Message, "Asignacion Masiva V1.5", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
