' Shows a warning dialog about an unavailable printer that stays on top of other windows, centered
' on screen. On load it fills in three fixed troubleshooting steps, decides whether the agent
' button appears, and applies the shared theme colors. Accepting closes the dialog with an OK
' result. The agent button sends the same instructions to the agent integration service and shows
' whatever answer comes back in a message box.
Option Compare Text

Imports Callavia.Services.DTOs.Integration

Public Class FrmNotificacionImpresora

    ''' <summary>
    ''' The caption can be overridden per caller. TopMost keeps the warning from being hidden behind
    ''' the main window.
    ''' </summary>
    Public Sub New(Optional ByVal titulo As String = "Impresora no disponible")
        InitializeComponent()

        Me.Text = titulo
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
    End Sub

    ''' <summary>
    ''' Button visibility is decided before the theme is applied, and AplicarColoresTema never
    ''' touches the agent button, so that button's look comes only from ConfigurarBotonAgente.
    ''' </summary>
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarInstrucciones()
        ConfigurarBotonAgente()
        AplicarColoresTema()
    End Sub

    Private Sub CargarInstrucciones()
        LblIntro.Text = "La impresora no está disponible. Verifique lo siguiente:"
        LblPaso1Text.Text = "Verificar si está encendida"
        LblPaso2Text.Text = "Verificar que esté conectada correctamente al PC por USB"
        LblPaso3Text.Text = "Verificar que tenga papel"
    End Sub

    ''' <summary>
    ''' Option Compare Text makes the mode check case-insensitive, so "development" also shows the
    ''' button. The custom styling is applied only when the button is visible.
    ''' </summary>
    Private Sub ConfigurarBotonAgente()
        ' Solo visible en modo desarrollo
        BtnPreguntarAgente.Visible = (Variables_Generales.API_MODE = "Development")

        If BtnPreguntarAgente.Visible Then
            BtnPreguntarAgente.UseVisualStyleBackColor = False
            BtnPreguntarAgente.BackColor = Color.FromArgb(52, 73, 94)
            BtnPreguntarAgente.ForeColor = Color.White
            BtnPreguntarAgente.FlatAppearance.BorderSize = 0
        End If
    End Sub

    Private Sub AplicarColoresTema()
        ' Fondo del formulario
        Me.BackColor = Variables_Generales.Color_Fondo

        ' Panel de contenido - blanco para contraste
        PanelContenido.BackColor = Color.White

        ' Texto oscuro para legibilidad
        Dim colorTextoOscuro As Color = Color.FromArgb(51, 51, 51)

        ' Título de la sección
        LblTitulo.ForeColor = colorTextoOscuro

        ' Labels de instrucciones
        LblIntro.ForeColor = colorTextoOscuro
        LblPaso1Text.ForeColor = colorTextoOscuro
        LblPaso2Text.ForeColor = colorTextoOscuro
        LblPaso3Text.ForeColor = colorTextoOscuro

        ' Iconos en color
        LblPaso1Icon.ForeColor = Color.FromArgb(0, 128, 0)      ' Verde oscuro
        LblPaso2Icon.ForeColor = Color.FromArgb(41, 128, 185)   ' Azul oscuro
        LblPaso3Icon.ForeColor = Color.FromArgb(211, 84, 0)     ' Naranja oscuro

        ' Botones - manejar UseVisualStyleBackColor
        BtnAceptar.UseVisualStyleBackColor = False
        BtnAceptar.BackColor = Variables_Generales.Color_Form
        BtnAceptar.ForeColor = Variables_Generales.Color_Label
        BtnAceptar.FlatAppearance.BorderSize = 0
    End Sub

    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs) Handles BtnAceptar.Click
        ' When the form is shown with ShowDialog, setting DialogResult already closes it. Close
        ' also covers a form opened with Show.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Async Sub BtnPreguntarAgente_Click(sender As Object, e As EventArgs) Handles BtnPreguntarAgente.Click
        Try
            ' Disabling the button while awaiting blocks repeated requests. The Finally block
            ' re-enables it whether the call succeeds or throws.
            BtnPreguntarAgente.Enabled = False

            Dim instrucciones = InstruccionesNotificacionImpresora.ObtenerInstrucciones()

            Dim parametros As New Dictionary(Of String, Object) From {
                {"tipo", "impresora_no_disponible"},
                {"instrucciones", instrucciones},
                {"mensaje", "El usuario necesita ayuda con la impresora que no está disponible."}
            }

            Dim consulta = Await AgentIntegrationService.Instance.ExecuteTaskAsync("consultar_impresora", parametros)

            '! Mostrar resultado por ahora
            MessageBox.Show($"Respuesta del agente: {consulta}", "Preguntar al agente",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Any exception raised while building or sending the request ends here, and its
            ' message is shown to the user.
            MessageBox.Show($"No se pudo conectar con el agente: {ex.Message}" & vbCrLf & vbCrLf &
                            "Verifique que Callavia Agent esté en ejecución.",
                            "Preguntar al agente", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            BtnPreguntarAgente.Enabled = True
        End Try
    End Sub
End Class
