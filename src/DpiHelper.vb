Option Strict On

''' <summary>
''' Simplified DPI utilities for responsive form design
''' Basic DPI detection, precision scaling, and automatic positioning
''' </summary>
Public Class DpiHelper


    ''' <summary>
    ''' Scales a size by a scale factor with high precision
    ''' </summary>
    ''' <param name="size">Original size</param>
    ''' <param name="scaleFactor">Scale factor</param>
    ''' <returns>Scaled size</returns>
    Public Shared Function ScaleSize(size As Size, scaleFactor As Single) As Size
        ' CInt rounds half to even, so 25 × 1.5 = 37.5 → 38 while 27 × 1.5 = 40.5 → 40.
        Dim scaledWidth As Int32 = CInt(size.Width * scaleFactor)
        Dim scaledHeight As Int32 = CInt(size.Height * scaleFactor)
        Return New Size(scaledWidth, scaledHeight)
    End Function

    ''' <summary>
    ''' Scales a point by a scale factor with high precision
    ''' </summary>
    ''' <param name="point">Original point</param>
    ''' <param name="scaleFactor">Scale factor</param>
    ''' <returns>Scaled point</returns>
    Public Shared Function ScalePoint(point As Point, scaleFactor As Single) As Point
        ' Uses the same half-to-even rounding as ScaleSize.
        Dim scaledX As Int32 = CInt(point.X * scaleFactor)
        Dim scaledY As Int32 = CInt(point.Y * scaleFactor)
        Return New Point(scaledX, scaledY)
    End Function

    ''' <summary>
    ''' Gets the current scale factor based on DPI
    ''' </summary>
    ''' <param name="form">Form to get scale factor from</param>
    ''' <returns>Scale factor relative to design DPI</returns>
    Public Shared Function GetFormScaleFactor(form As Form, designDpi As UInteger) As Single
        Try
            ' DeviceDpi is the DPI of the monitor the form is on. A designDpi of 0 returns
            ' Infinity rather than 1, because Single division does not throw.
            Dim currentDpi As UInteger = CUInt(CallByName(form, "DeviceDpi", CallType.Get))
            Return CSng(currentDpi) / CSng(designDpi)
        Catch
            Return 1.0F
        End Try
    End Function

End Class
