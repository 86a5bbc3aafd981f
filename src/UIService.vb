Imports System.Windows.Forms

''' <summary>
''' Servicio centralizado para interacciones comunes con la interfaz de usuario
''' </summary>
Public Class UIService
    ''' <summary>
    ''' Muestra un formulario modal
    ''' </summary>
    Public Function ShowDialog(form As Form) As DialogResult
        Try
            ' Any exception, including a null form, returns Cancel, the same result as the
            ' user cancelling. The form is not disposed here and stays with the caller.
            Return form.ShowDialog()
        Catch ex As Exception
            Return DialogResult.Cancel
        End Try
    End Function
    
    ''' <summary>
    ''' Muestra un formulario modal (versión genérica)
    ''' </summary>
    Public Function ShowDialog(Of T As Form)() As DialogResult
        Try
            ' T needs a public parameterless constructor, otherwise Cancel is returned. The
            ' form is disposed on return, so only its DialogResult survives.
            Using form As T = Activator.CreateInstance(Of T)()
                Return form.ShowDialog()
            End Using
        Catch ex As Exception
            Return DialogResult.Cancel
        End Try
    End Function
    
    ''' <summary>
    ''' Muestra un mensaje informativo
    ''' </summary>
    Public Sub ShowMessage(message As String, Optional title As String = "Callavia Desktop")
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    
    ''' <summary>
    ''' Muestra una advertencia
    ''' </summary>
    Public Sub ShowWarning(message As String, Optional title As String = "Advertencia")
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    
    ''' <summary>
    ''' Muestra un mensaje de error
    ''' </summary>
    Public Sub ShowError(message As String, Optional title As String = "Error")
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    
    ''' <summary>
    ''' Muestra un diálogo de confirmación Sí/No
    ''' </summary>
    Public Function ShowQuestion(message As String, Optional title As String = "Confirmación") As Boolean
        ' Any result other than Yes returns False.
        Return MessageBox.Show(message, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function
    
    ''' <summary>
    ''' Fuerza la actualización de la interfaz
    ''' </summary>
    Public Sub UpdateUI(control As Control)
        Try
            control.Refresh()
            ' DoEvents runs queued messages now, so other event handlers, including another
            ' click, can execute before this returns.
            Application.DoEvents()
        Catch ex As Exception
            ' Simplemente ignorar errores
        End Try
    End Sub
    
    ''' <summary>
    ''' Centra un formulario en la pantalla
    ''' </summary>
    Public Sub CenterForm(form As Form)
        Try
            ' StartPosition only takes effect when the form is shown, so this must be called
            ' before showing it.
            form.StartPosition = FormStartPosition.CenterScreen
        Catch ex As Exception
            ' Simplemente ignorar errores
        End Try
    End Sub
End Class
