' Shows a fixed-size dialog where the user picks a new payment method for one sale and gives a
' reason, then returns both through read-only properties. The constructor builds every control in
' code, fills the list from VentaMetodoService.MetodosValidos and preselects an option.
' RevalidarUI runs whenever the choice or the reason changes, and once when the form is first
' shown. It keeps Aceptar disabled while the input is invalid. Callers read MetodoSeleccionado and
' Motivo after the dialog closes with OK.
Option Strict On
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>Dialogo para cambiar el medio de pago de una venta. Carga medios validos desde VentaMetodoService.MetodosValidos, exige motivo >=5 caracteres y expone el medio elegido y el motivo como propiedades publicas.</summary>
Public Class FrmCambioMetodo
    Inherits Form

    Private _ventaId As Integer
    Private _metodoActual As String

    Private _cmbMetodo As ComboBox
    Private _txtMotivo As TextBox
    Private _btnAceptar As Button
    Private _btnCancelar As Button
    Private _lblValidacion As Label

    Public ReadOnly Property MetodoSeleccionado As String
        Get
            ' Returns an empty string when nothing is selected, for instance when MetodosValidos
            ' yielded no items or every item matched the current method.
            If _cmbMetodo Is Nothing OrElse _cmbMetodo.SelectedItem Is Nothing Then Return String.Empty
            Return _cmbMetodo.SelectedItem.ToString()
        End Get
    End Property

    Public ReadOnly Property Motivo As String
        Get
            If _txtMotivo Is Nothing Then Return String.Empty
            ' The reason is trimmed, so the value matches what RevalidarUI measured against the
            ' five-character minimum.
            Return _txtMotivo.Text.Trim()
        End Get
    End Property

    Public Sub New(ventaId As Integer, metodoActual As String)
        _ventaId = ventaId
        ' A Nothing current method becomes an empty string, so the later case-insensitive
        ' comparisons and the "(no definido)" label need no null checks.
        _metodoActual = If(metodoActual, String.Empty)
        ConstruirUI()
    End Sub

    Private Sub ConstruirUI()
        Text = String.Format("Cambiar medio de pago - Venta #{0}", _ventaId)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 270)
        KeyPreview = True

        Dim lblActualT As New Label() With {
            .Text = "Medio actual:",
            .Location = New Point(20, 20),
            .Size = New Size(110, 22),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dim lblActualV As New Label() With {
            .Text = If(String.IsNullOrEmpty(_metodoActual), "(no definido)", _metodoActual),
            .Location = New Point(140, 20),
            .Size = New Size(260, 22),
            .Font = New Font(Font, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        Dim lblNuevoT As New Label() With {
            .Text = "Medio nuevo:",
            .Location = New Point(20, 55),
            .Size = New Size(110, 22),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        _cmbMetodo = New ComboBox() With {
            .Location = New Point(140, 53),
            .Size = New Size(260, 26),
            .DropDownStyle = ComboBoxStyle.DropDownList
        }
        For Each m In VentaMetodoService.MetodosValidos
            _cmbMetodo.Items.Add(m)
        Next
        ' Preselects the first option that differs from the current method, ignoring case: with
        ' current "a" and items "A", "B", index 1 is chosen. If the list is empty or every item
        ' equals the current method, nothing is selected and validation asks for a choice.
        For i As Integer = 0 To _cmbMetodo.Items.Count - 1
            If Not String.Equals(_cmbMetodo.Items(i).ToString(), _metodoActual, StringComparison.OrdinalIgnoreCase) Then
                _cmbMetodo.SelectedIndex = i
                Exit For
            End If
        Next

        Dim lblMotivoT As New Label() With {
            .Text = "Motivo (min 5):",
            .Location = New Point(20, 90),
            .Size = New Size(110, 22),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        ' MaxLength caps the reason at 500 characters, while RevalidarUI only enforces the lower
        ' bound.
        _txtMotivo = New TextBox() With {
            .Location = New Point(140, 90),
            .Size = New Size(260, 80),
            .Multiline = True,
            .MaxLength = 500,
            .ScrollBars = ScrollBars.Vertical
        }

        _lblValidacion = New Label() With {
            .Location = New Point(20, 185),
            .Size = New Size(380, 24),
            .ForeColor = Color.FromArgb(180, 30, 30),
            .Text = "",
            .TextAlign = ContentAlignment.MiddleLeft
        }

        _btnAceptar = New Button() With {
            .Text = "Aceptar",
            .Location = New Point(220, 220),
            .Size = New Size(85, 32),
            .DialogResult = DialogResult.OK
        }
        _btnCancelar = New Button() With {
            .Text = "Cancelar",
            .Location = New Point(315, 220),
            .Size = New Size(85, 32),
            .DialogResult = DialogResult.Cancel
        }
        AcceptButton = _btnAceptar
        CancelButton = _btnCancelar

        Controls.AddRange(New Control() {
            lblActualT, lblActualV, lblNuevoT, _cmbMetodo,
            lblMotivoT, _txtMotivo, _lblValidacion,
            _btnAceptar, _btnCancelar
        })

        ' Handlers are attached only after the initial selection, so that assignment does not
        ' trigger validation. The Shown handler runs the first check, so the label and Aceptar
        ' reflect the starting state.
        AddHandler _txtMotivo.TextChanged, AddressOf RevalidarUI
        AddHandler _cmbMetodo.SelectedIndexChanged, AddressOf RevalidarUI
        AddHandler Me.Shown, Sub(s, e) RevalidarUI(Nothing, EventArgs.Empty)
    End Sub

    Private Sub RevalidarUI(sender As Object, e As EventArgs)
        Dim msg As String = Nothing
        ' Checks run in order and only the first failure is shown: no selection, then the same
        ' method as the current one ignoring case, then a trimmed reason shorter than five
        ' characters. For example, "  abc  " counts as 3 and fails.
        If _cmbMetodo.SelectedItem Is Nothing OrElse String.IsNullOrWhiteSpace(_cmbMetodo.SelectedItem.ToString()) Then
            msg = "Selecciona un medio de pago."
        ElseIf String.Equals(_cmbMetodo.SelectedItem.ToString(), _metodoActual, StringComparison.OrdinalIgnoreCase) Then
            msg = "El medio nuevo debe ser distinto al actual."
        ElseIf _txtMotivo.Text.Trim().Length < 5 Then
            msg = "El motivo es obligatorio (minimo 5 caracteres)."
        End If
        _lblValidacion.Text = If(msg, String.Empty)
        ' Aceptar is enabled only when every check passed. Because it carries DialogResult.OK,
        ' clicking it while enabled closes the dialog with OK.
        _btnAceptar.Enabled = (msg Is Nothing)
    End Sub
End Class
