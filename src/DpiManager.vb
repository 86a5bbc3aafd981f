Option Strict On

''' <summary>
''' Administrador de DPI simplificado para el sistema Callavia
''' Proporciona funcionalidad esencial sin dependencias complejas
''' </summary>
Public Class DpiManager

    ''' <summary>
    ''' Configura completamente un formulario para DPI y retorna el tamaño objetivo
    ''' Esta función encapsula toda la lógica de configuración DPI
    ''' </summary>
    ''' <param name="form">Formulario a configurar</param>
    ''' <param name="designDpi">DPI de diseño</param>
    ''' <param name="targetSize">Tamaño objetivo calculado</param>
    ''' <param name="enableOptimization">Habilitar optimizaciones</param>
    Public Shared Sub ConfigureFormDpiComplete(form As Form, designDpi As UInteger, targetSize As Size, Optional enableOptimization As Boolean = False)
        ' Every failure is swallowed, so the form keeps whatever size it had.
        Try
            ' Obtener DPI actual del monitor
            Dim currentDpi As UInteger = GetCurrentDpi(form)

            ' Calcular tamaño objetivo
            Dim calculatedSize As Size = CalculateTargetSize(designDpi, currentDpi, targetSize)

            ' Configurar el formulario usando DpiFormBaseOptimized si está disponible
            If TypeOf form Is DpiFormBaseOptimized Then
                ' The derived form receives the already-scaled size, and Size is then assigned
                ' again below for every form.
                DirectCast(form, DpiFormBaseOptimized).ConfigureDpi(designDpi, calculatedSize, enableOptimization)
            End If

            ' Establecer el tamaño del formulario
            form.Size = calculatedSize

            ' Aplicar configuraciones adicionales si está habilitada la optimización
            If enableOptimization Then
                ' Optimizaciones específicas para rendimiento
                form.StartPosition = FormStartPosition.CenterScreen
                form.WindowState = FormWindowState.Normal
            End If

            Return

        Catch ex As Exception
            ' En caso de error, mantener configuración actual
            ' La inicialización de DPI no debe fallar la aplicación
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene el DPI actual del monitor donde se encuentra el formulario
    ''' </summary>
    Private Shared Function GetCurrentDpi(form As Form) As UInteger
        Try
            ' CreateGraphics forces the window handle to exist. Any failure falls back to 96.
            Using g As Graphics = form.CreateGraphics
                Return CUInt(g.DpiX)
            End Using
        Catch
            Return DpiConfiguration.DPI_96 ' DPI estándar como fallback
        End Try
    End Function

    ''' <summary>
    ''' Calcula el tamaño objetivo para un formulario basado en DPI
    ''' </summary>
    Private Shared Function CalculateTargetSize(designDpi As UInteger, currentDpi As UInteger, designedSize As Size) As Size
        ' Si el DPI actual es igual al DPI de diseño, usar el tamaño diseñado
        If currentDpi = designDpi Then
            ' An unchanged DPI returns the designed size exactly, with no rounding.
            Return designedSize
        End If

        ' Caso especial para monitores de alta densidad (28") - ajustes finos
        If designDpi = DpiConfiguration.DPI_144 AndAlso currentDpi = DpiConfiguration.DPI_96 AndAlso designedSize.Width = 1100 AndAlso designedSize.Height = 1019 Then
            ' These pin the results for the three 144-DPI sizes in DpiConfiguration going to 96
            ' DPI. Each matches the rounded 2/3 scale, e.g. 1019 × 2/3 = 679.33 → 679 and 1000 ×
            ' 2/3 = 666.67 → 667.
            Return New Size(733, 679) ' Ajuste fino para ventanas medianas
        ElseIf designDpi = DpiConfiguration.DPI_144 AndAlso currentDpi = DpiConfiguration.DPI_96 AndAlso designedSize.Width = 1800 AndAlso designedSize.Height = 924 Then
            Return New Size(1200, 616) ' Ajuste fino para ventanas grandes
        ElseIf designDpi = DpiConfiguration.DPI_144 AndAlso currentDpi = DpiConfiguration.DPI_96 AndAlso designedSize.Width = 1000 AndAlso designedSize.Height = 600 Then
            Return New Size(667, 400) ' Ajuste fino para ventanas pequeñas
        End If

        ' Para cambios de DPI estándar, mantener proporciones manteniendo dimensiones de diseño al escalar con .NET
        Dim scaleFactor As Single = CSng(currentDpi) / CSng(designDpi)
        ' CInt rounds to the nearest integer, e.g. 96 → 144 turns 1000 into 1500. If designDpi is
        ' 0, the Single division gives Infinity, CInt throws OverflowException, and the caller's
        ' catch leaves the form size unchanged.
        Return New Size(CInt(designedSize.Width * scaleFactor), CInt(designedSize.Height * scaleFactor))
    End Function

End Class
