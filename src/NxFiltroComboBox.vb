Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' ComboBox especializado para filtros de panel.
''' Usado por NxFiltrosPanel.
''' </summary>
Public Class NxFiltroComboBox
    Inherits NxComboBoxLegible

    Public Sub New()
        MyBase.New()
        ' Valores por defecto para filtros: un poco más compactos
        Me.Font = New Font("Segoe UI", 9.5F)
        Me.Height = 32
        Me.MaxDropDownItems = 12
    End Sub

    ''' <summary>
    ''' Configura los items y selecciona el índice por defecto.
    ''' </summary>
    Public Function ConItems(ByVal items As String(), Optional ByVal defaultIndex As Integer = 0) As NxFiltroComboBox
        ' Clearing first makes repeated calls replace the list instead of appending to it.
        Me.Items.Clear()
        If items IsNot Nothing AndAlso items.Length > 0 Then
            Me.Items.AddRange(items)
            ' An out-of-range defaultIndex leaves nothing selected. Null or empty items leave the
            ' combo empty.
            If defaultIndex >= 0 AndAlso defaultIndex < items.Length Then
                Me.SelectedIndex = defaultIndex
            End If
        End If
        Return Me
    End Function

End Class
