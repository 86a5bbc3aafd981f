''' <summary>
''' Records the return of an active rental loan: a grid lists loans whose Estado is 'Activo', and
''' selecting a row caps the quantity controls on the right at the quantity lent and shows the
''' loan's details. On confirmation, three SQL statements run in order: a row inserted into
''' Devoluciones, the undamaged units added back to the article's Disponible stock, and the loan's
''' new Estado. The grid is then reloaded, so a loan that is no longer 'Activo' drops off the list.
''' Each statement is placed in the shared Variables_Generales.Instruccion just before Funciones
''' runs it with only the "Datos" argument, so that assignment must always come first.
''' </summary>
Public Class FrmDevolucion

    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)

    ''' <summary>
    ''' BuildLayout must run before the load, because assigning the grid's DataSource can raise
    ''' SelectionChanged, and that handler writes to the numeric boxes and info label that
    ''' BuildLayout creates.
    ''' </summary>
    Public Sub New()
        BuildLayout()
        CargarPrestamosActivos()
    End Sub

    Private Sub BuildLayout()
        Me.Text = "Registrar Devolución"
        Me.ClientSize = New Size(860, 560)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = ClrFondo

        Dim m = 16

        Dim pnlIzq As New Panel()
        pnlIzq.Location = New Point(m, m)
        pnlIzq.Size = New Size(510, 528)
        pnlIzq.BackColor = ClrPanel
        Me.Controls.Add(pnlIzq)
        ' The left panel spans x 16 to 526, and the right panel starts at 16 + 522 = 538, which
        ' leaves a 12-pixel gap between them and 16 pixels of margin before the 860-wide edge.
        DibujarBordeCian(pnlIzq)

        pnlIzq.Controls.Add(New Label() With {
            .Text = "Préstamos activos",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(16, 10),
            .Size = New Size(470, 34),
            .TextAlign = ContentAlignment.MiddleLeft
        })

        GridPrestamos = New DataGridView()
        ' Offsetting by 1 and using width 508 inside the 510-wide panel leaves one pixel on each
        ' side, so the painted cyan border stays visible around the grid.
        GridPrestamos.Location = New Point(1, 48)
        GridPrestamos.Size = New Size(508, 478)
        GridPrestamos.ReadOnly = True
        GridPrestamos.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        GridPrestamos.MultiSelect = False
        GridPrestamos.AllowUserToAddRows = False
        GridPrestamos.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        GridPrestamos.BackgroundColor = Color.FromArgb(22, 22, 30)
        GridPrestamos.BorderStyle = BorderStyle.None
        GridPrestamos.GridColor = Color.FromArgb(50, 50, 70)
        GridPrestamos.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(35, 35, 50)
        GridPrestamos.ColumnHeadersDefaultCellStyle.ForeColor = ClrBorde
        GridPrestamos.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        GridPrestamos.DefaultCellStyle.BackColor = Color.FromArgb(22, 22, 30)
        GridPrestamos.DefaultCellStyle.ForeColor = ClrTexto
        GridPrestamos.DefaultCellStyle.SelectionBackColor = Color.FromArgb(0, 120, 130)
        GridPrestamos.DefaultCellStyle.SelectionForeColor = ClrTexto
        GridPrestamos.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(26, 26, 36)
        GridPrestamos.RowHeadersVisible = False
        GridPrestamos.EnableHeadersVisualStyles = False
        pnlIzq.Controls.Add(GridPrestamos)

        AddHandler GridPrestamos.SelectionChanged, AddressOf GridPrestamos_SelectionChanged

        Dim pnlDer As New Panel()
        pnlDer.Location = New Point(m + 522, m)
        pnlDer.Size = New Size(306, 528)
        pnlDer.BackColor = ClrPanel
        Me.Controls.Add(pnlDer)
        DibujarBordeCian(pnlDer)

        ' py is a running vertical cursor: each caption adds 22 and each input adds 38, so a field
        ' takes 60 pixels below the previous one.
        Dim px = 20, pw = 266, py = 16

        pnlDer.Controls.Add(New Label() With {
            .Text = "Datos de Devolución",
            .Location = New Point(px, py),
            .Size = New Size(pw, 34),
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .TextAlign = ContentAlignment.MiddleLeft
        })
        py += 42

        LblInfoPrestamo = New Label()
        LblInfoPrestamo.Location = New Point(px, py)
        LblInfoPrestamo.Size = New Size(pw, 52)
        LblInfoPrestamo.Font = New Font("Segoe UI", 8.5F, FontStyle.Italic)
        LblInfoPrestamo.ForeColor = ClrSubTexto
        pnlDer.Controls.Add(LblInfoPrestamo)
        py += 58

        AgregarLabel(pnlDer, "Cantidad devuelta:", New Point(px, py), pw)
        py += 22
        NudDevuelta = CrearNumeric(pnlDer, New Point(px, py), New Size(120, 28), 1, 999)
        ' The starting value of 1 matches the minimum of 1. Selecting a row later replaces both
        ' the value and the maximum.
        NudDevuelta.Value = 1
        py += 38

        AgregarLabel(pnlDer, "Cantidad dañada:", New Point(px, py), pw)
        py += 22
        NudDanada = CrearNumeric(pnlDer, New Point(px, py), New Size(120, 28), 0, 999)
        py += 38

        AgregarLabel(pnlDer, "Costo por daño $:", New Point(px, py), pw)
        py += 22
        NudCostoDano = CrearNumeric(pnlDer, New Point(px, py), New Size(150, 28), 0, 9999999)
        py += 38

        AgregarLabel(pnlDer, "Observaciones:", New Point(px, py), pw)
        py += 22
        TxtObservaciones = New TextBox()
        TxtObservaciones.Location = New Point(px, py)
        TxtObservaciones.Size = New Size(pw, 60)
        TxtObservaciones.Multiline = True
        TxtObservaciones.Font = New Font("Consolas", 10)
        TxtObservaciones.BackColor = Color.FromArgb(12, 12, 18)
        TxtObservaciones.ForeColor = ClrSubTexto
        TxtObservaciones.BorderStyle = BorderStyle.FixedSingle
        pnlDer.Controls.Add(TxtObservaciones)
        py += 72

        BtnRegistrar = CrearBoton("Confirmar Devolución", New Point(px, py), New Size(pw, 38), ClrBoton, ClrBotonTexto)
        BtnRegistrar.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        pnlDer.Controls.Add(BtnRegistrar)
        AddHandler BtnRegistrar.Click, AddressOf BtnRegistrar_Click
        py += 46

        BtnCancelar = CrearBoton("Cerrar", New Point(px, py), New Size(pw, 38), Color.FromArgb(80, 80, 100), Color.White)
        pnlDer.Controls.Add(BtnCancelar)
        AddHandler BtnCancelar.Click, Sub(s, ev) Me.Close()
    End Sub

    Private Sub CargarPrestamosActivos()
        Try
            ' Sorting by Fecha_Esperada puts the loans due soonest at the top of the grid.
            Variables_Generales.Instruccion =
                "SELECT ID, Cliente, Articulo, Cantidad, Fecha_Salida, Fecha_Esperada " &
                "FROM Prestamos WHERE Estado='Activo' ORDER BY Fecha_Esperada"
            GridPrestamos.DataSource = Funciones.Fun_Cargar_Datos_Multiples("Datos")
            ' The ID column is only hidden, not removed, because BtnRegistrar_Click still reads
            ' its cell to target the loan. The Contains check avoids an error when the load
            ' returns no such column.
            If GridPrestamos.Columns.Contains("ID") Then GridPrestamos.Columns("ID").Visible = False
        Catch ex As Exception
            MessageBox.Show("Error cargando préstamos: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GridPrestamos_SelectionChanged(sender As Object, e As EventArgs)
        If GridPrestamos.SelectedRows.Count = 0 Then Exit Sub
        Dim row = GridPrestamos.SelectedRows(0)
        ' Val turns a missing or non-numeric cell into 0 instead of throwing an error.
        Dim cantPrestada = CInt(Val(row.Cells("Cantidad").Value?.ToString()))

        ' Maximum is set before Value because a Value above the current Maximum raises
        ' ArgumentOutOfRangeException. The default is to assume the full quantity comes back.
        NudDevuelta.Maximum = cantPrestada
        NudDevuelta.Value = cantPrestada
        ' Damaged units are capped at the lent quantity here, but their relation to the returned
        ' quantity is checked only on confirmation.
        NudDanada.Maximum = cantPrestada
        NudDanada.Value = 0
        NudCostoDano.Value = 0
        TxtObservaciones.Clear()

        LblInfoPrestamo.Text =
            $"Cliente: {row.Cells("Cliente").Value}" & vbCrLf &
            $"Artículo: {row.Cells("Articulo").Value}" & vbCrLf &
            $"Prestados: {cantPrestada}  |  Esperado: {row.Cells("Fecha_Esperada").Value}"
    End Sub

    Private Sub BtnRegistrar_Click(sender As Object, e As EventArgs)
        If GridPrestamos.SelectedRows.Count = 0 Then
            MessageBox.Show("Selecciona un préstamo de la lista.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim row = GridPrestamos.SelectedRows(0)
        Dim idPrestamo = CInt(Val(row.Cells("ID").Value?.ToString()))
        Dim nombreArticulo = row.Cells("Articulo").Value?.ToString()
        Dim cantPrestada = CInt(Val(row.Cells("Cantidad").Value?.ToString()))
        Dim cantDevuelta = CInt(NudDevuelta.Value)
        Dim cantDanada = CInt(NudDanada.Value)

        ' For example, 3 damaged out of 2 returned is rejected before any SQL runs.
        If cantDanada > cantDevuelta Then
            MessageBox.Show("La cantidad dañada no puede superar la devuelta.", "Validación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Try
            ' The same date string is used for Fecha_Devolucion in the insert and for
            ' Fecha_Retorno on the loan.
            Dim hoyStr = Date.Today.ToString("yyyy-MM-dd")
            Variables_Generales.Instruccion =
                "INSERT INTO Devoluciones (ID_Prestamo,Cantidad_Devuelta,Cantidad_Danada,Costo_Dano,Fecha_Devolucion,Observaciones,Usuario) " &
                $"VALUES ({idPrestamo},{cantDevuelta},{cantDanada},{NudCostoDano.Value},'{hoyStr}','{EscaparSql(TxtObservaciones.Text.Trim())}','{EscaparSql(Variables_Generales.Usuario)}')"
            Funciones.Fun_Ejecutar_Consulta("Datos")

            ' Only undamaged units go back to stock. For example, with 4 returned and 1 damaged,
            ' Disponible rises by 3. If all returned units are damaged, the stock update is
            ' skipped.
            Dim cantUtilizable = cantDevuelta - cantDanada
            If cantUtilizable > 0 Then
                Variables_Generales.Instruccion =
                    $"UPDATE Articulos_Alquiler SET Disponible = Disponible + {cantUtilizable} " &
                    $"WHERE Nombre = '{EscaparSql(nombreArticulo)}'"
                Funciones.Fun_Ejecutar_Consulta("Datos")
            End If

            ' A loan of 5 with 4 returned becomes "Parcial", and with 5 returned it becomes
            ' "Devuelto". Either state is no longer 'Activo', so the reload removes the row.
            Dim nuevoEstado = If(cantDevuelta >= cantPrestada, "Devuelto", "Parcial")
            Variables_Generales.Instruccion =
                $"UPDATE Prestamos SET Estado='{nuevoEstado}', Fecha_Retorno='{hoyStr}' WHERE ID={idPrestamo}"
            Funciones.Fun_Ejecutar_Consulta("Datos")

            ' The damage line and its charge are added to the message only when at least one unit
            ' was damaged.
            Dim msgFinal = If(cantDanada > 0, $"{vbCrLf}Dañados: {cantDanada} (cargo: ${NudCostoDano.Value})", "")
            MessageBox.Show($"Devolución registrada.{vbCrLf}Devueltos: {cantDevuelta}{msgFinal}",
                            "Devolución exitosa", MessageBoxButtons.OK, MessageBoxIcon.Information)

            CargarPrestamosActivos()
        Catch ex As Exception
            MessageBox.Show("Error al registrar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Doubling each single quote keeps text inside a single-quoted SQL literal: "it's" becomes
    ''' "it''s". Nothing or an empty string returns "", which gives an empty literal.
    ''' </summary>
    Private Function EscaparSql(valor As String) As String
        If String.IsNullOrEmpty(valor) Then Return ""
        Return valor.Replace("'", "''")
    End Function

    Private Sub DibujarBordeCian(pnl As Panel)
        ' The lambda captures pnl and redraws the border on every paint. Width - 1 and Height - 1
        ' are used because DrawRectangle covers one pixel beyond the given size, so the full size
        ' would fall outside the panel.
        AddHandler pnl.Paint, Sub(s, e)
                                  Using pen As New Pen(ClrBorde, 1)
                                      e.Graphics.DrawRectangle(pen, 0, 0, pnl.Width - 1, pnl.Height - 1)
                                  End Using
                              End Sub
    End Sub

    Private Shared Function CrearBoton(texto As String, loc As Point, sz As Size,
                                        bgColor As Color, fgColor As Color) As Button
        Dim btn As New Button() With {
            .Text = texto, .Location = loc, .Size = sz,
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = bgColor, .ForeColor = fgColor,
            .FlatStyle = FlatStyle.Flat, .Cursor = Cursors.Hand
        }
        ' With FlatStyle.Flat, a zero border size leaves only the background color showing.
        btn.FlatAppearance.BorderSize = 0
        Return btn
    End Function

    Private Sub AgregarLabel(parent As Control, texto As String, loc As Point, ancho As Integer)
        parent.Controls.Add(New Label() With {
            .Text = texto, .Location = loc, .Size = New Size(ancho, 20),
            .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto
        })
    End Sub

    ''' <summary>
    ''' The control is added to parent before it is returned, so callers only keep the reference.
    ''' Minimum and maximum are fixed here, and the selection handler later narrows the maximum of
    ''' the returned and damaged boxes.
    ''' </summary>
    Private Function CrearNumeric(parent As Control, loc As Point, sz As Size, min As Decimal, max As Decimal) As NumericUpDown
        Dim nud As New NumericUpDown() With {
            .Location = loc, .Size = sz, .Minimum = min, .Maximum = max,
            .Font = New Font("Consolas", 10),
            .BackColor = Color.FromArgb(12, 12, 18), .ForeColor = ClrSubTexto
        }
        parent.Controls.Add(nud)
        Return nud
    End Function

End Class
