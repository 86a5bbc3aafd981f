''' <summary>
''' Servicio avanzado para gestionar notificaciones visual
''' </summary>
''' <remarks>
''' Proporciona métodos centralizados para mostrar diferentes tipos de notificaciones,
''' controlar su apariencia y comportamiento.
''' </remarks>
Public Class AdvancedNotificationService

    ' Singleton instance
    Private Shared _instance As AdvancedNotificationService
    ''' <summary>
    ''' This lock guards only the creation of the singleton. The history list is not locked.
    ''' </summary>
    Private Shared ReadOnly _lock As New Object()

    ' Colección de notificaciones activas
    Private _notifications As New List(Of NotificationInfo)

    ''' <summary>
    ''' Obtiene la instancia única del servicio de notificaciones
    ''' </summary>
    Public Shared ReadOnly Property Instance() As AdvancedNotificationService
        Get
            ' The double check means the lock is taken only until the instance exists.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New AdvancedNotificationService()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Muestra una notificación informativa
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    Public Sub ShowInfo(message As String, Optional title As String = "Información")
        ShowNotification(message, title, TypeDefinitions.NotificationType.Info)
    End Sub

    ''' <summary>
    ''' Muestra una notificación de éxito
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    Public Sub ShowSuccess(message As String, Optional title As String = "Éxito")
        ShowNotification(message, title, TypeDefinitions.NotificationType.Success)
    End Sub

    ''' <summary>
    ''' Muestra una notificación de advertencia
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    Public Sub ShowWarning(message As String, Optional title As String = "Advertencia")
        ShowNotification(message, title, TypeDefinitions.NotificationType.Warning)
    End Sub

    ''' <summary>
    ''' Muestra una notificación de error
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    Public Sub ShowError(message As String, Optional title As String = "Error")
        ShowNotification(message, title, TypeDefinitions.NotificationType.Error)
    End Sub

    ''' <summary>
    ''' Muestra una notificación genérica
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    ''' <param name="type">Tipo de notificación</param>
    Public Sub ShowNotification(message As String, title As String, type As TypeDefinitions.NotificationType)
        ' MessageBox.Show is modal, so this call blocks until the user dismisses the box. The
        ' entry is recorded only after that. If showing fails, nothing is recorded and the error
        ' is swallowed.
        Try
            Dim icon As MessageBoxIcon = GetIconForType(type)

            ' En una implementación avanzada, se podría usar una ventana personalizada
            ' MessageBox.Show no es ideal por bloqueo
            MessageBox.Show(message, title, MessageBoxButtons.OK, icon)

            ' Registrar la notificación para historial
            RegisterNotification(message, title, type)
        Catch ex As Exception
            ' Manejar cualquier error sin interrumpir el flujo principal
            ' En producción, se podría usar un sistema de logging
        End Try
    End Sub

    ''' <summary>
    ''' Muestra una notificación con opciones adicionales
    ''' </summary>
    ''' <param name="message">Mensaje a mostrar</param>
    ''' <param name="title">Título de la notificación</param>
    ''' <param name="type">Tipo de notificación</param>
    ''' <param name="buttons">Botones a mostrar</param>
    ''' <returns>Resultado de la interacción del usuario</returns>
    Public Function ShowNotificationWithOptions(message As String, title As String,
                                               type As TypeDefinitions.NotificationType,
                                               buttons As MessageBoxButtons) As DialogResult
        Try
            Dim icon As MessageBoxIcon = GetIconForType(type)

            ' Blocks until the user picks a button.
            Dim result As DialogResult = MessageBox.Show(message, title, buttons, icon)

            ' Registrar la notificación para historial
            RegisterNotification(message, title, type)

            Return result
        Catch ex As Exception
            ' Any failure returns Cancel, which callers cannot tell apart from the user choosing
            ' Cancel.
            Return DialogResult.Cancel
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el icono correspondiente al tipo de notificación
    ''' </summary>
    ''' <param name="type">Tipo de notificación</param>
    ''' <returns>Icono correspondiente</returns>
    Private Function GetIconForType(type As TypeDefinitions.NotificationType) As MessageBoxIcon
        Select Case type
            Case TypeDefinitions.NotificationType.Info
                Return MessageBoxIcon.Information
            Case TypeDefinitions.NotificationType.Success
                Return MessageBoxIcon.Information  ' MessageBox doesn't have Success, use Information
            Case TypeDefinitions.NotificationType.Warning
                Return MessageBoxIcon.Warning
            Case TypeDefinitions.NotificationType.Error
                Return MessageBoxIcon.Error
            ' Unrecognised types show no icon.
            Case Else
                Return MessageBoxIcon.None
        End Select
    End Function

    ''' <summary>
    ''' Registra una notificación para historial
    ''' </summary>
    ''' <param name="message">Mensaje</param>
    ''' <param name="title">Título</param>
    ''' <param name="type">Tipo</param>
    Private Sub RegisterNotification(message As String, title As String, type As TypeDefinitions.NotificationType)
        Try
            ' Crear objeto de notificación
            Dim notification As New NotificationInfo()
            notification.Message = message
            notification.Title = title
            notification.Type = type
            ' Uses local time, unlike the UTC timestamps in error reports.
            notification.Timestamp = DateTime.Now

            ' Agregar a la colección
            _notifications.Add(notification)

            ' Mantener solo las últimas 100 notificaciones
            If _notifications.Count > 100 Then
                ' Entries arrive one at a time, so removing the oldest once keeps the count at
                ' 100. For example, the 101st add drops index 0.
                _notifications.RemoveAt(0)
            End If
        Catch ex As Exception
            ' Silenciar errores en registro para no afectar el funcionamiento principal
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene el historial de notificaciones
    ''' </summary>
    ''' <returns>Lista de notificaciones</returns>
    Public Function GetNotificationHistory() As List(Of NotificationInfo)
        ' Returns a new list so callers cannot change the history. The NotificationInfo items are
        ' still the same shared objects.
        Return New List(Of NotificationInfo)(_notifications)
    End Function

    ''' <summary>
    ''' Limpia el historial de notificaciones
    ''' </summary>
    Public Sub ClearHistory()
        _notifications.Clear()
    End Sub

    ''' <summary>
    ''' Clase para almacenar información de notificaciones
    ''' </summary>
    Public Class NotificationInfo
        Public Property Message As String
        Public Property Title As String
        Public Property Type As TypeDefinitions.NotificationType
        Public Property Timestamp As DateTime
    End Class

End Class
