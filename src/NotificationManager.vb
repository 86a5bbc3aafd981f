''' <summary>
''' Gestor de notificaciones y mensajes al usuario
''' </summary>
Public Class NotificationManager
    ''' <summary>
    ''' Cola de notificaciones pendientes
    ''' </summary>
    Private Shared _notifications As New Queue(Of String)

    ''' <summary>
    ''' Indica si hay una notificación siendo mostrada
    ''' </summary>
    Private Shared _isShowing As Boolean = False

    ''' <summary>
    ''' Constructor del NotificationManager
    ''' </summary>
    Public Sub New()
        ' Constructor vacío
    End Sub

    ''' <summary>
    ''' Muestra una notificación al usuario
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    Public Sub Show(message As String, Optional title As String = "Notificación")
        ' Any exception from MessageBox is swallowed so the caller's flow continues, and the user
        ' then sees nothing.
        Try
            MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Silencioso para no afectar el flujo
        End Try
    End Sub

    ''' <summary>
    ''' Muestra un toast (notificación temporal)
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    ''' <param name="duration">Duración en milisegundos</param>
    Public Sub ShowToast(message As String, Optional duration As Integer = 3000)
    End Sub

    ''' <summary>
    ''' Agrega un mensaje a la cola de notificaciones
    ''' </summary>
    ''' <param name="message">Mensaje a encolar</param>
    Public Sub Queue(message As String)
        Try
            _notifications.Enqueue(message)
            ProcessQueue()
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    ''' <summary>
    ''' Limpia todas las notificaciones pendientes
    ''' </summary>
    Public Sub Clear()
        Try
            _notifications.Clear()
        Catch ex As Exception
            ' Silencioso
        End Try
    End Sub

    ''' <summary>
    ''' Procesa la cola de notificaciones
    ''' </summary>
    Private Sub ProcessQueue()
        ' The flag stops a nested call from starting a second drain loop. A message queued while a
        ' box is open is left in the queue, and the running While shows it next.
        If _isShowing OrElse _notifications.Count = 0 Then Exit Sub

        _isShowing = True

        Try
            While _notifications.Count > 0
                Dim nextMessage As String = _notifications.Dequeue()
                ' Each message blocks until the user closes it, so queued messages appear one
                ' after another, all with the default title.
                Show(nextMessage)
            End While
        Finally
            ' The flag is reset in Finally so an exception leaving the loop cannot leave it set
            ' and block every later drain.
            _isShowing = False
        End Try
    End Sub

    ''' <summary>
    ''' Muestra una notificación de éxito
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    Public Sub ShowSuccess(message As String)
        ' Unlike Show, these variants do not catch exceptions.
        MessageBox.Show(message, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Muestra una notificación de advertencia
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    Public Sub ShowWarning(message As String)
        MessageBox.Show(message, "Advertencia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Muestra una notificación de error
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    Public Sub ShowError(message As String)
        MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Muestra una notificación de pregunta
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    ''' <returns>True si el usuario responde Sí</returns>
    Public Function ShowQuestion(message As String) As Boolean
        ' Only a Yes answer returns True.
        Return MessageBox.Show(message, "Confirmación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function
End Class
