' A settings dialog that loads the program mode, the colour theme and a web-features flag into two
' combo boxes and a check box, then writes the chosen values back when the user saves. Loading
' runs from the Load event. Saving stores each value, updates the shared Modo_Programa variable,
' and stores and applies the theme. It then asks every open form of two known types to repaint.
' Because Option Compare Text is in force, the string equality checks with = ignore letter case.
Option Compare Text

Public Class FrmConfiguracion_Desarrollo

    Public Sub New()
        InitializeComponent()
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, New Size(580, 360), True)
    End Sub

    Private Sub FrmConfiguracion_Desarrollo_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Mostrar/ocultar botón Productos V1.5 según el modo
        BtnProductosV15.Visible = (API_MODE = "Development")

        ' Cargar configuración actual
        LoadConfiguration()
    End Sub

    Private Sub LoadConfiguration()
        Try
            ' Cargar Modo del Programa
            Dim modoPrograma As String = ConfigurationService.Instance.GetConfigValue("Modo_Programa", "Restaurante")
            ' The shared Modo_Programa is set from storage as soon as the dialog opens, even
            ' before saving. A stored value that is not in the list still reaches Modo_Programa,
            ' while the combo box falls back to its first item.
            Modo_Programa = modoPrograma
            ' Items.Contains uses object equality, not Option Compare Text. So a stored value that
            ' differs only in case does not match, and index 0 is selected instead.
            If CmbModoPrograma.Items.Contains(modoPrograma) Then
                CmbModoPrograma.SelectedItem = modoPrograma
            Else
                CmbModoPrograma.SelectedIndex = 0
            End If

            ' Cargar tema actual
            Dim temaActual As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim nombreTema As String = CallaviaStyleManager.Instance.ObtenerNombreTema(temaActual)
            If CmbTema.Items.Contains(nombreTema) Then
                CmbTema.SelectedItem = nombreTema
            Else
                CmbTema.SelectedIndex = 0
            End If

            ' Cargar configuración de funciones web
            Dim funcionesWebHabilitadas = ConfigurationService.Instance.GetConfigValue("FuncionesWebHabilitadas", "True")
            ' Any stored value other than "true", in any case, leaves the box unchecked.
            ChkFuncionesWeb.Checked = (funcionesWebHabilitadas.ToLower() = "true")

        Catch ex As Exception
            ' Loading stops at the step that threw. Controls set before that step keep their
            ' loaded values, and the rest keep their designer defaults.
            MessageBox.Show("Error al cargar la configuración. Se usarán valores por defecto.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub BtnAgregarModo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAgregarModo.Click
        MessageBox.Show("La gestión de modos adicionales estará disponible próximamente.", "Próximamente", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub BtnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnGuardar.Click
        Try
            ' Guardar Modo del Programa
            Dim modoSeleccionado As String = If(CmbModoPrograma.SelectedItem IsNot Nothing, CmbModoPrograma.SelectedItem.ToString(), "Restaurante")
            Modo_Programa = modoSeleccionado
            ConfigurationService.Instance.SetConfigValue("Modo_Programa", modoSeleccionado, "String",
                "Modo del programa: Restaurante, Almacén, Droguería, Tienda, Discoteca, Empresa, Joyería")

            ' Guardar tema usando el CallaviaStyleManager
            Dim temaSeleccionado As String = If(CmbTema.SelectedItem IsNot Nothing, CmbTema.SelectedItem.ToString(), "Azul")

            ' Convertir el nombre del tema a enum
            Dim temaElegido As TypeDefinitions.CallaviaTema = TypeDefinitions.CallaviaTema.Azul
            ' The display name is mapped back to the enum by asking the style manager for each
            ' value's name. The first match wins, and if no name matches, Azul remains.
            For Each tema In [Enum].GetValues(GetType(TypeDefinitions.CallaviaTema))
                If CallaviaStyleManager.Instance.ObtenerNombreTema(CType(tema, TypeDefinitions.CallaviaTema)) = temaSeleccionado Then
                    temaElegido = CType(tema, TypeDefinitions.CallaviaTema)
                    Exit For
                End If
            Next

            ' Guardar y aplicar el tema
            CallaviaStyleManager.Instance.SaveThemeToDatabase(temaElegido)
            ' The theme is stored before it is applied. If applying throws, the mode, the theme
            ' and any earlier settings are already saved, but the dialog stays open.
            CallaviaStyleManager.Instance.AplicarTema(temaElegido)

            ' Guardar configuración de funciones web
            ConfigurationService.Instance.SetConfigValue("FuncionesWebHabilitadas",
                If(ChkFuncionesWeb.Checked, "True", "False"), "Boolean",
                "Indica si el tenant tiene funciones web habilitadas")

            ' Notificar a todos los formularios abiertos que se actualicen
            For Each frm As Form In Application.OpenForms
                ' Only these two form types are refreshed. Other open forms are not touched here.
                If TypeOf frm Is DpiFormBaseOptimized Then
                    CType(frm, DpiFormBaseOptimized).RefreshThemeStyles()
                ElseIf TypeOf frm Is FrmLoginNew Then
                    CType(frm, FrmLoginNew).AplicarColoresTema()
                End If
            Next

            MessageBox.Show("Configuración guardada y aplicada correctamente." & vbCrLf & vbCrLf &
                           "Modo: " & modoSeleccionado & vbCrLf &
                           "Tema: " & temaSeleccionado, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Setting OK lets a ShowDialog caller detect a successful save. Close is still needed
            ' when the dialog was shown modelessly.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            ' On any failure the dialog stays open, and values written before the failing step
            ' remain stored.
            MessageBox.Show($"Error al guardar la configuración: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtnCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BtnProductosV15_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnProductosV15.Click
        Try
            ' Abrir el formulario de Productos V1.5
            Dim frmProductos As New FrmProductosV15()
            ' Shown modelessly without an owner, so the products form stays open after this dialog
            ' closes.
            frmProductos.Show()

        Catch ex As Exception
            ' Mostrar mensaje de error
            MessageBox.Show("Error abriendo Productos V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
