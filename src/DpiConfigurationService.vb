''' <summary>
''' Servicio centralizado para la detección y manejo de DPI
''' </summary>
Public Class DpiConfigurationService
    ''' <summary>
    ''' Obtiene el DPI actual del sistema de forma optimizada
    ''' </summary>
    ''' <returns>DPI actual o valor por defecto</returns>
    Public Shared Function GetCurrentDpi() As UInteger
        Try
            ' A Graphics object for the zero handle reports the desktop DPI rather than the DPI of
            ' any particular form.
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return CUInt(g.DpiX)
            End Using
        Catch
            Return DpiConfiguration.DPI_96
        End Try
    End Function

    ''' <summary>
    ''' Calcula el factor de escala entre dos DPIs
    ''' </summary>
    ''' <param name="fromDpi">DPI de origen</param>
    ''' <param name="toDpi">DPI de destino</param>
    ''' <returns>Factor de escala</returns>
    Public Shared Function CalculateScaleFactor(fromDpi As UInteger, toDpi As UInteger) As Single
        ' A source DPI of 0 yields 1 instead of dividing by zero. For example, 96 → 144 gives 1.5.
        Return If(fromDpi = 0, 1.0F, CType(toDpi, Single) / CType(fromDpi, Single))
    End Function

    ''' <summary>
    ''' Verifica si un DPI es soportado oficialmente
    ''' </summary>
    ''' <param name="dpi">DPI a verificar</param>
    ''' <returns>True si es soportado</returns>
    Public Shared Function IsSupportedDpi(dpi As UInteger) As Boolean
        ' Only 96, 144 and 192 count, so 120 DPI is reported as unsupported.
        Return dpi = DpiConfiguration.DPI_96 OrElse dpi = DpiConfiguration.DPI_144 OrElse dpi = DpiConfiguration.DPI_192
    End Function

End Class
