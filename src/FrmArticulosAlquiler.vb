' A Windows Forms screen for maintaining rows of the Articulos_Alquiler table: a read-only grid on
' the left lists them, and a detail panel on the right edits one. Selecting a grid row copies its
' values into the editors and records its ID in _idSeleccionado. Guardar inserts when that ID is
' -1 and updates otherwise, and Eliminar deletes by it. After a successful save or delete, the
' grid is reloaded and BtnNuevo_Click puts the editors back into insert mode. Every database call
' is preceded by assigning the SQL text to Instruccion. Option Compare Text makes this file's
' string "=" tests case-insensitive, including the "Si" check on Activo.
Option Compare Text

Public Class FrmArticulosAlquiler

    ''' <summary>
    ''' ID of the row being edited, or -1 when the editors hold a new, unsaved article.
    ''' </summary>
    Private _idSeleccionado As Integer = -1

    ''' <summary>
    ''' Palette shared by every control built in BuildLayout and by the cyan panel border.
    ''' </summary>
    Private Shared ReadOnly ClrFondo     As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel     As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde     As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto     As Color = Color.White
    Private Shared ReadOnly ClrSubTexto  As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton     As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)

    ''' <summary>
    ''' BuildLayout must run first because CargarGrid assigns Grid.DataSource, and Grid is only
    ''' created in BuildLayout.
    ''' </summary>
    Public Sub New()
        BuildLayout()
        CargarGrid()
    End Sub

    Private Sub BuildLayout()
        Me.Text            = "Artículos de Alquiler"
        Me.ClientSize      = New Size(920, 600)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox     = False
        Me.MinimizeBox     = False
        Me.StartPosition   = FormStartPosition.CenterScreen
        Me.BackColor       = ClrFondo

        ' Outer margin used for both panels.
        Dim m As Integer = 16

        ' ── Panel grid ──────────────────────────────────────────────────────────
        Dim pnlGrid As New Panel()
        pnlGrid.Location  = New Point(m, m)
        pnlGrid.Size      = New Size(560, 568)
        pnlGrid.BackColor = ClrPanel
        Me.Controls.Add(pnlGrid)
        DibujarBordeCian(pnlGrid)

        pnlGrid.Controls.Add(New Label() With {
            .Text      = "Artículos de Alquiler",
            .Font      = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location  = New Point(16, 10),
            .Size      = New Size(520, 34),
            .TextAlign = ContentAlignment.MiddleLeft
        })

        ' The grid is read-only, selects full rows and allows one selection, so SelectedRows(0) is
        ' always the single row being edited.
        Grid = New DataGridView()
        Grid.Location                         = New Point(1, 48)
        Grid.Size                             = New Size(558, 518)
        Grid.ReadOnly                         = True
        Grid.SelectionMode                    = DataGridViewSelectionMode.FullRowSelect
        Grid.MultiSelect                      = False
        Grid.AllowUserToAddRows               = False
        Grid.AutoSizeColumnsMode              = DataGridViewAutoSizeColumnsMode.Fill
        Grid.BackgroundColor                  = Color.FromArgb(22, 22, 30)
        Grid.BorderStyle                      = BorderStyle.None
        Grid.GridColor                        = Color.FromArgb(50, 50, 70)
        Grid.ColumnHeadersDefaultCellStyle.Font      = New Font("Segoe UI", 9, FontStyle.Bold)
        Grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(35, 35, 50)
        Grid.ColumnHeadersDefaultCellStyle.ForeColor = ClrBorde
        Grid.DefaultCellStyle.BackColor              = Color.FromArgb(22, 22, 30)
        Grid.DefaultCellStyle.ForeColor              = ClrTexto
        Grid.DefaultCellStyle.SelectionBackColor     = Color.FromArgb(0, 120, 130)
        Grid.DefaultCellStyle.SelectionForeColor     = ClrTexto
        Grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(26, 26, 36)
        Grid.RowHeadersVisible                = False
        Grid.EnableHeadersVisualStyles        = False
        pnlGrid.Controls.Add(Grid)

        AddHandler Grid.SelectionChanged, AddressOf Grid_SelectionChanged

        ' ── Panel detalle ───────────────────────────────────────────────────────
        PnlDetalle = New Panel()
        ' The detail panel starts at x = 16 + 560 + 12 = 588 and ends at 588 + 316 = 904, which
        ' leaves the same 16-pixel margin inside the 920-wide client area.
        PnlDetalle.Location  = New Point(m + 560 + 12, m)
        PnlDetalle.Size      = New Size(316, 568)
        PnlDetalle.BackColor = ClrPanel
        Me.Controls.Add(PnlDetalle)
        DibujarBordeCian(PnlDetalle)

        Dim cx As Integer = 20
        Dim cw As Integer = 276
        ' sy is a running vertical cursor: each caption advances it by 22 and each input by 38.
        Dim sy As Integer = 16

        PnlDetalle.Controls.Add(New Label() With {
            .Text = "Detalle del artículo",
            .Location = New Point(cx, sy), .Size = New Size(cw, 34),
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .ForeColor = ClrTexto, .TextAlign = ContentAlignment.MiddleLeft
        })
        sy += 42

        AgregarLabel(PnlDetalle, "Código:", New Point(cx, sy), cw)
        sy += 22
        TxtCodigo = AgregarTextBox(PnlDetalle, New Point(cx, sy), New Size(cw, 28))
        sy += 38

        AgregarLabel(PnlDetalle, "Nombre:", New Point(cx, sy), cw)
        sy += 22
        TxtNombre = AgregarTextBox(PnlDetalle, New Point(cx, sy), New Size(cw, 28))
        sy += 38

        AgregarLabel(PnlDetalle, "Cantidad total:", New Point(cx, sy), cw)
        sy += 22
        ' Setting Value outside 0–9999 throws, so a stored quantity above this range would make
        ' the row-to-editor copy fail.
        NudTotal = CrearNumeric(PnlDetalle, New Point(cx, sy), New Size(120, 28), 0, 9999)
        sy += 38

        AgregarLabel(PnlDetalle, "Disponible:", New Point(cx, sy), cw)
        sy += 22
        NudDisponible = CrearNumeric(PnlDetalle, New Point(cx, sy), New Size(120, 28), 0, 9999)
        sy += 38

        AgregarLabel(PnlDetalle, "Costo alquiler $:", New Point(cx, sy), cw)
        sy += 22
        ' NumericUpDown keeps its default of zero decimal places here, so the cost editor shows
        ' whole amounts.
        NudCosto = CrearNumeric(PnlDetalle, New Point(cx, sy), New Size(150, 28), 0, 9999999)
        sy += 38

        AgregarLabel(PnlDetalle, "Período:", New Point(cx, sy), cw)
        sy += 22
        CmbPeriodo = New ComboBox()
        CmbPeriodo.DropDownStyle = ComboBoxStyle.DropDownList
        ' These texts are what gets stored in Periodo, and Grid_SelectionChanged can only reselect
        ' a stored value if it matches one of them exactly.
        CmbPeriodo.Items.AddRange({"Por día", "Por hora", "Por semana", "Por mes", "Fijo"})
        CmbPeriodo.SelectedIndex = 0
        CmbPeriodo.Location  = New Point(cx, sy)
        CmbPeriodo.Size      = New Size(160, 28)
        CmbPeriodo.Font      = New Font("Segoe UI", 9.5F)
        CmbPeriodo.BackColor = Color.FromArgb(12, 12, 18)
        CmbPeriodo.ForeColor = ClrSubTexto
        PnlDetalle.Controls.Add(CmbPeriodo)
        sy += 38

        ChkActivo = New CheckBox()
        ChkActivo.Text      = "Activo"
        ChkActivo.Checked   = True
        ChkActivo.Location  = New Point(cx, sy)
        ChkActivo.Font      = New Font("Segoe UI", 9.5F)
        ChkActivo.ForeColor = ClrTexto
        PnlDetalle.Controls.Add(ChkActivo)
        sy += 36

        ' hw = 276 \ 2 - 4 = 134, so two buttons plus the 8-pixel gap fill exactly the 276-pixel
        ' column.
        Dim hw As Integer = (cw \ 2) - 4
        BtnGuardar = CrearBoton("Guardar",  New Point(cx, sy),          New Size(hw, 38), Color.FromArgb(39, 174, 96), Color.White)
        AddHandler BtnGuardar.Click, AddressOf BtnGuardar_Click
        PnlDetalle.Controls.Add(BtnGuardar)

        BtnNuevo = CrearBoton("Nuevo",    New Point(cx + hw + 8, sy), New Size(hw, 38), ClrBoton, ClrBotonTexto)
        AddHandler BtnNuevo.Click, AddressOf BtnNuevo_Click
        PnlDetalle.Controls.Add(BtnNuevo)
        sy += 46

        BtnEliminar = CrearBoton("Eliminar", New Point(cx, sy),          New Size(hw, 38), Color.FromArgb(80, 80, 100), Color.White)
        AddHandler BtnEliminar.Click, AddressOf BtnEliminar_Click
        PnlDetalle.Controls.Add(BtnEliminar)

        BtnRefrescar = CrearBoton("Refrescar", New Point(cx + hw + 8, sy), New Size(hw, 38), Color.FromArgb(45, 45, 65), ClrBoton)
        ' Refrescar only reloads the grid and leaves the editors and _idSeleccionado unchanged.
        AddHandler BtnRefrescar.Click, Sub(s, ev) CargarGrid()
        PnlDetalle.Controls.Add(BtnRefrescar)
    End Sub

    ' ── Datos ───────────────────────────────────────────────────────────────────

    Private Sub CargarGrid()
        Try
            ' The query text is set here, and the Funciones call on the next line is made with the
            ' "Datos" argument.
            Instruccion = "SELECT ID, Codigo, Nombre, Cantidad_Total, Disponible, " &
                          "Costo_Alquiler, Periodo, Activo FROM Articulos_Alquiler " &
                          "ORDER BY Nombre"
            Grid.DataSource = Funciones.Fun_Cargar_Datos_Multiples("Datos")
            ' ID is hidden rather than excluded from the query because Grid_SelectionChanged reads
            ' it from the row's cells.
            If Grid.Columns.Contains("ID") Then Grid.Columns("ID").Visible = False
        Catch ex As Exception
            ' On failure the grid keeps whatever data source it had before.
            MessageBox.Show("Error cargando artículos: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs)
        ' With no selected row the editors keep their current contents.
        If Grid.SelectedRows.Count = 0 Then Return
        Dim row As DataGridViewRow = Grid.SelectedRows(0)
        ' Val parses the leading numeric part of the text, so the ID arrives as an Integer
        ' whatever type the cell holds.
        _idSeleccionado       = CInt(Val(row.Cells("ID").Value?.ToString()))
        TxtCodigo.Text        = row.Cells("Codigo").Value?.ToString()
        TxtNombre.Text        = row.Cells("Nombre").Value?.ToString()
        NudTotal.Value        = CDec(Val(row.Cells("Cantidad_Total").Value?.ToString()))
        NudDisponible.Value   = CDec(Val(row.Cells("Disponible").Value?.ToString()))
        ' Val only accepts a period as the decimal separator, so the value is turned into text
        ' with InvariantCulture; in a comma culture 1234.5 would become "1234,5", and Val would
        ' stop at the comma and return 1234.
        NudCosto.Value        = CDec(Val(Convert.ToString(row.Cells("Costo_Alquiler").Value, Globalization.CultureInfo.InvariantCulture)))
        Dim per As String     = row.Cells("Periodo").Value?.ToString()
        ' A Periodo value outside the list leaves the combo on its previous selection.
        If CmbPeriodo.Items.Contains(per) Then CmbPeriodo.SelectedItem = per
        ' Because Option Compare Text is on, "SI" or "si" also checks the box, and any other
        ' value, including Nothing, clears it.
        ChkActivo.Checked     = (row.Cells("Activo").Value?.ToString() = "Si")
    End Sub

    ''' <summary>
    ''' Puts the form into insert mode, and it is also called directly after a save or delete; its
    ''' arguments are ignored, so Nothing is passed.
    ''' </summary>
    Private Sub BtnNuevo_Click(sender As Object, e As EventArgs)
        _idSeleccionado      = -1
        TxtCodigo.Clear()
        TxtNombre.Clear()
        NudTotal.Value       = 1
        NudDisponible.Value  = 1
        NudCosto.Value       = 0
        CmbPeriodo.SelectedIndex = 0
        ChkActivo.Checked    = True
        TxtNombre.Focus()
    End Sub

    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs)
        ' Only the name is required; an empty Código is saved as an empty string.
        If String.IsNullOrWhiteSpace(TxtNombre.Text) Then
            MessageBox.Show("Ingresa el nombre del artículo.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            ' Activo is stored as "Si"/"No", the same texts Grid_SelectionChanged tests when
            ' loading a row.
            Dim activo As String = If(ChkActivo.Checked, "Si", "No")
            ' Falls back to "Por día", the first list item, when the combo has no selection.
            Dim periodo As String = If(CmbPeriodo.SelectedItem IsNot Nothing,
                                       CmbPeriodo.SelectedItem.ToString(), "Por día")
            ' -1 chooses INSERT; any other value updates the row with that ID.
            If _idSeleccionado = -1 Then
                ' Single quotes in Código and Nombre are doubled, so a name such as O'Neil is
                ' written as 'O''Neil' and stays inside its SQL string literal.
                Instruccion = "INSERT INTO Articulos_Alquiler " &
                    "(Codigo,Nombre,Cantidad_Total,Disponible,Costo_Alquiler,Periodo,Activo) " &
                    String.Format("VALUES ('{0}','{1}',{2},{3},{4},'{5}','{6}')",
                        TxtCodigo.Text.Trim().Replace("'", "''"), TxtNombre.Text.Trim().Replace("'", "''"),
                        NudTotal.Value, NudDisponible.Value, NudCosto.Value,
                        periodo, activo)
            Else
                ' The numeric part is formatted with InvariantCulture, so a cost of 1500.5 is
                ' written as 1500.5 regardless of the user's decimal separator.
                Instruccion = String.Format("UPDATE Articulos_Alquiler SET Codigo='{0}',Nombre='{1}',",
                    TxtCodigo.Text.Trim().Replace("'", "''"), TxtNombre.Text.Trim().Replace("'", "''")) &
                    String.Format(Globalization.CultureInfo.InvariantCulture, "Cantidad_Total={0},Disponible={1},Costo_Alquiler={2},",
                        NudTotal.Value, NudDisponible.Value, NudCosto.Value) &
                    String.Format("Periodo='{0}',Activo='{1}' WHERE ID={2}",
                        periodo, activo, _idSeleccionado)
            End If
            Funciones.Fun_Ejecutar_Consulta("Datos")
            CargarGrid()
            ' The reset runs after the reload, so the editors end up blank and in insert mode
            ' whatever row the rebound grid selects.
            BtnNuevo_Click(Nothing, Nothing)
        Catch ex As Exception
            MessageBox.Show("Error al guardar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnEliminar_Click(sender As Object, e As EventArgs)
        ' Without a selected row there is nothing to delete, and no prompt is shown.
        If _idSeleccionado = -1 Then Return
        If MessageBox.Show("¿Eliminar este artículo?", "Confirmar",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                Instruccion = String.Format("DELETE FROM Articulos_Alquiler WHERE ID={0}", _idSeleccionado)
                Funciones.Fun_Ejecutar_Consulta("Datos")
                CargarGrid()
                ' Resetting returns _idSeleccionado to -1, so the deleted ID cannot be reused by a
                ' later Guardar as an UPDATE.
                BtnNuevo_Click(Nothing, Nothing)
            Catch ex As Exception
                MessageBox.Show("Error al eliminar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' ── Helpers ────────────────────────────────────────────────────────────────

    Private Sub DibujarBordeCian(pnl As Panel)
        ' The border is redrawn on every Paint; Width - 1 and Height - 1 are used because
        ' DrawRectangle includes its far edge, so a 560-wide panel is outlined from x 0 to 559 and
        ' stays inside the client area.
        AddHandler pnl.Paint, Sub(s, e)
                                  Using pen As New Pen(ClrBorde, 1)
                                      e.Graphics.DrawRectangle(pen, 0, 0, pnl.Width - 1, pnl.Height - 1)
                                  End Using
                              End Sub
    End Sub

    ''' <summary>
    ''' Builds a flat, borderless, bold button; the caller adds it to a panel and attaches its Click
    ''' handler.
    ''' </summary>
    Private Shared Function CrearBoton(texto As String, loc As Point, sz As Size,
                                       bgColor As Color, fgColor As Color) As Button
        Dim btn As New Button() With {
            .Text      = texto, .Location = loc, .Size = sz,
            .Font      = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = bgColor, .ForeColor = fgColor,
            .FlatStyle = FlatStyle.Flat, .Cursor = Cursors.Hand
        }
        btn.FlatAppearance.BorderSize = 0
        Return btn
    End Function

    ''' <summary>
    ''' The 20-pixel label height fits inside the 22-pixel step BuildLayout leaves before each
    ''' input.
    ''' </summary>
    Private Sub AgregarLabel(parent As Control, texto As String, loc As Point, ancho As Integer)
        parent.Controls.Add(New Label() With {
            .Text = texto, .Location = loc, .Size = New Size(ancho, 20),
            .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto
        })
    End Sub

    ''' <summary>
    ''' Adds the text box to parent and returns it so the caller can keep it in a field.
    ''' </summary>
    Private Function AgregarTextBox(parent As Control, loc As Point, sz As Size) As TextBox
        Dim txt As New TextBox() With {
            .Location = loc, .Size = sz, .Font = New Font("Consolas", 10),
            .BackColor = Color.FromArgb(12, 12, 18), .ForeColor = ClrSubTexto,
            .BorderStyle = BorderStyle.FixedSingle
        }
        parent.Controls.Add(txt)
        Return txt
    End Function

    ''' <summary>
    ''' min and max bound what the user can enter and what code can assign to Value.
    ''' </summary>
    Private Function CrearNumeric(parent As Control, loc As Point, sz As Size, min As Decimal, max As Decimal) As NumericUpDown
        Dim nud As New NumericUpDown() With {
            .Location = loc, .Size = sz, .Minimum = min, .Maximum = max,
            .Font = New Font("Consolas", 10), .BackColor = Color.FromArgb(12, 12, 18),
            .ForeColor = ClrSubTexto
        }
        parent.Controls.Add(nud)
        Return nud
    End Function
End Class
