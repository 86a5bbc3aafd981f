Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms

Public Class DpiFormBaseOptimized
    Inherits System.Windows.Forms.Form

    ' Variables para el manejo de DPI
    Private _designDpi As UInteger = DpiConfiguration.DPI_96  ' DPI de diseño por defecto
    ''' <summary>
    ''' ScaleForm always multiplies this value. It is not updated by scaling.
    ''' </summary>
    Private _targetSize As Size = New Size(800, 600)  ' Tamaño del formulario en el sistema original (DPI 96)
    Private _centerScreen As Boolean = False
    Private _currentDpi As UInteger = DpiConfiguration.DPI_96  ' DPI actual del sistema
    Private _dpiScale As Single = 1.0F    ' Factor de escala para el DPI actual
    Private _dpiScalingApplied As Boolean = False  ' Indica si el escalado DPI ya se aplicó

    ' Diccionarios para almacenar propiedades originales de los controles
    Private _originalControlSizes As New Dictionary(Of Control, Size)
    ''' <summary>
    ''' These are keyed by control instance, and re-saving overwrites entries rather than adding
    ''' duplicates. They keep references to the controls and their fonts for the form's lifetime.
    ''' </summary>
    Private _originalControlLocations As New Dictionary(Of Control, Point)
    Private _originalControlAutoSize As New Dictionary(Of Control, Boolean)
    Private _originalControlFonts As New Dictionary(Of Control, Font)
    Private _originalControlMargin As New Dictionary(Of Control, Padding)
    Private _originalControlPadding As New Dictionary(Of Control, Padding)
    Private _originalColumnWidths As New Dictionary(Of ColumnStyle, Single)
    Private _originalRowHeights As New Dictionary(Of RowStyle, Single)
    Private _originalFormFont As Font = Nothing

    ''' <summary>
    ''' Constructor de la clase base DPI optimizada
    ''' </summary>
    Public Sub New()
        ' Inicializar el manejo de DPI, pero no aplicar el escalado aún
        ' El escalado ocurrirá cuando el formulario se muestre
        If Not Me.DesignMode Then
            ' Establecer valores predeterminados para inicialización
            InitializeDpiSettings()

            ' Inicializar las propiedades DPI actuales
            _currentDpi = GetCurrentDpi()
            ' Outside design mode this is computed once at construction. ApplyDpiScaling
            ' recomputes it.
            _dpiScale = _currentDpi / 96.0F
        End If
    End Sub

    ''' <summary>
    ''' Inicializa las configuraciones DPI a valores predeterminados
    ''' </summary>
    Protected Overridable Sub InitializeDpiSettings()
        ' Valores predeterminados para evitar efectos de tamaño
        _designDpi = DpiConfiguration.DPI_96
        _targetSize = New Size(800, 600)
        ' At runtime this overrides the field default of False, so forms center unless
        ' ConfigureDpi passes False.
        _centerScreen = True

        ' No aplicamos escalado aquí, esperamos a OnLoad
        _dpiScalingApplied = False
    End Sub

    ''' <summary>
    ''' Guarda las propiedades originales de los controles antes de aplicar el escalado
    ''' </summary>
    Private Sub SaveOriginalControlProperties(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            ' Guardar valores originales de AutoSize si existe y desactivarlo temporalmente
            Dim originalAutoSize As Boolean = False
            Dim hasAutoSize As Boolean = False

            ' AutoSize is switched off only while reading and restored below. After this method,
            ' each control's AutoSize is what it was before.
            If TypeOf ctrl Is Label Then
                originalAutoSize = CType(ctrl, Label).AutoSize
                hasAutoSize = True
                CType(ctrl, Label).AutoSize = False ' Desactivar AutoSize temporalmente
            ElseIf TypeOf ctrl Is CheckBox Then
                originalAutoSize = CType(ctrl, CheckBox).AutoSize
                hasAutoSize = True
                CType(ctrl, CheckBox).AutoSize = False ' Desactivar AutoSize temporalmente
            ElseIf TypeOf ctrl Is RadioButton Then
                originalAutoSize = CType(ctrl, RadioButton).AutoSize
                hasAutoSize = True
                CType(ctrl, RadioButton).AutoSize = False ' Desactivar AutoSize temporalmente
            End If

            ' These snapshots are the baselines every later pass multiplies. A 100-wide control at
            ' factor 1.5 becomes 150 no matter how many passes run.
            _originalControlSizes(ctrl) = ctrl.Size
            _originalControlLocations(ctrl) = ctrl.Location

            ' Controls whose Font is Nothing get no font entry. Scaling then falls back to their
            ' current font.
            If ctrl.Font IsNot Nothing Then
                _originalControlFonts(ctrl) = ctrl.Font
            End If

            ' Store original margin
            _originalControlMargin(ctrl) = ctrl.Margin

            ' Only Label, CheckBox and RadioButton get an entry. ScaleControls treats the presence
            ' of a key as "has AutoSize".
            If hasAutoSize Then
                _originalControlAutoSize(ctrl) = originalAutoSize
            End If

            ' Reactivar AutoSize (se desactivará de nuevo al escalar)
            If hasAutoSize Then
                If TypeOf ctrl Is Label Then
                    CType(ctrl, Label).AutoSize = originalAutoSize
                ElseIf TypeOf ctrl Is CheckBox Then
                    CType(ctrl, CheckBox).AutoSize = originalAutoSize
                ElseIf TypeOf ctrl Is RadioButton Then
                    CType(ctrl, RadioButton).AutoSize = originalAutoSize
                End If
            End If

            ' Procesar controles hijos recursivamente
            If ctrl.HasChildren Then
                SaveOriginalControlProperties(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Configura los parámetros de DPI para este formulario
    ''' </summary>
    ''' <param name="designDpi">DPI en el que se diseñó el formulario</param>
    ''' <param name="targetSize">Tamaño del formulario en el sistema original (DPI 96)</param>
    ''' <param name="centerScreen">Indica si el formulario debe centrarse en la pantalla</param>
    Public Sub ConfigureDpi(designDpi As UInteger, targetSize As Size, Optional centerScreen As Boolean = False)
        ' Clearing the flag lets ApplyDpiScaling run a full pass again with the new settings.
        _designDpi = designDpi
        _targetSize = targetSize
        _centerScreen = centerScreen
        _dpiScalingApplied = False  ' Reset the flag when configuration changes

        ' Save original form font before any scaling
        If _originalFormFont Is Nothing AndAlso Me.Font IsNot Nothing Then
            _originalFormFont = Me.Font
        End If

        ' Save original control sizes and locations before DPI scaling
        If _originalControlSizes.Count = 0 Then
            SaveOriginalControlProperties(Me.Controls)
        End If

        ' Establecer temporalmente el tamaño del formulario al tamaño objetivo (DPI 96)
        ' El escalado correcto se aplicará en el siguiente paso
        Me.Size = targetSize

        ' Aplicar escalado DPI después de configurar los parámetros
        ApplyDpiScaling()
    End Sub

    ''' <summary>
    ''' Aplica escalado DPI al formulario y sus controles
    ''' </summary>
    Protected Overridable Sub ApplyDpiScaling()
        ' Solo aplicar en tiempo de ejecución y cuando no se haya aplicado previamente
        If Not Me.DesignMode AndAlso Not _dpiScalingApplied Then
            ' If anything inside throws, _dpiScalingApplied stays False. A later ConfigureDpi or
            ' OnLoad then runs the whole pass again from the saved originals.
            Try
                ' Obtener DPI actual del sistema
                Dim systemDpi As UInteger = GetCurrentDpi()
                _currentDpi = systemDpi
                ' _dpiScale is relative to 96, while scaleFactor below is relative to _designDpi.
                ' A form designed at 144 running at 96 gets scaleFactor 0.667 and _dpiScale 1.0.
                ' The form font is then rebuilt from _originalFormFont, not from the current
                ' Me.Font. 90–100 and 135–150 DPI give 8.25 pt, and any other DPI keeps the
                ' original size unscaled.
                _dpiScale = systemDpi / 96.0F

                ' Calcular factor de escala basado en el DPI de diseño
                Dim scaleFactor As Single = systemDpi / _designDpi

                ' IMPORTANTE: Establecer la fuente del formulario ANTES de escalar controles
                ' Para evitar que se acumulen escalados
                If _originalFormFont IsNot Nothing Then
                    ' Establecer la fuente base para que herede a los controles
                    Dim newFontSize As Single

                    ' Para DPIs cercanos a 96 y 144, usar el tamaño base estándar (8.25)
                    If systemDpi >= 90 AndAlso systemDpi <= 100 Then
                        ' Para DPI 96 (100% de escala), usar fuente estándar de 8.25
                        newFontSize = 8.25F
                    ElseIf systemDpi >= 135 AndAlso systemDpi <= 150 Then
                        ' Para 144 DPI aproximadamente, tratarlo igual que 96 DPI para consistencia
                        newFontSize = 8.25F
                    Else
                        ' Para otros DPIs, usar el tamaño original sin escalar
                        newFontSize = _originalFormFont.Size
                    End If

                    ' Always set font to ensure inheritance works correctly
                    Me.Font = New Font(_originalFormFont.FontFamily, newFontSize,
                                  _originalFormFont.Style, _originalFormFont.Unit)
                End If

                ' Diferencia entre el tamaño actual del formulario y el tamaño objetivo
                Dim alreadyCalculatedDiff As Integer = Math.Abs(Me.Size.Width - _targetSize.Width) +
                                                        Math.Abs(Me.Size.Height - _targetSize.Height)

                ' Also check if current size matches what we'd expect for current DPI
                Dim expectedSizeForCurrentDpi As Size = CalculateExpectedSizeForCurrentDpi(_designDpi, systemDpi, _targetSize)
                ' The sums of width and height differences are compared with a 10-pixel tolerance
                ' against both _targetSize and the size expected at this DPI. E.g. target 800x600
                ' and a form at 805x603 gives 8, so only the controls are scaled. From
                ' ConfigureDpi, Me.Size has just been set to _targetSize, so unless that
                ' assignment was clamped this branch runs and the form keeps targetSize.
                Dim sizeForCurrentDpiDiff As Integer = Math.Abs(Me.Size.Width - expectedSizeForCurrentDpi.Width) +
                                                      Math.Abs(Me.Size.Height - expectedSizeForCurrentDpi.Height)

                ' Si el tamaño del formulario ya coincide, escalar solo los controles
                If alreadyCalculatedDiff < 10 OrElse sizeForCurrentDpiDiff < 10 Then
                    ' Solo escalar controles pero no cambiar el tamaño del formulario
                    If Math.Abs(scaleFactor - 1.0F) > 0.01F Then
                        ScaleControlsOnly(Me.Controls, scaleFactor)
                    End If

                    ' Centrar en pantalla si es necesario
                    If _centerScreen Then
                        Me.CenterToScreen()
                    End If

                    ' Marcar como aplicado
                    _dpiScalingApplied = True
                    Return
                End If

                ' Aplicar escalado dinámico al formulario
                ' Solo si el factor de escala es significativamente diferente de 1
                If Math.Abs(scaleFactor - 1.0F) > 0.01F Then
                    ' ScaleForm multiplies _targetSize, not the current size, so a second pass
                    ' does not compound. At 120 DPI with design 96, 800x600 becomes 1000x750.
                    ScaleForm(scaleFactor)
                End If

                ' Centrar en pantalla si es necesario
                If _centerScreen Then
                    Me.CenterToScreen()
                End If

                ' Marcar como aplicado
                _dpiScalingApplied = True
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Obtiene el DPI actual del sistema
    ''' </summary>
    ''' <returns>Valor DPI actual</returns>
    Protected Overridable Function GetCurrentDpi() As UInteger
        ' Each call creates and disposes a Graphics and rounds DpiX with CUInt. If no Graphics can
        ' be created, it falls back to 96.
        If Me.DesignMode Then
            Return DpiConfiguration.DPI_96  ' Valor predeterminado en modo de diseño
        End If

        Try
            Using g As Graphics = Me.CreateGraphics()
                Return CUInt(g.DpiX)
            End Using
        Catch
            Return DpiConfiguration.DPI_96  ' Valor predeterminado en caso de error
        End Try
    End Function

    ''' <summary>
    ''' Calcula el factor de escala para fuentes.
    ''' Para DPI 96 y 144 normaliza las fuentes al tamaño estándar de 8.25.
    ''' </summary>
    ''' <param name="scaleFactor">Factor de escala calculado basado en DPI</param>
    ''' <returns>Factor de escala aplicado a fuentes</returns>
    Private Function GetFontScaleFactor(ByVal scaleFactor As Single) As Single
        ' IMPORTANTE: Los formularios están diseñados a su tamaño estándar (8.25pt para la mayoría)
        '   - Para DPI 96: Factor para 8.25
        '   - Para DPI 144: Factor para 8.25 (también tratado como estándar)
        '   - Para otros DPI: el factor de escala DPI

        Dim systemDpi As UInteger = GetCurrentDpi()
        Dim baseFontSize As Single = If(_originalFormFont IsNot Nothing, _originalFormFont.Size, 8.25F)

        ' Target font size based on DPI
        Dim targetSize As Single
        ' Only exactly 96 and 144 are normalised here, not the 90–100 and 135–150 ranges used for
        ' the form font, so 140 DPI returns scaleFactor unchanged. At 96 or 144 the result ignores
        ' scaleFactor. With a 9 pt form font it is 8.25 / 9 = 0.9167, so a 12 pt heading becomes
        ' 11 pt.
        If systemDpi = DpiConfiguration.DPI_96 Then
            targetSize = 8.25F 'for DPI 96 all FONTS need to be 8.25
        ElseIf systemDpi = DpiConfiguration.DPI_144 Then
            targetSize = 8.25F 'for DPI 144 all FONTS must be 8.25
        Else
            ' For other dpi values maintain original scale
            Return scaleFactor
        End If

        ' baseFontSize is the original form font, so every non-form font is scaled by the same
        ' ratio. With no saved form font it is 8.25, giving a factor of 1.
        Return targetSize / baseFontSize
    End Function
    ''' <summary>
    ''' Escala el formulario y todos sus controles
    ''' </summary>
    Protected Overridable Sub ScaleForm(scaleFactor As Single)
        ' Escalar el tamaño del formulario
        Me.Size = New Size(CInt(_targetSize.Width * scaleFactor),
                          CInt(_targetSize.Height * scaleFactor))

        ' Escalar recursivamente todos los controles
        ScaleControls(Me.Controls, scaleFactor)
    End Sub

    ''' <summary>
    ''' Escala solo los controles sin cambiar el tamaño del formulario
    ''' </summary>
    Protected Overridable Sub ScaleControlsOnly(controls As Control.ControlCollection, scaleFactor As Single)
        ' Solo escalar los controles sin cambiar el tamaño del formulario
        ScaleControls(controls, scaleFactor)
    End Sub

    ''' <summary>
    ''' Escala recursivamente todos los controles
    ''' </summary>
    Protected Overridable Sub ScaleControls(controls As Control.ControlCollection, scaleFactor As Single)
        ' Controls inside a TableLayoutPanel get no Location or Size here, because the panel
        ' places them; only Dock, font and margin are set. Label, TextBox and ComboBox cells are
        ' forced to DockStyle.Fill whatever Dock the designer gave them. Every call, including
        ' each recursive one, ends by running ApplyStandardizedControlStyles over the whole form.
        For Each ctrl As Control In controls
            ' Special handling for controls in each TableLayoutPanel cell
            ' This prevents cumulative font inheritance during form scaling
            If ctrl.Parent IsNot Nothing AndAlso TypeOf ctrl.Parent Is TableLayoutPanel Then
                ' Special handling for Label and TextBox controls in TableLayoutPanel cells
                If TypeOf ctrl Is Label Then
                    CType(ctrl, Label).AutoSize = False
                    ctrl.Dock = DockStyle.Fill
                    CType(ctrl, Label).TextAlign = ContentAlignment.MiddleLeft
                ElseIf TypeOf ctrl Is TextBox OrElse TypeOf ctrl Is ComboBox Then
                    ctrl.Dock = DockStyle.Fill
                End If

                'Still need to scale fonts for these controls in TableLayoutPanel
                ScaleFontForControl(ctrl, scaleFactor)

                ' Still scale margins even for TableLayoutPanel cell controls
                If _originalControlMargin.ContainsKey(ctrl) Then
                    Dim origMargin As Padding = _originalControlMargin(ctrl)
                    ctrl.Margin = New Padding(
                        CInt(origMargin.Left * scaleFactor),
                        CInt(origMargin.Top * scaleFactor),
                        CInt(origMargin.Right * scaleFactor),
                        CInt(origMargin.Bottom * scaleFactor))
                End If

                ' Procesar hijos del control recursivamente
                If ctrl.HasChildren Then
                    ScaleControls(ctrl.Controls, scaleFactor)
                End If
            Else
                ' For TableLayoutPanel itself, handle row/column styles
                If TypeOf ctrl Is TableLayoutPanel Then
                    ' Absolute widths and heights are saved on the first pass and always
                    ' multiplied from that saved value, e.g. 100 px at 1.5 becomes
                    ' 150. Percent and AutoSize styles are left unchanged.
                    Dim tableLayout As TableLayoutPanel = CType(ctrl, TableLayoutPanel)
                    ' Also scale any absolute-sized row or column styles
                    For Each colStyle As ColumnStyle In tableLayout.ColumnStyles
                        If colStyle.SizeType = SizeType.Absolute Then
                            If Not _originalColumnWidths.ContainsKey(colStyle) Then
                                _originalColumnWidths(colStyle) = colStyle.Width
                            End If
                            colStyle.Width = _originalColumnWidths(colStyle) * scaleFactor
                        End If
                    Next

                    For Each rwStyle As RowStyle In tableLayout.RowStyles
                        If rwStyle.SizeType = SizeType.Absolute Then
                            If Not _originalRowHeights.ContainsKey(rwStyle) Then
                                _originalRowHeights(rwStyle) = rwStyle.Height
                            End If
                            rwStyle.Height = _originalRowHeights(rwStyle) * scaleFactor
                        End If
                    Next
                End If

                ' Obtener el tamaño y ubicación originales del control (sin escalar)
                Dim originalSize As Size = If(_originalControlSizes.ContainsKey(ctrl), _originalControlSizes(ctrl), ctrl.Size)
                ' Missing entries fall back to the current values, so unsnapshotted controls are
                ' scaled from wherever they are now.
                Dim originalLocation As Point = If(_originalControlLocations.ContainsKey(ctrl), _originalControlLocations(ctrl), ctrl.Location)

                ' Guardar el valor original de AutoSize y desactivarlo
                Dim originalAutoSize As Boolean = False
                Dim hasAutoSize As Boolean = False
                ' AutoSize is turned off before assigning Size so the control keeps the assigned
                ' size instead of recalculating its own.
                If _originalControlAutoSize.ContainsKey(ctrl) Then
                    originalAutoSize = _originalControlAutoSize(ctrl)
                    hasAutoSize = True
                    ' Desactivar AutoSize para evitar recalibración automática de ubicaciones
                    If TypeOf ctrl Is Label Then
                        CType(ctrl, Label).AutoSize = False
                    ElseIf TypeOf ctrl Is CheckBox Then
                        CType(ctrl, CheckBox).AutoSize = False
                    ElseIf TypeOf ctrl Is RadioButton Then
                        CType(ctrl, RadioButton).AutoSize = False
                    End If
                End If

                ' Establecer la ubicación y tamaño (sin usar SuspendLayout que puede causar recalibración)
                ' Usar el tamaño original escalado
                ctrl.Location = New Point(CInt(originalLocation.X * scaleFactor),
                                          CInt(originalLocation.Y * scaleFactor))

                ' CInt rounds half to even. A 75-wide control at 1.25 becomes 94, and a 13-high
                ' one at 1.5 becomes 20.
                Dim newSize As New Size(Math.Max(ctrl.MinimumSize.Width, CInt(originalSize.Width * scaleFactor)),
                                        Math.Max(ctrl.MinimumSize.Height, CInt(originalSize.Height * scaleFactor)))
                ctrl.Size = newSize

                ' Las fuentes estándar del formulario se mantienen iguales a la fuente del formulario
                If _originalControlFonts.ContainsKey(ctrl) Then
                    Dim originalFont As Font = _originalControlFonts(ctrl)

                    ' Check if this font is the standard form font
                    Dim isFormFont As Boolean = False
                    If _originalFormFont IsNot Nothing Then
                        Dim sameFamily = originalFont.FontFamily.Equals(_originalFormFont.FontFamily)
                        ' Here "form font" means the same family at 7 to 9 pt. Style and unit are
                        ' not compared, so a bold 8 pt label in the form's family receives
                        ' Me.Font, including its style.
                        Dim isStandardSize = originalFont.Size >= 7.0F AndAlso originalFont.Size <= 9.0F
                        isFormFont = sameFamily AndAlso isStandardSize
                    End If

                    If isFormFont Then
                        ' Usar la fuente estándar del formulario sin importar el DPI
                        If Me.Font IsNot Nothing Then
                            ctrl.Font = Me.Font ' Use exact form font (DPI 96 standard)
                        End If
                    Else
                        ' Para otras fuentes especiales, escalar la fuente original
                        ' Usar la funcion GetFontScaleFactor para el cálculo adecuado
                        Dim FontScaleFactor As Single = GetFontScaleFactor(scaleFactor)
                        ' A result outside the open range 6–72 pt leaves the font untouched. E.g.
                        ' 20 pt times 4 gives 80, so the old font stays.
                        Dim FontScalePaneLPlate As Single = originalFont.Size * FontScaleFactor
                        ' Only update the font if it's within reasonable bounds
                        If FontScalePaneLPlate > 6 AndAlso FontScalePaneLPlate < 72 Then
                            ctrl.Font = New Font(originalFont.FontFamily, FontScalePaneLPlate,
                                           originalFont.Style, originalFont.Unit)
                        End If
                    End If
                ElseIf ctrl.Font IsNot Nothing Then
                    ' Para controles sin fuente original guardada
                    ' Check if current font is the form's standard font
                    Dim originalDpi As UInteger = GetCurrentDpi()
                    Dim isStandardForm As Boolean = False
                    If _originalFormFont IsNot Nothing Then
                        ' This branch is stricter than the saved-font branch. Family, style and
                        ' unit must match and size must be within 0.1 pt of the original form font
                        ' before Me.Font is reused.
                        isStandardForm = ctrl.Font.FontFamily.Equals(_originalFormFont.FontFamily) AndAlso
                                       Math.Abs(ctrl.Font.Size - _originalFormFont.Size) < 0.1 AndAlso
                                       ctrl.Font.Style = _originalFormFont.Style AndAlso
                                       ctrl.Font.Unit = _originalFormFont.Unit
                    End If

                    If isStandardForm Then
                        ' Keep original form Font to maintain consistency
                        If Me.Font IsNot Nothing Then
                            ctrl.Font = Me.Font ' Use exact form font
                        End If
                    Else
                        ' Para otras fuentes, usar GetFontScaleFactor para cálculo adecuado
                        Dim FontScaleFactor As Single = GetFontScaleFactor(scaleFactor)
                        Dim FontScalePaneLPlate As Single = ctrl.Font.Size * FontScaleFactor
                        If FontScalePaneLPlate > 6 AndAlso FontScalePaneLPlate < 72 Then
                            ctrl.Font = New Font(ctrl.Font.FontFamily, FontScalePaneLPlate,
                                               ctrl.Font.Style, ctrl.Font.Unit)
                        End If
                    End If
                End If

                ' Escalar padding si tiene
                If Not _originalControlPadding.ContainsKey(ctrl) Then
                    _originalControlPadding(ctrl) = ctrl.Padding
                End If
                If _originalControlPadding(ctrl).All > 0 Then
                    ' Padding.All is -1 when the four sides differ, so only uniform, nonzero
                    ' padding is scaled. It is scaled from the padding saved on the first pass.
                    ' CInt rounds half to even, so Padding(3) at 1.5 gives 4, not 5.
                    Dim currentPadding As Padding = _originalControlPadding(ctrl)
                    ctrl.Padding = New Padding(
                        CInt(currentPadding.Left * scaleFactor),
                        CInt(currentPadding.Top * scaleFactor),
                        CInt(currentPadding.Right * scaleFactor),
                        CInt(currentPadding.Bottom * scaleFactor))
                End If

                ' Scale Margin for all controls (especially important for labels)
                If _originalControlMargin.ContainsKey(ctrl) Then
                    Dim origMargin As Padding = _originalControlMargin(ctrl)
                    ctrl.Margin = New Padding(
                        CInt(origMargin.Left * scaleFactor),
                        CInt(origMargin.Top * scaleFactor),
                        CInt(origMargin.Right * scaleFactor),
                        CInt(origMargin.Bottom * scaleFactor))
                End If

                ' For Labels, keep the designer's AutoSize: an AutoSize label's saved size was measured
                ' at this DPI, not at design DPI, so scaling it would cut its text
                If TypeOf ctrl Is Label Then
                    ' The Label and TextBox size reassignments come after the font is set so the font
                    ' change cannot leave a different height.
                    CType(ctrl, Label).AutoSize = originalAutoSize
                    ' Reforzar el tamaño escalado (sin efecto si AutoSize sigue activo)
                    ctrl.Size = newSize
                End If

                ' IMPORTANTE: Re-forzar tamaño después de establecer la fuente
                ' Esto asegura que controles como TextBox con altura calculada a partir de fuente
                ' coincidan exactamente con controles que NO cambian de fuente
                If TypeOf ctrl Is TextBox Then
                    ' Re-forzar el tamaño escalado EXACTO después de que se haya establecido la fuente
                    ctrl.Size = newSize
                End If

                ' Restaurar el valor original de AutoSize (para controles no-label)
                If hasAutoSize Then
                    ' A CheckBox or RadioButton that started with AutoSize True stays False at the
                    ' scaled size. One that started False is set back to False. After scaling,
                    ' neither type is left with AutoSize True.
                    If TypeOf ctrl Is CheckBox OrElse TypeOf ctrl Is RadioButton Then
                        If originalAutoSize Then
                            ' Si originalmente AutoSize era True, mantenerlo desactivado para conservar el tamaño escalado
                            If TypeOf ctrl Is CheckBox Then
                                CType(ctrl, CheckBox).AutoSize = False
                            ElseIf TypeOf ctrl Is RadioButton Then
                                CType(ctrl, RadioButton).AutoSize = False
                            End If
                            ' Forzar el tamaño escalado
                            ctrl.Size = newSize
                        Else
                            If TypeOf ctrl Is CheckBox Then
                                CType(ctrl, CheckBox).AutoSize = originalAutoSize
                            ElseIf TypeOf ctrl Is RadioButton Then
                                CType(ctrl, RadioButton).AutoSize = originalAutoSize
                            End If
                        End If
                    End If
                End If

                ' Procesar hijos del control recursivamente
                If ctrl.HasChildren Then
                    ' Child Locations are relative to their parent, and the saved originals are in
                    ' the same parent coordinates, so each level scales independently.
                    ScaleControls(ctrl.Controls, scaleFactor)
                End If
            End If
        Next

        ' After scaling all controls, apply standardized control styles
        ApplyStandardizedControlStyles()
    End Sub

    ''' <summary>
    ''' Escala la fuente de un control específico, respetando la fuente estándar del formulario
    ''' </summary>
    Private Sub ScaleFontForControl(ctrl As Control, scaleFactor As Single)
        ' Only Scale fonts based on ORIGINAL font Size, not scaled size
        ' Esto previene el escalado acumulado de fuentes durante cambios de DPI
        Dim originalFont As Font = Nothing

        ' Without a saved font, the current font is used as the base. A second pass therefore
        ' scales an already scaled font.
        If _originalControlFonts.ContainsKey(ctrl) Then
            originalFont = _originalControlFonts(ctrl)
        ElseIf ctrl.Font IsNot Nothing Then
            originalFont = ctrl.Font
        End If

        If originalFont IsNot Nothing Then
            ' Check if this font is the standard form font - allow Some Tolerance for DPI variations
            ' with small font sizes (7-9) on the same family that are clearly the form font
            Dim isFormFont As Boolean = False
            If _originalFormFont IsNot Nothing Then
                ' This uses the same loose 7–9 pt, same-family test as the non-table branch.
                isFormFont = originalFont.FontFamily.Equals(_originalFormFont.FontFamily) AndAlso
                       originalFont.Size >= 7.0F AndAlso originalFont.Size <= 9.0F
            End If

            If isFormFont AndAlso Me.Font IsNot Nothing Then
                ' Use the current Form's Standard Font
                ctrl.Font = Me.Font
            Else
                ' Usar GetFontScaleFactor para fuentes
                Dim FontScaleFactor As Single = GetFontScaleFactor(scaleFactor)
                Dim FontScalePaneLPlate As Single = originalFont.Size * FontScaleFactor
                ' Only scale the font if it's a reasonable size
                If FontScalePaneLPlate > 6 AndAlso FontScalePaneLPlate < 72 Then
                    ctrl.Font = New Font(originalFont.FontFamily, FontScalePaneLPlate,
                                           originalFont.Style, originalFont.Unit)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Aplica estilos estandarizados a controles de Callavia.
    ''' Las alturas ya se calcularon durante el escalado DPI.
    ''' </summary>
    Protected Overridable Sub ApplyStandardizedControlStyles()
        ' The DPI is read again here rather than taken from _currentDpi.
        Dim systemDpi As UInteger = GetCurrentDpi()
        ApplyStandardizedControlStylesRecursive(Me.Controls, systemDpi)
    End Sub

    ''' <summary>
    ''' Apply standardized dimensions recursively to all Callavia controls.
    ''' NOTE: Heights are already calculated during DPI scaling. Only title labels get a standard height here.
    ''' </summary>
    Private Sub ApplyStandardizedControlStylesRecursive(controls As Control.ControlCollection, dpi As UInteger)
        For Each ctrl As Control In controls
            ' Apply Standardized Title Label size for Title Style Classes
            If ctrl.Tag IsNot Nothing AndAlso ctrl.Tag.ToString() = "Titulo Control" Then
                If TypeOf ctrl Is Label Then
                    Dim lbl As Label = CType(ctrl, Label)

                    ' CRITICAL: Disable AutoSize to prevent it from overriding our dimensions
                    ' AutoSize would grow the label when text is longer than initial design
                    lbl.AutoSize = False

                    ' Altura estándar de la etiqueta según el DPI actual
                    Dim standardHeight As Integer = DpiConfiguration.GetLabelHeight(dpi)

                    ' IMPORTANT: Only set Height, preserve existing Width (might have been calculated)
                    lbl.Size = New Size(lbl.Size.Width, standardHeight)
                End If
            End If

            ' Recursivo para todos los controles Hijos
            If ctrl.HasChildren Then
                ApplyStandardizedControlStylesRecursive(ctrl.Controls, dpi)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Manejador del evento OnLoad
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The base OnLoad raises Load first, so derived Load handlers run before this scaling. If
        ' ConfigureDpi already completed a pass, ApplyDpiScaling is a no-op here.
        MyBase.OnLoad(e)

        ' Aplicar escalado de DPI si es necesario (solo en ejecución, no en el diseñador)
        If Not Me.DesignMode Then
            ' The order is DPI scaling, then the style manager, then theme styles. Each style step
            ' has its own Try, so a failure in one does not stop the next.
            ApplyDpiScaling()

            ' Apply basic Callavia styling after DPI scaling to maintain consistency
            ' This handles control dimensions and fonts when automatic styling is enabled
            If _applyStylesAutomatically Then
                Try
                    ' Use the style manager to ensure proper control organization
                    CallaviaStyleManager.Instance.ApplyCallaviaStyle(Me)
                Catch ex As Exception
                    ' Don't break Form loading
                End Try
            End If

            If _themeStylesEnabled Then
                Try
                    ApplyThemeStyles()
                Catch ex As Exception
                    ' Don't break Form loading
                End Try
            End If
        End If
    End Sub

    ' Mono apila las ventanas de los controles en el orden en que las crea (el primero agregado, que el diseñador pone
    ' al frente, queda al fondo) y solo las reordena en VisibleChanged, que no llega al mostrar un formulario con
    ' ShowInTaskbar en False: las etiquetas tapan sus cajas. Alzarlos del ultimo al primero, ya mostrado, lo reordena.
    Protected Overrides Sub OnShown(e As EventArgs)
        For Each ctrl As Control In Me.Controls.Cast(Of Control).Reverse().ToList() : ctrl.BringToFront() : Next
        MyBase.OnShown(e)
    End Sub
#Region "Theme Styling Functionality"

    ' Variables para theme styling
    Private _applyStylesAutomatically As Boolean = False
    Private _themeStylesEnabled As Boolean = False
    Private _styleApplicator As IFormStyleApplicator = Nothing

    ''' <summary>
    ''' Habilita la aplicación automática de estilos Callavia después del DPI scaling
    ''' </summary>
    Public Sub EnableAutoStyles()
        ' This only takes effect if set before OnLoad runs, i.e. before the form is shown.
        _applyStylesAutomatically = True
    End Sub

    ''' <summary>
    ''' Deshabilita la aplicación automática de estilos Callavia
    ''' </summary>
    Public Sub DisableAutoStyles()
        _applyStylesAutomatically = False
    End Sub

    ''' <summary>
    ''' Enables theme styling functionality using the CallaviaFormStyleApplicator by default
    ''' </summary>
    ''' <param name="applicator">Optional custom style applicator implementation</param>
    Public Sub EnableThemeStyles(Optional applicator As IFormStyleApplicator = Nothing)
        _themeStylesEnabled = True

        ' Use default CallaviaFormStyleApplicator if no applicator is provided
        If applicator Is Nothing Then
            _styleApplicator = New CallaviaFormStyleApplicator()
        Else
            _styleApplicator = applicator
        End If
    End Sub

    ''' <summary>
    ''' Disables theme styling functionality
    ''' </summary>
    Public Sub DisableThemeStyles()
        _themeStylesEnabled = False
        ' Disabling drops the applicator. Re-enabling without an argument creates a new
        ' CallaviaFormStyleApplicator.
        _styleApplicator = Nothing
    End Sub

    ''' <summary>
    ''' Applies theme styles to buttons and titles using the current applicator
    ''' This method can be overridden by derived classes for custom behavior
    ''' </summary>
    Protected Overridable Sub ApplyThemeStyles()
        If Not _themeStylesEnabled OrElse _styleApplicator Is Nothing Then
            Return
        End If

        Try
            ' Get current theme
            Dim currentTheme As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()

            ' Get buttons and titles from derived class
            Dim buttons As Dictionary(Of Button, ButtonThemeType) = GetThemeButtons()
            Dim titles As List(Of Label) = GetThemeTitles()

            ' Apply theme styles using the applicator
            For Each buttonPair As KeyValuePair(Of Button, ButtonThemeType) In buttons
                ' Buttons are styled first, then titles, and ApplyStandardFonts runs last on the
                ' whole form.
                _styleApplicator.ApplyButtonTheme(buttonPair.Key, buttonPair.Value, currentTheme)
            Next

            For Each title As Label In titles
                _styleApplicator.ApplyTitleTheme(title, currentTheme)
            Next

            ' Apply standard fonts
            _styleApplicator.ApplyStandardFonts(Me)

        Catch ex As Exception
            ' Don't break Form loading
        End Try
    End Sub

    ''' <summary>
    ''' Gets the buttons that should be styled with theme colors. 
    ''' Override this method in derived classes to specify which buttons need theme styling.
    ''' </summary>
    ''' <returns>Dictionary mapping buttons to their theme types</returns>
    Protected Overridable Function GetThemeButtons() As Dictionary(Of Button, ButtonThemeType)
        ' The default delegates to the applicator. With none set, the result is empty and nothing
        ' is styled.
        If _styleApplicator IsNot Nothing Then
            Return _styleApplicator.GetThemeButtons(Me)
        Else
            Return New Dictionary(Of Button, ButtonThemeType)()
        End If
    End Function

    ''' <summary>
    ''' Gets the title labels that should be styled with theme colors.
    ''' Override this method in derived classes to specify which titles need theme styling.
    ''' </summary>
    ''' <returns>List of title labels to style</returns>
    Protected Overridable Function GetThemeTitles() As List(Of Label)
        If _styleApplicator IsNot Nothing Then
            Return _styleApplicator.GetThemeTitles(Me)
        Else
            Return New List(Of Label)()
        End If
    End Function

    ''' <summary>
    ''' Re-applies theme styles (useful when theme changes)
    ''' </summary>
    Public Sub RefreshThemeStyles()
        If _themeStylesEnabled Then
            ' Only theme styles are re-applied. DPI scaling and the style manager are not run
            ' again.
            ApplyThemeStyles()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Devuelve información sobre el DPI actual y el factor de escala
    ''' </summary>
    Public Function GetDpiInfo() As String
        Dim systemDpi As UInteger = GetCurrentDpi()
        Dim scaleFactor As Single = systemDpi / _designDpi

        Return $"DPI: {systemDpi} (Diseño: {_designDpi}) - Escala: {scaleFactor:F2}x - Tamaño: {Me.Size}"
    End Function

    ''' <summary>
    ''' Devuelve información detallada sobre el DPI actual para diagnóstico
    ''' </summary>
    Public Function GetDpiDiagnosticInfo() As String
        Dim sb As New System.Text.StringBuilder()
        Dim systemDpi As UInteger = GetCurrentDpi()
        Dim scaleFactor As Single = systemDpi / _designDpi

        ' Calcular el tamaño esperado para el DPI actual
        Dim expectedSize As Size = CalculateExpectedSizeForCurrentDpi(_designDpi, systemDpi, _targetSize)

        ' Diferencia entre el tamaño actual del formulario y el targetSize original
        Dim targetSizeDiff As Integer = Math.Abs(Me.Size.Width - _targetSize.Width) +
                                        Math.Abs(Me.Size.Height - _targetSize.Height)

        ' Diferencia entre el tamaño actual del formulario y el tamaño esperado para este DPI
        Dim alreadyCalculatedDiff As Integer = Math.Abs(Me.Size.Width - expectedSize.Width) +
                                               Math.Abs(Me.Size.Height - expectedSize.Height)

        sb.AppendLine("=== INFORMACIÓN DPI - DIAGNÓSTICO ===")
        sb.AppendLine($"DPI Actual del Sistema: {systemDpi}")
        ' DpiScale is the value stored by the last scaling pass. It can differ from systemDpi
        ' above if the DPI changed since.
        sb.AppendLine($"Factor de Escala DPI: {DpiScale:F2}x (relativo a 96 DPI)")
        sb.AppendLine($"DPI de Diseño: {_designDpi}")
        sb.AppendLine("")
        sb.AppendLine("=== TAMAÑOS ===")
        sb.AppendLine($"Tamaño Objetivo (targetSize recibido): {_targetSize.Width}x{_targetSize.Height}")
        sb.AppendLine($"Tamaño Actual del Formulario: {Me.Size.Width}x{Me.Size.Height}")
        sb.AppendLine($"Tamaño Esperado para DPI {systemDpi}: {expectedSize.Width}x{expectedSize.Height}")
        ' This shows the smaller of the two differences, matching how ApplyDpiScaling accepts
        ' either one.
        sb.AppendLine($"Diferencia: {Math.Min(targetSizeDiff, alreadyCalculatedDiff)} píxeles")
        sb.AppendLine("")
        sb.AppendLine("=== ESCALADO ===")
        sb.AppendLine($"Factor de Escala Calculado: {scaleFactor:F4}x (currentDpi / designDpi)")

        ' El formulario se escaló si su tamaño difiere del targetSize y no coincide con el tamaño esperado
        Dim formScaled As Boolean = targetSizeDiff >= 10 AndAlso Not (alreadyCalculatedDiff < 10)
        ' Los controles se escalaron si el factor es distinto de 1 y el formulario no cambió
        Dim controlsScaled As Boolean = Math.Abs(scaleFactor - 1.0F) > 0.01F AndAlso Not formScaled
        Dim scalingApplied As Boolean = formScaled OrElse controlsScaled

        sb.AppendLine($"¿Se aplicó escalado?: {If(scalingApplied, "SÍ", "NO")}")
        If scalingApplied Then
            If formScaled Then
                sb.AppendLine("  - Formulario: SÍ (tamaño cambió)")
            End If
            If controlsScaled Then
                sb.AppendLine($"  - Controles: SÍ (escalados por {scaleFactor:F4}x)")
            End If
        End If
        sb.AppendLine($"¿targetSize ya calculado?: {If(Not formScaled, "SÍ (NO se escaló formulario)", "NO (se escaló formulario)")}")
        sb.AppendLine("")
        sb.AppendLine("=== FUENTES ===")
        sb.AppendLine($"Fuente Original del Formulario: {If(_originalFormFont IsNot Nothing, $"{_originalFormFont.FontFamily.Name}, Tamaño: {_originalFormFont.Size}", "No guardada")}")
        sb.AppendLine($"Fuente Actual del Formulario: {If(Me.Font IsNot Nothing, $"{Me.Font.FontFamily.Name}, Tamaño: {Me.Font.Size}", "No definida")}")
        sb.AppendLine($"DPI Detectado: {systemDpi} (Rango: {If(systemDpi >= 90 AndAlso systemDpi <= 100, "DPI 96 (8.25)", If(systemDpi >= 135 AndAlso systemDpi <= 150, "DPI 144 (8.25)", "Otro DPI"))})")
        sb.AppendLine("")
        sb.AppendLine("=== CONTROLES ===")
        sb.AppendLine($"Número de controles en el formulario: {Me.Controls.Count}")

        ' Obtener algunos controles de ejemplo para análisis
        Dim labelControl As Label = Nothing
        Dim textBoxControl As TextBox = Nothing

        ' Only direct children of the form are searched. Labels and TextBoxes inside panels are
        ' not sampled.
        For Each ctrl As Control In Me.Controls
            If labelControl Is Nothing AndAlso TypeOf ctrl Is Label Then
                labelControl = CType(ctrl, Label)
            End If
            If textBoxControl Is Nothing AndAlso TypeOf ctrl Is TextBox Then
                textBoxControl = CType(ctrl, TextBox)
            End If
            If labelControl IsNot Nothing AndAlso textBoxControl IsNot Nothing Then
                Exit For
            End If
        Next

        If Me.Controls.Count > 0 Then
            ' Controls(0) is first in collection order, which is not necessarily the top-left
            ' control.
            Dim firstControl As Control = Me.Controls(0)
            sb.AppendLine($"Primer control ({firstControl.Name}):")
            sb.AppendLine($"  - Ubicación: {firstControl.Location.X}, {firstControl.Location.Y}")
            sb.AppendLine($"  - Tamaño: {firstControl.Size.Width}x{firstControl.Size.Height}")
            If firstControl.Font IsNot Nothing Then
                sb.AppendLine($"  - Fuente: {firstControl.Font.Name}, Tamaño: {firstControl.Font.Size:F1}")
            End If
        End If

        ' Agregar información de alturas de Label vs TextBox
        sb.AppendLine("")
        sb.AppendLine("=== COMPARACIÓN ALTURAS LABEL vs TEXTBOX ===")

        If labelControl IsNot Nothing Then
            Dim originalLabelSize As Size = If(_originalControlSizes.ContainsKey(labelControl),
                                               _originalControlSizes(labelControl),
                                               labelControl.Size)
            sb.AppendLine($"Label ejemplo ({labelControl.Name}):")
            sb.AppendLine($"  - Altura Original: {originalLabelSize.Height} píxeles")
            sb.AppendLine($"  - Altura Actual: {labelControl.Size.Height} píxeles")
            sb.AppendLine($"  - Fuente: {If(labelControl.Font IsNot Nothing, $"{labelControl.Font.Name}, {labelControl.Font.Size:F2}pt", "No definida")}")
            sb.AppendLine($"  - AutoSize: {labelControl.AutoSize}")
        Else
            sb.AppendLine("No se encontró ningún Label en el formulario")
        End If

        If textBoxControl IsNot Nothing Then
            Dim originalTextBoxSize As Size = If(_originalControlSizes.ContainsKey(textBoxControl),
                                                  _originalControlSizes(textBoxControl),
                                                  textBoxControl.Size)
            sb.AppendLine($"TextBox ejemplo ({textBoxControl.Name}):")
            sb.AppendLine($"  - Altura Original: {originalTextBoxSize.Height} píxeles")
            sb.AppendLine($"  - Altura Actual: {textBoxControl.Size.Height} píxeles")
            sb.AppendLine($"  - Fuente: {If(textBoxControl.Font IsNot Nothing, $"{textBoxControl.Font.Name}, {textBoxControl.Font.Size:F2}pt", "No definida")}")
        Else
            sb.AppendLine("No se encontró ningún TextBox en el formulario")
        End If

        If labelControl IsNot Nothing AndAlso textBoxControl IsNot Nothing Then
            Dim labelOriginalH = If(_originalControlSizes.ContainsKey(labelControl), _originalControlSizes(labelControl).Height, labelControl.Size.Height)
            Dim textBoxOriginalH = If(_originalControlSizes.ContainsKey(textBoxControl), _originalControlSizes(textBoxControl).Height, textBoxControl.Size.Height)
            Dim labelDeveloperH = labelControl.Size.Height
            Dim textBoxDeveloperH = textBoxControl.Size.Height
            sb.AppendLine("")
            sb.AppendLine("Comparación:")
            sb.AppendLine($"  - Altura Original Label: {labelOriginalH}px, TextBox: {textBoxOriginalH}px (Diferencia: {Math.Abs(labelOriginalH - textBoxOriginalH)}px)")
            sb.AppendLine($"  - Altura Actual Label: {labelDeveloperH}px, TextBox: {textBoxDeveloperH}px (Diferencia: {Math.Abs(labelDeveloperH - textBoxDeveloperH)}px)")
            ' The warning is raised only when the two sampled controls had equal designed heights.
            If labelOriginalH = textBoxOriginalH AndAlso labelDeveloperH <> textBoxDeveloperH Then
                sb.AppendLine("  ⚠️ PROBLEMA: Alturas iguales en diseño pero diferentes después del escalado")
            End If
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Calcula el tamaño esperado para el DPI actual basado en el DPI de diseño y el tamaño objetivo
    ''' </summary>
    Private Function CalculateExpectedSizeForCurrentDpi(designDpi As UInteger, systemDpi As UInteger, designedSize As Size) As Size
        ' Si los DPIs son iguales, el tamaño esperado es el mismo que el diseñado
        If systemDpi = designDpi Then
            Return designedSize
        End If

        ' Para formularios con DPI de diseño 144 ejecutándose en 96 DPI,
        ' usar el tamaño ya ajustado si coincide exactamente con los tamaños conocidos
        ' (resultados esperados del escalado 144→96 DPI), evitando doble escalado
        If designDpi = DpiConfiguration.DPI_144 AndAlso systemDpi = DpiConfiguration.DPI_96 Then
            ' For a 144-DPI design running at 96, these three exact sizes are returned unchanged.
            ' Any other size is scaled by 96/144, e.g. 900x600 gives 600x400.
            If designedSize.Width = 733 AndAlso designedSize.Height = 679 Then
                Return designedSize
            End If
            If designedSize.Width = 1200 AndAlso designedSize.Height = 616 Then
                Return designedSize
            End If
            If designedSize.Width = 667 AndAlso designedSize.Height = 400 Then
                Return designedSize
            End If
        End If

        ' Calcular el factor de escala y aplicarlo al tamaño diseñado
        Dim scaleFactor As Single = CSng(systemDpi) / CSng(designDpi)
        ' With a Single factor and CInt rounding, 120/96 = 1.25 turns 800x600 into 1000x750.
        Return New Size(CInt(designedSize.Width * scaleFactor),
                       CInt(designedSize.Height * scaleFactor))
    End Function

    ''' <summary>
    ''' DPI actual del sistema
    ''' </summary>
    Public ReadOnly Property CurrentDpi As UInteger
        Get
            ' This is set at construction and by each ApplyDpiScaling. GetDpiInfo does not update
            ' it.
            Return _currentDpi
        End Get
    End Property

    ''' <summary>
    ''' Factor de escala para el DPI actual
    ''' </summary>
    Public ReadOnly Property DpiScale As Single
        Get
            Return _dpiScale
        End Get
    End Property
End Class
