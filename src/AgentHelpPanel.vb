Public Class AgentHelpPanel
    Inherits UserControl

    ' Estado del panel
    Private _isExpanded As Boolean = True

    ' Lista para mantener el historial del chat
    Private _chatHistory As New List(Of String)()

    ' Constructor
    Public Sub New()
        ' Llamada requerida por el diseñador
        InitializeComponent()

        ' Configurar el control
        SetupControl()
    End Sub

    ' Configurar el control
    Private Sub SetupControl()
        ' Añadir mensaje de bienvenida
        AddChatMessage("Sistema", "Hola, soy Argemiro el asistente de Callavia. ¿En qué puedo ayudarte?", Color.Blue)
    End Sub

    ' Método para colapsar/expandir el panel
    Public Sub TogglePanel()
        ' The heights match the designer's sizes: 300 is the full control and 40 is the header.
        _isExpanded = Not _isExpanded

        If _isExpanded Then
            Me.Height = 300
            btnAgentToggle.Text = "−"
            rtbAgentChat.Visible = True
        Else
            Me.Height = 40
            btnAgentToggle.Text = "+"
            rtbAgentChat.Visible = False
        End If
    End Sub

    ' Evento click para el botón de toggle
    Private Sub BtnAgentToggle_Click(sender As Object, e As EventArgs) Handles btnAgentToggle.Click
        TogglePanel()
    End Sub

    ''' <summary>
    ''' Añade un mensaje al chat
    ''' </summary>
    Public Sub AddChatMessage(sender As String, message As String, color As Color)
        ' Esta línea es clave: asegurar que UI updates se hagan en el thread de UI
        If Me.InvokeRequired Then
            ' Invoke runs the same call synchronously on the UI thread. The Return stops this
            ' thread from touching the control as well.
            Me.Invoke(New Action(Of String, String, Color)(AddressOf AddChatMessage), sender, message, color)
            Return
        End If

        ' Obtener la hora actual
        Dim timestamp = DateTime.Now.ToString("HH:mm")

        ' Crear el texto con el formato [HH:MM] Remitente: mensaje
        Dim messageText = $"[{timestamp}] {sender}: {message}{Environment.NewLine}"

        ' Guardar posición actual
        rtbAgentChat.SelectionStart = rtbAgentChat.TextLength
        ' With zero length the new text is added without replacing anything, and the colour
        ' applies only to it.
        rtbAgentChat.SelectionLength = 0

        ' Cambiar color y añadir texto
        rtbAgentChat.SelectionColor = color
        rtbAgentChat.AppendText(messageText)
        ' Restores the default colour so later text does not inherit this message's colour.
        rtbAgentChat.SelectionColor = rtbAgentChat.ForeColor

        ' Scroll hacia abajo
        rtbAgentChat.ScrollToCaret()

        ' Guardar en historial
        _chatHistory.Add(messageText)
    End Sub

    ''' <summary>
    ''' Elimina el último mensaje (útil para mostrar "pensando...")
    ''' </summary>
    Private Sub RemoveLastMessage()
        ' Esta línea es clave: asegurar que UI updates se hagan en el thread de UI
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf RemoveLastMessage))
            Return
        End If

        If rtbAgentChat.Lines.Length > 0 Then
            ' Inicio de la última línea con texto (sin contar el salto de línea final)
            Dim lastLineStart = rtbAgentChat.Text.TrimEnd(ControlChars.Cr, ControlChars.Lf).LastIndexOf(ControlChars.Lf) + 1
            rtbAgentChat.Select(lastLineStart, rtbAgentChat.TextLength - lastLineStart)
            rtbAgentChat.SelectedText = ""
        End If
    End Sub

    ''' <summary>
    ''' Limpia el chat
    ''' </summary>
    Public Sub ClearChat()
        ' Esta línea es clave: asegurar que UI updates se hagan en el thread de UI
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf ClearChat))
            Return
        End If

        rtbAgentChat.Clear()
        _chatHistory.Clear()
        ' After clearing, the chat and history always hold this one notice, never nothing.
        AddChatMessage("Sistema", "Chat limpiado.", Color.Gray)
    End Sub

    ''' <summary>
    ''' Aplica los estilos del tema en base a la configuración del sistema
    ''' </summary>
    Public Sub ApplyThemeStyles()
        ' Any failure here is swallowed, and the header and send button keep their earlier
        ' colours.
        Try
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim buttonColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            ' Aplicar colores del tema al panel
            pnlHeader.BackColor = buttonColor

            ' Actualizar el color del botón enviar
            btnAgentSend.BackColor = buttonColor

        Catch ex As Exception
            ' Silenciar el error, no es crítico para el funcionamiento
        End Try
    End Sub

    ''' <summary>
    ''' Envía un mensaje y obtiene respuesta del agente
    ''' </summary>
    Public Async Function SendMessageAsync(message As String) As Task(Of String)
        ' Blank input only returns this text and adds nothing to the chat.
        If String.IsNullOrWhiteSpace(message) Then
            Return "Por favor, ingresa un mensaje."
        End If

        ' The "Pensando..." line is added last, so RemoveLastMessage deletes it once the reply
        ' arrives. Nothing may append to the chat between these steps.
        Dim thinkingShown As Boolean = False
        Try
            ' Mostrar mensaje del usuario
            AddChatMessage("Tú", message, Color.Black)

            ' Mostrar indicador de pensando
            AddChatMessage("Sistema", "Pensando...", Color.Gray)
            thinkingShown = True

            ' Obtener respuesta del agente
            Dim response = Await AgentIntegrationService.Instance.SendCommandAsync("message", New Dictionary(Of String, Object) From {
                {"message", message},
                {"context", "user_management"}
            })

            ' Eliminar el mensaje "pensando..."
            thinkingShown = False
            RemoveLastMessage()

            ' Mostrar respuesta del agente
            AddChatMessage("Asistente", response, Color.FromArgb(0, 120, 215))

            Return response
        Catch ex As Exception
            ' On failure the "Pensando..." line, if still shown, is removed before this error.
            If thinkingShown Then RemoveLastMessage()
            Dim errorMsg = $"Error: {ex.Message}"
            AddChatMessage("Sistema", errorMsg, Color.Red)
            Return errorMsg
        End Try
    End Function

    ''' <summary>
    ''' Input stays disabled until the reply arrives. SendMessageAsync catches errors, so it is
    ''' re-enabled after a failure too.
    ''' </summary>
    Private Async Sub BtnAgentSend_Click(sender As Object, e As EventArgs) Handles btnAgentSend.Click
        ' Obtener el mensaje
        Dim message = txtAgentInput.Text.Trim()

        ' Si está vacío, no hacer nada
        If String.IsNullOrWhiteSpace(message) Then Return

        ' Limpiar el campo de entrada
        txtAgentInput.Clear()

        ' Deshabilitar la entrada mientras procesa
        txtAgentInput.Enabled = False
        btnAgentSend.Enabled = False

        ' Enviar mensaje y obtener respuesta
        Await SendMessageAsync(message)

        ' Rehabilitar la entrada
        txtAgentInput.Enabled = True
        btnAgentSend.Enabled = True
        txtAgentInput.Focus()
    End Sub

    ''' <summary>
    ''' Maneja el evento KeyDown para el campo de entrada
    ''' </summary>
    Private Async Sub TxtAgentInput_KeyDown(sender As Object, e As KeyEventArgs) Handles txtAgentInput.KeyDown
        ' Si se presiona Enter, enviar el mensaje
        If e.KeyCode = Keys.Enter Then
            ' Keeps Enter from reaching the text box.
            e.SuppressKeyPress = True
            ' Verificar que el botón de envío exista
            If btnAgentSend IsNot Nothing Then
                ' Same steps as BtnAgentSend_Click, so keep both in step.
                Dim message = txtAgentInput.Text.Trim()

                If Not String.IsNullOrWhiteSpace(message) Then
                    txtAgentInput.Clear()
                    txtAgentInput.Enabled = False
                    btnAgentSend.Enabled = False

                    Await SendMessageAsync(message)

                    txtAgentInput.Enabled = True
                    btnAgentSend.Enabled = True
                    txtAgentInput.Focus()
                End If
            End If
        End If
    End Sub
End Class
