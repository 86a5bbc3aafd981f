' A Windows Forms screen that lists loans from the Prestamos table, filtered by status, and flags
' overdue ones. BuildLayout creates the controls once, and CargarDatos then fills the grid and
' summary label, so the constructor must call them in that order. Every reload goes through
' CargarDatos: the filter button, the refresh button and the return dialog all re-run it with the
' combo's current value. A row counts as overdue when it is "Activo" and its Fecha_Esperada is
' before today. The grid colouring and the summary count use that same test, and the shared
' startup check runs its own count query.
Option Compare Text
Option Explicit On
Option Strict Off

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Pantalla de consulta de préstamos activos y registro de devoluciones.
''' Muestra alerta para préstamos vencidos.
''' </summary>
Public Class FrmPrestamosActivos

    ''' <summary>
    ''' Shared palette used by every control on the form; ClrBorde and ClrBoton are the same cyan.
    ''' </summary>
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)

    Public Sub New()
        ' Layout must come first because CargarDatos writes into Grid and LblResumen.
        Call BuildLayout()
        Call CargarDatos("Activo")
    End Sub

    Private Sub BuildLayout()
        Me.Text = "Préstamos Activos"
        ' Panels stack vertically in this fixed client area: title at y 0–56, grid at 64–536,
        ' summary at 544–574.
        Me.ClientSize = New Size(920, 580)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = ClrFondo

        Dim pnlTitulo = New Panel() With {
            .Location = New Point(0, 0),
            .Size = New Size(920, 56),
            .BackColor = ClrPanel
        }
        Me.Controls.Add(pnlTitulo)
        Call DibujarBordeCian(pnlTitulo)

        pnlTitulo.Controls.Add(New Label() With {
            .Text = "Préstamos Activos",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(16, 12),
            .Size = New Size(280, 34),
            .TextAlign = ContentAlignment.MiddleLeft
        })

        ' ----- Filtro de estado -----
        pnlTitulo.Controls.Add(New Label() With {
            .Text = "Estado:",
            .ForeColor = ClrSubTexto,
            .Font = New Font("Segoe UI", 9.5F),
            .Location = New Point(320, 18), .Size = New Size(55, 22)
        })

        CmbFiltroEstado = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Location = New Point(380, 14),
            .Size = New Size(120, 28),
            .Font = New Font("Segoe UI", 9.5F),
            .BackColor = Color.FromArgb(12, 12, 18),
            .ForeColor = ClrSubTexto
        }
        CmbFiltroEstado.Items.AddRange({"Activo", "Devuelto", "Parcial", "Todos"})
        CmbFiltroEstado.SelectedIndex = 0
        pnlTitulo.Controls.Add(CmbFiltroEstado)

        BtnFiltrar = CrearBoton("Filtrar", New Point(512, 12), New Size(100, 32),
                                ClrBoton, ClrBotonTexto)
        BtnFiltrar.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        AddHandler BtnFiltrar.Click, AddressOf BtnFiltrar_Click
        pnlTitulo.Controls.Add(BtnFiltrar)

        BtnDevolucion = CrearBoton("Registrar Dev.", New Point(622, 12), New Size(140, 32),
                                   Color.FromArgb(45, 45, 65), ClrBoton)
        BtnDevolucion.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        ' The return dialog is modal, so the reload runs only after it closes, keeping the grid in
        ' step with any return just recorded.
        AddHandler BtnDevolucion.Click, Sub(s, ev)
                                            Dim dev = New FrmDevolucion()
                                            dev.ShowDialog()
                                            dev.Dispose()
                                            ' If nothing is selected this passes Nothing, not the
                                            ' optional default, so CargarDatos shows every status.
                                            CargarDatos(CmbFiltroEstado.SelectedItem?.ToString())
                                        End Sub
        pnlTitulo.Controls.Add(BtnDevolucion)

        BtnRefrescar = CrearBoton("Refrescar", New Point(772, 12), New Size(120, 32),
                                  Color.FromArgb(80, 80, 100), Color.White)
        BtnRefrescar.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        AddHandler BtnRefrescar.Click, Sub(s, ev) CargarDatos(CmbFiltroEstado.SelectedItem?.ToString())
        pnlTitulo.Controls.Add(BtnRefrescar)

        ' ----- Grid -----
        Dim pnlGrid = New Panel() With {
            .Location = New Point(16, 64),
            .Size = New Size(888, 472),
            .BackColor = ClrPanel
        }
        Me.Controls.Add(pnlGrid)
        Call DibujarBordeCian(pnlGrid)

        Grid = New DataGridView() With {
            .Location = New Point(1, 1),
            .Size = New Size(886, 470),
            .ReadOnly = True,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False,
            .AllowUserToAddRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .BackgroundColor = Color.FromArgb(22, 22, 30),
            .BorderStyle = BorderStyle.None,
            .GridColor = Color.FromArgb(50, 50, 70)
        }
        Grid.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        Grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(35, 35, 50)
        Grid.ColumnHeadersDefaultCellStyle.ForeColor = ClrBorde
        Grid.DefaultCellStyle.BackColor = Color.FromArgb(22, 22, 30)
        Grid.DefaultCellStyle.ForeColor = ClrTexto
        Grid.DefaultCellStyle.SelectionBackColor = Color.FromArgb(0, 120, 130)
        Grid.DefaultCellStyle.SelectionForeColor = ClrTexto
        Grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(26, 26, 36)
        Grid.RowHeadersVisible = False
        Grid.EnableHeadersVisualStyles = False
        Grid.RowTemplate.Height = 28
        pnlGrid.Controls.Add(Grid)

        ' Evento para pintar filas vencidas
        AddHandler Grid.CellFormatting, AddressOf Grid_CellFormatting

        ' ----- Resumen -----
        Dim pnlResumen = New Panel() With {
            .Location = New Point(16, 544),
            .Size = New Size(888, 30),
            .BackColor = ClrPanel
        }
        Me.Controls.Add(pnlResumen)
        Call DibujarBordeCian(pnlResumen)

        LblResumen = New Label() With {
            .Location = New Point(12, 0),
            .Size = New Size(860, 30),
            .Font = New Font("Segoe UI", 9),
            .ForeColor = ClrSubTexto,
            .TextAlign = ContentAlignment.MiddleLeft
        }
        pnlResumen.Controls.Add(LblResumen)
    End Sub

    Private Sub CargarDatos(Optional ByVal filtroEstado As String = "Activo")
        Try
            Dim where As String = ""
            If Not String.IsNullOrEmpty(filtroEstado) AndAlso filtroEstado <> "Todos" Then
                ' Doubling single quotes keeps a value such as O'Neil inside the SQL literal as
                ' 'O''Neil'.
                where = String.Format(" WHERE Estado='{0}'", filtroEstado.Replace("'", "''"))
            End If
            ' The query is not passed to Fun_Cargar_Datos_Multiples; it is written to the shared
            ' Variables_Generales.Instruccion just before the call. Ordering by Fecha_Esperada
            ' puts the oldest expected returns first.
            Variables_Generales.Instruccion =
                String.Format("SELECT ID, Cliente, Articulo, Cantidad, " &
                               "Fecha_Salida, Fecha_Esperada, Fecha_Retorno, Estado, " &
                               "Observaciones FROM Prestamos{0} ORDER BY Fecha_Esperada", where)
            Dim dt As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")
            Grid.DataSource = dt

            ' Columns are generated from the DataTable on each bind, so ID is hidden again after
            ' every load and only if the result has it.
            If Grid.Columns.Contains("ID") Then Grid.Columns("ID").Visible = False

            ' Actualizar resumen
            Dim total As Integer = dt.Rows.Count
            ' An Estado of "Activo" and an expected date of yesterday count as overdue; a date of
            ' today does not. Unparseable or empty dates, which parse under the current culture,
            ' are never counted.
            Dim vencidos As Integer = 0
            For Each r As DataRow In dt.Rows
                Dim fe As DateTime
                If r("Estado").ToString() = "Activo" AndAlso
                   DateTime.TryParse(r("Fecha_Esperada").ToString(), fe) AndAlso
                   fe < DateTime.Today Then vencidos += 1
            Next

            LblResumen.Text = String.Format("Total: {0} préstamos  |  Vencidos: {1}", total, vencidos)
            ' The summary turns red as soon as one overdue loan is present, otherwise it keeps the
            ' muted text colour.
            LblResumen.ForeColor = If(vencidos > 0, Color.FromArgb(231, 76, 60), ClrSubTexto)

        Catch ex As Exception
            ' Any failure leaves the previous grid contents and summary in place.
            MessageBox.Show("Error cargando datos: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Grid_CellFormatting(ByVal sender As Object,
                                    ByVal e As DataGridViewCellFormattingEventArgs)
        ' Row index -1 is the header row, which has no data cells to test.
        If e.RowIndex < 0 OrElse Grid.Rows(e.RowIndex).IsNewRow Then Exit Sub
        Try
            Dim estado As String = Grid.Rows(e.RowIndex).Cells("Estado").Value?.ToString()
            Dim fechaEsp As String = Grid.Rows(e.RowIndex).Cells("Fecha_Esperada").Value?.ToString()
            Dim fe As DateTime
            Dim vencido As Boolean = False
            ' Same overdue rule as the count in CargarDatos, so the rows painted red match the
            ' "Vencidos" figure.
            If estado = "Activo" AndAlso DateTime.TryParse(fechaEsp, fe) Then
                vencido = fe < DateTime.Today
            End If
            ' Runs for every cell, so a whole overdue row is painted, not just one column.
            If vencido Then
                e.CellStyle.BackColor = Color.FromArgb(60, 20, 20)
                e.CellStyle.ForeColor = Color.FromArgb(231, 76, 60)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reloads with whatever status the combo shows; a Nothing selection yields all rows.
    ''' </summary>
    Private Sub BtnFiltrar_Click(ByVal sender As Object, ByVal e As EventArgs)
        CargarDatos(CmbFiltroEstado.SelectedItem?.ToString())
    End Sub

    ' ============================================================
    '  Alerta automática de préstamos vencidos
    ' ============================================================
    Public Shared Sub VerificarVencimientosAlIniciar()
        Try
            Variables_Generales.Instruccion =
                "SELECT COUNT(*) FROM Prestamos WHERE Estado='Activo' " &
                "AND Fecha_Esperada < '" & DateTime.Today.ToString("yyyy-MM-dd") & "'"
            Dim dt As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Val turns the count cell into a number, treating non-numeric text as 0 so no
                ' alert appears.
                Dim vencidos As Integer = CInt(Val(dt.Rows(0)(0).ToString()))
                If vencidos > 0 Then
                    MessageBox.Show(
                        String.Format("Hay {0} préstamo(s) vencido(s) sin devolución.{1}" &
                                      "Revisa el módulo de Préstamos Activos.",
                                      vencidos, vbCrLf),
                        "Alerta de Alquiler",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As Exception
            ' No interrumpir el flujo principal
        End Try
    End Sub

    ''' <summary>
    ''' Attaches a Paint handler that redraws the border on every repaint; Width-1 and Height-1 keep
    ''' the 1-pixel rectangle inside the panel, since DrawRectangle covers the end pixel.
    ''' </summary>
    Private Sub DibujarBordeCian(ByVal pnl As Panel)
        AddHandler pnl.Paint, Sub(s, e)
                                  Using pen As New Pen(ClrBorde, 1.0F)
                                      e.Graphics.DrawRectangle(pen, 0, 0, pnl.Width - 1, pnl.Height - 1)
                                  End Using
                              End Sub
    End Sub

    ''' <summary>
    ''' Builds a flat, borderless button with a hand cursor; callers replace its default 10-point
    ''' font with a 9-point one after creation.
    ''' </summary>
    Private Shared Function CrearBoton(ByVal texto As String,
                                       ByVal loc As Point, ByVal sz As Size,
                                       ByVal bgColor As Color, ByVal fgColor As Color) As Button
        Dim btn As New Button() With {
            .Text = texto,
            .Location = loc,
            .Size = sz,
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = bgColor,
            .ForeColor = fgColor,
            .FlatStyle = FlatStyle.Flat,
            .Cursor = Cursors.Hand
        }
        btn.FlatAppearance.BorderSize = 0
        Return btn
    End Function

End Class
