' A modal dialog that shifts one secondary price column of every product by a fixed peso amount,
' computed from the Precio column. The constructor builds every control in code and then fills the
' price choice from the configured number of prices. Txt_Monto accepts digits through KeyPress and
' regroups them with es-CO thousands separators on each change, guarded by _updatingMask. Aplicar
' strips the grouping, validates and confirms, then runs one UPDATE over Conexion_Datos and closes
' with OK. Cancelar closes with Cancel through its DialogResult.
Option Compare Text

Imports System.Data.OleDb
Imports System.Globalization

Public Class FrmAjustePrecios

    ''' <summary>
    ''' Set while Txt_Monto_TextChanged rewrites the text, so the TextChanged raised by that rewrite
    ''' returns at once instead of recursing.
    ''' </summary>
    Private _updatingMask As Boolean = False

    Public Sub New()
        MyBase.New()
        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        Text = "Ajustar lista de precios"
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New System.Drawing.Size(480, 340)
        AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        BackColor = Color_Fondo

        Lbl_Titulo = New System.Windows.Forms.Label With {
            .Text = "Ajuste masivo de precios",
            .Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold),
            .ForeColor = Color_Label,
            .BackColor = Color_Form,
            .AutoSize = False,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Location = New System.Drawing.Point(0, 0),
            .Size = New System.Drawing.Size(480, 40)
        }
        Controls.Add(Lbl_Titulo)

        Lbl_Precio = New System.Windows.Forms.Label With {
            .Text = "Precio a modificar:",
            .Location = New System.Drawing.Point(30, 65),
            .Size = New System.Drawing.Size(160, 24),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!)
        }
        Controls.Add(Lbl_Precio)

        Cmb_Precio = New System.Windows.Forms.ComboBox With {
            .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList,
            .Location = New System.Drawing.Point(200, 62),
            .Size = New System.Drawing.Size(240, 28),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!)
        }
        Controls.Add(Cmb_Precio)

        Lbl_Accion = New System.Windows.Forms.Label With {
            .Text = "Accion:",
            .Location = New System.Drawing.Point(30, 110),
            .Size = New System.Drawing.Size(160, 24),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!)
        }
        Controls.Add(Lbl_Accion)

        Rdb_Aumentar = New System.Windows.Forms.RadioButton With {
            .Text = "Aumentar precio",
            .Location = New System.Drawing.Point(200, 108),
            .Size = New System.Drawing.Size(240, 26),
            .Checked = True,
            .Font = New System.Drawing.Font("Segoe UI", 10.0!)
        }
        Controls.Add(Rdb_Aumentar)

        Rdb_Rebajar = New System.Windows.Forms.RadioButton With {
            .Text = "Rebajar precio",
            .Location = New System.Drawing.Point(200, 138),
            .Size = New System.Drawing.Size(240, 26),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!)
        }
        Controls.Add(Rdb_Rebajar)

        Lbl_Monto = New System.Windows.Forms.Label With {
            .Text = "Monto (COP):",
            .Location = New System.Drawing.Point(30, 180),
            .Size = New System.Drawing.Size(160, 24),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!)
        }
        Controls.Add(Lbl_Monto)

        Txt_Monto = New System.Windows.Forms.TextBox With {
            .Location = New System.Drawing.Point(200, 177),
            .Size = New System.Drawing.Size(240, 28),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!),
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        }
        AddHandler Txt_Monto.KeyPress, AddressOf Txt_Monto_KeyPress
        AddHandler Txt_Monto.TextChanged, AddressOf Txt_Monto_TextChanged
        Controls.Add(Txt_Monto)

        Lbl_Ayuda = New System.Windows.Forms.Label With {
            .Text = "Formula: Precio_N = Precio_1 +/- monto, aplicado a todos los productos.",
            .Location = New System.Drawing.Point(30, 220),
            .Size = New System.Drawing.Size(420, 40),
            .Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic),
            .ForeColor = System.Drawing.Color.Gray
        }
        Controls.Add(Lbl_Ayuda)

        Btn_Cancelar = New System.Windows.Forms.Button With {
            .Text = "Cancelar",
            .Location = New System.Drawing.Point(240, 280),
            .Size = New System.Drawing.Size(100, 40),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold),
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat,
            .ForeColor = Color_Label,
            .BackColor = Color_Form_Oscuro,
            .DialogResult = System.Windows.Forms.DialogResult.Cancel
        }
        Controls.Add(Btn_Cancelar)

        Btn_Aceptar = New System.Windows.Forms.Button With {
            .Text = "Aplicar",
            .Location = New System.Drawing.Point(350, 280),
            .Size = New System.Drawing.Size(100, 40),
            .Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold),
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat,
            .ForeColor = Color_Label,
            .BackColor = Color_Form
        }
        AddHandler Btn_Aceptar.Click, AddressOf Btn_Aceptar_Click
        Controls.Add(Btn_Aceptar)

        ' Enter raises Aplicar's Click, so it goes through the same validation. Escape closes
        ' through Btn_Cancelar's DialogResult.Cancel.
        AcceptButton = Btn_Aceptar
        CancelButton = Btn_Cancelar

        ' Runs last because it fills Cmb_Precio, which must already exist.
        CargarOpcionesPrecio()
    End Sub

    Private Sub CargarOpcionesPrecio()
        Try
            Dim cantidad As Integer = 1
            ' Integer.TryParse writes 0 on failure, replacing the default of 1. Both values leave
            ' the combo empty, and Aplicar then asks for a selection.
            Integer.TryParse(Tabla_Configuracion.Rows(0)("Cantidad_Precios").ToString, cantidad)

            ' Precio 1 is never offered. A setting of 3 lists "Precio 2" and "Precio 3", and a
            ' setting of 2 lists only "Precio 2".
            If cantidad >= 2 Then Cmb_Precio.Items.Add("Precio 2")
            If cantidad >= 3 Then Cmb_Precio.Items.Add("Precio 3")

            If Cmb_Precio.Items.Count > 0 Then
                Cmb_Precio.SelectedIndex = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Txt_Monto_KeyPress(sender As Object, e As KeyPressEventArgs)
        ' Control characters such as Backspace and Ctrl+V still pass. Pasted text may hold other
        ' characters, and TextChanged filters those out.
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Txt_Monto_TextChanged(sender As Object, e As EventArgs)
        If _updatingMask Then Exit Sub

        _updatingMask = True
        Try
            ' Drops the group separators and any pasted non-digits. "1.2345" becomes "12345".
            Dim digits As String = New String(Txt_Monto.Text.Where(AddressOf Char.IsDigit).ToArray())
            ' Setting Text to "" raises TextChanged again, which the flag ignores. The Finally
            ' still clears the flag after Exit Sub.
            If digits.Length = 0 Then
                Txt_Monto.Text = ""
                Exit Sub
            End If
            ' More digits than Long can hold make Parse throw, and the catch leaves the text as
            ' typed.
            Dim value As Long = Long.Parse(digits)
            Dim culture As New CultureInfo("es-CO")
            ' es-CO groups with "." and N0 gives no decimals, so 12345 shows as "12.345".
            Dim formatted As String = value.ToString("N0", culture)

            ' Stores the caret as a distance from the end, because inserted separators shift
            ' positions from the start. Typing the 5 at the end of "1.234" gives "1.2345",
            ' distance 0, so the caret lands at the end of "12.345".
            Dim caretFromEnd As Integer = Txt_Monto.Text.Length - Txt_Monto.SelectionStart
            Txt_Monto.Text = formatted
            Txt_Monto.SelectionStart = Math.Max(0, Txt_Monto.Text.Length - caretFromEnd)
            Txt_Monto.SelectionLength = 0
        Catch ex As Exception

        Finally
            _updatingMask = False
        End Try
    End Sub

    Private Sub Btn_Aceptar_Click(sender As Object, e As EventArgs)
        If Cmb_Precio.SelectedItem Is Nothing Then
            MessageBox.Show("Selecciona el precio a modificar.", "Falta seleccion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Removes the es-CO separators again, so "5.000" is read as 5000.
        Dim montoTexto As String = New String(Txt_Monto.Text.Where(AddressOf Char.IsDigit).ToArray())
        Dim monto As Integer = 0
        ' Monto is an Integer, so an amount above Integer.MaxValue fails TryParse and gets the
        ' same warning as empty or zero.
        If Not Integer.TryParse(montoTexto, monto) OrElse monto <= 0 Then
            MessageBox.Show("Ingresa un monto valido en pesos (mayor a 0).", "Monto invalido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Txt_Monto.Focus()
            Exit Sub
        End If

        ' Option Compare Text makes this comparison case-insensitive. Any item other than "Precio
        ' 3" maps to Precio_2.
        Dim columna As String = If(Cmb_Precio.SelectedItem.ToString = "Precio 3", "Precio_3", "Precio_2")
        Dim etiqueta As String = columna.Replace("_", " ")
        Dim operador As String = If(Rdb_Rebajar.Checked, "-", "+")
        Dim accionTexto As String = If(Rdb_Rebajar.Checked, "Rebajar", "Aumentar")

        ' {monto:N0} here formats with the current culture, not es-CO, so the grouping can differ
        ' from the text box.
        If MessageBox.Show(
            $"Se aplicara a TODOS los productos:{vbNewLine}{vbNewLine}" &
            $"  {etiqueta} = Precio 1 {operador} {monto:N0}{vbNewLine}{vbNewLine}" &
            $"Accion: {accionTexto} {monto:N0} pesos en {etiqueta}.{vbNewLine}{vbNewLine}" &
            "Esta accion no se puede deshacer. Continuar?",
            "Confirmar ajuste masivo",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question
        ) <> DialogResult.Yes Then
            Exit Sub
        End If

        Try
            ' Columna and operador come from fixed choices and monto is a validated Integer.
            ' Choosing Precio 2, Rebajar and 5000 gives "UPDATE Productos SET Precio_2 = Precio -
            ' 5000", with no WHERE clause, so every row changes.
            Dim sql As String = $"UPDATE Productos SET {columna} = Precio {operador} {monto}"
            ' ExecuteNonQuery returns the count of updated rows, which the next message reports.
            Dim afectados As Integer = New OleDbCommand(sql, Conexion_Datos).ExecuteNonQuery()
            MessageBox.Show($"Ajuste aplicado a {afectados} producto(s).", "Listo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The OK result tells the caller of ShowDialog that prices changed.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' The form stays open on failure, so the user can retry or cancel.
            MessageBox.Show("Error aplicando ajuste: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
