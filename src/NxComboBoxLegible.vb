' Subclasses ComboBox to show larger, owner-drawn rows in fixed colours and to keep the edit text
' from ever appearing highlighted. The native edit selection is cleared through one helper on each
' paint, on handle creation, and on focus, enable and drop-down changes. Index and text changes
' defer that same helper with BeginInvoke. Typed characters are swallowed, while items are drawn
' with their own background, text and focus rectangle.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class NxComboBoxLegible
    Inherits ComboBox

    Private Const CB_SETEDITSEL As Integer = &H142
    Private Const WM_PAINT As Integer = &HF
    Private Const WM_ERASEBKGND As Integer = &H14

    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Private Shared Function SendMessage(hWnd As IntPtr,
                                        msg As Integer,
                                        wParam As IntPtr,
                                        lParam As IntPtr) As IntPtr
    End Function

    Public Sub New()
        MyBase.New()

        SetStyle(ControlStyles.OptimizedDoubleBuffer Or
                 ControlStyles.AllPaintingInWmPaint Or
                 ControlStyles.ResizeRedraw, True)
        UpdateStyles()

        DropDownStyle = ComboBoxStyle.DropDown
        FlatStyle = FlatStyle.Standard
        BackColor = Color.White
        ForeColor = Color.FromArgb(30, 30, 30)

        DrawMode = DrawMode.OwnerDrawFixed
        ItemHeight = 28
        FormattingEnabled = True
        IntegralHeight = False

        AutoCompleteMode = AutoCompleteMode.SuggestAppend
        AutoCompleteSource = AutoCompleteSource.ListItems

        Tag = "NX_LEGIBLE"
    End Sub

    ''' <summary>
    ''' Returns early when the hook declines, and also before the handle exists or after disposal.
    ''' Any exception from the send is swallowed, so clearing the selection never interrupts
    ''' painting or events.
    ''' </summary>
    Private Sub QuitarSeleccionWin32()
        If Not DebeQuitarSeleccion() Then Return

        Try
            If IsHandleCreated AndAlso Not IsDisposed Then
                ' lParam -1 puts -1 in both the low and high words, and a start of -1 tells the
                ' control to remove the current selection.
                SendMessage(Handle, CB_SETEDITSEL, IntPtr.Zero, New IntPtr(-1))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hook that lets a derived class return False to keep the native selection behaviour.
    ''' </summary>
    Protected Overridable Function DebeQuitarSeleccion() As Boolean
        Return True
    End Function

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_ERASEBKGND Then
            ' A result of 1 reports the background as already erased, so only the double-buffered
            ' paint draws it.
            m.Result = New IntPtr(1)
            Return
        End If

        If m.Msg = WM_PAINT Then
            ' Clears the selection before the base paint, so the highlight is never drawn.
            QuitarSeleccionWin32()
        End If

        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        QuitarSeleccionWin32()
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        If IsHandleCreated Then
            ' Deferred until the current message is processed, so a selection the base control
            ' sets afterwards is still removed.
            BeginInvoke(CType(Sub() QuitarSeleccionWin32(), MethodInvoker))
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        If IsHandleCreated Then
            BeginInvoke(CType(Sub() QuitarSeleccionWin32(), MethodInvoker))
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        MyBase.OnEnabledChanged(e)
        QuitarSeleccionWin32()
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        MyBase.OnEnter(e)
        QuitarSeleccionWin32()
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
        MyBase.OnLostFocus(e)
        QuitarSeleccionWin32()
    End Sub

    Protected Overrides Sub OnDropDownClosed(e As EventArgs)
        MyBase.OnDropDownClosed(e)
        QuitarSeleccionWin32()
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        ' Marked handled before the base call, so typed characters never reach the edit text.
        e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        MyBase.OnDrawItem(e)

        ' ComboBoxEdit means the edit portion is being drawn rather than a list row.
        Dim quedo_campo As Boolean =
        (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit
        Dim seleccionado As Boolean =
        (e.State And DrawItemState.Selected) = DrawItemState.Selected

        Dim fondo As Color
        If quedo_campo Then
            ' The edit portion turns light grey when disabled, while list rows keep their colours.
            fondo = If(Enabled, Color.White, Color.FromArgb(245, 245, 245))
        ElseIf seleccionado Then
            fondo = Color.FromArgb(230, 238, 250)
        Else
            fondo = Color.White
        End If

        Using bg As New SolidBrush(fondo)
            e.Graphics.FillRectangle(bg, e.Bounds)
        End Using

        ' An index of -1, as when nothing is selected, gets only the background fill.
        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            Dim texto As String = GetItemText(Items(e.Index))
            Dim colorTexto As Color =
                If(Enabled, Color.FromArgb(30, 30, 30), Color.FromArgb(110, 110, 110))

            Using br As New SolidBrush(colorTexto)
                ' The text box is inset 6 px on the left and 2 px on the right and top. For
                ' example, bounds of (0,0,200,28) give (6,2,192,26).
                Dim rect As New Rectangle(e.Bounds.Left + 6,
                                          e.Bounds.Top + 2,
                                          e.Bounds.Width - 8,
                                          e.Bounds.Height - 2)

                Using sf As New StringFormat With {
                    .LineAlignment = StringAlignment.Center,
                    .Alignment = StringAlignment.Near
                }

                    e.Graphics.DrawString(texto, Font, br, rect, sf)
                End Using
            End Using
        End If

        ' The focus rectangle marks only the highlighted list row, never the edit portion.
        If seleccionado AndAlso Not quedo_campo Then
            e.DrawFocusRectangle()
        End If
    End Sub

End Class
