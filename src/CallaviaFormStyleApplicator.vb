Option Compare Text

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Applies the active theme to forms, buttons, titles, combo boxes and grids. Option Compare
''' Text makes every String "=" in this file case-insensitive, so the Tag markers "NX_LEGIBLE",
''' "ThemeButton" and "Titulo Control" match in any casing. String.Contains is not affected by
''' that option. Every public entry point swallows exceptions, so a failure leaves the control
''' partly styled with no report.
''' </summary>
Public Class CallaviaFormStyleApplicator
    Implements IFormStyleApplicator

    ''' <summary>
    ''' Styles only buttons tagged "ThemeButton" and labels recognised as titles. It then
    ''' applies standard fonts to the whole control tree, which also turns every ComboBox into
    ''' an owner-drawn list. A Nothing form yields empty collections and no styling.
    ''' </summary>
    Public Sub ApplyThemeColors(form As Form, tema As TypeDefinitions.CallaviaTema) Implements IFormStyleApplicator.ApplyThemeColors
        Try
            Dim themeButtons = GetThemeButtons(form)
            Dim themeTitles = GetThemeTitles(form)
            For Each item In themeButtons
                ApplyButtonTheme(item.Key, item.Value, tema)
            Next

            For Each label In themeTitles
                ApplyTitleTheme(label, tema)
            Next

            ApplyStandardFonts(form)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Makes the button a square as tall as sizeRefControl and aligns its top with it. Does
    ''' nothing if either argument is Nothing.
    ''' </summary>
    Public Sub ApplyIconButton(button As Button, sizeRefControl As Control, tema As TypeDefinitions.CallaviaTema)
        Try
            If button Is Nothing OrElse sizeRefControl Is Nothing Then
                Exit Sub
            End If

            ApplyButtonTheme(button, ButtonThemeType.Icon, tema)

            ' Asegurarse de que el texto y la imagen estén centrados
            If Not String.IsNullOrEmpty(button.Text) Then
                button.TextAlign = ContentAlignment.MiddleCenter
            End If

            If button.Image IsNot Nothing Then
                button.ImageAlign = ContentAlignment.MiddleCenter
            End If

            ' This sizing runs after ApplyButtonTheme, which also sizes icon buttons by DPI,
            ' so the reference height wins. Moving it earlier would let the DPI size overwrite
            ' it. MinimumSize keeps later layout from shrinking the button below this square.
            Dim buttonSize As Integer = sizeRefControl.Height
            button.MinimumSize = New Size(buttonSize, buttonSize)
            button.Height = buttonSize
            button.Width = buttonSize
            ' Only Y changes; X stays where the button was.
            button.Location = New Point(button.Location.X, sizeRefControl.Location.Y)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets colors, flat style, font, alignment, size and padding, and does nothing for
    ''' Nothing. Primary, Danger and Info all take the theme's button colors and differ only in
    ''' minimum width. Secondary and Success use fixed colors with a 15% lighter hover state and
    ''' a 15% darker pressed state.
    ''' </summary>
    Public Sub ApplyButtonTheme(button As Button, buttonType As ButtonThemeType, tema As TypeDefinitions.CallaviaTema) Implements IFormStyleApplicator.ApplyButtonTheme
        Try
            If button Is Nothing Then Exit Sub

            Dim backColor As Color
            Dim hoverColor As Color
            Dim pressedColor As Color
            Dim textColor As Color = Color.White

            ' Obtener colores del sistema centralizado para uso consistente
            Select Case buttonType
                Case ButtonThemeType.Primary
                    backColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                    hoverColor = CallaviaStyleManager.Instance.ObtenerColorHover(tema, TypeDefinitions.CallaviaElementType.Boton)
                    pressedColor = CallaviaStyleManager.Instance.ObtenerColorPressed(tema, TypeDefinitions.CallaviaElementType.Boton)
                    textColor = Color.White
                Case ButtonThemeType.Secondary
                    backColor = Color.FromArgb(149, 165, 166)
                    hoverColor = LightenColor(backColor, 0.15F)
                    pressedColor = DarkenColor(backColor, 0.15F)
                    textColor = Color.White
                Case ButtonThemeType.Danger
                    backColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                    hoverColor = CallaviaStyleManager.Instance.ObtenerColorHover(tema, TypeDefinitions.CallaviaElementType.Boton)
                    pressedColor = CallaviaStyleManager.Instance.ObtenerColorPressed(tema, TypeDefinitions.CallaviaElementType.Boton)
                    textColor = Color.White
                Case ButtonThemeType.Success
                    backColor = Color.FromArgb(16, 137, 62)
                    hoverColor = LightenColor(backColor, 0.15F)
                    pressedColor = DarkenColor(backColor, 0.15F)
                    textColor = Color.White
                Case ButtonThemeType.Info
                    backColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                    hoverColor = CallaviaStyleManager.Instance.ObtenerColorHover(tema, TypeDefinitions.CallaviaElementType.Boton)
                    pressedColor = CallaviaStyleManager.Instance.ObtenerColorPressed(tema, TypeDefinitions.CallaviaElementType.Boton)
                    textColor = Color.White
                Case ButtonThemeType.Ghost
                    backColor = Color.Transparent
                    hoverColor = Color.FromArgb(240, 240, 240)
                    pressedColor = Color.FromArgb(220, 220, 220)
                    textColor = Color.FromArgb(100, 100, 100)
                Case ButtonThemeType.Icon
                    If tema = TypeDefinitions.CallaviaTema.Oscuro Then
                        backColor = Color.FromArgb(60, 60, 60)
                        hoverColor = Color.FromArgb(80, 80, 80)
                        pressedColor = Color.FromArgb(50, 50, 50)
                    Else
                        backColor = Color.FromArgb(245, 245, 245)
                        hoverColor = Color.FromArgb(230, 230, 230)
                        pressedColor = Color.FromArgb(210, 210, 210)
                    End If
                    textColor = Color.FromArgb(80, 80, 80)
            End Select

            ' Aplicar colores base
            button.BackColor = backColor
            button.ForeColor = textColor
            ' FlatStyle.Flat is needed for the FlatAppearance hover and pressed colors to take
            ' effect. UseVisualStyleBackColor False makes BackColor visible.
            button.FlatStyle = FlatStyle.Flat
            button.FlatAppearance.BorderSize = 0
            button.UseVisualStyleBackColor = False
            button.Cursor = Cursors.Hand

            ' Aplicar colores para estados
            button.FlatAppearance.MouseOverBackColor = hoverColor
            button.FlatAppearance.MouseDownBackColor = pressedColor

            ' Aplicar fuente y espaciado según el tipo de botón
            Select Case buttonType
                Case ButtonThemeType.Primary, ButtonThemeType.Secondary, ButtonThemeType.Danger, ButtonThemeType.Success, ButtonThemeType.Info
                    button.Font = CallaviaStyleManager.PrimaryButtonFont
                Case ButtonThemeType.Icon
                    ' Only a missing font or the default "Microsoft Sans Serif" is replaced,
                    ' so a font chosen in the designer for an icon glyph is kept.
                    If button.Font Is Nothing OrElse button.Font.FontFamily.Name = "Microsoft Sans Serif" Then
                        button.Font = CallaviaStyleManager.SecondaryButtonFont
                    End If
                Case ButtonThemeType.Ghost
                    button.Font = CallaviaStyleManager.SecondaryButtonFont
                Case Else
                    button.Font = CallaviaStyleManager.PrimaryButtonFont
            End Select

            ' Asegurarse de que el texto y la imagen estén centrados para botones de icono
            If buttonType = ButtonThemeType.Icon Then
                If Not String.IsNullOrEmpty(button.Text) Then
                    button.TextAlign = ContentAlignment.MiddleCenter
                End If

                If button.Image IsNot Nothing Then
                    button.ImageAlign = ContentAlignment.MiddleCenter
                End If
            End If

            ' Aplicar las propiedades estándar para todos los botones
            ApplyStandardButtonSize(button, buttonType)
            button.Padding = CallaviaStyleManager.StandardButtonPadding

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Aplica el tamaño estándar consistente a un botón, con dimensiones que se escalan correctamente
    ''' en interfaces de alta densidad (pantallas con altos valores de DPI).
    ''' </summary>
    ''' <param name="button">El botón al que se aplicará el tamaño estándar</param>
    ''' <param name="buttonType">El tipo de botón para determinar el ancho mínimo</param>
    Private Sub ApplyStandardButtonSize(button As Button, buttonType As ButtonThemeType)
        Try
            If button Is Nothing Then Exit Sub

            ' Obtener información del formulario para detectar la resolución
            Dim currentDpi As UInteger = DpiConfiguration.DPI_144 ' Valor por defecto para formularios que no estén inicializados
            ' The scale is current DPI over 144, so 144 DPI gives 1.0, 192 DPI about 1.33 and
            ' 96 DPI about 0.67. A button not yet on a form, or a failed DPI read, keeps 144
            ' and therefore a factor of 1.0.
            Dim defaultDpi As UInteger = DpiConfiguration.DPI_144 ' Valor de DPI de referencia
            Dim scaleFactor As Single = 1.0F

            ' Intentar obtener el formulario
            Try
                ' FindForm returns Nothing until the button is placed on a form, so sizing at
                ' that point uses unscaled values.
                Dim parentForm = button.FindForm()
                If parentForm IsNot Nothing Then
                    ' En .NET Framework, para detectar el DPI podemos usar Graphics
                    Using graphics As Graphics = parentForm.CreateGraphics()
                        currentDpi = CUInt(graphics.DpiX)
                    End Using
                End If
            Catch
                ' Si falla, usar los valores por defecto
                currentDpi = DpiConfiguration.DPI_144
            End Try

            ' Calcular factor de escala basado en el DPI
            scaleFactor = CSng(currentDpi) / CSng(defaultDpi)

            ' Obtener tamaño y ancho estándar, aplicando escalado de DPI
            Dim standardHeight As Integer = CallaviaStyleManager.StandardButtonHeight
            ' CInt rounds the scaled value; a standard height of 30 at 192 DPI gives 40.
            Dim scaledHeight As Integer = CInt(standardHeight * scaleFactor)
            Dim minWidth As Integer
            ' Primary, Success and Info use the primary minimum width. Secondary, Danger,
            ' Ghost and any other type use the secondary one. Icon uses the unscaled standard
            ' height, so its scaled minimum width equals the scaled height.
            Select Case buttonType
                Case ButtonThemeType.Primary
                    minWidth = CallaviaStyleManager.PrimaryButtonMinWidth
                Case ButtonThemeType.Secondary, ButtonThemeType.Danger
                    minWidth = CallaviaStyleManager.SecondaryButtonMinWidth
                Case ButtonThemeType.Ghost
                    minWidth = CallaviaStyleManager.SecondaryButtonMinWidth
                Case ButtonThemeType.Icon
                    minWidth = standardHeight
                Case ButtonThemeType.Success, ButtonThemeType.Info
                    minWidth = CallaviaStyleManager.PrimaryButtonMinWidth
                Case Else
                    minWidth = CallaviaStyleManager.SecondaryButtonMinWidth
            End Select

            ' Escalar el ancho mínimo también
            Dim scaledMinWidth As Integer = CInt(minWidth * scaleFactor)

            ' Tamaño escalado
            Dim newHeight As Integer = scaledHeight
            Dim newMinWidth As Integer = scaledMinWidth

            ' Comparar con un umbral porcentual en lugar de absoluto para manejo más consistente
            Dim heightDifferenceThreshold As Single = 0.15F ' 15% de diferencia
            ' The height is reset only when it differs from the scaled height by more than
            ' 15%. For a target of 40, a height of 45 (12.5%) is kept and 48 (20%) is reset to
            ' 40.
            Dim heightDifference As Single = CSng(Math.Abs(button.Height - newHeight)) / newHeight

            ' Solo si la diferencia es significativa (más del 15%), restablecemos la altura
            If heightDifference > heightDifferenceThreshold Then
                button.Height = newHeight
            End If

            ' Hacer lo mismo con el ancho (siendo menos estrictos)
            Dim widthDifferenceThreshold As Single = 0.15F

            ' No queremos reducir más, pero si puede ser necesario ampliarlo
            ' para botones que contienen texto más largo
            If button.Width < newMinWidth * (1 - widthDifferenceThreshold) Then
                ' The width is never reduced here. It is raised to the minimum only when below
                ' 85% of it: with a minimum of 100, a width of 90 is kept and 80 becomes 100.
                button.Width = newMinWidth
            End If

            ' Verificar que no haya sido reducido por algún motor automático
            If button.MinimumSize.Width < newMinWidth OrElse button.MinimumSize.Height <> newHeight Then
                ' MinimumSize is rewritten when its width is below the scaled minimum or its
                ' height is not exactly the scaled height, which pins the height against later
                ' automatic shrinking.
                button.MinimumSize = New Size(newMinWidth, newHeight)
            End If

            ' Para botones de icono, asegurar que sean cuadrados
            If buttonType = ButtonThemeType.Icon Then
                ' Width follows the current height, which may differ from the scaled height by
                ' up to 15%. MinimumSize is then forced to the scaled square.
                button.Width = button.Height
                ' Siempre establecer el tamaño mínimo para asegurar que sea cuadrado
                button.MinimumSize = New Size(scaledHeight, scaledHeight)
            End If

        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Public Sub ApplyTitleTheme(label As Label, tema As TypeDefinitions.CallaviaTema) Implements IFormStyleApplicator.ApplyTitleTheme
        Try
            If label Is Nothing Then Exit Sub

            ' Transparent lets the parent's background show behind the title.
            label.BackColor = Color.Transparent

            ' Usar color centralizado para los títulos
            label.ForeColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Titulo)

            ' Aplicar la fuente estándar para todos los títulos
            label.Font = CallaviaStyleManager.TitleFont
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ApplyTextBoxTheme(textBox As TextBox, tema As TypeDefinitions.CallaviaTema)
        Try
            'Actualmente hemos deshabilitado la habilitación de los TextBox porque no pueden remonsturares los controles de usuario de forma corrrecta.
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Private Sub TextBox_Paint(sender As Object, e As PaintEventArgs)
        Try
            Dim textBox As TextBox = DirectCast(sender, TextBox)

            ' Dibujar siempre la línea inferior roja de 3 píxeles
            Using pen As New Pen(Color.Red, 3)
                Dim bottomY As Integer = textBox.Height - 3
                e.Graphics.DrawLine(pen, 0, bottomY, textBox.Width, bottomY)
            End Using

        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Private Sub TextBox_Enter(sender As Object, e As EventArgs)
        Try
            DirectCast(sender, TextBox).Invalidate() ' Forzar el repintado para dibujar el borde
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Private Sub TextBox_Leave(sender As Object, e As EventArgs)
        Try
            DirectCast(sender, TextBox).Invalidate() ' Forzar el repintado para ocultar el borde
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    ''' <summary>
    ''' A Tag of "NX_LEGIBLE" opts the combo box out. Otherwise the Tag is overwritten with the
    ''' theme, losing whatever it held, and the draw handlers read the theme back from there. A
    ''' second call therefore restyles the box again and updates the stored theme.
    ''' </summary>
    Public Sub ApplyComboBoxTheme(comboBox As ComboBox, tema As TypeDefinitions.CallaviaTema)
        Try
            If comboBox Is Nothing Then Exit Sub

            ' Verificar si el ComboBox ya está marcado como legible
            If comboBox.Tag IsNot Nothing AndAlso TypeOf comboBox.Tag Is String AndAlso
               DirectCast(comboBox.Tag, String) = "NX_LEGIBLE" Then
                Exit Sub
            End If

            ' Quitar bordes y estilos por defecto
            comboBox.FlatStyle = FlatStyle.Standard
            ' OwnerDrawFixed is required for DrawItem to fire; without it the item colors
            ' below are never used.
            comboBox.DrawMode = DrawMode.OwnerDrawFixed

            ' Limpiar eventos antiguos antes de agregar los nuevos
            RemoveHandler comboBox.Enter, AddressOf ComboBox_Enter
            RemoveHandler comboBox.Leave, AddressOf ComboBox_Leave
            AddHandler comboBox.Enter, AddressOf ComboBox_Enter
            AddHandler comboBox.Leave, AddressOf ComboBox_Leave

            ' Limpiar eventos para evitar duplicados
            RemoveHandler comboBox.Paint, AddressOf ComboBox_Paint
            AddHandler comboBox.Paint, AddressOf ComboBox_Paint

            ' Agregar eventos para colorear los elementos del combobox
            ' Específicamente para la selección de elementos
            RemoveHandler comboBox.DrawItem, AddressOf ComboBox_DrawItem
            AddHandler comboBox.DrawItem, AddressOf ComboBox_DrawItem

            ' Almacenamos información del tema en el Tag del ComboBox para referencias futuras
            comboBox.Tag = tema

        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    ' Método para controlar cómo se dibuja cada elemento del ComboBox
    Private Sub ComboBox_DrawItem(sender As Object, e As DrawItemEventArgs)
        ' Index is -1 when there is no item to draw, and the range check also skips indices no
        ' longer in Items; in both cases nothing is drawn. A Nothing item draws as empty text.
        Try
            Dim comboBox As ComboBox = DirectCast(sender, ComboBox)

            ' Obtener el tema actual del control si está disponible
            Dim tema As TypeDefinitions.CallaviaTema
            If comboBox.Tag IsNot Nothing AndAlso TypeOf comboBox.Tag Is TypeDefinitions.CallaviaTema Then
                tema = DirectCast(comboBox.Tag, TypeDefinitions.CallaviaTema)
            Else
                ' Si no hay un tema guardado, obtener el actual
                tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            End If

            ' Definir los colores a utilizar
            If e.Index >= 0 AndAlso e.Index < comboBox.Items.Count Then
                Dim backColor As Color
                Dim foreColor As Color

                ' Si el item está seleccionado o resaltado
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                    ' Usar el color de selección del sistema para consistencia
                    backColor = CallaviaStyleManager.Instance.ObtenerColorSelection(tema)
                    ' Selected items use the theme's selection color with white text; other
                    ' items keep the combo box's own colors.
                    foreColor = Color.White
                Else
                    backColor = comboBox.BackColor
                    foreColor = comboBox.ForeColor
                End If

                ' Dibujar fondo
                Using brush As New SolidBrush(backColor)
                    e.Graphics.FillRectangle(brush, e.Bounds)
                End Using

                ' Dibujar texto
                Dim itemText As String = If(comboBox.Items(e.Index) IsNot Nothing, comboBox.GetItemText(comboBox.Items(e.Index)), "")
                Using brush As New SolidBrush(foreColor)
                    e.Graphics.DrawString(itemText, comboBox.Font, brush, e.Bounds)
                End Using

                ' Dibujar foco si es necesario
                If (e.State And DrawItemState.Focus) = DrawItemState.Focus Then
                    e.DrawFocusRectangle()
                End If
            End If
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel border in the theme's button color only while focused. The Enter and
    ''' Leave handlers invalidate so the border appears and disappears.
    ''' </summary>
    Private Sub ComboBox_Paint(sender As Object, e As PaintEventArgs)
        Try
            Dim comboBox As ComboBox = DirectCast(sender, ComboBox)

            ' Solo se dibuja el borde cuando el control tiene el foco
            If Not comboBox.Focused Then
                ' No hay indicadores adicionales para otros estados
                Exit Sub
            End If

            ' Obtenemos el tema actual del control
            Dim tema As TypeDefinitions.CallaviaTema

            If comboBox.Tag IsNot Nothing AndAlso TypeOf comboBox.Tag Is TypeDefinitions.CallaviaTema Then
                tema = DirectCast(comboBox.Tag, TypeDefinitions.CallaviaTema)
            Else
                tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            End If

            ' Usar el color de botones central para consistencia
            Dim focusColor As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            ' Dibujar borde de foco utilizando el color unificado
            Using pen As New Pen(focusColor, 2)
                ' The 2-pixel pen is centered on the rectangle, so insetting by 1 and
                ' shrinking by 3 keeps the stroke inside the control. For a width of 120 the
                ' vertical lines run at x=1 and x=118.
                Dim rect As New Rectangle(1, 1, comboBox.Width - 3, comboBox.Height - 3)
                e.Graphics.DrawRectangle(pen, rect)
            End Using
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Private Sub ComboBox_Enter(sender As Object, e As EventArgs)
        Try
            DirectCast(sender, ComboBox).Invalidate() ' Forzar el repintado para dibujar el borde
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Private Sub ComboBox_Leave(sender As Object, e As EventArgs)
        Try
            DirectCast(sender, ComboBox).Invalidate() ' Forzar el repintado para ocultar el borde
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Public Sub ApplyDataGridViewTheme(dataGridView As DataGridView, tema As TypeDefinitions.CallaviaTema)
        Try
            If dataGridView Is Nothing Then Exit Sub
            Dim temaArgs = CallaviaStyleManager.Instance.ObtenerTemaActual()
            ' The theme argument is replaced by the style manager's current theme whenever
            ' they differ, so the grid always follows the current theme regardless of what the
            ' caller passes.
            If temaArgs <> tema Then
                tema = temaArgs
            End If

            ' Configuración básica y estilos generales
            Dim backColor As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Panel)

            dataGridView.BackgroundColor = backColor
            dataGridView.BorderStyle = BorderStyle.None

            ' Configuración de la cuadrícula
            ' La línea de la cuadrícula no es crítica para la selección, así que podemos usar un color específico
            dataGridView.GridColor = If(tema = TypeDefinitions.CallaviaTema.Oscuro, Color.FromArgb(80, 80, 80), Color.FromArgb(220, 220, 220))

            ' Deshabilitar elementos visuales
            dataGridView.RowHeadersVisible = False
            dataGridView.EnableHeadersVisualStyles = False

            ' Opcional: Intentar establecer UseVisualStyleBackColor a falso si existe la propiedad
            Try
                ' Comprobar si existe un método o propiedad similar que podamos usar
                Dim prop = dataGridView.GetType().GetProperty("UseVisualStyleBackColor")
                If prop IsNot Nothing Then
                    prop.SetValue(dataGridView, False, Nothing)
                End If
            Catch
                ' Ignorar errores 
            End Try

            ' CONFIGURACIÓN DE COLORES DE SELECCIÓN
            ' Obtener el color de selección del sistema centralizado para uso consistente
            Dim selectionBackColor As Color = CallaviaStyleManager.Instance.ObtenerColorSelection(tema)

            ' Determinar color de texto en selección basado en el brillo del fondo
            ' Si el color es claro, usar texto oscuro; si es oscuro, usar texto blanco
            Dim brightness As Double = (0.299 * selectionBackColor.R + 0.587 * selectionBackColor.G + 0.114 * selectionBackColor.B) / 255
            ' Brightness uses the 0.299/0.587/0.114 luma weights on a 0..1 scale. A selection
            ' color of (0,120,215) gives (0 + 70.44 + 24.51) / 255 ≈ 0.37, below 0.7, so
            ' selected text is white. A light grey of (200,200,200) gives about 0.78 and black
            ' text.
            Dim selectionForeColor As Color = If(brightness > 0.7, Color.Black, Color.White)

            ' Configurar el estilo de selección por defecto para toda la tabla
            If dataGridView.DefaultCellStyle Is Nothing Then
                dataGridView.DefaultCellStyle = New DataGridViewCellStyle()
            End If

            ' Aplicar estilos de selección al estilo por defecto primero
            ' Esto cubre casos donde las columnas heredan del estilo por defecto
            dataGridView.DefaultCellStyle.SelectionBackColor = selectionBackColor
            dataGridView.DefaultCellStyle.SelectionForeColor = selectionForeColor

            ' IMPORTANTE: Guardar los colores de selección en Tag para uso posterior por manejadores de eventos
            ' Este paso es crucial porque los estilos de selección se resetean al modificar columnas
            If dataGridView.Columns.Count = 0 Then
                ' With no columns yet, the colors are only stored in a fresh dictionary that
                ' replaces any previous Tag, and the method returns. Cell colors, fonts,
                ' header styles and the paint handlers are not applied, so the method has to
                ' be called again once the grid has columns.
                Dim tagInfo As New Dictionary(Of String, Object)()
                Dim headerColor As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

                tagInfo("Tema") = tema
                tagInfo("SelectionForeColor") = selectionForeColor
                tagInfo("SelectionBackColor") = selectionBackColor
                tagInfo("HeaderColor") = headerColor
                dataGridView.Tag = tagInfo
                Return
            End If

            ' CONFIGURACIÓN GENERAL DE CELDAS
            ' Establecer todos los estilos necesarios por defecto

            ' Primero, corregimos el estilo por defecto
            If dataGridView.DefaultCellStyle Is Nothing Then
                dataGridView.DefaultCellStyle = New DataGridViewCellStyle()
            End If

            ' Siempre establecer valores claros y legibles
            dataGridView.DefaultCellStyle.SelectionBackColor = selectionBackColor
            dataGridView.DefaultCellStyle.SelectionForeColor = selectionForeColor

            ' Clara y legible para todas las celdas
            Dim cellBackColor As Color = backColor
            dataGridView.DefaultCellStyle.BackColor = cellBackColor
            Dim cellForeColor As Color = If(tema = TypeDefinitions.CallaviaTema.Oscuro, Color.White, Color.Black)
            dataGridView.DefaultCellStyle.ForeColor = cellForeColor

            ' Aplicar estilo uniforme de fuente para todas las celdas
            dataGridView.DefaultCellStyle.Font = CallaviaStyleManager.DataGridViewCellFont

            ' Color coherente para cabeceras (ColumnHeaders)
            Dim headerBackColor As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim headerHoverColor As Color = LightenColor(headerBackColor, 0.15F)

            ' Guardar el color de cabecera en el Tag del DataGridView para quizá usos posteriores
            If dataGridView.Tag Is Nothing OrElse Not TypeOf dataGridView.Tag Is Dictionary(Of String, Object) Then
                dataGridView.Tag = New Dictionary(Of String, Object)()
            End If

            ' From here the Tag is always a dictionary, and a Tag of any other type, such as a
            ' bare theme value, has been discarded. The keys Tema, SelectionForeColor,
            ' SelectionBackColor, HeaderColor and CheckBoxColor form the contract read by the
            ' format and paint handlers. Those handlers DirectCast the values, so each key
            ' must hold a CallaviaTema or a Color.
            Dim tagDict As Dictionary(Of String, Object) = DirectCast(dataGridView.Tag, Dictionary(Of String, Object))
            tagDict("Tema") = tema
            tagDict("SelectionForeColor") = selectionForeColor
            tagDict("SelectionBackColor") = selectionBackColor
            tagDict("HeaderColor") = headerBackColor

            ' Configuración de cabeceras
            ' Definir el estilo de las cabeceras de columnas y filas
            If dataGridView.ColumnHeadersDefaultCellStyle Is Nothing Then
                dataGridView.ColumnHeadersDefaultCellStyle = New DataGridViewCellStyle()
            End If
            dataGridView.ColumnHeadersDefaultCellStyle.BackColor = headerBackColor
            dataGridView.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            dataGridView.ColumnHeadersDefaultCellStyle.Font = CallaviaStyleManager.DataGridViewHeaderFont
            dataGridView.ColumnHeadersHeight = CallaviaStyleManager.DataGridViewHeaderHeight

            ' Aplicar explícitamente el formato a través del DefaultCellStyle sin necesidad de eventos
            ' Aplicar los estilos de selección a cada columna individualmente - propiedad que se pierde frecuentemente
            For Each column As DataGridViewColumn In dataGridView.Columns
                ' Each column gets a new style instance instead of having the existing one
                ' mutated. The values are then set again on the assigned style, so every
                ' column ends up with the grid's cell colors, selection colors and font,
                ' whatever it had before.
                If column.DefaultCellStyle Is Nothing Then
                    column.DefaultCellStyle = New DataGridViewCellStyle(dataGridView.DefaultCellStyle)
                Else
                    ' Asegurarse que el estilo de la columna tenga todas las propiedades necesarias
                    Dim columnStyle As New DataGridViewCellStyle(column.DefaultCellStyle)
                    columnStyle.BackColor = cellBackColor
                    columnStyle.ForeColor = cellForeColor
                    columnStyle.SelectionBackColor = selectionBackColor
                    columnStyle.SelectionForeColor = selectionForeColor
                    column.DefaultCellStyle = columnStyle
                End If

                ' Forzar los colores para cada columna específica
                column.DefaultCellStyle.BackColor = cellBackColor
                column.DefaultCellStyle.ForeColor = cellForeColor
                column.DefaultCellStyle.SelectionBackColor = selectionBackColor
                column.DefaultCellStyle.SelectionForeColor = selectionForeColor
                column.DefaultCellStyle.Font = CallaviaStyleManager.DataGridViewCellFont

                ' Mismo patrón para las cabeceras de columnas
                If column.HeaderCell.Style Is Nothing Then
                    column.HeaderCell.Style = New DataGridViewCellStyle(dataGridView.ColumnHeadersDefaultCellStyle)
                Else
                    Dim headerStyle As New DataGridViewCellStyle(column.HeaderCell.Style)
                    headerStyle.BackColor = headerBackColor
                    headerStyle.ForeColor = Color.White
                    headerStyle.Font = CallaviaStyleManager.DataGridViewHeaderFont
                    column.HeaderCell.Style = headerStyle
                End If

                ' Forzar los colores también para las cabeceras
                column.HeaderCell.Style.BackColor = headerBackColor
                column.HeaderCell.Style.ForeColor = Color.White
                column.HeaderCell.Style.Font = CallaviaStyleManager.DataGridViewHeaderFont
            Next

            ' Registrar datos adicionales en el tag para usar en manejadores de eventos
            If dataGridView.Tag Is Nothing OrElse Not TypeOf dataGridView.Tag Is Dictionary(Of String, Object) Then
                Dim tagData As New Dictionary(Of String, Object)
                tagData("Tema") = tema
                tagData("SelectionForeColor") = selectionForeColor
                tagData("SelectionBackColor") = selectionBackColor
                tagData("HeaderColor") = headerBackColor
                dataGridView.Tag = tagData
            Else
                Dim tagData As Dictionary(Of String, Object) = DirectCast(dataGridView.Tag, Dictionary(Of String, Object))
                ' Sólo añadir si no existe para evitar sobrescribir
                If Not tagData.ContainsKey("HeaderColor") Then
                    tagData("HeaderColor") = headerBackColor
                End If
            End If

            ' DESPUÉS de aplicar los estilos de selección, eliminar cualquier manejador anterior
            ' para evitar duplicación de eventos
            Try
                ' RemoveHandler does nothing when the delegate is not attached, so removing
                ' first keeps exactly one subscription per event across repeated calls.
                ' Delegates match by method and instance, so handlers added by another
                ' CallaviaFormStyleApplicator instance are not removed and would run alongside
                ' these.
                RemoveHandler dataGridView.ColumnHeaderMouseClick, AddressOf DataGridView_ColumnHeaderMouseClick
            Catch
                ' Ignorar si no estaba asignado
            End Try

            Try
                RemoveHandler dataGridView.Sorted, AddressOf DataGridView_Sorted
            Catch
                ' Ignorar si no estaba asignado
            End Try

            Try
                RemoveHandler dataGridView.CellFormatting, AddressOf DataGridView_CellFormatting
            Catch
                ' Ignorar si no estaba asignado
            End Try

            Try
                RemoveHandler dataGridView.RowPrePaint, AddressOf DataGridView_RowPrePaint
            Catch
                ' Ignorar si no estaba asignado
            End Try

            Try
                RemoveHandler dataGridView.CellPainting, AddressOf DataGridView_CellPainting
            Catch
                ' Ignorar si no estaba asignado
            End Try

            ' --- SISTEMA DE EVENTOS PARA COLORES ---
            ' Asignar los eventos despues de haber configurado todo
            AddHandler dataGridView.ColumnHeaderMouseClick, AddressOf DataGridView_ColumnHeaderMouseClick
            AddHandler dataGridView.Sorted, AddressOf DataGridView_Sorted
            AddHandler dataGridView.CellFormatting, AddressOf DataGridView_CellFormatting
            AddHandler dataGridView.RowPrePaint, AddressOf DataGridView_RowPrePaint
            AddHandler dataGridView.CellPainting, AddressOf DataGridView_CellPainting

            ' Aplicar color de fondo a las cabeceras de columnas
            ApplyColumnHeaderTheme(dataGridView, tema)

            ' CONFIGURACIÓN DE COLORES PARA FILAS ALTERNAS
            ' En filas alternas, mantener un color similar al fondo pero con ligera variación
            Dim currentColor As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Panel)
            ' Dark themes use a fixed (50,50,50), and light panels whose channels all exceed
            ' 200 use (250,250,250). Any other panel color is lightened by 5%, so
            ' (180,190,200) becomes (184,193,203).
            Dim alternatingBackColor As Color

            ' Ajustar ligeramente el color para filas alternas con extremo cuidado para no romper la selección
            ' Si es tema oscuro, hacer más oscuro el fondo alterno
            If tema = TypeDefinitions.CallaviaTema.Oscuro Then
                alternatingBackColor = Color.FromArgb(50, 50, 50) ' Más oscuro que el panel
            Else
                If currentColor.R > 200 AndAlso currentColor.G > 200 AndAlso currentColor.B > 200 Then
                    ' Si ya es muy claro, usamos un tono solo ligeramente más oscuro
                    alternatingBackColor = Color.FromArgb(250, 250, 250)
                Else
                    ' Un tono sutilmente más claro que el panel actual
                    alternatingBackColor = LightenColor(currentColor, 0.05F)
                End If
            End If

            ' Asegurar que AlternatingRowsDefaultCellStyle preserve todos los colores necesarios
            If dataGridView.AlternatingRowsDefaultCellStyle Is Nothing Then
                ' A missing alternating style starts as a copy of DefaultCellStyle. In either
                ' branch the four colors are set explicitly below.
                dataGridView.AlternatingRowsDefaultCellStyle = New DataGridViewCellStyle(dataGridView.DefaultCellStyle)
            Else
                ' Si ya existe, actualizar para asegurar que tiene todas las propiedades necesarias
                Dim altStyle As New DataGridViewCellStyle(dataGridView.AlternatingRowsDefaultCellStyle)
                altStyle.BackColor = alternatingBackColor ' Solo cambiar el color de fondo
                altStyle.ForeColor = If(tema = TypeDefinitions.CallaviaTema.Oscuro, Color.White, Color.Black) ' Asegurar contraste legible
                altStyle.SelectionBackColor = selectionBackColor
                altStyle.SelectionForeColor = selectionForeColor
                dataGridView.AlternatingRowsDefaultCellStyle = altStyle
            End If

            ' Configurar colores de filas alternas
            dataGridView.AlternatingRowsDefaultCellStyle.BackColor = alternatingBackColor
            dataGridView.AlternatingRowsDefaultCellStyle.ForeColor = cellForeColor ' Usar el mismo color de texto
            dataGridView.AlternatingRowsDefaultCellStyle.SelectionBackColor = selectionBackColor
            dataGridView.AlternatingRowsDefaultCellStyle.SelectionForeColor = selectionForeColor

            ' Asegurarse de que el comportamiento de repintado no interfiera con esta 
            dataGridView.Invalidate()
            ' Refresh repaints synchronously, so the new colors show before the method
            ' returns.
            dataGridView.Refresh()

        Catch ex As Exception
            ' Silenciar errores
        End Try

    End Sub

    ''' <summary>
    ''' Updates only selection colors: in the grid, each column, the alternating rows and the
    ''' Tag. Cell back and fore colors, header colors, HeaderColor in the Tag and event handlers
    ''' are left as they are. A disposed grid is skipped. A column with no style receives a copy
    ''' of the whole default style, not only its selection colors.
    ''' </summary>
    Public Sub ReapplyDataGridViewSelectionStyle(dataGridView As DataGridView, Optional tema As TypeDefinitions.CallaviaTema? = Nothing)
        ' Método para volver a aplicar los estilos de selección sin afectar la selección de la fila
        ' Este método es más ligero y se enfoca solo en la selección para evitar cambios de color no deseados
        Try
            ' Si el DGV no existe o está siendo destruido, salir
            If dataGridView Is Nothing OrElse dataGridView.IsDisposed Then
                Exit Sub
            End If

            ' Si no se proporciona un tema, obtenerlo del sistema
            If Not tema.HasValue Then
                tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            End If

            ' Se modifica SOLO la propiedad EnableHeadersVisualStyles que puede afectar la selección
            dataGridView.EnableHeadersVisualStyles = False

            ' Obtener el color de selección del sistema centralizado (uso consistente)
            Dim selectionBackColor As Color = CallaviaStyleManager.Instance.ObtenerColorSelection(tema.Value)

            ' Determinar color de texto en selección
            Dim brightness As Double = (0.299 * selectionBackColor.R + 0.587 * selectionBackColor.G + 0.114 * selectionBackColor.B) / 255
            Dim selectionForeColor As Color = If(brightness > 0.7, Color.Black, Color.White)

            ' Aplicar SOLO a nivel de celda usando el estilo predeterminado
            If dataGridView.DefaultCellStyle Is Nothing Then
                dataGridView.DefaultCellStyle = New DataGridViewCellStyle()
            End If

            dataGridView.DefaultCellStyle.SelectionBackColor = selectionBackColor
            dataGridView.DefaultCellStyle.SelectionForeColor = selectionForeColor

            ' Aplicar estilo de selección a las columnas sin interferir en filas existentes
            For Each column As DataGridViewColumn In dataGridView.Columns
                If column.DefaultCellStyle Is Nothing Then
                    column.DefaultCellStyle = New DataGridViewCellStyle(dataGridView.DefaultCellStyle)
                Else
                    ' No modificar los colores originales de las celdas, solo la selección
                    column.DefaultCellStyle.SelectionBackColor = selectionBackColor
                    column.DefaultCellStyle.SelectionForeColor = selectionForeColor
                End If
            Next

            ' Aplicar estilo de selección a las filas alternas también
            If dataGridView.AlternatingRowsDefaultCellStyle IsNot Nothing Then
                dataGridView.AlternatingRowsDefaultCellStyle.SelectionBackColor = selectionBackColor
                dataGridView.AlternatingRowsDefaultCellStyle.SelectionForeColor = selectionForeColor
            End If

            ' Importante: Actualizar las propiedades guardadas para que los manejadores de eventos
            ' usen los mismos colores
            If dataGridView.Tag Is Nothing OrElse Not TypeOf dataGridView.Tag Is Dictionary(Of String, Object) Then
                dataGridView.Tag = New Dictionary(Of String, Object)()
            End If

            Dim tagData As Dictionary(Of String, Object) = DirectCast(dataGridView.Tag, Dictionary(Of String, Object))
            tagData("Tema") = tema.Value
            tagData("SelectionBackColor") = selectionBackColor
            tagData("SelectionForeColor") = selectionForeColor

            dataGridView.Invalidate()
        Catch ex As Exception
            ' Ignorar errores
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every cell formatted. The Tag may hold either a bare CallaviaTema or the
    ''' dictionary, with Azul as the fallback theme. Only selected data rows (RowIndex &gt;= 0)
    ''' are changed, and only their selection colors. SelectionForeColor falls back to white
    ''' when the Tag has no entry.
    ''' </summary>
    Private Sub DataGridView_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        ' Método para mantener los colores de selección al dibujar las celdas
        ' Este es uno de los manejadores principales que prevalece cuando otros eventos modifican los estilos
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            ' Definir el tema actual para usarlo como respaldo
            Dim tema As TypeDefinitions.CallaviaTema = TypeDefinitions.CallaviaTema.Azul ' Valor por defecto

            ' Recuperar el tema almacenado en el tag del DataGridView
            If dgv.Tag IsNot Nothing Then
                ' Primero intentamos recuperar como tema directamente
                If TypeOf dgv.Tag Is TypeDefinitions.CallaviaTema Then
                    tema = DirectCast(dgv.Tag, TypeDefinitions.CallaviaTema)
                ElseIf TypeOf dgv.Tag Is Dictionary(Of String, Object) Then
                    Dim tagData As Dictionary(Of String, Object) = DirectCast(dgv.Tag, Dictionary(Of String, Object))
                    If tagData.ContainsKey("Tema") Then
                        tema = DirectCast(tagData("Tema"), TypeDefinitions.CallaviaTema)
                    End If
                End If
            End If

            ' Solo aplicar para filas, no para la cabecera
            If e.RowIndex >= 0 Then
                ' Usar los colores guardados en Tag si existen
                Dim selectionBackColor As Color
                Dim selectionForeColor As Color = Color.White

                If dgv.Tag IsNot Nothing AndAlso TypeOf dgv.Tag Is Dictionary(Of String, Object) Then
                    Dim tagData As Dictionary(Of String, Object) = DirectCast(dgv.Tag, Dictionary(Of String, Object))

                    If tagData.ContainsKey("SelectionBackColor") Then
                        selectionBackColor = DirectCast(tagData("SelectionBackColor"), Color)
                    Else
                        ' Si no está almacenado, obtenerlo del sistema centralizado
                        selectionBackColor = CallaviaStyleManager.Instance.ObtenerColorSelection(tema)
                    End If

                    If tagData.ContainsKey("SelectionForeColor") Then
                        selectionForeColor = DirectCast(tagData("SelectionForeColor"), Color)
                    End If
                Else
                    ' Si no hay tag o no contiene los colores, obtenerlos del sistema centralizado
                    selectionBackColor = CallaviaStyleManager.Instance.ObtenerColorSelection(tema)
                End If

                ' Aplicar estilos para fila seleccionada
                If dgv.Rows(e.RowIndex).Selected Then
                    ' Mantener los colores especificados para la selección
                    e.CellStyle.SelectionBackColor = selectionBackColor
                    e.CellStyle.SelectionForeColor = selectionForeColor

                    ' NO cambiar el color de fondo de la celda
                    ' Esto evita que se ponga en amarillo
                End If
            End If
        Catch ex As Exception
            ' Ignorar errores
        End Try
    End Sub

    Private Sub DataGridView_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs)
        ' Manejador que se ejecuta antes de pintar cada fila; no realiza ninguna acción
    End Sub

    ''' <summary>
    ''' Paints column header cells only: RowIndex -1 with ColumnIndex &gt;= 0, which excludes
    ''' the top-left corner cell. Setting Handled stops the default header painting, so no sort
    ''' glyph or border is drawn. The text is always white, left-aligned, vertically centered
    ''' and trimmed with an ellipsis, whatever the header style says.
    ''' </summary>
    Private Sub DataGridView_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
        ' Manejador crítico para personalizar y dibujar las cabeceras de columnas en Windows 11
        ' Este es necesario porque el sistema no respeta las propiedades estándar en este SO
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            ' Solo procesamos las cabeceras de columnas (no de fila)
            If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then
                ' Asegurar que los colores personalizados sean respetados
                If dgv.EnableHeadersVisualStyles Then
                    dgv.EnableHeadersVisualStyles = False
                End If

                ' Determinar el color del encabezado
                Dim headerColor As Color
                Dim tema As TypeDefinitions.CallaviaTema = TypeDefinitions.CallaviaTema.Azul ' valor por defecto

                ' Intentar obtener el color de cabecera o tema desde el tag
                If dgv.Tag IsNot Nothing AndAlso TypeOf dgv.Tag Is Dictionary(Of String, Object) Then
                    Dim tagData As Dictionary(Of String, Object) = DirectCast(dgv.Tag, Dictionary(Of String, Object))

                    ' HeaderColor in the Tag takes precedence. The theme, from the Tag or the
                    ' style manager, is consulted only when that key is missing.
                    If tagData.ContainsKey("HeaderColor") Then
                        ' Usar color específico si existe
                        headerColor = DirectCast(tagData("HeaderColor"), Color)
                    Else
                        ' Intentar obtener tema
                        If tagData.ContainsKey("Tema") Then
                            tema = DirectCast(tagData("Tema"), TypeDefinitions.CallaviaTema)
                        End If
                        ' Obtener color del tema del sistema centralizado
                        headerColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                    End If
                Else
                    ' Si no hay tag, intentar obtener el tema actual del sistema
                    tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
                    ' Obtener color del tema del sistema centralizado
                    headerColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                End If

                ' The sorted column gets the same lighter shade that ApplyColumnHeaderTheme stores.
                If dgv.SortedColumn IsNot Nothing AndAlso dgv.SortedColumn.Index = e.ColumnIndex Then
                    headerColor = LightenColor(headerColor, 0.15F)
                End If

                ' Dibujar el fondo con el color sólido de cabecera
                Using headerBrush As New SolidBrush(headerColor)
                    e.Graphics.FillRectangle(headerBrush, e.CellBounds)
                End Using

                ' Dibujar el texto encima - necesitamos un pincel para el texto
                Using textBrush As New SolidBrush(Color.White)
                    ' Calculamos el rectángulo para el texto con padding
                    Dim textRect As Rectangle = e.CellBounds
                    ' Leaves 3 pixels of padding on each side: the left edge moves in by 3 and
                    ' the width shrinks by 6.
                    textRect.X += 3 ' pequeño padding izquierdo
                    textRect.Width -= 6 ' padding derecho

                    ' Definir formato para el texto
                    Using format As New StringFormat()
                        format.Alignment = StringAlignment.Near
                        format.LineAlignment = StringAlignment.Center
                        format.Trimming = StringTrimming.EllipsisCharacter

                        ' Dibujar el texto
                        e.Graphics.DrawString(e.FormattedValue?.ToString(), e.CellStyle.Font,
                                          textBrush, textRect, format)
                    End Using
                End Using

                ' Indicar que hemos manejado completamente el pintado
                e.Handled = True
            End If
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    ''' <summary>
    ''' Adds the checkbox painter as a second CellPainting handler; it acts only on data cells,
    ''' while the header painter acts only on header cells. Stores the theme's button color
    ''' under CheckBoxColor and writes the dictionary back to the Tag, replacing a Tag that was
    ''' not a dictionary.
    ''' </summary>
    Private Sub ApplyCheckBoxTheme(dataGridView As DataGridView, tema As TypeDefinitions.CallaviaTema)
        ' Método para aplicar un estilo personalizado a las columnas de checkbox en el DataGridView
        ' que son especialmente problemáticas en Windows 11 donde los colores predeterminados
        ' no se respetan
        Try
            ' Aplicar estilo a la celda para asegurarnos que los colores se pintan correctamente
            Dim checkBoxColor As Color = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            ' Primero, eliminamos cualquier manejador anterior para evitar duplicación
            Try
                RemoveHandler dataGridView.CellPainting, AddressOf DataGridView_CheckBoxCellPainting
            Catch
                ' Ignorar si no estaba asignado
            End Try

            ' Asegurarnos de configurar el evento para personalizar las columnas tipo checkbox
            AddHandler dataGridView.CellPainting, AddressOf DataGridView_CheckBoxCellPainting

            ' Guardar los colores CheckBox en el Tag para usar después
            Dim tagData As Dictionary(Of String, Object)
            If dataGridView.Tag IsNot Nothing AndAlso TypeOf dataGridView.Tag Is Dictionary(Of String, Object) Then
                tagData = DirectCast(dataGridView.Tag, Dictionary(Of String, Object))
            Else
                tagData = New Dictionary(Of String, Object)
            End If

            tagData("Tema") = tema
            tagData("CheckBoxColor") = checkBoxColor
            dataGridView.Tag = tagData

        Catch ex As Exception
            ' Ignorar errores
        End Try
    End Sub

    ''' <summary>
    ''' Draws data cells of DataGridViewCheckBoxColumn columns as a 16-pixel themed box and
    ''' leaves other cells to the default painting. Only Boolean values count as checked;
    ''' Nothing, DBNull or any other type draws as unchecked.
    ''' </summary>
    Private Sub DataGridView_CheckBoxCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
        ' Manejador para dibujar personalizar las celdas checkbox en Windows 11
        ' Windows 11 tiene un comportamiento especialmente problemático con los checkboxes en DataGridView
        Try
            If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 Then
                Dim dgv As DataGridView = DirectCast(sender, DataGridView)

                ' Verificar si la columna es de tipo checkbox
                If TypeOf dgv.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                    ' Obtener el color del checkbox desde el tag o usar un color predeterminado
                    Dim checkBoxColor As Color = Color.FromArgb(0, 120, 215) ' Azul estándar de Windows por defecto

                    ' Está definido Tag y contiene el color
                    If dgv.Tag IsNot Nothing AndAlso TypeOf dgv.Tag Is Dictionary(Of String, Object) Then
                        Dim tagData As Dictionary(Of String, Object) = DirectCast(dgv.Tag, Dictionary(Of String, Object))
                        If tagData.ContainsKey("CheckBoxColor") Then
                            checkBoxColor = DirectCast(tagData("CheckBoxColor"), Color)
                        End If
                    End If

                    ' Pintar el fondo usando el estilo estándar
                    e.PaintBackground(e.CellBounds, False)

                    ' Obtener el valor de la celda
                    Dim cellValue As Object = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
                    Dim isChecked As Boolean = False

                    If cellValue IsNot Nothing AndAlso TypeOf cellValue Is Boolean Then
                        isChecked = DirectCast(cellValue, Boolean)
                    End If

                    ' Dibujamos un checkbox personalizado con el color del tema en lugar del predeterminado
                    Dim checkboxSize As Integer = 16
                    ' The box is centered in the cell. For a 100 by 24 cell at (0,0), startX =
                    ' (100 - 16) \ 2 = 42 and startY = (24 - 16) \ 2 = 4; integer division
                    ' drops an odd pixel to the left or top.
                    Dim startX As Integer = e.CellBounds.X + (e.CellBounds.Width - checkboxSize) \ 2
                    Dim startY As Integer = e.CellBounds.Y + (e.CellBounds.Height - checkboxSize) \ 2
                    ' Dibujar el borde del checkbox
                    Dim checkboxRect As New Rectangle(startX, startY, checkboxSize, checkboxSize)

                    Using pen As New Pen(checkBoxColor, 2)
                        e.Graphics.DrawRectangle(pen, checkboxRect)
                    End Using

                    ' Si está marcado, rellenar con el color del tema
                    If isChecked Then
                        Using brush As New SolidBrush(checkBoxColor)
                            e.Graphics.FillRectangle(brush, checkboxRect)
                        End Using

                        ' Dibujar la marca de verificación en blanco
                        Using pen As New Pen(Color.White, 2)
                            ' The check mark is two line segments inside the filled box, from
                            ' (3,8) to (7,12) to (13,3) relative to the box corner.
                            Dim points() As Point = {
                                New Point(startX + 3, startY + checkboxSize \ 2),
                                New Point(startX + checkboxSize \ 2 - 1, startY + checkboxSize - 4),
                                New Point(startX + checkboxSize - 3, startY + 3)
                            }
                            e.Graphics.DrawLines(pen, points)
                        End Using
                    End If

                    ' Indicar que hemos manejado el pintado completamente
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    ''' <summary>
    ''' The header color comes from the Tag's HeaderColor when present, otherwise from the
    ''' theme's button color. The sorted column gets a 15% lighter shade, so (0,120,215) becomes
    ''' (38,140,221).
    ''' </summary>
    Private Sub ApplyColumnHeaderTheme(dataGridView As DataGridView, tema As TypeDefinitions.CallaviaTema)
        ' Método para aplicar color a las cabeceras de columnas
        ' Define primero la forma correcta de obtener el color desde el tag
        Dim headerColor As Color
        Dim tagData As Dictionary(Of String, Object)

        Try
            ' Primero deberíamos intentar recuperar el color que ya hemos guardado en el Tag
            ' Esto evita problemas con la obtención de colores del sistema
            If dataGridView.Tag IsNot Nothing AndAlso TypeOf dataGridView.Tag Is Dictionary(Of String, Object) Then
                tagData = DirectCast(dataGridView.Tag, Dictionary(Of String, Object))
                If tagData.ContainsKey("HeaderColor") Then
                    headerColor = DirectCast(tagData("HeaderColor"), Color)
                Else
                    ' Si no está almacenado, obtenerlo del sistema centralizado
                    headerColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
                End If
            Else
                ' Si no hay tag, obtener el color del sistema
                headerColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            End If

            ' Creamos un color resaltado para ordenación
            Dim sortedHeaderColor As Color = LightenColor(headerColor, 0.15F)

            ' Primero, asegurarse que el color general de cabeceras está configurado
            If dataGridView.ColumnHeadersDefaultCellStyle IsNot Nothing Then
                dataGridView.ColumnHeadersDefaultCellStyle.BackColor = headerColor
                dataGridView.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            End If

            ' Enfoque directo: establecer el color en el style de la cabecera de cada columna
            For Each column As DataGridViewColumn In dataGridView.Columns
                ' CRÍTICO: Establecer explícitamente para cada columna usando su estilo de celda de cabecera
                If column.HeaderCell.Style Is Nothing Then
                    column.HeaderCell.Style = New DataGridViewCellStyle()
                End If

                ' Establecer explícitamente para esta columna
                column.HeaderCell.Style.BackColor = headerColor
                column.HeaderCell.Style.ForeColor = Color.White
            Next

            ' Caso especial: si hay una columna ordenada actualmente, resaltarla
            If dataGridView.SortedColumn IsNot Nothing Then
                ' This overrides the color set in the loop above, so it must stay after that
                ' loop.
                dataGridView.SortedColumn.HeaderCell.Style.BackColor = sortedHeaderColor
                dataGridView.SortedColumn.HeaderCell.Style.ForeColor = Color.White
            End If
        Catch ex As Exception
            ' Ignorar errores
        End Try
    End Sub

    Private Sub DataGridView_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        ' No necesitamos hacer nada aquí, el DataGridView_CellPainting se encargará de aplicar
        ' los colores personalizados a las cabeceras
    End Sub

    ''' <summary>
    ''' Sorting changes SortedColumn, so header colors are reapplied to move the highlight. The
    ''' theme falls back to the current one when the Tag holds none.
    ''' </summary>
    Private Sub DataGridView_Sorted(sender As Object, e As EventArgs)
        ' Manejador para evento de ordenación de columnas
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            ' Recuperar el tema desde el tag (consistente con otros manejadores)
            Dim tema As TypeDefinitions.CallaviaTema
            If dgv.Tag IsNot Nothing Then
                ' Primero intentamos recuperar como tema directamente
                If TypeOf dgv.Tag Is TypeDefinitions.CallaviaTema Then
                    tema = DirectCast(dgv.Tag, TypeDefinitions.CallaviaTema)
                ElseIf TypeOf dgv.Tag Is Dictionary(Of String, Object) Then
                    Dim tagData As Dictionary(Of String, Object) = DirectCast(dgv.Tag, Dictionary(Of String, Object))
                    If tagData.ContainsKey("Tema") Then
                        tema = DirectCast(tagData("Tema"), TypeDefinitions.CallaviaTema)
                    Else
                        tema = CallaviaStyleManager.Instance.ObtenerTemaActual() ' Valor por defecto si no existe la clave
                    End If
                Else
                    tema = CallaviaStyleManager.Instance.ObtenerTemaActual() ' Valor por defecto si el tag existe pero no es ni CallaviaTema ni Dictionary
                End If
            Else
                tema = CallaviaStyleManager.Instance.ObtenerTemaActual() ' Valor por defecto si no hay tag
            End If

            ' Actualizar el color de las cabeceras después de ordenar
            ApplyColumnHeaderTheme(dgv, tema)
        Catch ex As Exception
            ' Ignorar errores
        End Try
    End Sub

    ''' <summary>
    ''' Uses the current theme, not one supplied by the caller.
    ''' </summary>
    Public Sub ApplyStandardFonts(form As Form) Implements IFormStyleApplicator.ApplyStandardFonts
        Try
            If form Is Nothing Then Exit Sub

            Dim tema As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()

            ' Recorrer todos los controles del formulario
            ApplyStandardFontsRecursive(form.Controls, tema)
        Catch ex As Exception
            ' Ignorar errores silenciosamente
        End Try
    End Sub

    Private Sub ApplyStandardFontsRecursive(controls As Control.ControlCollection, Optional tema As TypeDefinitions.CallaviaTema = Nothing)
        ' For an enum, Nothing is the value 0. A theme whose underlying value is 0 cannot be
        ' told apart from an omitted argument, so it is replaced by the current theme.
        If tema = Nothing Then tema = CallaviaStyleManager.Instance.ObtenerTemaActual()

        ' Each control has its own Try, so one failure does not stop its siblings. The
        ' recursion sits outside it and still descends into a control whose styling failed.
        For Each control As Control In controls
            Try
                ' Aplicar fuentes estándar según el tipo de control
                If TypeOf control Is TextBox Then
                    Dim txtBox = DirectCast(control, TextBox)
                    txtBox.Font = CallaviaStyleManager.StandardFont
                    ' En lugar de marcar con una propiedad Tag, aplicamos directamente el estilo
                    ApplyTextBoxTheme(txtBox, tema)
                ElseIf TypeOf control Is ComboBox Then
                    Dim cmbBox = DirectCast(control, ComboBox)
                    cmbBox.Font = CallaviaStyleManager.StandardFont
                    ' En lugar de marcar con una propiedad Tag, aplicamos directamente el estilo
                    ApplyComboBoxTheme(cmbBox, tema)
                ElseIf TypeOf control Is DataGridView Then
                    ' Grids get the group box font here; ApplyDataGridViewTheme sets cell and
                    ' header fonts separately.
                    DirectCast(control, DataGridView).Font = CallaviaStyleManager.GroupBoxFont
                ElseIf TypeOf control Is GroupBox Then
                    DirectCast(control, GroupBox).Font = CallaviaStyleManager.GroupBoxFont
                End If

            Catch ex As Exception
                ' Ignorar errores silenciosamente
            End Try

            ' Procesar recursivamente controles contenedores
            If control.HasChildren Then
                ApplyStandardFontsRecursive(control.Controls, tema)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A Nothing form yields an empty dictionary. Each button appears at most once because it
    ''' is the key.
    ''' </summary>
    Public Function GetThemeButtons(form As Form) As Dictionary(Of Button, ButtonThemeType) Implements IFormStyleApplicator.GetThemeButtons
        ' Crear diccionario para almacenar botones y su tipo
        Dim resultado As New Dictionary(Of Button, ButtonThemeType)

        Try
            ' Buscar botones recursivamente
            FindThemeButtonsRecursive(form.Controls, resultado)
        Catch ex As Exception
        End Try

        Return resultado
    End Function

    Private Sub FindThemeButtonsRecursive(controls As Control.ControlCollection, resultado As Dictionary(Of Button, ButtonThemeType))
        For Each control As Control In controls
            ' Verificar si es un botón y necesita tema
            If TypeOf control Is Button Then
                Dim button = DirectCast(control, Button)
                Dim buttonType = DetermineButtonType(button)

                ' Solo incluir botones que realmente deban tener temas aplicados
                If ShouldApplyTheme(button) Then
                    resultado(button) = buttonType
                End If
            End If

            ' Procesar recursivamente controles que pueden contener otros
            If control.HasChildren Then
                FindThemeButtonsRecursive(control.Controls, resultado)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps a button name to a theme type. Unmatched names, including an empty name, give
    ''' Primary, and Ghost or Icon are never produced here.
    ''' </summary>
    Private Function DetermineButtonType(button As Button) As ButtonThemeType
        ' Lógica para determinar el tipo de botón basado en nombre u otras propiedades
        ' Esta lógica puede ser adaptada según las convenciones del proyecto
        Dim buttonTheme As ButtonThemeType

        ' Determinar tipo por nombre de botón
        Dim btnName As String = button.Name.ToLower()
        ' Names are lowered because Contains compares ordinally whatever Option Compare says.
        ' Checks run in this order, so a name matching several groups takes the first:
        ' "btnEliminarGuardar" becomes Danger. Matching is by substring, so "btnCancelar" also
        ' matches "cancel".
        If btnName.Contains("delete") OrElse btnName.Contains("eliminar") OrElse btnName.Contains("danger") Then
            buttonTheme = ButtonThemeType.Danger
        ElseIf btnName.Contains("cancel") OrElse btnName.Contains("cancelar") OrElse btnName.Contains("secondary") Then
            buttonTheme = ButtonThemeType.Secondary
        ElseIf btnName.Contains("save") OrElse btnName.Contains("guardar") OrElse btnName.Contains("success") Then
            buttonTheme = ButtonThemeType.Success
        ElseIf btnName.Contains("info") OrElse btnName.Contains("informacion") Then
            buttonTheme = ButtonThemeType.Info
        Else
            buttonTheme = ButtonThemeType.Primary
        End If

        Return buttonTheme
    End Function

    ''' <summary>
    ''' Only buttons whose Tag text equals "ThemeButton" are themed automatically. Every other
    ''' button on the form is left untouched by ApplyThemeColors.
    ''' </summary>
    Private Function ShouldApplyTheme(button As Button) As Boolean
        ' Lógica para determinar si un botón debe recibir temas automáticamente
        ' Esta lógica puede personalizarse para cada aplicación

        ' - Verificar si tiene una propiedad Tag específica que indique que debe tener tema
        If button.Tag IsNot Nothing AndAlso button.Tag.ToString() = "ThemeButton" Then
            Return True
        End If

        ' Por defecto, no aplicar tema automáticamente
        Return False
    End Function

    Public Function GetThemeTitles(form As Form) As List(Of Label) Implements IFormStyleApplicator.GetThemeTitles
        ' Crear lista para almacenar títulos
        Dim resultado As New List(Of Label)

        Try
            ' Buscar títulos recursivamente
            FindThemeTitlesRecursive(form.Controls, resultado)
        Catch ex As Exception
        End Try

        Return resultado
    End Function

    Private Sub FindThemeTitlesRecursive(controls As Control.ControlCollection, resultado As List(Of Label))
        For Each control As Control In controls
            ' Verificar si es un título y necesita tema
            If TypeOf control Is Label Then
                ' A label counts as a title when its Tag text is "Titulo Control", or when its
                ' font is bold and at least 12 units in size. Large bold labels are therefore
                ' restyled even without the tag.
                Dim label = DirectCast(control, Label)

                ' Criterio 1: Buscar por propiedad Tag específica
                If label.Tag IsNot Nothing AndAlso label.Tag.ToString() = "Titulo Control" Then
                    resultado.Add(label)
                    ' Criterio 2: Detectar automáticamente títulos por su tamaño de fuente y estilo
                ElseIf label.Font IsNot Nothing AndAlso
                  label.Font.Bold AndAlso
                  label.Font.Size >= 12 Then ' Tamaño de fuente suficiente para ser considerado título
                    resultado.Add(label)
                End If
            End If

            ' Procesar recursivamente controles que pueden contener otros
            If control.HasChildren Then
                FindThemeTitlesRecursive(control.Controls, resultado)
            End If
        Next
    End Sub

    ' Aclara un color por un factor y devuelve el nuevo color
    Private Function LightenColor(color As Color, factor As Single) As Color
        ' Each channel moves toward 255 by the factor, and alpha is kept. For (16,137,62) at
        ' 0.15 the result is (52,155,91); a factor of 0 returns the same color.
        Dim r As Integer = Math.Min(255, CInt(color.R + (255 - color.R) * factor))
        Dim g As Integer = Math.Min(255, CInt(color.G + (255 - color.G) * factor))
        Dim b As Integer = Math.Min(255, CInt(color.B + (255 - color.B) * factor))
        Return Color.FromArgb(color.A, r, g, b)
    End Function

    ' Oscurece un color por un factor y devuelve el nuevo color
    Private Function DarkenColor(color As Color, factor As Single) As Color
        ' Each channel is scaled by 1 - factor, and alpha is kept; (16,137,62) at 0.15 becomes
        ' (14,116,53).
        Dim r As Integer = Math.Max(0, CInt(color.R * (1 - factor)))
        Dim g As Integer = Math.Max(0, CInt(color.G * (1 - factor)))
        Dim b As Integer = Math.Max(0, CInt(color.B * (1 - factor)))
        Return Color.FromArgb(color.A, r, g, b)
    End Function

End Class
