Option Compare Text

<Obsolete("Este módulo está obsoleto. Usar CallaviaStyleManager en su lugar. Se mantiene solo para compatibilidad.")>
Public Module FormularioColores
    ''' <summary>
    ''' [OBSOLETO] Configura todos los colores del formulario y sus controles
    ''' Use CallaviaStyleManager.ApplyFormStyles() en su lugar
    ''' </summary>
    Public Sub ConfigurarColoresFormulario(ByVal formulario As Form)
        formulario.BackColor = Color_Fondo
        ConfigurarColoresControles(formulario)
    End Sub
    ''' <summary>
    ''' [OBSOLETO] Recorre recursivamente los controles de un formulario
    ''' </summary>
    Private Sub ConfigurarColoresControles(ByVal control As Control)
        For Each ctrl As Control In control.Controls
            If TypeOf ctrl Is Button Then
                ConfigurarColoresBoton(CType(ctrl, Button))
            ElseIf TypeOf ctrl Is Label Then
                ConfigurarColoresLabel(CType(ctrl, Label))
            ElseIf ctrl.HasChildren Then
                ConfigurarColoresControles(ctrl)
            End If
        Next
    End Sub
    ''' <summary>
    ''' [OBSOLETO] Configura los colores de un botón específico
    ''' Use CallaviaStyleManager.ApplyButtonStyle() en su lugar
    ''' </summary>
    Public Sub ConfigurarColoresBoton(ByVal boton As Button)
        boton.ForeColor = Color_Label
        boton.BackColor = Color_Form
    End Sub
    ''' <summary>
    ''' [OBSOLETO] Configura dos botones del formulario para que usen los colores predeterminados
    ''' Use CallaviaStyleManager.ApplySpecificButtonStyles() en su lugar
    ''' </summary>
    ''' <param name="formulario">El formulario que contiene los botones</param>
    ''' <param name="botones">Botones a configurar (pueden ser objetos Button o nombres de control como Strings)</param>
    ''' <remarks>Sustituye el uso de la función "ConfigurarColoresBoton" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarColoresBoton(ByVal formulario As Form, ByVal ParamArray botones() As Object)
        For Each btn As Object In botones
            If btn Is Nothing Then Continue For

            Dim boton As Button = Nothing
            If TypeOf btn Is Button Then
                boton = DirectCast(btn, Button)
            ElseIf TypeOf btn Is String Then
                Dim ctrl As Control = BuscarControlPorNombre(formulario, CType(btn, String))
                If ctrl IsNot Nothing AndAlso TypeOf ctrl Is Button Then
                    boton = DirectCast(ctrl, Button)
                End If
            End If

            If boton IsNot Nothing Then
                boton.ForeColor = Color_Label
                boton.BackColor = Color_Form
            End If
        Next
    End Sub
    ''' <summary>
    ''' [OBSOLETO] Configura los botones de navegación del producto (anterior/siguiente) con 
    ''' el color de fondo alternativo para diferenciarlos de los demás botones
    ''' Use CallaviaStyleManager.ApplySpecificButtonStyles() en su lugar
    ''' </summary>
    ''' <param name="formulario">El formulario que contiene los botones</param>
    ''' <param name="botones">Botones a configurar con color oscuro (pueden ser objetos Button o nombres de control como Strings)</param>
    ''' <remarks>Sustituye el uso de la función "ConfigurarColoresBoton_Oscuro" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarColoresBotonOscuro(ByVal formulario As Form, ByVal ParamArray botones() As Object)
        For Each btn As Object In botones
            If btn Is Nothing Then Continue For

            Dim boton As Button = Nothing
            If TypeOf btn Is Button Then
                boton = DirectCast(btn, Button)
            ElseIf TypeOf btn Is String Then
                Dim ctrl As Control = BuscarControlPorNombre(formulario, CType(btn, String))
                If ctrl IsNot Nothing AndAlso TypeOf ctrl Is Button Then
                    boton = DirectCast(ctrl, Button)
                End If
            End If

            If boton IsNot Nothing Then
                boton.ForeColor = Color_Label
                boton.BackColor = Color_Form_Oscuro
            End If
        Next
    End Sub
    ''' <summary>
    ''' [OBSOLETO] Configura los colores de una etiqueta específica
    ''' Use CallaviaStyleManager.ApplyLabelStyle() en su lugar
    ''' </summary>
    Public Sub ConfigurarColoresLabel(ByVal label As Label)
        label.BackColor = Color_Form
        label.ForeColor = Color_Label
    End Sub
    ''' <summary>
    ''' [OBSOLETO] Busca un control por su nombre en todo el formulario
    ''' </summary>
    Private Function BuscarControlPorNombre(ByVal control As Control, ByVal nombre As String) As Control
        For Each ctrl As Control In control.Controls
            If ctrl.Name = nombre Then
                Return ctrl
            End If

            If ctrl.HasChildren Then
                Dim result As Control = BuscarControlPorNombre(ctrl, nombre)
                If result IsNot Nothing Then
                    Return result
                End If
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' [OBSOLETO] Busca varios controles por sus nombres
    ''' </summary>
    Public Function BuscarControlesPorNombre(ByVal control As Control, ByVal nombres() As String) As Control()
        Dim resultado As New System.Collections.Generic.List(Of Control)
        For Each nombre As String In nombres
            Dim control_encontrado As Control = BuscarControlPorNombre(control, nombre)
            If control_encontrado IsNot Nothing Then
                resultado.Add(control_encontrado)
            End If
        Next
        Return resultado.ToArray()
    End Function
End Module
