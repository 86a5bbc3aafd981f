Imports System.IO
Imports System.Net.Http

''' <summary>
''' Callers share one HttpClient with a 60 second timeout and the User-Agent header. Public methods
''' return Nothing or False on failure instead of throwing.
''' </summary>
Public Class ImageDownloadService

    ' HttpClient estático con timeout configurado para reutilización (patrón Singleton)
    Private Shared ReadOnly _httpClient As HttpClient = New HttpClient With {
        .Timeout = TimeSpan.FromSeconds(60)
    }

    ' Constructor estático para configurar el cliente
    Shared Sub New()
        ' Agregar headers para mejorar compatibilidad con servicios cloud
        _httpClient.DefaultRequestHeaders.Add("User-Agent", "CallaviaDesktop/1.0")
    End Sub

    ''' <summary>
    ''' Normaliza una URL de Dropbox para descarga directa
    ''' </summary>
    Public Shared Function NormalizarUrlDropbox(url As String) As String
        If String.IsNullOrWhiteSpace(url) Then Return url

        ' Si ya tiene raw=1 o es URL de descarga directa, devolverla tal cual
        If Not url.Contains("dropbox.com") OrElse url.Contains("raw=1") Then
            ' Non-Dropbox links pass through unchanged, and a link that already has raw=1 is not
            ' altered, so normalizing twice gives the same result.
            Return url
        End If

        ' Convertir URL de vista a URL de descarga directa
        If url.Contains("dl=0") Then
            ' Replace acts on every occurrence in the string, e.g. "...f.png?dl=0" becomes
            ' "...f.png?raw=1".
            Return url.Replace("dl=0", "raw=1")
        ElseIf url.Contains("dl=1") Then
            Return url.Replace("dl=1", "raw=1")
        ElseIf url.Contains("?") Then
            ' Adds raw=1 as one more query parameter, e.g. "...f.png?x=1" becomes
            ' "...f.png?x=1&raw=1".
            Return url & "&raw=1"
        Else
            Return url & "?raw=1"
        End If
    End Function

    ''' <summary>
    ''' Descarga una imagen desde una URL
    ''' </summary>
    ''' <param name="url">URL de la imagen</param>
    ''' <returns>Image o Nothing si falla</returns>
    Public Shared Function DescargarImagen(url As String) As Image
        Try
            ' Task.Run runs the download off the calling thread, so blocking on Result does not
            ' wait on the UI context the awaits would resume on. The wait can reach about 60 + 2 +
            ' 60 seconds.
            Return Task.Run(Function() DescargarImagenAsync(url)).Result
        Catch ex As AggregateException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Descarga asíncrona de una imagen con retry automático
    ''' </summary>
    ''' <param name="url">URL de la imagen</param>
    ''' <returns>Task(Of Image)</returns>
    Public Shared Async Function DescargarImagenAsync(url As String) As Task(Of Image)
        ' A blank URL returns Nothing without any request or retry.
        If String.IsNullOrWhiteSpace(url) Then
            Return Nothing
        End If

        ' Normalizar URL de Dropbox
        Dim urlNormalizada As String = NormalizarUrlDropbox(url)

        ' Intentar hasta 2 veces (retry automático)
        For intento As Integer = 1 To 2
            ' At most two attempts, with one 2 second pause between them.
            Try
                ' Descargar bytes
                Dim bytes As Byte() = Await _httpClient.GetByteArrayAsync(urlNormalizada)

                ' Validar que se recibieron datos
                If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                    ' Convertir bytes a Image
                    Using ms As New MemoryStream(bytes)
                        ' FromStream throws ArgumentException for data that is not an image. That
                        ' is caught below and returns Nothing without a retry.
                        Using img As Image = Image.FromStream(ms)
                            ' Retornar copia para evitar problemas de Stream cerrado
                            Return New Bitmap(img)
                        End Using
                    End Using
                End If

                ' Sin datos: reintentar solo si es el primer intento
                If intento = 1 Then
                    ' Continue For skips the pause at the bottom of the loop, so only one pause
                    ' happens.
                    Await Task.Delay(2000)
                    Continue For
                End If
                Return Nothing
            Catch ex As HttpRequestException
                ' Error de conexión o servidor inaccesible
            Catch ex As TaskCanceledException
                ' Timeout (excedió 60 segundos)
            Catch ex As ArgumentException
                ' Formato de imagen inválido - no reintentar
                Return Nothing
            Catch ex As Exception
                ' Cualquier otro error - reintentar
            End Try

            ' Solo esperar si no es último intento
            If intento = 1 Then
                ' Failures caught above end up here. The pause happens only between the two
                ' attempts, never after the last one.
                Await Task.Delay(2000)
            End If
        Next

        ' Todos los intentos fallaron
        Return Nothing
    End Function

    ''' <summary>
    ''' Descarga un archivo (PDF, DOCX, TXT, etc.) desde una URL y lo guarda en disco
    ''' </summary>
    ''' <param name="url">URL del archivo</param>
    ''' <param name="rutaDestino">Ruta completa donde guardar el archivo</param>
    ''' <returns>True si la descarga fue exitosa, False si falló</returns>
    Public Shared Async Function DescargarArchivoAsync(url As String, rutaDestino As String) As Task(Of Boolean)
        ' A blank URL or destination returns False before any request.
        If String.IsNullOrWhiteSpace(url) OrElse String.IsNullOrWhiteSpace(rutaDestino) Then
            Return False
        End If

        ' Normalizar URL de Dropbox
        Dim urlNormalizada As String = NormalizarUrlDropbox(url)

        ' Intentar hasta 2 veces (retry automático)
        For intento As Integer = 1 To 2
            Try
                ' Para descargas muy grandes, usar timeout más largo
                Using httpClient As New HttpClient()
                    ' This client is separate from the shared 60 second one, so large files get
                    ' 120 seconds per attempt.
                    httpClient.Timeout = TimeSpan.FromSeconds(120) ' 2 minutos para archivos grandes
                    httpClient.DefaultRequestHeaders.Add("User-Agent", "CallaviaDesktop/1.0")

                    ' Descargar bytes
                    Dim bytes As Byte() = Await httpClient.GetByteArrayAsync(urlNormalizada)

                    ' Validar que se recibieron datos
                    If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                        ' Crear directorio si no existe
                        Dim directorio As String = Path.GetDirectoryName(rutaDestino)
                        ' WriteAllBytes does not create folders, so missing ones are created
                        ' first.
                        If Not Directory.Exists(directorio) Then
                            Directory.CreateDirectory(directorio)
                        End If

                        ' Guardar archivo en disco
                        File.WriteAllBytes(rutaDestino, bytes)

                        ' Verificar que el archivo se guardó correctamente
                        If File.Exists(rutaDestino) AndAlso New System.IO.FileInfo(rutaDestino).Length > 0 Then
                            ' Success means the file exists with a length above zero after
                            ' writing. An existing file at that path is overwritten.
                            Return True
                        End If

                        ' Archivo no guardado: reintentar solo si es el primer intento
                        If intento = 1 Then
                            Await Task.Delay(2000)
                            ' Continue For skips the bottom pause, so only one 2 second wait
                            ' happens.
                            Continue For
                        End If
                        Return False
                    End If

                    ' Sin datos: reintentar solo si es el primer intento
                    If intento = 1 Then
                        Await Task.Delay(2000)
                        Continue For
                    End If
                    Return False
                End Using

            Catch ex As HttpRequestException
                ' Error de conexión o servidor inaccesible
            Catch ex As TaskCanceledException
                ' Timeout (excedió 120 segundos)
            Catch ex As IOException
                ' Error escribiendo archivo - reintentar
            Catch ex As Exception
                ' Cualquier otro error - reintentar
            End Try

            ' Solo esperar si no es último intento
            If intento = 1 Then
                Await Task.Delay(2000)
            End If
        Next

        ' Todos los intentos fallaron
        Return False
    End Function

End Class
