Option Compare Text

Imports System.IO

Public Class FrmIntro
    Dim Tiempo As Integer
    Public Sub New()
        InitializeComponent()
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_PEQUEÑO, True)
    End Sub
    Private Sub Intro_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Tiempo = 12
            ProgressBar1.Maximum = Tiempo
            Timer1.Start()

            AxWindowsMediaPlayer1.uiMode = "none"
            AxWindowsMediaPlayer1.stretchToFit = True
            AxWindowsMediaPlayer1.enableContextMenu = False

            ' Preparar rutas posibles de forma más segura
            Dim rutaPrincipal As String = Variables_Generales.Ruta

            ' Si Variables_Generales.Ruta está vacío o es nulo, usar una ruta por defecto
            If String.IsNullOrEmpty(rutaPrincipal) Then
                rutaPrincipal = Application.StartupPath
            End If

            ' Asegurar que la ruta termine con \ para combinar correctamente
            If Not String.IsNullOrEmpty(rutaPrincipal) AndAlso Not rutaPrincipal.EndsWith("\") Then
                rutaPrincipal += "\"
            End If

            ' Intentar obtener rutas alternativas de forma segura
            Dim rutaInstalador As String = ""

            ' Calcular ruta de instalador solo si Variables_Generales.Ruta es válida
            Try
                If Not String.IsNullOrEmpty(rutaPrincipal) Then
                    rutaInstalador = New DirectoryInfo(rutaPrincipal.TrimEnd("\"c)).Parent.FullName
                    If Variables_Generales.Pc_Auxiliar = "Si" Then
                        rutaInstalador = New DirectoryInfo(rutaInstalador).Parent.FullName
                    End If
                End If
            Catch ex As Exception
                ' Silenciar el error de construcción de rutas
            End Try

            ' Crear una lista de posibles rutas para el video (optimización: plan de contingencia DRY)
            Dim videoPaths As New List(Of String)

            ' 0. Ruta LOCAL prioritaria (instalación local)
            Dim rutaLocal = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CallaviaDigital", "Intro Callavia App.mp4")
            videoPaths.Add(rutaLocal)

            ' 1. ConfigurationService - Ruta LOCAL del video (optimización para ventanas modales)
            Try
                Dim videoLocal As String = ConfigurationService.Instance.GetConfigValue("Video_RutaLocal", "")
                If Not String.IsNullOrEmpty(videoLocal) AndAlso videoLocal <> rutaLocal Then
                    videoPaths.Add(videoLocal)
                End If
            Catch
            End Try

            ' 2. Ruta de instalador (específica para modo instalador)
            If Not String.IsNullOrEmpty(rutaInstalador) AndAlso Not String.IsNullOrEmpty(Variables_Generales.Modo_Instalador) Then
                videoPaths.Add(rutaInstalador & "\Instalador-" & Variables_Generales.Modo_Instalador & "\Intro Callavia App.mp4")
            End If

            ' 3. Ruta principal (Variables_Generales.Ruta)
            If Not String.IsNullOrEmpty(rutaPrincipal) Then
                videoPaths.Add(rutaPrincipal & "Intro Callavia App.mp4")
            End If

            ' 4. Ruta del ejecutable (fallback estándar)
            videoPaths.Add(Application.StartupPath & "\Intro Callavia App.mp4")

            ' 5. Ruta archivos de muestra Windows (último recurso)
            videoPaths.Add("C:\Windows\Media\Sample Videos\Wildlife.wmv")

            ' Intentar cargar el video desde las rutas posibles
            Dim videoEncontrado = False

            For Each path In videoPaths
                If System.IO.File.Exists(path) Then
                    AxWindowsMediaPlayer1.URL = path
                    videoEncontrado = True
                    Exit For
                End If
            Next            ' Si no se encontró el video, mostrar información detallada (incluye prueba de rutas para diagnóstico)
            If Not videoEncontrado Then
                ' Crear mensaje de error con detalles para diagnóstico
                Dim rutasProbadas = String.Join(vbCrLf, videoPaths)
                Label1.Text = "Video no encontrado en las siguientes rutas:" & vbCrLf & rutasProbadas
                Label1.ForeColor = Color.Yellow
                Label1.Font = New Font(Label1.Font.FontFamily, 10, FontStyle.Bold)

                For Each path In videoPaths
                Next
            End If

        Catch ex As Exception
            Label1.Text = "Error al cargar: " & ex.Message
            Label1.ForeColor = Color.Red
            Timer1.Start()  ' Mantener el timer activo para que la intro se cierre
        End Try
    End Sub
    Private Sub AxWindowsMediaPlayer1_PlayStateChange(sender As Object, e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles AxWindowsMediaPlayer1.PlayStateChange
        Select Case e.newState
            Case 1 ' Detenido
            Case 2 ' Pausado
            Case 3 ' Reproduciendo
            Case 4 ' Explorando
            Case 5 ' Buscando
            Case 6 ' Esperando
            Case 7 ' Terminado - se manejará con el Timer
            Case 8 ' Tartamudeo (acumulando datos) 
        End Select
    End Sub
    Private Sub AxWindowsMediaPlayer1_MediaError(sender As Object, e As AxWMPLib._WMPOCXEvents_MediaErrorEvent) Handles AxWindowsMediaPlayer1.MediaError
        Label1.Text = "Error de reproducción de video"
        Label1.ForeColor = Color.Red
    End Sub

    Private Sub Timer1_Tick_1(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Tiempo > 0 Then
            Tiempo -= 1
            ProgressBar1.Increment(1)  ' Avanza una unidad por tick (se llena al final)
            If Label1.Text = "Cargando..." Then
                Label1.Text = "Cargando."
            Else
                Label1.Text += "."
            End If
        Else
            Timer1.Enabled = False
            Tiempo = 12  ' Reinicia el contador
            Me.Close()
        End If
    End Sub

End Class
