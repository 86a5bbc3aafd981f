' Builds a fixed-size dark form for registering a loan of one rental article to a client, entirely
' in code, then fills the article list from the database. The constructor must build the layout
' before loading articles, because loading selects the first item and that fires the combo
' handler, which writes to the availability label and the quantity box. Choosing an article caps
' the quantity at its stock. Registering validates the input, inserts a loan row and then
' subtracts the quantity from the article's stock. Both database steps place their SQL in
' Variables_Generales.Instruccion just before calling Funciones.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class FrmNuevoPrestamo

' ─── Paleta ──────────────────────────────────────────────────
Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)
Private Shared ReadOnly ClrTexto As Color = Color.White
Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)
Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)

' ─── Constructor ─────────────────────────────────────────────
Public Sub New()
    BuildLayout()
    CargarArticulos()
End Sub

Private Sub BuildLayout()
    Me.Text = "Registrar Préstamo"
    Me.ClientSize = New Size(620, 680)
    Me.FormBorderStyle = FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.StartPosition = FormStartPosition.CenterScreen
    Me.BackColor = ClrFondo

    ' The panel is 556 wide inside a 620-wide client area, so PnlX = (620 - 556) \ 2 = 32 centres
    ' it horizontally.
    Dim W As Integer = 556
    Dim H As Integer = 640
    Dim PnlX As Integer = (620 - W) \ 2
    Dim PnlY As Integer = 20

    Dim pnl As New Panel With {
        .Location = New Point(PnlX, PnlY),
        .Size = New Size(W, H),
        .BackColor = ClrPanel
    }
    Me.Controls.Add(pnl)
    DibujarBordeCian(pnl)

    Dim MargenX As Integer = 32
    Dim AnchoInput As Integer = W - MargenX * 2
    Dim LabelW As Integer = 170
    ' Inputs start at x = LabelW (170) and must end at the right margin: 492 - (170 - 32) = 354,
    ' so 170 + 354 = 524 = 556 - 32.
    Dim InputW As Integer = AnchoInput - (LabelW - MargenX)
    Dim Y As Integer = 20

    ' Título
    pnl.Controls.Add(New Label With {
        .Text = "Nuevo Préstamo",
        .Font = New Font("Segoe UI", 14, FontStyle.Bold),
        .ForeColor = ClrTexto,
        .Location = New Point(MargenX, Y),
        .Size = New Size(AnchoInput, 40),
        .TextAlign = ContentAlignment.MiddleLeft
    })
    ' Each Y step is the control height plus spacing. The rows land at 72 (article), 108
    ' (availability), 138, 178, 218, 258, 298 (notes), then the separator at 374 and the buttons
    ' at 392. The buttons end at 430, well inside the 640-high panel.
    Y += 52

    ' Artículo
    AgregarLabel(pnl, "Artículo:", New Point(MargenX, Y))
    CmbArticulo = New ComboBox With {
        .DropDownStyle = ComboBoxStyle.DropDownList,
        .Location = New Point(LabelW, Y),
        .Size = New Size(InputW, 28),
        .Font = New Font("Segoe UI", 9.5),
        .BackColor = Color.FromArgb(12, 12, 18),
        .ForeColor = ClrSubTexto
    }
    pnl.Controls.Add(CmbArticulo)
    AddHandler CmbArticulo.SelectedIndexChanged, AddressOf CmbArticulo_SelectedIndexChanged
    Y += 36

    ' Disponible
    LblDisponible = New Label With {
        .Location = New Point(LabelW, Y),
        .Size = New Size(InputW, 20),
        .Font = New Font("Segoe UI", 8.5, FontStyle.Italic),
        .ForeColor = Color.FromArgb(39, 174, 96)
    }
    pnl.Controls.Add(LblDisponible)
    Y += 30

    ' Cliente
    AgregarLabel(pnl, "Cliente:", New Point(MargenX, Y))
    TxtCliente = New TextBox With {
        .Location = New Point(LabelW, Y), .Size = New Size(InputW, 28),
        .Font = New Font("Consolas", 10),
        .BackColor = Color.FromArgb(12, 12, 18), .ForeColor = ClrSubTexto,
        .BorderStyle = BorderStyle.FixedSingle
    }
    pnl.Controls.Add(TxtCliente)
    Y += 40

    ' Cantidad
    AgregarLabel(pnl, "Cantidad:", New Point(MargenX, Y))
    NudCantidad = New NumericUpDown With {
        .Location = New Point(LabelW, Y), .Size = New Size(120, 28),
        .Minimum = 1, .Maximum = 9999, .Value = 1,
        .Font = New Font("Consolas", 10),
        .BackColor = Color.FromArgb(12, 12, 18), .ForeColor = ClrSubTexto
    }
    pnl.Controls.Add(NudCantidad)
    Y += 40

    ' Fecha salida
    AgregarLabel(pnl, "Fecha salida:", New Point(MargenX, Y))
    DtpFechaSalida = New DateTimePicker With {
        .Location = New Point(LabelW, Y), .Size = New Size(200, 28),
        .Format = DateTimePickerFormat.Short,
        .Value = Date.Today, .Font = New Font("Segoe UI", 9.5)
    }
    pnl.Controls.Add(DtpFechaSalida)
    Y += 40

    ' Fecha esperada
    AgregarLabel(pnl, "Fecha esperada:", New Point(MargenX, Y))
    DtpFechaEsperada = New DateTimePicker With {
        .Location = New Point(LabelW, Y), .Size = New Size(200, 28),
        .Format = DateTimePickerFormat.Short,
        .Value = Date.Today.AddDays(7), .Font = New Font("Segoe UI", 9.5)
    }
    pnl.Controls.Add(DtpFechaEsperada)
    Y += 40

    ' Observaciones
    AgregarLabel(pnl, "Observaciones:", New Point(MargenX, Y))
    TxtObservaciones = New TextBox With {
        .Location = New Point(LabelW, Y), .Size = New Size(InputW, 60),
        .Multiline = True, .Font = New Font("Consolas", 10),
        .BackColor = Color.FromArgb(12, 12, 18), .ForeColor = ClrSubTexto,
        .BorderStyle = BorderStyle.FixedSingle
    }
    pnl.Controls.Add(TxtObservaciones)
    ' The notes box is multiline and 60 high, so it gets a larger 76 step instead of 40.
    Y += 76

    ' Separador
    pnl.Controls.Add(New Panel With {
        .Location = New Point(MargenX, Y), .Size = New Size(AnchoInput, 1),
        .BackColor = Color.FromArgb(50, 50, 70)
    })
    Y += 18

    ' Botones
    Dim btnW As Integer = AnchoInput \ 2 - 4
    BtnRegistrar = CrearBoton("Registrar Préstamo", New Point(MargenX, Y),
        New Size(btnW, 38), Color.FromArgb(39, 174, 96), Color.White)
    BtnRegistrar.Font = New Font("Segoe UI", 9.5, FontStyle.Bold)
    pnl.Controls.Add(BtnRegistrar)
    AddHandler BtnRegistrar.Click, AddressOf BtnRegistrar_Click

    BtnCancelar = CrearBoton("Cancelar", New Point(MargenX + btnW + 8, Y),
        New Size(btnW, 38), Color.FromArgb(80, 80, 100), Color.White)
    pnl.Controls.Add(BtnCancelar)
    AddHandler BtnCancelar.Click, Sub(s, ev) Close()
End Sub

''' <summary>
''' Combo entry that keeps the ID and stock of each article. ToString returns only Nombre, so the
''' combo shows the name while the handlers read ID and Disponible from the selected object.
''' </summary>
Private Class ArticuloItem
    Public ReadOnly ID As Integer
    Public ReadOnly Nombre As String
    Public ReadOnly Disponible As Integer

    Public Sub New(_id As Integer, _nombre As String, _disp As Integer)
        ID = _id
        Nombre = _nombre
        Disponible = _disp
    End Sub

    Public Overrides Function ToString() As String
        Return Nombre
    End Function
End Class

Private Sub CargarArticulos()
    Try
        ' The query is handed over through the shared Instruccion field, so it must be assigned
        ' before Fun_Cargar_Datos_Multiples is called. Only rows with Activo = 'Si' are listed,
        ' sorted by name.
        Variables_Generales.Instruccion =
            "SELECT ID, Nombre, Disponible FROM Articulos_Alquiler WHERE Activo='Si' ORDER BY Nombre"
        Dim dt As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")
        CmbArticulo.Items.Clear()
        For Each r As DataRow In dt.Rows
            CmbArticulo.Items.Add(New ArticuloItem(
                CInt(r("ID")),
                r("Nombre").ToString(),
                CInt(Val(r("Disponible").ToString()))
            ))
        Next
        ' With no active articles nothing is selected, the availability label stays empty, and
        ' registering stops at the "Selecciona un artículo" check.
        If CmbArticulo.Items.Count > 0 Then CmbArticulo.SelectedIndex = 0
    Catch ex As Exception
        MessageBox.Show("Error cargando artículos: " & ex.Message, "Error",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
End Sub

Private Sub CmbArticulo_SelectedIndexChanged(sender As Object, e As EventArgs)
    If CmbArticulo.SelectedItem IsNot Nothing Then
        Dim item As ArticuloItem = DirectCast(CmbArticulo.SelectedItem, ArticuloItem)
        LblDisponible.Text = $"Disponible: {item.Disponible} unidades"
        LblDisponible.ForeColor = If(item.Disponible > 0,
            Color.FromArgb(39, 174, 96), Color.FromArgb(231, 76, 60))
        ' NumericUpDown rejects a Maximum below its Minimum of 1, so zero stock still sets 1. For
        ' example, with Disponible 0 the user can pick 1, but the stock check on register then
        ' rejects it because 1 > 0.
        NudCantidad.Maximum = If(item.Disponible > 0, item.Disponible, 1)
        ' Lowering Maximum clamps any larger current Value; resetting to 1 then starts every newly
        ' chosen article from one unit.
        NudCantidad.Value = 1
    End If
End Sub

' ─── Guardar préstamo ────────────────────────────────────────
Private Sub BtnRegistrar_Click(sender As Object, e As EventArgs)
    If CmbArticulo.SelectedItem Is Nothing Then
        MessageBox.Show("Selecciona un artículo.", "Validación",
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
    End If
    If String.IsNullOrWhiteSpace(TxtCliente.Text) Then
        MessageBox.Show("Ingresa el nombre del cliente.", "Validación",
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
    End If

    Dim item As ArticuloItem = DirectCast(CmbArticulo.SelectedItem, ArticuloItem)
    ' This repeats the stock check on the stored Disponible, the value loaded when the form
    ' opened, and it is what blocks articles whose stock is 0.
    If NudCantidad.Value > item.Disponible Then
        MessageBox.Show($"Solo hay {item.Disponible} unidades disponibles.",
            "Stock insuficiente", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return
    End If

    Try
        ' Dates are written as yyyy-MM-dd text inside quotes in the statement, independent of the
        ' short display format of the pickers.
        Dim fechaSalidaSql As String = DtpFechaSalida.Value.ToString("yyyy-MM-dd")
        Dim fechaEsperadaSql As String = DtpFechaEsperada.Value.ToString("yyyy-MM-dd")
        Dim cantidad As Integer = CInt(NudCantidad.Value)

        ' Registrar préstamo
        Variables_Generales.Instruccion =
            "INSERT INTO Prestamos (Cliente,Articulo,Cantidad," &
            "Fecha_Salida,Fecha_Esperada,Estado,Observaciones,Usuario) " &
            $"VALUES ('{EscaparSql(TxtCliente.Text.Trim())}','{EscaparSql(item.Nombre)}',{cantidad}," &
            $"'{fechaSalidaSql}','{fechaEsperadaSql}','Activo'," &
            $"'{EscaparSql(TxtObservaciones.Text.Trim())}','{EscaparSql(Variables_Generales.Usuario)}')"
        Funciones.Fun_Ejecutar_Consulta("Datos")

        ' Descontar disponible
        Variables_Generales.Instruccion =
            $"UPDATE Articulos_Alquiler SET Disponible = Disponible - {cantidad} WHERE ID = {item.ID}"
        Funciones.Fun_Ejecutar_Consulta("Datos")

        MessageBox.Show($"Préstamo registrado para {TxtCliente.Text.Trim()}.", "Éxito",
            MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The form closes only after both statements return without an exception. On an error it
        ' stays open with the entered data.
        Close()

    Catch ex As Exception
        MessageBox.Show("Error al registrar: " & ex.Message, "Error",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
End Sub

''' <summary>
''' Doubles every single quote so text fits inside a quoted SQL literal, for example O'Brien becomes
''' O''Brien. Nothing and "" both return "".
''' </summary>
Private Function EscaparSql(valor As String) As String
    If String.IsNullOrEmpty(valor) Then Return ""
    Return valor.Replace("'", "''")
End Function

' ─── Helpers visuales ────────────────────────────────────────
Private Sub DibujarBordeCian(pnl As Panel)
    ' The lambda captures pnl and redraws on every Paint. Width - 1 and Height - 1 are used
    ' because DrawRectangle covers one pixel beyond its size, so a 556×640 panel is outlined from
    ' 0 to 555 and 0 to 639.
    AddHandler pnl.Paint, Sub(s, e)
                              Using pen As New Pen(ClrBorde, 1)
                                  e.Graphics.DrawRectangle(pen, 0, 0, pnl.Width - 1, pnl.Height - 1)
                              End Using
                          End Sub
End Sub

Private Shared Function CrearBoton(texto As String, loc As Point, sz As Size,
                                    bgColor As Color, fgColor As Color) As Button
    Dim btn As New Button With {
        .Text = texto, .Location = loc, .Size = sz,
        .Font = New Font("Segoe UI", 10, FontStyle.Bold),
        .BackColor = bgColor, .ForeColor = fgColor,
        .FlatStyle = FlatStyle.Flat, .Cursor = Cursors.Hand
    }
    ' Flat style with a zero border leaves only the background colour. BtnRegistrar later replaces
    ' the 10-point font with 9.5 bold.
    btn.FlatAppearance.BorderSize = 0
    Return btn
End Function

Private Sub AgregarLabel(parent As Control, texto As String, loc As Point)
    ' Labels are 130 wide from x = 32, so they end at 162, before the inputs start at 170.
    parent.Controls.Add(New Label With {
        .Text = texto, .Location = loc, .Size = New Size(130, 24),
        .Font = New Font("Segoe UI", 9.5),
        .ForeColor = ClrSubTexto,
        .TextAlign = ContentAlignment.MiddleLeft
    })
End Sub
End Class
