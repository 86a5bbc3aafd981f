Option Compare Text

Imports Callavia.TypeDefinitions

''' <summary>
''' Singleton that holds the current theme in memory. The Shared colour, font and size members do
''' not use the instance, so they can be read before it is created.
''' </summary>
Public Class CallaviaStyleManager
    ' Implementación Singleton
    Private Shared _instance As CallaviaStyleManager
    Private Shared ReadOnly _lock As New Object()

    ' Variable para almacenar el tema actual
    Private _currentTheme As CallaviaTema = CallaviaTema.Azul

    ''' <summary>
    ''' Private, so Instance is the only way to construct the class. Load failures never throw out
    ''' of here, and Azul is used instead.
    ''' </summary>
    Private Sub New()
        ' Cargar el tema desde la base de datos al iniciar
        Try
            ' ⚡ PRIMERO: Asegurar que la tabla de configuración existe
            ConfigurationService.Instance.EnsureConfigurationTable()

            ' Luego cargar la configuración
            LoadConfigurationFromDatabase()
        Catch ex As Exception
            ' Si falla la carga desde la base de datos, no inicializar todo el sistema
            ' Solo mantener valores por defecto para evitar fallos críticos
            _currentTheme = CallaviaTema.Azul
            Variables_Generales.Tema_Callavia_Actual = CallaviaTema.Azul

        End Try
    End Sub

    ''' <summary>
    ''' Carga la configuración del sistema desde la base de datos
    ''' </summary>
    Private Sub LoadConfigurationFromDatabase()
        Try
            ' Cargar modo de negocio desde la base de datos
            Dim negocioGuardado = ConfigurationService.Instance.GetConfigValue("Modo_Negocio", "Comidas")

            ' Cargar modo de programa desde la base de datos
            Variables_Generales.Modo_Programa = ConfigurationService.Instance.GetConfigValue("Modo_Programa", "Restaurante")

            ' Cargar tema Callavia desde la base de datos
            Dim temaGuardado As String = ConfigurationService.Instance.GetConfigValue("Tema_Callavia_Actual", "Azul")

            ' Validar que el valor guardado sea un tema válido
            Dim temaSeleccionado As CallaviaTema
            ' Enum.TryParse without ignoreCase accepts the numeric form ("0", "3") or a name in
            ' its exact case only. Other spellings go to the Else branch.
            If [Enum].TryParse(Of CallaviaTema)(temaGuardado, temaSeleccionado) Then
                ' _currentTheme and Variables_Generales.Tema_Callavia_Actual are set together
                ' everywhere in this class. Keep them paired.
                _currentTheme = temaSeleccionado
                Variables_Generales.Tema_Callavia_Actual = temaSeleccionado

                ' Si el tema guardado era un nombre, actualizarlo a formato numérico
                Dim valorNumerico As Integer
                ' Only the numeric form is written back, so a stored name is converted to the
                ' number once and later loads take the numeric path.
                If Not Integer.TryParse(temaGuardado, valorNumerico) Then
                    SaveThemeToDatabase(temaSeleccionado)
                End If
            Else
                ' Buscar el tema por nombre sin distinguir mayúsculas y minúsculas
                Dim encontrado As Boolean = False
                For Each temaEnum As CallaviaTema In [Enum].GetValues(GetType(CallaviaTema))
                    ' Option Compare Text makes this "=" ignore case, so the loop finds names such
                    ' as "azul" or "AZUL" that the case-sensitive TryParse above rejected. A match
                    ' here is not rewritten in numeric form.
                    If temaEnum.ToString() = temaGuardado Then
                        _currentTheme = temaEnum
                        Variables_Generales.Tema_Callavia_Actual = temaEnum
                        encontrado = True
                        Exit For
                    End If
                Next

                ' Si no se encontró, usar el valor por defecto
                If Not encontrado Then
                    _currentTheme = CallaviaTema.Azul
                    Variables_Generales.Tema_Callavia_Actual = CallaviaTema.Azul
                End If
            End If

        Catch ex As Exception

            ' En caso de error, mantener valor por defecto
            _currentTheme = CallaviaTema.Azul
            ' Any error while reading leaves Azul, even if a valid theme was loaded before.
            Variables_Generales.Tema_Callavia_Actual = CallaviaTema.Azul
        End Try
    End Sub

    ''' <summary>
    ''' Recarga la configuración del sistema desde la base de datos
    ''' </summary>
    Public Sub ReloadConfigurationFromDatabase()
        ' If EnsureConfigurationTable fails, the current theme stays as it was. Errors inside the
        ' load itself reset the theme to Azul instead.
        Try
            ' Asegurar que la tabla existe antes de cargar
            ConfigurationService.Instance.EnsureConfigurationTable()
            LoadConfigurationFromDatabase()
        Catch ex As Exception
            ' Ignorar errores de recarga de configuración
        End Try
    End Sub

    ''' <summary>
    ''' Guarda el tema actual en la base de datos
    ''' </summary>
    Public Sub SaveThemeToDatabase(theme As CallaviaTema)
        Try
            ' The theme is stored as its integer value in text form, which is the form
            ' LoadConfigurationFromDatabase keeps without rewriting.
            Dim temaId As String = CType(theme, Integer).ToString()
            ConfigurationService.Instance.SetConfigValue("Tema_Callavia_Actual", temaId, "Integer", "Tema de color actual del sistema Callavia")

            ' Actualizar también las variables en memoria
            _currentTheme = theme
            Variables_Generales.Tema_Callavia_Actual = theme

        Catch ex As Exception
            ' Ignorar errores de guardado de tema
        End Try
    End Sub

    ' Propiedad pública para acceder a la instancia
    Public Shared ReadOnly Property Instance As CallaviaStyleManager
        Get
            ' Double-checked lock. The outer check avoids locking once the instance exists. The
            ' inner check stops two threads that both saw Nothing from running the constructor
            ' twice.
            If _instance Is Nothing Then
                SyncLock _lock
                    If _instance Is Nothing Then
                        _instance = New CallaviaStyleManager()
                    End If
                End SyncLock
            End If
            Return _instance
        End Get
    End Property

    ' === NUEVA PALETA VIVA Y ACCESIBLE ===

    ' Color primario: azul vibrante y profesional
    ''' <summary>
    ''' Obtiene el color primario del theme actual (lee personalizados de BD)
    ''' </summary>
    Public Shared ReadOnly Property PrimaryColor As Color
        Get
            ' Intentar leer color personalizado desde BD
            Dim personalizado = LeerColorPersonalizado("Color_Primario")
            ' Color.Empty signals that no custom value exists, so a stored "#RRGGBB" always
            ' overrides the default. Each read calls GetConfigValue again.
            If personalizado <> Color.Empty Then Return personalizado
            Return Color.FromArgb(0, 120, 215) ' #0078D7 azul estándar
        End Get
    End Property

    ' Color secundario: verde vibrante y profesional
    ''' <summary>
    ''' Obtiene el color secundario del theme actual (lee personalizados de BD)
    ''' </summary>
    Public Shared ReadOnly Property SecondaryColor As Color
        Get
            ' Intentar leer color personalizado desde BD
            Dim personalizado = LeerColorPersonalizado("Color_Secundario")
            If personalizado <> Color.Empty Then Return personalizado
            Return Color.FromArgb(16, 137, 62) ' #10893E verde
        End Get
    End Property

    ''' <summary>
    ''' Lee un color personalizado desde la tabla configuracion_sistema
    ''' </summary>
    ''' <param name="clave">Clave del color (Color_Primario, Color_Secundario)</param>
    ''' <returns>Color personalizado o Color.Empty si no existe o no es personalizado</returns>
    Private Shared Function LeerColorPersonalizado(clave As String) As Color
        Try
            Dim valor As String = ConfigurationService.Instance.GetConfigValue(clave, "")
            ' Only values starting with "#" are treated as colours. Other values, and hex strings
            ' FromHtml cannot read, fall through to Color.Empty.
            If Not String.IsNullOrWhiteSpace(valor) AndAlso valor.StartsWith("#") Then
                Return System.Drawing.ColorTranslator.FromHtml(valor)
            End If
        Catch
        End Try
        Return Color.Empty
    End Function

    ' Colores neutros que no influyen en la identidad del tema
    Public Shared ReadOnly Property BackgroundColor As Color
        Get
            Return Color.FromArgb(240, 240, 240) ' #F0F0F0 gris muy claro
        End Get
    End Property
    ' Tipografías estándares (SIN CAMBIOS)
    Public Shared ReadOnly Property PrimaryFont As Font
        Get
            ' Every read creates a new Font. Nothing here keeps or disposes it, so the caller owns
            ' it.
            Return New Font("Segoe UI", 9, FontStyle.Regular)
        End Get
    End Property

    Public Shared ReadOnly Property TitleFont As Font
        Get
            Return New Font("Segoe UI", 12, FontStyle.Bold)
        End Get
    End Property

    Public Shared ReadOnly Property StandardFont As Font
        Get
            Return New Font("Segoe UI", 12, FontStyle.Regular)
        End Get
    End Property

    Public Shared ReadOnly Property GroupBoxFont As Font
        Get
            Return New Font("Segoe UI", 11, FontStyle.Regular) ' FUENTE ESTÁNDAR PARA GROUPBOXES
        End Get
    End Property

    Public Shared ReadOnly Property PrimaryButtonFont As Font
        Get
            Return New Font("Segoe UI", 10, FontStyle.Bold)
        End Get
    End Property

    Public Shared ReadOnly Property SecondaryButtonFont As Font
        Get
            Return New Font("Segoe UI", 10, FontStyle.Regular)
        End Get
    End Property

    ' === ALTURA ESTÁNDAR PARA TODOS LOS BOTONES DE LA CASA ===
    Public Shared ReadOnly Property StandardButtonHeight As Integer
        Get
            Return 62 ' Altura estándar unificada para todos los botones del sistema
        End Get
    End Property

    ' === ANCHO MÍNIMO PARA BOTÓN PRIMARIO GUARDAR ===
    Public Shared ReadOnly Property PrimaryButtonMinWidth As Integer
        Get
            Return 150 ' Ancho mínimo garantizado para el botón primario Guardar
        End Get
    End Property

    ' === ANCHO MÍNIMO PARA BOTÓN SECUNDARIO LIMPIAR ===
    Public Shared ReadOnly Property SecondaryButtonMinWidth As Integer
        Get
            Return 120 ' Ancho mínimo garantizado para el botón secundario Limpiar
        End Get
    End Property

    ' === PADDING ESTÁNDAR PARA BOTONES ===
    Public Shared ReadOnly Property StandardButtonPadding As Padding
        Get
            Return New Padding(4, 5, 4, 5) ' Padding vertical y horizontal estándar para todos los botones
        End Get
    End Property

    ' === ESTÁNDARES PARA DATAGRIDVIEW ===

    ''' <summary>
    ''' Altura estándar para las cabeceras de DataGridView
    ''' </summary>
    Public Shared ReadOnly Property DataGridViewHeaderHeight As Integer
        Get
            Return 35 ' Altura uniforme para todas las cabeceras de DGV en el sistema
        End Get
    End Property

    ''' <summary>
    ''' Fuente estándar para encabezados de DataGridView
    ''' </summary>
    Public Shared ReadOnly Property DataGridViewHeaderFont As Font
        Get
            Return New Font("Segoe UI", 10, FontStyle.Bold)
        End Get
    End Property

    ''' <summary>
    ''' Fuente estándar para celdas de DataGridView
    ''' </summary>
    Public Shared ReadOnly Property DataGridViewCellFont As Font
        Get
            Return New Font("Segoe UI", 12, FontStyle.Regular)
        End Get
    End Property

    ' === MÉTODOS AUXILIARES DE CONFIGURACIÓN DEL SISTEMA ===

    ''' <summary>
    ''' Obtiene el modo de negocio actual de la base de datos
    ''' </summary>
    ''' <returns>Modo de negocio actual (Restaurante, Comidas o Mixta)</returns>
    Public Shared Function ObtenerModoNegocio() As ModoNegocio
        Try
            ' A numeric value or an exact-case name is accepted. Anything else, and any error,
            ' gives Comidas.
            Dim modoEnteroStr = ConfigurationService.Instance.GetConfigValue("Modo_Negocio", "Comidas")
            Dim modoEntero As ModoNegocio
            If [Enum].TryParse(Of ModoNegocio)(modoEnteroStr, modoEntero) Then
                Return modoEntero
            End If
            Return ModoNegocio.Comidas ' Valor por defecto
        Catch ex As Exception
            Return ModoNegocio.Comidas ' Valor por defecto en caso de error
        End Try
    End Function

    ''' <summary>
    ''' Aplica el estilo Callavia a un formulario completo
    ''' </summary>
    ''' <param name="form">El formulario al que se le aplicará el estilo</param>
    Public Sub ApplyCallaviaStyle(form As Form)
        ' Errors are swallowed. Controls styled before a failure keep the new style, so the form
        ' can end up partly styled.
        Try
            ' Aplicar color de fondo estándar
            form.BackColor = BackgroundColor

            ' Aplicar fuente principal
            form.Font = PrimaryFont

            ' Aplicar color de texto
            form.ForeColor = Color.Black

            ' Aplicar estilos a controles individuales
            ApplyStyleToControls(form.Controls)


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Función recursiva para aplicar estilos a todos los controles
    ''' </summary>
    ''' <param name="controls">Colección de controles</param>
    Private Sub ApplyStyleToControls(controls As Control.ControlCollection)
        ' Select Case True takes the first matching type check. The recursion below runs for every
        ' control, so buttons inside panels or group boxes are styled too.
        For Each ctrl As Control In controls
            ' Formatear botones
            Select Case True
                Case TypeOf ctrl Is Button
                    ApplyButtonStyle(DirectCast(ctrl, Button))
                Case TypeOf ctrl Is TextBox
                    ApplyTextBoxStyle(DirectCast(ctrl, TextBox))
                Case TypeOf ctrl Is Label
                    ApplyLabelStyle(DirectCast(ctrl, Label))
            End Select

            ' Recursivamente aplicar a controles anidados
            If ctrl.HasChildren Then
                ApplyStyleToControls(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Aplica estilo a un botón
    ''' </summary>
    ''' <param name="btn">El botón a formatear</param>
    Private Sub ApplyButtonStyle(btn As Button)
        ' PrimaryColor is read once per button, so each button causes its own GetConfigValue call.
        btn.BackColor = PrimaryColor
        btn.ForeColor = Color.White
        btn.FlatStyle = FlatStyle.Flat
        btn.FlatAppearance.BorderSize = 0
        btn.Font = PrimaryFont
        btn.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Aplica estilo a un TextBox
    ''' </summary>
    ''' <param name="txt">El TextBox a formatear</param>
    Private Sub ApplyTextBoxStyle(txt As TextBox)
        txt.BackColor = Color.White
        txt.ForeColor = Color.Black
        txt.BorderStyle = BorderStyle.FixedSingle
        txt.Font = PrimaryFont
    End Sub

    ''' <summary>
    ''' Aplica estilo a un Label
    ''' </summary>
    ''' <param name="lbl">El Label a formatear</param>
    Private Sub ApplyLabelStyle(lbl As Label)
        lbl.ForeColor = Color.Black
        lbl.Font = PrimaryFont
        ' A transparent background lets the label show its parent's colour.
        lbl.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Obtiene un color por su nombre
    ''' </summary>
    ''' <param name="colorName">Nombre del color</param>
    ''' <returns>Color correspondiente</returns>
    Public Function GetColorByName(colorName As String) As Color
        ' A Nothing colorName throws here and is not caught. Unknown names return black.
        Select Case colorName.ToLower()
            Case "primary"
                Return PrimaryColor
            Case "secondary"
                Return SecondaryColor
            Case "background"
                Return BackgroundColor
            Case "success"
                ' This is a fixed green that matches the default SecondaryColor but ignores a
                ' custom Color_Secundario.
                Return Color.FromArgb(16, 137, 62)
            Case "warning"
                Return Color.FromArgb(255, 193, 7)
            Case "danger"
                Return Color.FromArgb(220, 53, 69)
            Case Else
                Return Color.Black ' Un color por defecto
        End Select
    End Function
    ''' <summary>
    ''' Convierte un nombre de color hexadecimal (#RRGGBB) al enum CallaviaTema más cercano
    ''' Usado para mantener compatibilidad con temas predefinidos
    ''' </summary>
    ''' <param name="hexColor">Color hexadecimal (#RRGGBB)</param>
    ''' <returns>CallaviaTema más cercano o Azul por defecto</returns>
    Public Shared Function ObtenerTemaCompatible(hexColor As String) As CallaviaTema
        Try
            ' Only "#" strings are converted. A malformed hex string makes FromHtml throw, and the
            ' Catch returns Azul.
            If String.IsNullOrWhiteSpace(hexColor) OrElse Not hexColor.StartsWith("#") Then
                Return CallaviaTema.Azul
            End If

            Dim colorConvertido As Color = System.Drawing.ColorTranslator.FromHtml(hexColor)
            Dim hue As Single = colorConvertido.GetHue()
            Dim saturation As Single = colorConvertido.GetSaturation()
            Dim brightness As Single = colorConvertido.GetBrightness()

            ' Si tiene poca saturación (gris), elegir según el brillo
            If saturation < 0.15 Then
                If brightness < 0.2 Then
                    Return CallaviaTema.Negro
                ElseIf brightness < 0.5 Then
                    Return CallaviaTema.Oscuro
                Else
                    Return CallaviaTema.Claro
                End If
            End If

            ' Matriz completa de valores hue aproximados para cada tema
            ' Usamos rangos para capturar mejor los pasteles y variaciones
            Dim temasHue As New List(Of Tuple(Of CallaviaTema, Single)) From {
                Tuple.Create(CallaviaTema.Rojo, 354.0F),           '  Rojos
                Tuple.Create(CallaviaTema.Naranja, 25.0F),         '  Naranjas
                Tuple.Create(CallaviaTema.Amarillo, 50.0F),        '  Amarillos
                Tuple.Create(CallaviaTema.Verde, 145.0F),          '  Verdes
                Tuple.Create(CallaviaTema.Turquesa, 175.0F),       '  Cianes
                Tuple.Create(CallaviaTema.Azul, 207.0F),           '  Azules
                Tuple.Create(CallaviaTema.Morado, 282.0F),         '  Púrpuras
                Tuple.Create(CallaviaTema.Rosa, 320.0F)            '  Rosas
            }

            ' Encontrar el tema más cercano por proximidad de hue
            Dim mejorTema As CallaviaTema = CallaviaTema.Azul
            ' MaxValue makes sure the first entry always replaces the Azul start value.
            Dim mejorDistancia As Single = Single.MaxValue

            For Each temaHue In temasHue
                ' Hue is in degrees from 0 to 360. For #0078D7 (0,120,215) the hue is about 206.5,
                ' which is 0.5 from Azul at 207, so Azul wins.
                Dim distancia As Single = Math.Abs(hue - temaHue.Item2)

                ' Considerar la distancia circular (ej: 0° y 359° son cercanos)
                If distancia > 180 Then
                    distancia = 360 - distancia
                End If

                ' The strict "<" keeps the earlier list entry on a tie, so list order decides
                ' equal distances.
                If distancia < mejorDistancia Then
                    mejorDistancia = distancia
                    mejorTema = temaHue.Item1
                End If
            Next

            Return mejorTema

        Catch
            Return CallaviaTema.Azul ' Default
        End Try
    End Function

    ''' <summary>
    ''' Determina el color de texto más contrastante para el fondo dado
    ''' </summary>
    ''' <param name="fondo">Color de fondo</param>
    ''' <returns>Blanco o Negro, el que tenga mejor contraste</returns>
    Public Shared Function ObtenerColorTextoContraste(fondo As Color) As Color
        ' Weighted brightness on a 0–255 scale. For (0,120,215): (0 + 70440 + 24510) / 1000 =
        ' 94.95, so the text is white. For Amarillo (255,193,7): (76245 + 113291 + 798) / 1000 =
        ' 190.3, so the text is dark grey.
        Dim luminancia = (fondo.R * 299 + fondo.G * 587 + fondo.B * 114) / 1000.0
        ' 160 is the cut-off. Backgrounds at or above it get dark text.
        If luminancia >= 160.0 Then
            Return Color.FromArgb(50, 50, 50) ' Fondo claro - texto oscuro
        Else
            Return Color.White ' Fondo oscuro - texto blanco
        End If
    End Function

#Region "Sistema de Temas"

    ''' <summary>
    ''' Obtiene el nombre del tema indicado
    ''' </summary>
    ''' <returns>Nombre del tema</returns>
    Public Function ObtenerNombreTema(tema As CallaviaTema) As String
        Select Case tema
            Case CallaviaTema.Azul : Return "Azul"
            Case CallaviaTema.Oscuro : Return "Oscuro"
            Case CallaviaTema.Claro : Return "Claro"
            Case CallaviaTema.Verde : Return "Verde"
            Case CallaviaTema.Rojo : Return "Rojo"
            Case CallaviaTema.Amarillo : Return "Amarillo"
            Case CallaviaTema.Naranja : Return "Naranja"
            Case CallaviaTema.Morado : Return "Morado"
            Case CallaviaTema.Turquesa : Return "Turquesa"
            Case CallaviaTema.Rosa : Return "Rosa"
            Case CallaviaTema.Negro : Return "Negro"
            Case CallaviaTema.Personalizado : Return "Personalizado"
            ' Values outside the listed members are named "Azul", which matches the ObtenerColor
            ' fallback.
            Case Else : Return "Azul"
        End Select
    End Function

    ''' <summary>
    ''' Obtiene el tema actual usando memoria interna
    ''' </summary>
    ''' <returns>Tema actual del sistema</returns>
    Public Function ObtenerTemaActual() As CallaviaTema
        ' This returns the value held in memory without reading the database.
        ' ReloadConfigurationFromDatabase refreshes it.
        Try
            ' Usar la variable interna de la instancia (ya validada)
            Return _currentTheme

        Catch ex As Exception

            ' Valor por defecto garantizado
            _currentTheme = CallaviaTema.Azul
            Return _currentTheme
        End Try
    End Function

    ''' <summary>
    ''' Aplica un tema al sistema
    ''' </summary>
    ''' <param name="tema">Tema a aplicar</param>
    Public Sub AplicarTema(tema As CallaviaTema)
        ' SaveThemeToDatabase handles its own errors. If the database write fails, the settings
        ' save and the memory update below still run.
        Try
            ' Guardar el tema en la base de datos
            SaveThemeToDatabase(tema)

            ' Mantener compatibilidad con My.Settings (opcional)
            My.Settings.TemaCallaviaActual = CType(tema, Integer)
            My.Settings.Save()

            ' Actualizar la variable interna
            _currentTheme = tema
            Variables_Generales.Tema_Callavia_Actual = tema

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Obtiene el color específico de un elemento según el tema actual
    ''' </summary>
    ''' <param name="tema">Tema actual</param>
    ''' <param name="elementType">Tipo de elemento (Titulo, Boton, Label, etc.)</param>
    ''' <returns>Color para el elemento en el tema actual</returns>
    Public Function ObtenerColor(tema As CallaviaTema, elementType As CallaviaElementType) As Color
        ' This uses the tema argument, not _currentTheme. Values outside the listed members fall
        ' back to Azul colours.
        Select Case tema
            Case CallaviaTema.Azul
                Return GetColorForElementAzul(elementType)
            Case CallaviaTema.Oscuro
                Return GetColorForElementOscuro(elementType)
            Case CallaviaTema.Claro
                Return GetColorForElementClaro(elementType)
            Case CallaviaTema.Verde
                Return GetColorForElementVerde(elementType)
            Case CallaviaTema.Rojo
                Return GetColorForElementRojo(elementType)
            Case CallaviaTema.Amarillo
                Return GetColorForElementAmarillo(elementType)
            Case CallaviaTema.Naranja
                Return GetColorForElementNaranja(elementType)
            Case CallaviaTema.Morado
                Return GetColorForElementMorado(elementType)
            Case CallaviaTema.Turquesa
                Return GetColorForElementTurquesa(elementType)
            Case CallaviaTema.Rosa
                Return GetColorForElementRosa(elementType)
            Case CallaviaTema.Negro
                Return GetColorForElementNegro(elementType)
            Case CallaviaTema.Personalizado
                Return GetColorForElementPersonalizado(elementType)
            Case Else
                Return GetColorForElementAzul(elementType) ' Azul por defecto
        End Select
    End Function

    ''' <summary>
    ''' Obtiene el color para el estado hover según el tema actual
    ''' </summary>
    ''' <param name="tema">Tema actual</param>
    ''' <param name="elementType">Tipo de elemento</param>
    ''' <returns>Color más claro para hover</returns>
    Public Function ObtenerColorHover(tema As CallaviaTema, elementType As CallaviaElementType) As Color
        Dim colorBase = ObtenerColor(tema, elementType)
        ' Moves each channel 20% of the way to white and keeps alpha. (0,120,215) becomes
        ' (51,147,223).
        Return LightenColor(colorBase, 0.2F)
    End Function

    ''' <summary>
    ''' Obtiene el color para el estado pressed según el tema actual
    ''' </summary>
    ''' <param name="tema">Tema actual</param>
    ''' <param name="elementType">Tipo de elemento</param>
    ''' <returns>Color más oscuro para pressed</returns>
    Public Function ObtenerColorPressed(tema As CallaviaTema, elementType As CallaviaElementType) As Color
        Dim colorBase = ObtenerColor(tema, elementType)
        ' Scales each channel to 80% and keeps alpha. (0,120,215) becomes (0,96,172).
        Return DarkenColor(colorBase, 0.2F)
    End Function

    ''' <summary>
    ''' Obtiene el color para el estado border según el tema actual
    ''' </summary>
    ''' <param name="tema">Tema actual</param>
    ''' <param name="elementType">Tipo de elemento</param>
    ''' <returns>Color para border</returns>
    Public Function ObtenerColorBorder(tema As CallaviaTema, elementType As CallaviaElementType) As Color
        Dim colorBase = ObtenerColor(tema, elementType)
        ' Averages the colour with (200,200,200) and forces alpha to 255. (0,120,215) becomes
        ' (100,160,208), with 207.5 rounded to even by CInt.
        Return BlendColor(colorBase, Color.FromArgb(200, 200, 200), 0.5F)
    End Function

    ''' <summary>
    ''' Obtiene el color para el estado selection según el tema actual
    ''' </summary>
    ''' <param name="tema">Tema actual</param>
    ''' <returns>Color para selección</returns>
    Public Function ObtenerColorSelection(tema As CallaviaTema) As Color
        ' Usar el color del botón con transparencia para selección de filas en DataGridView
        Dim colorBase = ObtenerColor(tema, CallaviaElementType.Boton)
        ' Alpha 240 out of 255 keeps the selection almost opaque, with the button colour as the
        ' tint.
        Return Color.FromArgb(240, CInt(colorBase.R), CInt(colorBase.G), CInt(colorBase.B))
    End Function

#Region "Métodos auxiliares para estados"

    ''' <summary>
    ''' factor is the fraction of the way to white: 0 leaves the colour unchanged and 1 gives white.
    ''' Math.Min caps channels at 255 when factor is above 1.
    ''' </summary>
    Private Function LightenColor(colorOriginal As Color, factor As Single) As Color
        Dim r As Integer = Math.Min(255, CInt(colorOriginal.R + (255 - colorOriginal.R) * factor))
        Dim g As Integer = Math.Min(255, CInt(colorOriginal.G + (255 - colorOriginal.G) * factor))
        Dim b As Integer = Math.Min(255, CInt(colorOriginal.B + (255 - colorOriginal.B) * factor))
        Return Color.FromArgb(colorOriginal.A, r, g, b)
    End Function

    ''' <summary>
    ''' factor is the fraction of the way to black: 0 leaves the colour unchanged and 1 gives black.
    ''' Math.Max keeps channels at 0 or above when factor is above 1.
    ''' </summary>
    Private Function DarkenColor(colorOriginal As Color, factor As Single) As Color
        Dim r As Integer = Math.Max(0, CInt(colorOriginal.R * (1 - factor)))
        Dim g As Integer = Math.Max(0, CInt(colorOriginal.G * (1 - factor)))
        Dim b As Integer = Math.Max(0, CInt(colorOriginal.B * (1 - factor)))
        Return Color.FromArgb(colorOriginal.A, r, g, b)
    End Function

    ''' <summary>
    ''' factor is the weight of color2: 0 gives color1 and 1 gives color2. There is no clamping, so
    ''' a factor outside 0..1 can push a channel past 0..255, and Color.FromArgb then throws.
    ''' </summary>
    Private Function BlendColor(color1 As Color, color2 As Color, factor As Single) As Color
        Dim r As Integer = CInt(color1.R * (1 - factor) + color2.R * factor)
        Dim g As Integer = CInt(color1.G * (1 - factor) + color2.G * factor)
        Dim b As Integer = CInt(color1.B * (1 - factor) + color2.B * factor)
        Return Color.FromArgb(255, r, g, b)
    End Function

#End Region

#Region "Métodos auxiliares para obtener colores por tema y elemento"

    Private Function GetColorForElementAzul(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(0, 120, 215)      ' Azul principal
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)      ' Texto oscuro
            Case CallaviaElementType.Boton : Return Color.FromArgb(0, 120, 215)       ' Azul principal
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)         ' Texto oscuro
            Case CallaviaElementType.TextBox : Return Color.White                      ' Fondo blanco
            Case CallaviaElementType.Panel : Return Color.FromArgb(240, 240, 240)      ' Gris claro
            Case CallaviaElementType.ComboBox : Return Color.White                     ' Fondo blanco
            Case CallaviaElementType.DataGridView : Return Color.White                 ' Fondo blanco
            Case CallaviaElementType.MenuStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementOscuro(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(255, 255, 255)     ' Blanco
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(200, 200, 200)  ' Gris claro
            Case CallaviaElementType.Boton : Return Color.FromArgb(0, 90, 160)        ' Azul oscuro
            Case CallaviaElementType.Label : Return Color.FromArgb(220, 220, 220)      ' Gris muy claro
            Case CallaviaElementType.TextBox : Return Color.FromArgb(50, 50, 50)       ' Gris oscuro
            Case CallaviaElementType.Panel : Return Color.FromArgb(30, 30, 30)         ' Negro carbón
            Case CallaviaElementType.ComboBox : Return Color.FromArgb(50, 50, 50)      ' Gris oscuro
            Case CallaviaElementType.DataGridView : Return Color.FromArgb(40, 40, 40)  ' Casi negro
            Case CallaviaElementType.MenuStrip : Return Color.FromArgb(30, 30, 30)     ' Negro carbón
            Case CallaviaElementType.ToolStrip : Return Color.FromArgb(30, 30, 30)     ' Negro carbón
            Case Else : Return Color.White
        End Select
    End Function

    Private Function GetColorForElementClaro(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(0, 0, 0)          ' Negro
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(80, 80, 80)     ' Gris oscuro
            Case CallaviaElementType.Boton : Return Color.FromArgb(0, 120, 215)       ' Azul
            Case CallaviaElementType.Label : Return Color.FromArgb(0, 0, 0)            ' Negro
            Case CallaviaElementType.TextBox : Return Color.White                      ' Blanco
            Case CallaviaElementType.Panel : Return Color.FromArgb(255, 255, 255)      ' Blanco
            Case CallaviaElementType.ComboBox : Return Color.White                     ' Blanco
            Case CallaviaElementType.DataGridView : Return Color.White                 ' Blanco
            Case CallaviaElementType.MenuStrip : Return Color.FromArgb(255, 255, 255)  ' Blanco
            Case CallaviaElementType.ToolStrip : Return Color.FromArgb(255, 255, 255)  ' Blanco
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementVerde(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(16, 137, 62)      ' Verde principal
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)     ' Texto oscuro
            Case CallaviaElementType.Boton : Return Color.FromArgb(16, 137, 62)       ' Verde principal
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)         ' Texto oscuro
            Case CallaviaElementType.TextBox : Return Color.White                      ' Fondo blanco
            Case CallaviaElementType.Panel : Return Color.FromArgb(240, 240, 240)      ' Gris claro
            Case CallaviaElementType.ComboBox : Return Color.White                     ' Fondo blanco
            Case CallaviaElementType.DataGridView : Return Color.White                 ' Fondo blanco
            Case CallaviaElementType.MenuStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementRojo(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(220, 53, 69)      ' Rojo principal
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)     ' Texto oscuro
            Case CallaviaElementType.Boton : Return Color.FromArgb(220, 53, 69)       ' Rojo principal
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)         ' Texto oscuro
            Case CallaviaElementType.TextBox : Return Color.White                      ' Fondo blanco
            Case CallaviaElementType.Panel : Return Color.FromArgb(240, 240, 240)      ' Gris claro
            Case CallaviaElementType.ComboBox : Return Color.White                     ' Fondo blanco
            Case CallaviaElementType.DataGridView : Return Color.White                 ' Fondo blanco
            Case CallaviaElementType.MenuStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementAmarillo(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(255, 193, 7)      ' Amarillo principal
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)     ' Texto oscuro
            Case CallaviaElementType.Boton : Return Color.FromArgb(245, 158, 11)      ' Amarillo acentuado
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)        ' Texto oscuro
            Case CallaviaElementType.TextBox : Return Color.White                      ' Fondo blanco
            Case CallaviaElementType.Panel : Return Color.FromArgb(240, 240, 240)     ' Gris claro
            Case CallaviaElementType.ComboBox : Return Color.White                     ' Fondo blanco
            Case CallaviaElementType.DataGridView : Return Color.White                 ' Fondo blanco
            Case CallaviaElementType.MenuStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)  ' Gris claro
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementNaranja(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(230, 126, 34)
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.Boton : Return Color.FromArgb(243, 156, 18)
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.TextBox, CallaviaElementType.ComboBox, CallaviaElementType.DataGridView : Return Color.White
            Case CallaviaElementType.Panel, CallaviaElementType.MenuStrip, CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementMorado(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(142, 68, 173)
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.Boton : Return Color.FromArgb(155, 89, 182)
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.TextBox, CallaviaElementType.ComboBox, CallaviaElementType.DataGridView : Return Color.White
            Case CallaviaElementType.Panel, CallaviaElementType.MenuStrip, CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementTurquesa(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(0, 188, 212)
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.Boton : Return Color.FromArgb(26, 188, 156)
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.TextBox, CallaviaElementType.ComboBox, CallaviaElementType.DataGridView : Return Color.White
            Case CallaviaElementType.Panel, CallaviaElementType.MenuStrip, CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementRosa(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(233, 30, 99)
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.Boton : Return Color.FromArgb(255, 105, 180)
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.TextBox, CallaviaElementType.ComboBox, CallaviaElementType.DataGridView : Return Color.White
            Case CallaviaElementType.Panel, CallaviaElementType.MenuStrip, CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)
            Case Else : Return Color.Black
        End Select
    End Function

    Private Function GetColorForElementNegro(elementType As CallaviaElementType) As Color
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Color.FromArgb(33, 33, 33)
            Case CallaviaElementType.Subtitulo : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.Boton : Return Color.FromArgb(33, 33, 33)
            Case CallaviaElementType.Label : Return Color.FromArgb(50, 50, 50)
            Case CallaviaElementType.TextBox, CallaviaElementType.ComboBox, CallaviaElementType.DataGridView : Return Color.White
            Case CallaviaElementType.Panel, CallaviaElementType.MenuStrip, CallaviaElementType.ToolStrip : Return Color.FromArgb(240, 240, 240)
            Case Else : Return Color.Black
        End Select
    End Function

    ''' <summary>
    ''' These colours are read from Variables_Generales on every call, so they follow whatever was
    ''' last stored there. Input fields always stay white.
    ''' </summary>
    Private Function GetColorForElementPersonalizado(elementType As CallaviaElementType) As Color
        ' Usar los colores personalizados desde Variables_Generales
        Select Case elementType
            Case CallaviaElementType.Titulo : Return Variables_Generales.Color_Form
            Case CallaviaElementType.Subtitulo : Return Variables_Generales.Color_Label
            Case CallaviaElementType.Boton : Return Variables_Generales.Color_Form
            Case CallaviaElementType.Label : Return Variables_Generales.Color_Label
            Case CallaviaElementType.TextBox, CallaviaElementType.ComboBox, CallaviaElementType.DataGridView : Return Color.White
            Case CallaviaElementType.Panel, CallaviaElementType.MenuStrip, CallaviaElementType.ToolStrip : Return Variables_Generales.Color_Fondo
            Case Else : Return Variables_Generales.Color_Label
        End Select
    End Function

#End Region

#End Region

End Class
