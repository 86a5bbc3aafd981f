''' <summary>
''' Combo box that answers DebeQuitarSeleccion true only while unfocused and resets key presses to
''' unhandled after base processing.
''' </summary>
Public Class NxComboBoxAutocomplete
    Inherits NxComboBoxLegible
    Protected Overrides Function DebeQuitarSeleccion() As Boolean
        Return Not Me.Focused
    End Function
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' Undoes any Handled flag the base set, so the typed character still reaches default text
        ' entry.
        e.Handled = False
    End Sub
End Class
