Imports System.Drawing
Imports System.Windows.Forms
''' <summary>
''' Helper centralizado para crear y estilizar botones con tema CallaviaStyleManager.
''' Permite iconos estandarizados y evita duplicación de lógica.
''' </summary>
Public Module NxButtonHelper

    ''' <summary>
    ''' Tipo de botón (semántico).
    ''' </summary>
    Public Enum NxButtonType
        Primary     ' Acción principal (Guardar, Confirmar, Crear)
        Secondary   ' Acción secundaria (Editar, Cancelar, Imprimir)
        Danger      ' Acción destructiva (Eliminar, Borrar)
        Icon        ' Solo icono (Buscar lupa, Actualizar)
    End Enum

    ''' <summary>
    ''' Iconos estandarizados del sistema (Unicode symbols).
    ''' </summary>
    Public Enum NxIcon
        Lupa        ' 🔍 Buscar (128269)
        Lapiz       ' ✏️ Editar (9999)
        Imprimir    ' 🖨️ Impresora (128424)
        Confirmar   ' ✓ Check (10003)
        Cancelar    ' ✕ X (10006)
    End Enum

    ''' <summary>
    ''' Crea un nuevo botón con estilos de tema aplicados.
    ''' </summary>
    Public Function CreateButton(ByVal text As String, ByVal type As NxButtonType,
                                  Optional ByVal size As Size = Nothing) As Button
        Dim btn As New Button()
        btn.Text = text
        btn.FlatStyle = FlatStyle.Flat
        btn.Cursor = Cursors.Hand
        btn.UseVisualStyleBackColor = False
        btn.TextAlign = ContentAlignment.MiddleCenter

        ' Nothing for a Size structure is Size.Empty, so leaving the argument out keeps the Button
        ' default and lets ApplyTheme choose the size for the type.
        If Not size.IsEmpty Then btn.Size = size

        ApplyTheme(btn, type)
        Return btn
    End Function

    ''' <summary>
    ''' Aplica el tema de CallaviaStyleManager a un botón existente.
    ''' </summary>
    Public Sub ApplyTheme(ByVal btn As Button, ByVal type As NxButtonType)
        If btn Is Nothing Then Return

        ' Theme errors are swallowed so a form still opens, and the sizing below still runs.
        Try
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()
            _applicator.ApplyButtonTheme(btn, MapType(type), temaActual)
        Catch ex As Exception
            ' Evitar que un fallo de tema rompa el formulario
        End Try

        ' Tamaño por tipo (config visual)
        Select Case type
            Case NxButtonType.Primary
                ' 75x23 is the default size of a new WinForms Button, so it counts as "not sized
                ' by the caller". Any other size the caller set is kept.
                If btn.Size.IsEmpty OrElse btn.Size = New Size(75, 23) Then
                    btn.Size = New Size(150, 62)
                End If
            Case NxButtonType.Secondary
                If btn.Size.IsEmpty OrElse btn.Size = New Size(75, 23) Then
                    btn.Size = New Size(130, 36)
                End If
            Case NxButtonType.Danger
                If btn.Size.IsEmpty OrElse btn.Size = New Size(75, 23) Then
                    btn.Size = New Size(150, 62)
                End If
            Case NxButtonType.Icon
                ' Icon buttons always get 44x44 and the symbol font, overriding any size passed to
                ' CreateButton.
                btn.Size = New Size(44, 44)
                btn.MinimumSize = New Size(44, 44)
                btn.Font = New Font("Segoe UI Symbol", 14.0F)
                btn.TextAlign = ContentAlignment.MiddleCenter
        End Select
    End Sub

    ''' <summary>
    ''' Crea un botón solo icono (sin texto). Útil como botón buscar en filtros.
    ''' </summary>
    Public Function CreateIconButton(ByVal icon As NxIcon) As Button
        Return CreateButton(IconToText(icon), NxButtonType.Icon)
    End Function

    ''' <summary>
    ''' Compatibilidad con código existente: crea un botón icono primario.
    ''' </summary>
    Public Function CreateIconButtonPrimary(ByVal icon As NxIcon) As Button
        ' Built by hand rather than through CreateButton, so the colours come only from
        ' ApplyThemeColorPrimary and not from the shared applicator.
        Dim btn As New Button()
        btn.Text = IconToText(icon)
        btn.Size = New Size(44, 44)
        btn.MinimumSize = New Size(44, 44)
        btn.FlatStyle = FlatStyle.Flat
        btn.Font = New Font("Segoe UI Symbol", 14.0F)
        btn.TextAlign = ContentAlignment.MiddleCenter
        btn.Cursor = Cursors.Hand
        btn.UseVisualStyleBackColor = False
        ' Color lo aplica ApplyThemeColorPrimary
        ApplyThemeColorPrimary(btn)
        Return btn
    End Function

    ''' <summary>
    ''' Aplica solo el color del tema primario (compatibilidad con CreateIconButtonPrimary).
    ''' </summary>
    Public Sub ApplyThemeColorPrimary(ByVal btn As Button)
        If btn Is Nothing Then Return
        Try
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim baseColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim hover = CallaviaStyleManager.Instance.ObtenerColorHover(tema, TypeDefinitions.CallaviaElementType.Boton)
            Dim pressed = CallaviaStyleManager.Instance.ObtenerColorPressed(tema, TypeDefinitions.CallaviaElementType.Boton)
            ' Colours are assigned only after all three lookups succeed, so a failing lookup
            ' leaves the button's colours untouched.
            btn.BackColor = baseColor
            btn.ForeColor = Color.White
            btn.FlatAppearance.BorderSize = 0
            btn.FlatAppearance.MouseOverBackColor = hover
            btn.FlatAppearance.MouseDownBackColor = pressed
        Catch ex As Exception
            ' Mantener color actual
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve el carácter Unicode correspondiente al icono.
    ''' </summary>
    Public Function IconToText(ByVal icon As NxIcon) As String
        Select Case icon
            ' Code points above 0xFFFF (128269, 128424) need ConvertFromUtf32, which returns a
            ' two-char surrogate pair. An unlisted value gives a button with empty text.
            Case NxIcon.Lupa : Return Char.ConvertFromUtf32(128269)
            Case NxIcon.Lapiz : Return Char.ConvertFromUtf32(9999)
            Case NxIcon.Imprimir : Return Char.ConvertFromUtf32(128424)
            Case NxIcon.Confirmar : Return Char.ConvertFromUtf32(10003)
            Case NxIcon.Cancelar : Return Char.ConvertFromUtf32(10006)
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' One applicator is shared by every ApplyTheme call in the module.
    ''' </summary>
    Private ReadOnly _applicator As New CallaviaFormStyleApplicator()

    Private Function MapType(ByVal type As NxButtonType) As ButtonThemeType
        Select Case type
            Case NxButtonType.Primary : Return ButtonThemeType.Primary
            Case NxButtonType.Secondary : Return ButtonThemeType.Secondary
            Case NxButtonType.Danger : Return ButtonThemeType.Danger
            Case NxButtonType.Icon : Return ButtonThemeType.Icon
            ' Any value not listed falls back to Secondary styling.
            Case Else : Return ButtonThemeType.Secondary
        End Select
    End Function

End Module
