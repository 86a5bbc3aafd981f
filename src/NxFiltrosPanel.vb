' Lays out filter controls side by side in a caller-supplied panel. Each Agregar* call takes the
' next column index, equal to the number of filters added so far, and places an optional bold
' label on the top row and the control below it at the x position from PosX. The order of calls
' alone decides each filter's position, and nothing is ever removed. The internal list of
' FiltroInfo entries is what Reset, SetEnabled and GetFiltro walk over. Option Compare Text makes
' the "=" string comparisons case-insensitive, which affects the placeholder check in
' AgregarFiltroTexto.
Option Compare Text
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

''' <summary>
''' Panel de filtros compacto, proporcional y sin scroll.
''' </summary>
Public Class NxFiltrosPanel
    Private _hostPanel As Panel
    ''' <summary>
    ''' Entries are appended in column order, so an entry's list index equals its Column value;
    ''' GetFiltro relies on this.
    ''' </summary>
    Private _filtros As New List(Of FiltroInfo)
    Private _columnWidth As Integer = COLUMN_WIDTH_DEFAULT

    ' Constantes de layout
    Public Const FILTER_HEIGHT_MULTI As Integer = 94
    Private Const LABEL_HEIGHT As Integer = 24
    ''' <summary>
    ''' Despite its name, this value is used as the Y coordinate of the controls row: a label starts
    ''' at PADDING_TOP (8) and is 24 high, so it ends exactly at 32.
    ''' </summary>
    Private Const CONTROL_HEIGHT As Integer = 32
    Private Const COLUMN_GAP As Integer = 12
    Private Const COLUMN_WIDTH_DEFAULT As Integer = 140
    Private Const PADDING_LEFT As Integer = 12
    Private Const PADDING_TOP As Integer = 8

    ''' <summary>
    ''' Pairs each added control with its label, which is Nothing for buttons, and its column index.
    ''' </summary>
    Private Class FiltroInfo
        Public Property Label As Label
        Public Property Control As Control
        Public Property Column As Integer
    End Class

    Public ReadOnly Property HostPanel As Panel
        Get
            Return _hostPanel
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _filtros.Count
        End Get
    End Property

    ''' <summary>
    ''' A null panel throws ArgumentNullException. The panel's height is overwritten with the given
    ''' height, and columnWidth is used for every label and control added later.
    ''' </summary>
    Public Sub New(ByVal hostPanel As Panel, Optional ByVal height As Integer = FILTER_HEIGHT_MULTI,
                   Optional ByVal columnWidth As Integer = COLUMN_WIDTH_DEFAULT)
        If hostPanel Is Nothing Then Throw New ArgumentNullException(NameOf(hostPanel))
        _hostPanel = hostPanel
        _hostPanel.Height = height
        _columnWidth = columnWidth
    End Sub

    ' ========== CONSTRUCTOR DE FILTROS ==========

    Public Function AgregarFiltroCombo(ByVal labelText As String,
                                        ByVal items As String(),
                                        Optional ByVal defaultIndex As Integer = 0,
                                        Optional ByVal onChanged As EventHandler = Nothing) As NxFiltroComboBox
        ' For example, with two filters already added and the default width, col is 2 and the
        ' combo is placed at x = 12 + 2 * (140 + 12) = 316.
        Dim col = _filtros.Count
        Dim lbl = CrearLabel(labelText, col)
        Dim cmb = New NxFiltroComboBox()
        ' If defaultIndex falls outside the items, the combo is left with no selection.
        cmb.ConItems(items, defaultIndex)
        cmb.Width = _columnWidth
        cmb.Location = New Point(PosX(col), CONTROL_HEIGHT)

        ' The handler is attached after ConItems has set the initial selection, so building the
        ' filter does not fire onChanged.
        If onChanged IsNot Nothing Then
            AddHandler cmb.SelectedIndexChanged, onChanged
        End If

        _hostPanel.Controls.Add(lbl)
        _hostPanel.Controls.Add(cmb)
        _filtros.Add(New FiltroInfo With {.Label = lbl, .Control = cmb, .Column = col})
        Return cmb
    End Function

    Public Function AgregarFiltroFecha(ByVal labelText As String,
                                        Optional ByVal defaultDate As Date? = Nothing) As DateTimePicker
        Dim col = _filtros.Count
        Dim lbl = CrearLabel(labelText, col)
        Dim dtp = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Short,
            .Font = New Font("Segoe UI", 9.5F),
            .Width = _columnWidth
        }

        ' Without a default date, the picker keeps the value it was created with.
        If defaultDate.HasValue Then dtp.Value = defaultDate.Value
        dtp.Location = New Point(PosX(col), CONTROL_HEIGHT)

        _hostPanel.Controls.Add(lbl)
        _hostPanel.Controls.Add(dtp)
        _filtros.Add(New FiltroInfo With {.Label = lbl, .Control = dtp, .Column = col})
        Return dtp
    End Function

    Public Function AgregarFiltroTexto(ByVal labelText As String,
                                        Optional ByVal placeholder As String = "") As TextBox
        Dim col = _filtros.Count
        Dim lbl = CrearLabel(labelText, col)
        Dim txt = New TextBox() With {.Font = New Font("Segoe UI", 9.5F), .Width = _columnWidth}

        txt.Location = New Point(PosX(col), CONTROL_HEIGHT)

        ' Placeholder simulado
        If Not String.IsNullOrEmpty(placeholder) Then
            ' The placeholder is stored as real Text, so reading Text on an untouched box returns
            ' the placeholder string, not an empty one.
            txt.Text = placeholder
            txt.ForeColor = Color.Gray
            ' Both lambdas capture txt and placeholder. Because of Option Compare Text, text that
            ' matches the placeholder in any letter case is also cleared when the box gets focus.
            AddHandler txt.GotFocus, Sub(s, e)
                                         If txt.Text = placeholder Then
                                             txt.Text = ""
                                             txt.ForeColor = Color.Black
                                         End If
                                     End Sub
            AddHandler txt.LostFocus, Sub(s, e)
                                          If String.IsNullOrEmpty(txt.Text) Then
                                              txt.Text = placeholder
                                              txt.ForeColor = Color.Gray
                                          End If
                                      End Sub
        End If

        _hostPanel.Controls.Add(lbl)
        _hostPanel.Controls.Add(txt)
        _filtros.Add(New FiltroInfo With {.Label = lbl, .Control = txt, .Column = col})
        Return txt
    End Function

    Public Function AgregarBotonBusqueda(ByVal onClick As EventHandler) As Button
        Dim col = _filtros.Count
        Dim btn = NxButtonHelper.CreateIconButton(NxButtonHelper.NxIcon.Lupa)
        ' Raised 6 pixels so the 44-pixel icon button overlaps the 32-pixel controls row. It spans
        ' y = 26 to 70 and has no label.
        btn.Location = New Point(PosX(col), CONTROL_HEIGHT - 6)
        AddHandler btn.Click, onClick

        _hostPanel.Controls.Add(btn)
        ' A button still takes a column, so any filter added afterward moves one column further
        ' right.
        _filtros.Add(New FiltroInfo With {.Label = Nothing, .Control = btn, .Column = col})
        Return btn
    End Function

    ''' <summary>
    ''' Agrega un botón de icono estandarizado (lupa, lápiz, impresora, etc.) al panel de filtros.
    ''' </summary>
    Public Function AgregarBotonIcon(ByVal icon As NxButtonHelper.NxIcon, ByVal onClick As EventHandler) As Button
        Dim col = _filtros.Count
        Dim btn = NxButtonHelper.CreateIconButton(icon)
        btn.Location = New Point(PosX(col), CONTROL_HEIGHT - 6)
        AddHandler btn.Click, onClick

        _hostPanel.Controls.Add(btn)
        _filtros.Add(New FiltroInfo With {.Label = Nothing, .Control = btn, .Column = col})
        Return btn
    End Function

    ' ========== MÉTODOS AUXILIARES ==========

    Private Function CrearLabel(ByVal text As String, ByVal col As Integer) As Label
        Return New Label() With {
            .Text = text,
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(60, 60, 60),
            .AutoSize = False,
            .Width = _columnWidth,
            .Height = LABEL_HEIGHT,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Location = New Point(PosX(col), PADDING_TOP)
        }
    End Function

    Private Function PosX(ByVal col As Integer) As Integer
        ' Each column advances by the column width plus the 12-pixel gap. With the default width,
        ' column 0 is at x = 12 and column 1 at x = 164.
        Return PADDING_LEFT + col * (_columnWidth + COLUMN_GAP)
    End Function

    ' ========== API PÚBLICA ==========

    ''' <summary>
    ''' Reinicia todos los filtros a su estado por defecto.
    ''' </summary>
    Public Sub Reset()
        ' Combos return to index 0 regardless of the defaultIndex used when they were added, text
        ' boxes are emptied, and dates are set to today. Buttons are skipped.
        For Each f In _filtros
            If TypeOf f.Control Is NxFiltroComboBox Then
                Dim cmb = CType(f.Control, NxFiltroComboBox)
                If cmb.Items.Count > 0 Then cmb.SelectedIndex = 0
            ElseIf TypeOf f.Control Is TextBox Then
                CType(f.Control, TextBox).Clear()
            ElseIf TypeOf f.Control Is DateTimePicker Then
                CType(f.Control, DateTimePicker).Value = Date.Today
            End If
        Next
    End Sub

    ''' <summary>
    ''' Habilita o deshabilita todos los filtros.
    ''' </summary>
    Public Sub SetEnabled(ByVal enabled As Boolean)
        For Each f In _filtros
            ' Applies to every entry, so the search and icon buttons are enabled or disabled along
            ' with the filters.
            f.Control.Enabled = enabled
        Next
    End Sub

    ''' <summary>
    ''' Obtiene el control de filtro por posición de columna.
    ''' </summary>
    Public Function GetFiltro(ByVal columna As Integer) As Control
        ' An out-of-range index returns Nothing instead of throwing. The index is the order in
        ' which the filter was added, with buttons included.
        If columna < 0 OrElse columna >= _filtros.Count Then Return Nothing
        Return _filtros(columna).Control
    End Function
End Class
