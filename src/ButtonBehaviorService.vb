Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Servicio para gestionar comportamientos interactivos de botones
''' </summary>
Public Class ButtonBehaviorService
    Private ReadOnly _hoverColors As New Dictionary(Of Button, Color)()

    ''' <summary>
    ''' Adjunta comportamiento de hover a un botón
    ''' </summary>
    Public Sub AttachBehavior(button As Button)
        Try
            ' Each call subscribes again, so attaching twice applies every effect twice, e.g.
            ' hover lightens by 40.
            AddHandler button.MouseEnter, AddressOf OnButtonMouseEnter
            AddHandler button.MouseLeave, AddressOf OnButtonMouseLeave
            AddHandler button.MouseDown, AddressOf OnButtonMouseDown
            AddHandler button.MouseUp, AddressOf OnButtonMouseUp
        Catch ex As Exception
        End Try
    End Sub
    
    ''' <summary>
    ''' Almacena el color de hover del botón
    ''' </summary>
    Public Sub SetHoverEffect(button As Button, hoverColor As Color)
        ' Simplemente almacenamos el color hover en una propiedad temporal
        Try
            ' The enter handler uses the color stored here instead of the default lightening.
            _hoverColors(button) = hoverColor
        Catch ex As Exception
        End Try
    End Sub
    
    ''' <summary>
    ''' Añade una respuesta visual al hacer click
    ''' </summary>
    Public Sub SetClickAnimation(button As Button)
        Try
            ' Each call adds another handler, so repeated calls repeat the shrink.
            AddHandler button.Click, AddressOf OnButtonClickAnimation
        Catch ex As Exception
        End Try
    End Sub
    
    Private Sub OnButtonMouseEnter(sender As Object, e As EventArgs)
        Try
            Dim btn = DirectCast(sender, Button)
            Dim baseColor = btn.BackColor
            
            ' Guardar color original si no está guardado
            If btn.Tag Is Nothing Then
                ' Tag must be Nothing or a Color; leave and release ignore any other value and
                ' keep the current color.
                btn.Tag = baseColor
            End If
            
            ' Efecto hover más claro (aumenta el brillo en 20 puntos)
            Dim hoverColor As Color = Color.FromArgb(
                Math.Min(255, baseColor.R + 20), 
                Math.Min(255, baseColor.G + 20), 
                Math.Min(255, baseColor.B + 20)
            )
            
            Dim customHover As Color
            If _hoverColors.TryGetValue(btn, customHover) Then
                hoverColor = customHover
            End If
            
            ' Three-argument FromArgb makes the result opaque; e.g. (250, 100, 0) becomes
            ' (255, 120, 20).
            btn.BackColor = hoverColor
        Catch ex As Exception
            ' Ignorar silenciosamente
        End Try
    End Sub
    
    Private Sub OnButtonMouseLeave(sender As Object, e As EventArgs)
        Try
            Dim btn = DirectCast(sender, Button)
            If btn.Tag IsNot Nothing AndAlso TypeOf btn.Tag Is Color Then
                btn.BackColor = DirectCast(btn.Tag, Color)
            End If
        Catch ex As Exception
            ' Ignorar silenciosamente
        End Try
    End Sub
    
    Private Sub OnButtonMouseDown(sender As Object, e As MouseEventArgs)
        Try
            Dim btn = DirectCast(sender, Button)
            ' During a press BackColor is usually already the hover color, so a channel of 100
            ' goes to 120 on hover, then 90.
            Dim baseColor = btn.BackColor
            
            ' Efecto de presionar (oscurecer más notablemente)
            btn.BackColor = Color.FromArgb(
                Math.Max(0, baseColor.R - 30), 
                Math.Max(0, baseColor.G - 30), 
                Math.Max(0, baseColor.B - 30)
            )
        Catch ex As Exception
            ' Ignorar silenciosamente
        End Try
    End Sub
    
    Private Sub OnButtonMouseUp(sender As Object, e As MouseEventArgs)
        Try
            Dim btn = DirectCast(sender, Button)
            If btn.Tag IsNot Nothing AndAlso TypeOf btn.Tag Is Color Then
                ' Restores the saved original rather than the hover color, even with the
                ' pointer still over the button.
                btn.BackColor = DirectCast(btn.Tag, Color)
            End If
        Catch ex As Exception
            ' Ignorar silenciosamente
        End Try
    End Sub
    
    Private Sub OnButtonClickAnimation(sender As Object, e As EventArgs)
        Try
            Dim btn = DirectCast(sender, Button)
            Dim originalSize = btn.Size
            
            ' Animación de click (reducción de tamaño)
            Dim smallerSize = New Size(CInt(originalSize.Width * 0.95), CInt(originalSize.Height * 0.95))
            ' CInt rounds half to even: 75x30 becomes 71x28 (from 71.25 and 28.5).
            btn.Size = smallerSize
            
            ' Procesar mensajes pendientes
            Application.DoEvents()
            ' Blocks the UI thread for 50 ms; the DoEvents before it lets the smaller size
            ' paint. Nested clicks each restore their own captured size.
            System.Threading.Thread.Sleep(50)
            
            ' Restaurar tamaño original
            btn.Size = originalSize
        Catch ex As Exception
            ' Ignorar silenciosamente
        End Try
    End Sub
End Class
