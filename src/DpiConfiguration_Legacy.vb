Imports System.Drawing
Imports System.Windows.Forms

#Region "Configuración DPI Unificado Mejorado"
''' <summary>
''' Configuración unificada de DPI para formularios
''' Incluye múltiples métodos de detección y configuración
''' </summary>

Module DpiConfiguration_Legacy

    ''' <summary>
    ''' Medidas optimizadas para diferentes formularios
    ''' </summary>
    Public Const PRODUCTOS_ANCHO_100 As Integer = 1060
    Public Const PRODUCTOS_ALTO_100 As Integer = 946
    ''' <summary>
    ''' The Productos 150% sizes are exactly 1.5 times the 100% sizes (1060×1.5=1590, 946×1.5=1419).
    ''' </summary>
    Public Const PRODUCTOS_ANCHO_150 As Integer = 1590
    Public Const PRODUCTOS_ALTO_150 As Integer = 1419

    ''' <summary>
    ''' The Arqueo 150% sizes are about 1.51 and 1.54 times the 100% sizes (1864/1236, 1057/686),
    ''' matching the factors below.
    ''' </summary>
    Public Const ARQUEO_ANCHO_100 As Integer = 1236
    Public Const ARQUEO_ALTO_100 As Integer = 686
    Public Const ARQUEO_ANCHO_150 As Integer = 1864
    Public Const ARQUEO_ALTO_150 As Integer = 1057

    ''' <summary>
    ''' Factor de conversión estándar entre DPI
    ''' </summary>
    Public Const FACTOR_CONVERSION_ANCHO As Single = 1.51F
    Public Const FACTOR_CONVERSION_ALTO As Single = 1.54F

    ''' <summary>
    ''' Método universal que detecta DPI y asigna medidas automáticamente
    ''' Combina la potencia del método original con funcionalidades mejoradas
    ''' </summary>
    Public Sub ConfigurarDPI_Unificado(formulario As Form,
                                      Optional ancho100 As Integer = 0,
                                      Optional alto100 As Integer = 0,
                                      Optional ancho150 As Integer = 0,
                                      Optional alto150 As Integer = 0,
                                      Optional mostrarDebug As Boolean = False,
                                      Optional forzarAplicacion As Boolean = False)

        Try
            ' Verificar si ya tiene configuración DPI para evitar aplicar múltiples veces
            If Not forzarAplicacion AndAlso YaTieneConfiguracionDPI(formulario) Then
                If mostrarDebug Then
                    Console.WriteLine($"DPI: {formulario.Name} ya tiene configuración aplicada")
                End If
                Return
            End If

            Dim DPI As Single = 96
            Dim DPIFactor As Single
            Dim ResultadoAncho100 As Integer
            Dim ResultadoAlto100 As Integer

            ' Detectar DPI automáticamente
            Using g As Graphics = formulario.CreateGraphics
                ' Only the horizontal DPI is used. 96 means 100% scaling and 144 means 150%.
                DPI = g.DpiX
            End Using

            ' Si no se proporcionaron medidas, usar detección automática
            If ancho100 = 0 And alto100 = 0 Then
                Dim SF As New System.Drawing.SizeF
                SF = formulario.Size

                ' Método original optimizado: detectar DPI real del formulario
                ' Calcular qué hipótesis es más cercana a números enteros

                ' Hipótesis 1: Formulario diseñado en DPI 100%
                Dim hipotesis100 As New System.Drawing.SizeF()
                Dim factorDPIActual As Single = DPI / 96
                hipotesis100.Width = SF.Width / factorDPIActual
                hipotesis100.Height = SF.Height / factorDPIActual

                ' Hipótesis 2: Formulario diseñado en DPI 150%
                Dim hipotesis150 As New System.Drawing.SizeF()
                ' The size is taken as the 150% size at any DPI, so its 100% size is a third
                ' smaller. At 96 DPI a 1590×1419 form gives 1590×1419 (redondez 0) against
                ' 1060×946 (redondez 0), a tie that keeps the 100% hypothesis. At 144 DPI both
                ' hypotheses give 1060×946, and the form stays at 1590×1419.
                hipotesis150.Width = (SF.Width / 1.5)
                hipotesis150.Height = (SF.Height / 1.5)

                ' Evaluar cuál hipótesis produce números más "redondos"
                Dim redondez100 As Single = Math.Abs(hipotesis100.Width - Math.Round(hipotesis100.Width)) +
                                          Math.Abs(hipotesis100.Height - Math.Round(hipotesis100.Height))
                Dim redondez150 As Single = Math.Abs(hipotesis150.Width - Math.Round(hipotesis150.Width)) +
                                          Math.Abs(hipotesis150.Height - Math.Round(hipotesis150.Height))

                ' Seleccionar la hipótesis más redonda
                Dim usarHipotesis100 As Boolean = False
                ' A difference under 0.1 counts as a tie, and a tie picks the 150% hypothesis only
                ' at exactly 144 DPI.
                If Math.Abs(redondez100 - redondez150) < 0.1 Then
                    ' Si son similares, preferir 150% si DPI es 144+, 100% si DPI es 96
                    usarHipotesis100 = If(DPI = 144, False, True)
                Else
                    usarHipotesis100 = (redondez100 < redondez150)
                End If

                If usarHipotesis100 Then
                    ' Assigning a Single to an Integer rounds to the nearest value, with ties
                    ' going to even.
                    ResultadoAncho100 = hipotesis100.Width
                    ResultadoAlto100 = hipotesis100.Height
                Else
                    ResultadoAncho100 = hipotesis150.Width
                    ResultadoAlto100 = hipotesis150.Height
                End If
            Else
                ResultadoAncho100 = ancho100
                ResultadoAlto100 = alto100
            End If

            ' Asignar medidas según DPI (método original mejorado)
            Select Case DPI
                Case 96 'Detección del 100% en el DPI del formulario
                    formulario.Width = ResultadoAncho100
                    formulario.Height = ResultadoAlto100

                Case 144 '150%
                    ' The fixed 150% sizes are used only when both are positive. Otherwise the
                    ' 100% sizes are multiplied by 1.5.
                    If ancho150 > 0 And alto150 > 0 Then
                        ' Medidas específicas definidas (como en Frm_Productos)
                        formulario.Width = ancho150
                        formulario.Height = alto150
                    Else
                        ' Usar factor de conversión por defecto
                        DPIFactor = (DPI / 96)
                        formulario.Width = ResultadoAncho100 * DPIFactor
                        formulario.Height = ResultadoAlto100 * DPIFactor
                    End If

                Case Else 'Cualquier otro DPI (125%, 175%, 200%, etc.)
                    DPIFactor = (DPI / 96)
                    Dim porcentaje As String = $"{Math.Round(DPIFactor * 100)}%"
                    formulario.Width = ResultadoAncho100 * DPIFactor
                    formulario.Height = ResultadoAlto100 * DPIFactor
            End Select

            ' Centrar formulario después del redimensionamiento
            CentrarFormularioEnPantalla(formulario)

            ' Marcar formulario como configurado para evitar múltiples aplicaciones
            MarcarDPIAplicado(formulario)

        Catch ex As Exception
            ' En caso de error, usar medidas como fallback
            Dim anchoFinal As Integer = If(ancho100 > 0, ancho100, formulario.Width)
            ' On any exception, the 100% measures are applied if they were given, otherwise the
            ' current size is kept. No centering and no marker follow, so a later call tries
            ' again.
            Dim altoFinal As Integer = If(alto100 > 0, alto100, formulario.Height)
            formulario.Size = New System.Drawing.Size(anchoFinal, altoFinal)
        End Try
    End Sub

    ''' <summary>
    ''' Wrapper específico para FrmProductos que mantiene las medidas optimizadas
    ''' </summary>
    Public Sub ConfigurarDPI_FrmProductos(formulario As Form, Optional mostrarDebug As Boolean = True)
        ConfigurarDPI_Unificado(formulario,
                               PRODUCTOS_ANCHO_100, PRODUCTOS_ALTO_100,
                               PRODUCTOS_ANCHO_150, PRODUCTOS_ALTO_150,
                               mostrarDebug)
    End Sub

    ''' <summary>
    ''' Wrapper específico para FrmArqueo que preserva funcionalidad original
    ''' </summary>
    Public Sub ConfigurarDPI_FrmArqueo(formulario As Form, Optional mostrarDebug As Boolean = True)
        ConfigurarDPI_Unificado(formulario,
                               ARQUEO_ANCHO_100, ARQUEO_ALTO_100,
                               ARQUEO_ANCHO_150, ARQUEO_ALTO_150,
                               mostrarDebug)
    End Sub

    ''' <summary>
    ''' Obtiene información detallada del DPI actual
    ''' </summary>
    Public Function ObtenerInformacionDPI(formulario As Form) As String
        Try
            Using g As Graphics = formulario.CreateGraphics
                Dim dpiX As Single = g.DpiX
                Dim dpiY As Single = g.DpiY
                ' For example, 120 DPI gives a factor of 1.25, shown as 125%.
                Dim factor As Single = dpiX / 96F
                Dim porcentaje As Integer = CInt(factor * 100)

                Return $"DPI: {dpiX}x{dpiY} | Escala: {porcentaje}% | Factor: {factor:F2}"
            End Using
        Catch ex As Exception
            Return $"Error obteniendo DPI: {ex.Message}"
        End Try
    End Function

#Region "Métodos Auxiliares"

    ''' <summary>
    ''' Quita del título del formulario la información de DPI agregada
    ''' </summary>
    Public Sub LimpiarTituloDPI(formulario As Form)
        Try
            Dim titulo As String = formulario.Text
            If titulo.Contains(" - DPI:") Then
                ' The title is cut at the marker, so "Ventas - DPI: 144" becomes "Ventas".
                formulario.Text = titulo.Substring(0, titulo.IndexOf(" - DPI:", System.StringComparison.Ordinal))
            End If
        Catch
            ' Silenciar errores de título
        End Try
    End Sub

    ''' <summary>
    ''' Verifica si un formulario ya tiene configuración DPI aplicada
    ''' </summary>
    Public Function YaTieneConfiguracionDPI(formulario As Form) As Boolean
        Try
            ' Any Tag whose ToString contains the marker counts as configured.
            Return formulario.Tag IsNot Nothing AndAlso
                   formulario.Tag.ToString().Contains("DPI_APLICADO")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marca un formulario como configurado con DPI
    ''' </summary>
    Public Sub MarcarDPIAplicado(formulario As Form)
        Try
            ' This replaces whatever the Tag held before.
            formulario.Tag = "DPI_APLICADO"
        Catch
            ' Silenciar errores de Tag
        End Try
    End Sub

    ''' <summary>
    ''' Centra un formulario en la pantalla actual
    ''' </summary>
    Public Sub CentrarFormularioEnPantalla(formulario As Form)
        Try
            ' The working area's position and size are used. A 1920×1040 area at the origin and a
            ' 1060×946 form give (430, 47), and a form larger than the area gets negative coordinates.
            Dim pantalla = Screen.PrimaryScreen.WorkingArea
            Dim x = pantalla.X + (pantalla.Width - formulario.Width) \ 2
            Dim y = pantalla.Y + (pantalla.Height - formulario.Height) \ 2
            formulario.Location = New Point(x, y)
        Catch
            ' Silenciar errores de centrado
        End Try
    End Sub

#End Region

#Region "Métodos de Detección Directa"

    ''' <summary>
    ''' Configuración simplificada que detecta medidas automáticamente
    ''' Ideal para nuevos formularios sin tamaños predefinidos
    ''' </summary>
    Public Sub ConfigurarDPI_Inteligente(formulario As Form, Optional mostrarDebug As Boolean = True)
        ' Forcing means the form is measured again even if it was already marked, and detection
        ' then starts from the size it already has.
        ConfigurarDPI_Unificado(formulario, 0, 0, 0, 0, mostrarDebug, True)
    End Sub

    ''' <summary>
    ''' Método avanzado de detección que replica la lógica original
    ''' Útil para análisis y debugging
    ''' </summary>
    Public Function AnalizarDPI_Detallado(formulario As Form) As String
        Try
            Using g As Graphics = formulario.CreateGraphics
                Dim DPI As Single = g.DpiX
                Dim SF As System.Drawing.Size = formulario.Size

                ' Detectar medidas reales usando la misma lógica del método original
                Dim factorDPIActual As Single = DPI / 96
                Dim hipotesis100 As New System.Drawing.SizeF(CSng(SF.Width / factorDPIActual), CSng(SF.Height / factorDPIActual))

                Dim hipotesis150 As New System.Drawing.SizeF(CSng(SF.Width * 96 / 144), CSng(SF.Height * 96 / 144))

                ' Calcular redondez para cada hipótesis
                Dim redondez100 As Single = Math.Abs(hipotesis100.Width - Math.Round(hipotesis100.Width)) +
                                          Math.Abs(hipotesis100.Height - Math.Round(hipotesis100.Height))
                Dim redondez150 As Single = Math.Abs(hipotesis150.Width - Math.Round(hipotesis150.Width)) +
                                          Math.Abs(hipotesis150.Height - Math.Round(hipotesis150.Height))

                Dim info As String = $"DPI: {DPI} ({Math.Round(factorDPIActual * 100)}%)" & vbCrLf
                info &= $"Medidas actuales: {SF.Width}x{SF.Height}" & vbCrLf
                info &= $"Hipótesis 100%: {hipotesis100.Width}x{hipotesis100.Height} (redondez: {redondez100:F2})" & vbCrLf
                info &= $"Hipótesis 150%: {hipotesis150.Width}x{hipotesis150.Height} (redondez: {redondez150:F2})" & vbCrLf

                If redondez100 < redondez150 Then
                    info &= "✅ Decisión: Formulario diseñado en DPI 100%"
                Else
                    info &= "✅ Decisión: Formulario diseñado en DPI 150%"
                End If

                Return info
            End Using
        Catch ex As Exception
            Return $"Error analizando DPI: {ex.Message}"
        End Try
    End Function

#End Region

End Module
#End Region
