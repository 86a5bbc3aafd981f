' Pulls a business's visual settings from the cloud and copies them into local configuration, in
' one direction only. SincronizarAparienciaAsync fetches one JSON document, then handles the logo,
' background, webhook token and colors in that fixed order. Each value is compared with the one
' already stored through ConfigurationService before anything is written. Images are saved to
' fixed files under the common application data folder, and only then are their URL and path
' recorded. Option Compare Text makes every = comparison on strings here case-insensitive, so a
' cloud value that differs from the stored one only in letter case counts as unchanged.
Option Compare Text
Option Strict On

Imports System.Reflection
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography.MD5
Imports FireSharp.Config
Imports FireSharp.Response
Imports FireSharp.Interfaces
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports iTextSharp.text.pdf.parser
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Data.SQLite
Imports System.Diagnostics.Eventing
Imports System.Deployment.Application
Imports System.Net.Http
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Callavia.TypeDefinitions

Partial Module Funciones
#Region "Sincronizar logo/fondo desde la nube (one-way Panel -> POS)"

    ''' <summary>
    ''' Pide a la nube la configuración visual del negocio (logoUrl/fondoUrl + webToken) y,
    ''' si cambió, descarga la imagen y guarda la ruta local para que se refleje. Usa
    ''' business-setup/{businessId}.
    ''' Best-effort: ante cualquier falla no hace nada y los pictureboxes conservan la cache.
    ''' </summary>
    Public Async Function SincronizarAparienciaAsync(businessId As String) As Task
        ' The returned Task never faults: every failure, including timeouts and bad JSON, ends
        ' in the outer Catch.
        Try
            ' API_MODE picks the host. Under Option Compare Text, "production" in any casing
            ' selects the remote host, and every other value, including empty, falls back to the
            ' local address.
            Dim baseUrl As String = If(API_MODE = "Production", "https://api.negocio.example", "http://localhost:5258")
            Dim url As String = String.Format("{0}/api/v1/license/business-setup/{1}", baseUrl, businessId)

            ' Each call creates its own client, which is disposed when the method ends. A
            ' 10-second timeout surfaces as an exception that the outer Catch absorbs, leaving all
            ' settings as they were.
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)
                Dim response = Await client.GetAsync(url)
                ' A non-success status ends the sync before any setting is read or written, and
                ' the returned Task still completes normally.
                If Not response.IsSuccessStatusCode Then
                    Exit Function
                End If

                Dim json As String = Await response.Content.ReadAsStringAsync()
                ' Parse throws on malformed JSON, which lands in the outer Catch.
                Using doc As JsonDocument = JsonDocument.Parse(json)
                    Dim root = doc.RootElement

                    ' --- Logo ---
                    Dim nuevoLogoUrl As String = ""
                    ' One element variable is reused for every lookup. A missing property leaves
                    ' the new value empty and a JSON null becomes empty through If(..., ""). A
                    ' present non-string value makes GetString throw, which abandons every section
                    ' after it.
                    Dim el As JsonElement
                    If root.TryGetProperty("logoUrl", el) Then
                        nuevoLogoUrl = If(el.GetString(), "")
                    End If
                    Dim logoUrl_Local As String = ConfigurationService.Instance.GetConfigValue("Logo_URL", "")
                    ' An empty cloud value never clears the stored one. For example, a stored
                    ' Logo_URL of "Logo.png" and a cloud value of "logo.png" compare equal under
                    ' Option Compare Text, so no download happens.
                    If Not String.IsNullOrEmpty(nuevoLogoUrl) AndAlso Not nuevoLogoUrl = logoUrl_Local Then
                        ' When the download yields no image, Logo_URL is not updated, so the same
                        ' URL is tried again on the next sync.
                        Using imagenLogo As System.Drawing.Image = Await ImageDownloadService.DescargarImagenAsync(nuevoLogoUrl)
                        If imagenLogo IsNot Nothing Then
                            ' The file name is fixed, so each new logo overwrites the previous
                            ' file.
                            Dim ruta As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CallaviaDigital", "logo_negocio.png")
                            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(ruta))
                            imagenLogo.Save(ruta, System.Drawing.Imaging.ImageFormat.Png)
                            ' The URL is recorded only after Save succeeds. If saving throws, the
                            ' old URL stays stored and the next sync retries, but the background,
                            ' token and color sections of this run are skipped.
                            ConfigurationService.Instance.SetConfigValue("Logo_URL", nuevoLogoUrl, "String", "URL del logo del negocio")
                            ConfigurationService.Instance.SetConfigValue("Logo_RutaLocal", ruta, "String", "Ruta local del logo del negocio")
                        End If
                        End Using
                    End If

                    ' --- Fondo ---
                    Dim nuevoFondoUrl As String = ""
                    If root.TryGetProperty("fondoUrl", el) Then
                        nuevoFondoUrl = If(el.GetString(), "")
                    End If
                    Dim fondoUrl_Local As String = ConfigurationService.Instance.GetConfigValue("Fondo_URL", "")
                    If Not String.IsNullOrEmpty(nuevoFondoUrl) AndAlso Not nuevoFondoUrl = fondoUrl_Local Then
                        Using imagenFondo As System.Drawing.Image = Await ImageDownloadService.DescargarImagenAsync(nuevoFondoUrl)
                        If imagenFondo IsNot Nothing Then
                            ' The background is saved as JPEG whatever its source format, into a
                            ' fixed name that each new background overwrites.
                            Dim ruta As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CallaviaDigital", "fondo_negocio.jpg")
                            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(ruta))
                            imagenFondo.Save(ruta, System.Drawing.Imaging.ImageFormat.Jpeg)
                            ConfigurationService.Instance.SetConfigValue("Fondo_URL", nuevoFondoUrl, "String", "URL del fondo del negocio")
                            ConfigurationService.Instance.SetConfigValue("Fondo_RutaLocal", ruta, "String", "Ruta local del fondo del negocio")
                        End If
                        End Using
                    End If

                    ' --- Webhook token: web_token ahora autoritativo del Panel.
                    Dim nuevoWebToken As String = ""
                    If root.TryGetProperty("webToken", el) Then
                        nuevoWebToken = If(el.GetString(), "")
                    End If
                    Dim webTokenLocal As String = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
                    ' The token is only ever replaced by a non-empty value that differs from the
                    ' stored one; no file is written for it.
                    If Not String.IsNullOrEmpty(nuevoWebToken) AndAlso Not nuevoWebToken = webTokenLocal Then
                        ConfigurationService.Instance.SetConfigValue("Webhook_Token", nuevoWebToken, "String", "Token de sincronizacion por-negocio (provisto por el Panel)")
                    End If

                    ' --- Apariencia del Panel (Theming): la paleta del Panel es la verdad.
                    ' Seteamos Color_Primario/Color_Secundario/Color_Texto en ConfigNegocio local.
                    ' Si Color_Primario cambió, también mapeamos al tema concreto para que
                    ' Tema_Callavia_Actual siga siendo coherente con el color primario.
                    Dim nuevoColorPrimario As String = ""
                    Dim nuevoColorSecundario As String = ""
                    Dim nuevoColorTexto As String = ""
                    If root.TryGetProperty("colorPrimario", el) Then nuevoColorPrimario = If(el.GetString(), "")
                    If root.TryGetProperty("colorSecundario", el) Then nuevoColorSecundario = If(el.GetString(), "")
                    If root.TryGetProperty("colorTexto", el) Then nuevoColorTexto = If(el.GetString(), "")
                    Dim nuevoModoInventario As String = ""
                    If root.TryGetProperty("modoInventario", el) Then nuevoModoInventario = If(el.GetString(), "")

                    Dim colorPrimarioLocal As String = ConfigurationService.Instance.GetConfigValue("Color_Primario", "")
                    ' Collects whether any of the three colors changed, so the style manager
                    ' reloads once after all writes rather than once per color.
                    Dim temaCambio As Boolean = False
                    If Not String.IsNullOrEmpty(nuevoColorPrimario) AndAlso Not nuevoColorPrimario = colorPrimarioLocal Then
                        ConfigurationService.Instance.SetConfigValue("Color_Primario", nuevoColorPrimario, "String", "Color primario corporativo")
                        temaCambio = True
                        ' Mapeo adivinatorio para mantener Tema_Callavia_Actual coherente.
                        ' Si el mapeo falla, Tema_Callavia_Actual queda como esta.
                        Try
                            ' The primary color is already stored at this point. A mapping failure
                            ' is swallowed by its own Try, so the secondary and text colors below
                            ' are still processed.
                            Dim temaEquivalente As CallaviaTema = CallaviaStyleManager.ObtenerTemaCompatible(nuevoColorPrimario)
                            ConfigurationService.Instance.SetConfigValue("Tema_Callavia_Actual", temaEquivalente.ToString(), "String", "Tema mapeado desde color primario")
                        Catch ex As Exception
                        End Try
                    End If

                    ' Secondary and text colors only set the flag; they never change
                    ' Tema_Callavia_Actual.
                    If Not String.IsNullOrEmpty(nuevoColorSecundario) Then
                        Dim colorSecundarioLocal As String = ConfigurationService.Instance.GetConfigValue("Color_Secundario", "")
                        If Not nuevoColorSecundario = colorSecundarioLocal Then
                            ConfigurationService.Instance.SetConfigValue("Color_Secundario", nuevoColorSecundario, "String", "Color secundario corporativo")
                            temaCambio = True
                        End If
                    End If

                    If Not String.IsNullOrEmpty(nuevoColorTexto) Then
                        Dim colorTextoLocal As String = ConfigurationService.Instance.GetConfigValue("Color_Texto", "")
                        If Not nuevoColorTexto = colorTextoLocal Then
                            ConfigurationService.Instance.SetConfigValue("Color_Texto", nuevoColorTexto, "String", "Color de texto corporativo")
                            temaCambio = True
                        End If
                    End If

                    ' Modo inventario: no se aplica al UI del POS ni se guarda nada local aquí.

                    If temaCambio Then
                        ' Forzar reaplicación de colores en los Forms abiertos / futuros.
                        Try
                            ' A reload failure is swallowed here, and the new color values stay
                            ' stored in configuration.
                            CallaviaStyleManager.Instance.ReloadConfigurationFromDatabase()
                        Catch ex As Exception
                        End Try
                    End If
                End Using
            End Using
        Catch
            ' Silencioso: best-effort. Los pictureboxes usan su cache local intacta.
        End Try
    End Function

#End Region


End Module
