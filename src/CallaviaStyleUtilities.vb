''' <summary>
''' Restyles Windows Forms forms and builds pre-styled controls. ApplyDarkTheme and ApplyLightTheme
''' color the form itself, then pass its Controls collection to a private walker that recurses
''' through containers and restyles each Button, TextBox and Label it meets. The Create factories
''' return new, unparented controls in the light palette, and the remaining helpers adjust a control
''' the caller already has. No state is kept between calls: every color is a literal written into
''' the method that uses it.
''' </summary>
Public Class CallaviaStyleUtilities
    ' Método para aplicar el tema oscuro de Callavia
    Public Shared Sub ApplyDarkTheme(ByVal form As Form)
        ' Any exception ends the styling at that point without reaching the caller, and controls
        ' already restyled keep their new colors.
        Try
            ' Tema oscuro estándar basado en colores de Visual Studio
            form.BackColor = Color.FromArgb(45, 45, 48)
            form.ForeColor = Color.White

            ' Aplicar a controles
            ApplyDarkThemeToControls(form.Controls)
        Catch ex As Exception
        End Try
    End Sub

    ' Método para aplicar el tema claro de Callavia
    Public Shared Sub ApplyLightTheme(ByVal form As Form)
        Try
            ' Tema claro estándar
            form.BackColor = Color.FromArgb(240, 240, 240)
            form.ForeColor = Color.Black

            ' Aplicar a controles
            ApplyLightThemeToControls(form.Controls)
        Catch ex As Exception
        End Try
    End Sub

    ' ————————— Métodos auxiliares —————————
    Private Shared Sub ApplyDarkThemeToControls(ByVal controls As Control.ControlCollection)
        ' Tema oscuro estándar basado en colores de Visual Studio
        For Each control As Control In controls
            ' The first Case whose type test is true runs. A control of any other type keeps its
            ' look, but its children are still visited below.
            Select Case True
                Case TypeOf control Is Button
                    Dim btn As Button = DirectCast(control, Button)
                    btn.BackColor = Color.FromArgb(0, 122, 204)  ' Azul Visual Studio
                    btn.ForeColor = Color.White
                    ' FlatAppearance settings only take effect in Flat style, so the style is set
                    ' before BorderSize 0 removes the outline.
                    btn.FlatStyle = FlatStyle.Flat
                    btn.FlatAppearance.BorderSize = 0

                Case TypeOf control Is TextBox
                    Dim txt As TextBox = DirectCast(control, TextBox)
                    txt.BackColor = Color.FromArgb(37, 37, 38)  ' Gris oscuro Visual Studio
                    txt.ForeColor = Color.White
                    txt.BorderStyle = BorderStyle.FixedSingle

                Case TypeOf control Is Label
                    Dim lbl As Label = DirectCast(control, Label)
                    lbl.ForeColor = Color.White
                    ' A transparent label shows the parent's background, so it follows the dark
                    ' form or panel color instead of drawing its own.
                    lbl.BackColor = Color.Transparent
            End Select

            ' Aplicar tema recursivamente a todos los controles contenedores y sus hijos
            If control.HasChildren Then
                ApplyDarkThemeToControls(control.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors ApplyDarkThemeToControls with the light palette. A control type added to one walker
    ''' has to be added to the other, or switching themes leaves it styled by the previous one.
    ''' </summary>
    Private Shared Sub ApplyLightThemeToControls(ByVal controls As Control.ControlCollection)
        ' Tema claro Windows estándar
        For Each control As Control In controls
            Select Case True
                Case TypeOf control Is Button
                    Dim btn As Button = DirectCast(control, Button)
                    ' This RGB (0, 120, 215) is the same as CreateCallaviaButton's color and the
                    ' Color_Primario defaults seeded by ConfigurationService.
                    btn.BackColor = Color.FromArgb(0, 120, 215)  ' Azul Windows estándar
                    btn.ForeColor = Color.White
                    btn.FlatStyle = FlatStyle.Flat
                    btn.FlatAppearance.BorderSize = 0

                Case TypeOf control Is TextBox
                    Dim txt As TextBox = DirectCast(control, TextBox)
                    txt.BackColor = Color.White
                    txt.ForeColor = Color.Black
                    txt.BorderStyle = BorderStyle.FixedSingle

                Case TypeOf control Is Label
                    Dim lbl As Label = DirectCast(control, Label)
                    lbl.ForeColor = Color.Black
                    lbl.BackColor = Color.Transparent
            End Select

            ' Aplicar tema recursivamente a todos los controles contenedores y sus hijos
            If control.HasChildren Then
                ApplyLightThemeToControls(control.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The caller must set Location and add the button to a container. Each call creates its own
    ''' Font instance.
    ''' </summary>
    Public Shared Function CreateCallaviaButton(ByVal text As String, ByVal size As Size) As Button
        Dim btn As New Button() With {
            .Text = text,
            .Size = size,
            .BackColor = Color.FromArgb(0, 120, 215),  ' Azul estándar
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9, FontStyle.Regular),
            .Cursor = Cursors.Hand
        }
        btn.FlatAppearance.BorderSize = 0
        Return btn
    End Function

    ''' <summary>
    ''' The textbox always uses the light palette. Applying the dark theme to its form after adding
    ''' it restyles it.
    ''' </summary>
    Public Shared Function CreateCallaviaTextBox(ByVal size As Size) As TextBox
        Return New TextBox() With {
            .Size = size,
            .BackColor = Color.White,
            .ForeColor = Color.Black,
            .BorderStyle = BorderStyle.FixedSingle,
            .Font = New Font("Segoe UI", 9, FontStyle.Regular)
        }
    End Function

    ''' <summary>
    ''' AutoSize makes the label grow to fit its text, so no size parameter is taken.
    ''' </summary>
    Public Shared Function CreateCallaviaLabel(ByVal text As String) As Label
        Return New Label() With {
            .Text = text,
            .ForeColor = Color.Black,
            .BackColor = Color.Transparent,
            .Font = New Font("Segoe UI", 9, FontStyle.Regular),
            .AutoSize = True
        }
    End Function

    Public Shared Sub ApplyHoverAnimation(ByVal button As Button)
        ' The color is captured once, here. If the button is restyled later, MouseLeave still
        ' restores this captured value, and calling the method twice attaches a second pair of
        ' handlers.
        Dim originalColor As Color = button.BackColor

        AddHandler button.MouseEnter, Sub(sender, e)
                                          ' Each channel is raised by 20 and capped at 255. For
                                          ' example, (0, 120, 215) becomes (20, 140, 235), and a
                                          ' channel at 250 becomes 255 instead of overflowing
                                          ' Color.FromArgb's range.
                                          button.BackColor = Color.FromArgb(
                Math.Min(255, originalColor.R + 20),
                Math.Min(255, originalColor.G + 20),
                Math.Min(255, originalColor.B + 20))
                                      End Sub

        AddHandler button.MouseLeave, Sub(sender, e)
                                          button.BackColor = originalColor
                                      End Sub
    End Sub

    Public Shared Sub CenterControl(ByVal control As Control, ByVal container As Control)
        If container IsNot Nothing Then
            ' Integer division splits the free space evenly using the container's outer size. A
            ' 100x50 control in a 300x200 container lands at (100, 75). A control larger than its
            ' container gets negative coordinates.
            control.Location = New Point(
                (container.Width - control.Width) \ 2,
                (container.Height - control.Height) \ 2
            )
        End If
    End Sub

    Public Shared Sub ApplyRoundedBorder(ByVal control As Control)
        ' Only a five-pixel padding on every side is set here, plus Flat style for buttons. No
        ' region or painting is changed.
        control.Padding = New Padding(5)

        If TypeOf control Is Button Then
            Dim btn As Button = DirectCast(control, Button)
            btn.FlatStyle = FlatStyle.Flat
        End If
    End Sub
End Class
