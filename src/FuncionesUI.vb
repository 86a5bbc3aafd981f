Module FuncionesUI
    ' ============================================================================
    ' LIMPIEZA AUTOMÁTICA DE CONTROLES
    ' Descripción: Limpia cuadros de texto y grillas de datagrid rápidamente
    ' ============================================================================

    ''' <summary>
    ''' Limpia uno o varios TextBox incluidos en un arreglo o lista
    ''' </summary>
    Public Sub LimpiarTextBoxes(ParamArray controles() As TextBox)
        For Each control In controles
            control.Text = ""
        Next
    End Sub

    ''' <summary>
    ''' Limpia uno o varios DataGridView incluidos en un arreglo o lista
    ''' </summary>
    Public Sub LimpiarDataGridViews(ParamArray controles() As DataGridView)
        For Each control In controles
            control.DataSource = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Limpia todos los TextBox y DataGridView pasados como parámetros
    ''' </summary>
    Public Sub LimpiadorFormulario(Optional textBoxes() As TextBox = Nothing,
                                     Optional dataGridViews() As DataGridView = Nothing)

        If textBoxes IsNot Nothing Then
            LimpiarTextBoxes(textBoxes)
        End If

        If dataGridViews IsNot Nothing Then
            LimpiarDataGridViews(dataGridViews)
        End If

    End Sub

    ' ============================================================================
    ' FIN DE LIMPIEZA AUTOMÁTICA DE CONTROLES
    ' ============================================================================

    ' ============================================================================
    ' MANEJO DE VISIBILIDAD DE CONTROLES
    ' Descripción: Controla mostrar/ocultar botones, tooltips y otros elementos UI
    ' ============================================================================

    Public Sub VisibilidadControl(ParamArray controles() As Object)
        Try
            ' Los llamadores pasan pares {control, visibilidad}: se aplanan a control, visibilidad, ...
            controles = controles.SelectMany(Function(par) DirectCast(par, Object())).ToArray()
            ' Recorrer los pares control-visibilidad
            For i As Integer = 0 To controles.Length - 1 Step 2

                ' Verificar si el siguiente elemento existe (evitar error)
                If i + 1 < controles.Length Then
                    ' Obtener el control
                    Dim control As Control = TryCast(controles(i), Control)

                    ' Obtener el estado de visibilidad
                    Dim visibilidad As Boolean = Convert.ToBoolean(controles(i + 1))

                    ' Si el control existe, aplicar visibilidad
                    If control IsNot Nothing Then
                        ControlarVisibilidadControl(control, visibilidad)
                    End If
                End If

            Next

        Catch ex As Exception
            Console.WriteLine($"Error en VisibilidadControl: {ex.Message}")
        End Try
    End Sub

    ' Función auxiliar que controla la visibilidad de un solo control
    Private Sub ControlarVisibilidadControl(ctrl As Control, visible As Boolean)
        ctrl.Visible = visible
    End Sub

    ''' <summary>
    ''' Muestra todos los controles pasados como parámetros
    ''' </summary>
    Public Sub MostrarControles(ParamArray controles() As Control)
        For Each control As Control In controles
            control.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Oculta todos los controles pasados como parámetros
    ''' </summary>
    Public Sub OcultarControles(ParamArray controles() As Control)
        For Each control As Control In controles
            control.Visible = False
        Next
    End Sub

    ' ============================================================================
    ' FIN DE MANEJO DE VISIBILIDAD DE CONTROLES
    ' ============================================================================

End Module
