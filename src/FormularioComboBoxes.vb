Public Module FormularioComboBoxes
    ''' <summary>
    ''' Configura un ComboBox con los valores de una matriz de cadenas
    ''' </summary>
    ''' <param name="combo">ComboBox a configurar</param>
    ''' <param name="items">Elementos a cargar en la lista del ComboBox</param>
    ''' <param name="textoPredeterminado">Texto a mostrar en el combo al iniciar</param>
    ''' <remarks>Sustituye el uso de la función "ConfigurarComboBox" de la librería CallaviaCM_Forms.dll</remarks>
    Public Sub ConfigurarComboBox(ByVal combo As ComboBox, ByVal items As String(), ByVal textoPredeterminado As String)
        combo.Items.Clear()

        For Each item As String In items
            combo.Items.Add(item)
        Next

        combo.Text = textoPredeterminado
    End Sub
    ''' <summary>
    ''' Carga un ComboBox con valores de una tabla de la base de datos y permite establecer el texto inicial
    ''' </summary>
    ''' <param name="combo">ComboBox a configurar</param>
    ''' <param name="consulta">Consulta SQL para obtener los elementos</param>
    ''' <param name="baseDatos">Tabla de la base de datos a consultar</param>
    ''' <param name="columna">Columna de la tabla que contiene los valores</param>
    ''' <param name="textoPredeterminado">Texto a mostrar en el combo al iniciar</param>
    ''' <remarks>Sustituye el uso de la función "ConfigurarComboBox" y la carga manual desde BD que se hacía con "Fun_Cargar_Combo_Box"</remarks>
    Public Sub ConfigurarComboBoxDesdeBD(ByVal combo As ComboBox, ByVal consulta As String, ByVal baseDatos As String, ByVal columna As String, ByVal textoPredeterminado As String)
        Variables_Generales.Instruccion = consulta
        Funciones.Fun_Cargar_Combo_Box(combo, baseDatos, columna)

        If Not String.IsNullOrEmpty(textoPredeterminado) Then
            combo.Text = textoPredeterminado
        End If
    End Sub
End Module
