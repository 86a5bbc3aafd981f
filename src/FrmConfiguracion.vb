' Shows the program's settings and writes each change back to the Configuracion table as soon as
' the user makes it. Every write goes the same way: a handler builds an UPDATE string in the
' shared Instruccion variable, runs it with Fun_Ejecutar_Consulta and updates the matching
' in-memory global, so the rest of the program sees the new value right away. Load fills the
' controls while Temporal holds "Cargando", which keeps the radio-button handler from saving
' values that are only being displayed. Theme changes go through CallaviaStyleManager and are then
' pushed to the other open forms. Option Compare Text makes every "=" and "<>" on strings here
' case-insensitive, so "si" matches "Si".
Option Compare Text

Public Class FrmConfiguracion
    ''' <summary>
    ''' Both fields are read from row 0 of Tabla_Configuracion when the form is created, so that
    ''' table must already hold a row by then. They are per-form copies that Rdb_Cambio_Opciones
    ''' keeps in step with the database.
    ''' </summary>
    Dim Restriccion_Inventario As String = Tabla_Configuracion.Rows(0).Item("Restriccion_Inventario").ToString
    Dim Visualizar_Inventario As String = Tabla_Configuracion.Rows(0).Item("Visualizar_Inventario").ToString

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so that the designer's controls already exist when the
        ' form is scaled.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only the "Propietario" role turns on the advanced group box here; any other role leaves
        ' it in its designer state.
        If Ventana_Principal.Txt_Rol.Text = "Propietario" Then
            Gpb_Avanzados.Enabled = True
        End If
        ' Colours come from the program-wide globals as they stand when the form opens.
        Me.BackColor = Color_Fondo
        
        ' Inicializar el selector de temas Callavia
        ConfigurarColoresCallavia()


        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Avanzada.ForeColor = Color_Label
        Avanzada.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form
        Label10.BackColor = Color_Form
        Label11.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label
        Label10.ForeColor = Color_Label
        Label11.ForeColor = Color_Label

        ' Items are added in code on each load, and the Leave handlers treat any typed text that
        ' matches none of them as invalid.
        Cmb_Extension_Factura.Items.Add("1")
        Cmb_Extension_Factura.Items.Add("2")
        Cmb_Extension_Factura.Items.Add("3")

        Cmb_Cantidad_Mesas.Items.Add("3")
        Cmb_Cantidad_Mesas.Items.Add("21")
        Cmb_Cantidad_Mesas.Items.Add("31")
        Cmb_Cantidad_Mesas.Items.Add("41")
        Cmb_Cantidad_Mesas.Items.Add("51")
        
        ' Cmb_Venta has no KeyDown handler in Boton_Enter_Combo, unlike the other two combos.
        Cmb_Venta.Items.Add("Ninguna")
        Cmb_Venta.Items.Add("Mesa")
        Cmb_Venta.Items.Add("Llevar")

        ' While Temporal is "Cargando", Rdb_Cambio_Opciones exits at once, so the Checked changes
        ' made in Llenar_Info do not trigger UPDATEs that would write back the same values.
        Temporal = "Cargando"
        Llenar_Info()

        ' Restriccion is set just before Restriccion_Version runs, and that call is still inside
        ' the loading window.
        Restriccion = "Configuracion"
        Restriccion_Version()
        ' Clearing the flag after loading lets later user clicks be saved.
        Temporal = Nothing
    End Sub

    ''' <summary>
    ''' Copies the current settings from globals and fields into the controls; it writes nothing to
    ''' the database itself.
    ''' </summary>
    Private Sub Llenar_Info()
        Txt_Impresora_Factura.Text = Impresora_Factura
        Txt_Impresora_Orden.Text = Impresora_Orden
        Txt_Impresora_Orden_2.Text = Impresora_Orden_2

        Cmb_Cantidad_Mesas.Text = Cantidad_Mesas
        Cmb_Extension_Factura.Text = Extension_Factura
        Cmb_Venta.Text = Venta_Predeterminada

        ' Any value other than "Si", including an empty one, checks the "Des" button of the pair.
        ' Checking one button of a pair unchecks its partner.
        If Restriccion_Inventario = "Si" Then
            Rdb_Existente_Act.Checked = True
        Else
            Rdb_Existente_Des.Checked = True
        End If
        If Visualizar_Inventario = "Si" Then
            Rdb_Verificacion_Act.Checked = True
        Else
            Rdb_Verificacion_Des.Checked = True
        End If
        If Agrupacion_Ventas = "Si" Then
            Rdb_Agrupacion_Act.Checked = True
        Else
            Rdb_Agrupacion_Des.Checked = True
        End If
        If Arqueo_Prioritario = "Si" Then
            Rdb_Arqueo_Pri_Act.Checked = True
        Else
            Rdb_Arqueo_Pri_Des.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Tipo 1, 2 or 3 picks which printer setting the chosen printer goes to: invoice, order or
    ''' second order. If the dialog is cancelled, the text box, the global and the table are all
    ''' left as they were.
    ''' </summary>
    Private Sub Guardar_Impresora(Tipo As Integer)
        If PrintDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim Seleccionada As String = PrintDialog1.PrinterSettings.PrinterName
        Dim Columna As String = ""
        Select Case Tipo
            Case 1
                Txt_Impresora_Factura.Text = Seleccionada
                Columna = "Impresora_Factura ="
                Impresora_Factura = Seleccionada
            Case 2
                Txt_Impresora_Orden.Text = Seleccionada
                Columna = "Impresora_Orden ="
                Impresora_Orden = Seleccionada
            Case 3
                Txt_Impresora_Orden_2.Text = Seleccionada
                Columna = "Impresora_Orden_2 ="
                Impresora_Orden_2 = Seleccionada
        End Select

        ' The UPDATE has no WHERE clause, so it sets the column on every row of Configuracion.
        Instruccion = "UPDATE Configuracion SET "
        ' Single quotes in the printer name are doubled so they stay inside the SQL string
        ' literal; for example, HP 'A' becomes 'HP ''A'''.
        Instruccion &= Columna & "'" & Seleccionada.Replace("'", "''") & "' "
        Fun_Ejecutar_Consulta("Datos")
    End Sub

    Private Sub Busqueda_Click(sender As Object, e As EventArgs) Handles Busqueda.Click
        Guardar_Impresora(1)
    End Sub

    Private Sub Busqueda2_Click(sender As Object, e As EventArgs) Handles Busqueda2.Click
        Guardar_Impresora(2)
    End Sub

    Private Sub Busqueda3_Click(sender As Object, e As EventArgs) Handles Busqueda3.Click
        Guardar_Impresora(3)
    End Sub

    ''' <summary>
    ''' One handler serves all eight buttons. Clicking one button of a pair raises CheckedChanged on
    ''' both, once for the button turning off and once for the button turning on.
    ''' </summary>
    Private Sub Rdb_Cambio_Opciones(sender As Object, e As EventArgs) Handles Rdb_Existente_Des.CheckedChanged, Rdb_Existente_Act.CheckedChanged, Rdb_Verificacion_Act.CheckedChanged, Rdb_Verificacion_Des.CheckedChanged, Rdb_Agrupacion_Des.CheckedChanged, Rdb_Agrupacion_Act.CheckedChanged, Rdb_Arqueo_Pri_Des.CheckedChanged, Rdb_Arqueo_Pri_Act.CheckedChanged
        If Temporal = "Cargando" Then
            Exit Sub
        End If
        ' sender is read late-bound here; its Name is what the Select Case below uses to decide
        ' which column and value to write.
        Dim Nombre As String = sender.name
        Dim Rdb As RadioButton = sender
        ' Passing the date through ToShortDateString and back through CDate drops the time of day,
        ' leaving today at midnight for the equality test on Fecha below.
        Dim Fecha = CDate(DateTime.Now.ToShortDateString)
        ' Only the newly checked button of a pair saves, so each click writes exactly once.
        If Rdb.Checked = True Then
            Instruccion = "UPDATE Configuracion SET "
            Select Case Nombre

                Case "Rdb_Existente_Act"
                    Instruccion &= "Restriccion_Inventario ='Si' "
                    Restriccion_Inventario = "Si"

                Case "Rdb_Existente_Des"
                    Instruccion &= "Restriccion_Inventario ='No' "
                    Restriccion_Inventario = "No"

                Case "Rdb_Verificacion_Act"
                    Instruccion &= "Visualizar_Inventario ='Si' "
                    Visualizar_Inventario = "Si"

                Case "Rdb_Verificacion_Des"
                    Instruccion &= "Visualizar_Inventario ='No' "
                    Visualizar_Inventario = "No"
                    ' Turning inventory verification off also marks the inventory as done.
                    Inventario_Realizado = "Si"

                Case "Rdb_Agrupacion_Act"
                    Instruccion &= "Agrupacion_Ventas ='Si' "
                    Agrupacion_Ventas = "Si"

                Case "Rdb_Agrupacion_Des"
                    Instruccion &= "Agrupacion_Ventas ='No' "
                    Agrupacion_Ventas = "No"

                Case "Rdb_Arqueo_Pri_Act"
                    Instruccion &= "Arqueo_Prioritario='Si' "
                    Arqueo_Prioritario = "Si"
                    ' Turning priority cash count on also marks the count as done.
                    Arqueo_Realizado = "Si"

                Case "Rdb_Arqueo_Pri_Des"
                    Instruccion &= "Arqueo_Prioritario ='No' "
                    Arqueo_Prioritario = "No"
            End Select
            Fun_Ejecutar_Consulta("Datos")
            ' The check below reads Tabla_Configuracion, so it has to run after
            ' Carga_Configuracion.
            Carga_Configuracion()

            ' With verification on, the flag is worked out again from today's records instead of
            ' being kept from before.
            If Tabla_Configuracion.Rows(0).Item("Visualizar_Inventario").ToString = "Si" Then
                Instruccion = "SELECT Count(Tipo) FROM Verificacion_Inventario "
                Instruccion &= " WHERE  Fecha = @FechaInicio AND Tipo = 'Confirmacion' "
                Instruccion &= " GROUP BY Tipo "
                ' Count with GROUP BY returns no rows when nothing matches and one row otherwise,
                ' so Rows.Count > 0 means at least one 'Confirmacion' record has today's date.
                If Fun_Consulta_Fecha("Registros", Fecha).Rows.Count > 0 Then
                    Inventario_Realizado = "Si"
                Else
                    Inventario_Realizado = "No"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Typed text that matches no list item (SelectedIndex -1 with non-empty text) is rejected: the
    ''' box is cleared and focus goes back to it. Empty text passes through.
    ''' </summary>
    Private Sub Cmb_Cantidad_Mesas_Leave(sender As Object, e As EventArgs) Handles Cmb_Cantidad_Mesas.Leave
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Selecione una opción valida", MsgBoxStyle.Information, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
            Exit Sub
        End If

        ' AndAlso means CInt never sees empty text. The value is saved only when it differs; for
        ' example, going from 21 to 31 saves 31, while choosing 21 again does nothing.
        If Cmb_Cantidad_Mesas.Text <> "" AndAlso Cantidad_Mesas <> CInt(Cmb_Cantidad_Mesas.Text) Then
            Cantidad_Mesas = CInt(Cmb_Cantidad_Mesas.Text)
            Instruccion = "UPDATE Configuracion SET "
            Instruccion &= "Cantidad_Mesas ='" & Cantidad_Mesas & "' "
            Fun_Ejecutar_Consulta("Datos")
            MsgBox("Este cambio se vera reflejado cuando vuelva a abrir el software", MsgBoxStyle.Information, Nombre_Empresa)
            ' The form closes after saving because the new table count only takes effect on the
            ' next start, as the message says.
            Me.Close()
            Me.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Same validation as for the table count, but a non-empty value is written every time focus
    ''' leaves, even when it has not changed.
    ''' </summary>
    Private Sub Cmb_Venta_Predeterminada_Leave(sender As Object, e As EventArgs) Handles Cmb_Venta.Leave
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Selecione una opción valida", MsgBoxStyle.Information, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
            Exit Sub
        End If
        If sender.Text <> "" Then
            Venta_Predeterminada = Cmb_Venta.Text

            Instruccion = "UPDATE Configuracion SET "
            Instruccion &= "Venta_Predeterminada ='" & Venta_Predeterminada & "' "
            Fun_Ejecutar_Consulta("Datos")

        End If
    End Sub

    ''' <summary>
    ''' Opens the advanced settings modally, so this form waits until that dialog closes.
    ''' </summary>
    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Avanzada.Click
        FrmConfiguracion_Avanzada.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same pattern as Cmb_Cantidad_Mesas_Leave, but the form stays open after saving.
    ''' </summary>
    Private Sub Cmb_Extension_Factura_Leave(sender As Object, e As EventArgs) Handles Cmb_Extension_Factura.Leave
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Selecione una opción valida", MsgBoxStyle.Information, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
            Exit Sub
        End If
        ' AndAlso keeps CInt from seeing empty text; the value is saved only if it differs from
        ' the current Extension_Factura.
        If Cmb_Extension_Factura.Text <> "" AndAlso Extension_Factura <> CInt(Cmb_Extension_Factura.Text) Then
            Extension_Factura = CInt(Cmb_Extension_Factura.Text)
            Instruccion = "UPDATE Configuracion SET "
            Instruccion &= "Extension_Factura ='" & Extension_Factura & "' "
            Fun_Ejecutar_Consulta("Datos")
        End If
    End Sub

    ''' <summary>
    ''' Dispose right after Close releases the form's controls.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs)
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs)
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    ''' <summary>
    ''' Enter-key handling for these two combos is passed to the shared Fun_Cmb_Enter.
    ''' </summary>
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Cantidad_Mesas.KeyDown, Cmb_Extension_Factura.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    
    '========================================
    ' SISTEMA DE CONFIGURACION DE COLORES CALLAVIA
    '========================================
    
    Private Sub ConfigurarColoresCallavia()
        ' Poblar el ComboBox con todos los temas disponibles
        Cmb_Tema_Callavia.Items.Clear()
        ' The item at index i must be the CallaviaTema whose value is i. The current theme is shown
        ' with CInt(temaActual), and a selection is turned back into a theme by casting
        ' SelectedIndex, so reordering this list or the enum breaks both directions. Clear first
        ' drops the two items added in the designer.
        Cmb_Tema_Callavia.Items.AddRange(New Object() {
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Azul),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Oscuro),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Claro),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Verde),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Rojo),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Amarillo),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Naranja),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Morado),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Turquesa),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Rosa),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Negro),
            CallaviaStyleManager.Instance.ObtenerNombreTema(TypeDefinitions.CallaviaTema.Personalizado)
        })

        ' Cargar tema actual desde CallaviaStyleManager
        Try
            ' Falls back in steps: the manager's current theme first, then the index saved in
            ' My.Settings, then index 0.
            Dim temaActual As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Cmb_Tema_Callavia.SelectedIndex = CInt(temaActual)
        Catch
            ' Fallback a MySettings o valor por defecto
            Try
                Dim temaIndex As Integer = My.Settings.TemaCallaviaActual
                ' The list holds 12 themes, so 0 to 11 are used as they are; a stored -1 or 12
                ' falls back to 0.
                If temaIndex >= 0 AndAlso temaIndex < Cmb_Tema_Callavia.Items.Count Then
                    Cmb_Tema_Callavia.SelectedIndex = temaIndex
                Else
                    Cmb_Tema_Callavia.SelectedIndex = 0
                End If
            Catch
                Cmb_Tema_Callavia.SelectedIndex = 0
            End Try
        End Try

        ' Aplicar colores al GroupBox
        Gpb_Colores.BackColor = Color_Form
        ' Uses the same Color_Form and Color_Label globals as the rest of the form.
        Gpb_Colores.ForeColor = Color_Label

        ' Aplicar colores de texto
        Label_Tema.ForeColor = Color_Label
        Lbl_Modos.ForeColor = Color_Label
        Lbl_Colores.ForeColor = Color_Label

        ' Configurar paneles de preview con colores actuales
        ActualizarPreviewColores()
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only when the user picks an item, not when code sets
    ''' SelectedIndex, so ConfigurarColoresCallavia can show the current theme without applying it
    ''' again.
    ''' </summary>
    Private Sub Cmb_Tema_Callavia_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles Cmb_Tema_Callavia.SelectionChangeCommitted
        Try
            ' Obtener el tema seleccionado del ComboBox
            Dim temaSeleccionado As TypeDefinitions.CallaviaTema = CType(Cmb_Tema_Callavia.SelectedIndex, TypeDefinitions.CallaviaTema)

            ' Aplicar el tema usando CallaviaStyleManager
            CallaviaStyleManager.Instance.AplicarTema(temaSeleccionado)
            ' Los colores de los formularios legado siguen al tema, como en Carga_Incial
            If temaSeleccionado <> TypeDefinitions.CallaviaTema.Personalizado Then
                ' For every theme except Personalizado, the program-wide colour globals are
                ' rebuilt from the theme's button colour; with Personalizado they keep their
                ' existing values.
                Color_Form = CallaviaStyleManager.Instance.ObtenerColor(temaSeleccionado, TypeDefinitions.CallaviaElementType.Boton)
                ' The darker shade is 75% of each channel, rounded by CInt; for example, (200,
                ' 100, 40) becomes (150, 75, 30).
                Color_Form_Oscuro = Color.FromArgb(CInt(Color_Form.R * 0.75), CInt(Color_Form.G * 0.75), CInt(Color_Form.B * 0.75))
                Color_Fondo = Color.White
                Color_Label = CallaviaStyleManager.ObtenerColorTextoContraste(Color_Form)
                ' The main window's Confirmado control is recoloured here directly, apart from the
                ' form-wide refresh loop below.
                Ventana_Principal.Confirmado.BackColor = Color_Form
                Ventana_Principal.Confirmado.ForeColor = Color_Label
            End If

            ' Refrescar todos los formularios abiertos para aplicar el nuevo tema
            For Each form As Form In Application.OpenForms
                ' Only DpiFormBaseOptimized and FrmLoginNew forms are refreshed; open forms of any
                ' other type keep their old colours.
                If TypeOf form Is DpiFormBaseOptimized Then
                    DirectCast(form, DpiFormBaseOptimized).RefreshThemeStyles()
                ElseIf TypeOf form Is FrmLoginNew Then
                    DirectCast(form, FrmLoginNew).AplicarColoresTema()
                End If
            Next

        Catch ex As Exception
        End Try

        ' Actualizar los paneles de preview
        ActualizarPreviewColores()

        ' Configurar colores
        GuardarConfiguracionColores()
    End Sub

    ''' <summary>
    ''' Each preview panel takes its colour from the manager for a fixed theme. Claro uses the Boton
    ''' element, Oscuro uses Panel, and the rest use Titulo.
    ''' </summary>
    Private Sub ActualizarPreviewColores()
        ' -------- Generar previews desde el gestor Callavia --------
        Panel_Preview_Claro.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Claro, TypeDefinitions.CallaviaElementType.Boton)
        Panel_Preview_Oscuro.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Oscuro, TypeDefinitions.CallaviaElementType.Panel)

        Panel_Preview_Azul.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Azul, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Verde.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Verde, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Rojo.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Rojo, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Amarillo.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Amarillo, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Naranja.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Naranja, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Morado.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Morado, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Turquesa.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Turquesa, TypeDefinitions.CallaviaElementType.Titulo)
        Panel_Preview_Rosa.BackColor = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Rosa, TypeDefinitions.CallaviaElementType.Titulo)


        ' -------- Marcar seleccionados: borde 3D para el activo, delgado para el resto --------
        Dim activo As TypeDefinitions.CallaviaTema = CallaviaStyleManager.Instance.ObtenerTemaActual()

        ' Every border is reset first so that only the active theme's panel ends up with Fixed3D.
        Panel_Preview_Claro.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Oscuro.BorderStyle = BorderStyle.FixedSingle

        Panel_Preview_Azul.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Verde.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Rojo.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Amarillo.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Naranja.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Morado.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Turquesa.BorderStyle = BorderStyle.FixedSingle
        Panel_Preview_Rosa.BorderStyle = BorderStyle.FixedSingle

        Select Case activo
            Case TypeDefinitions.CallaviaTema.Claro : Panel_Preview_Claro.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Oscuro : Panel_Preview_Oscuro.BorderStyle = BorderStyle.Fixed3D

            Case TypeDefinitions.CallaviaTema.Azul : Panel_Preview_Azul.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Verde : Panel_Preview_Verde.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Rojo : Panel_Preview_Rojo.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Amarillo : Panel_Preview_Amarillo.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Naranja : Panel_Preview_Naranja.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Morado : Panel_Preview_Morado.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Turquesa : Panel_Preview_Turquesa.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Rosa : Panel_Preview_Rosa.BorderStyle = BorderStyle.Fixed3D

            ' Negro, Personalizado and any other value have no panel of their own, so the Azul
            ' panel is the one marked.
            Case TypeDefinitions.CallaviaTema.Negro : Panel_Preview_Azul.BorderStyle = BorderStyle.Fixed3D
            Case TypeDefinitions.CallaviaTema.Personalizado : Panel_Preview_Azul.BorderStyle = BorderStyle.Fixed3D
            Case Else : Panel_Preview_Azul.BorderStyle = BorderStyle.Fixed3D
        End Select
    End Sub


    ''' <summary>
    ''' Runs after every committed theme change, even when applying the theme failed, because errors
    ''' in the handler above are swallowed.
    ''' </summary>
    Private Sub GuardarConfiguracionColores()
        Try
            ' The message shows the theme name as displayed in the combo.
            MessageBox.Show($"Tema Callavia cambiado a: {Cmb_Tema_Callavia.Text}", "Configuración Guardada",
                           MessageBoxButtons.OK, MessageBoxIcon.Information)


            ' Notificar a otros formularios abiertos sobre el cambio
            AplicarEstilosAFormulariosAbiertos()

        Catch ex As Exception
            ' Only errors from showing the first message reach here, because
            ' AplicarEstilosAFormulariosAbiertos catches its own errors.
            MessageBox.Show($"Error al guardar configuración: {ex.Message}", "Error",
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same refresh loop over the open forms a second time, after the confirmation message
    ''' has been dismissed.
    ''' </summary>
    Private Sub AplicarEstilosAFormulariosAbiertos()
        Try
            ' Aplicar los colores a todos los formularios abiertos
            Dim formulariosActualizados As Integer = 0

            ' Same dispatch as in Cmb_Tema_Callavia_SelectionChangeCommitted. Errors are swallowed, so
            ' one failing form stops the rest of the loop silently.
            For Each form As Form In Application.OpenForms
                If TypeOf form Is DpiFormBaseOptimized Then
                    ' Actualizar formularios optimizados que implementen métodos de actualización
                    DirectCast(form, DpiFormBaseOptimized).RefreshThemeStyles()
                    formulariosActualizados += 1
                ElseIf TypeOf form Is FrmLoginNew Then
                    DirectCast(form, FrmLoginNew).AplicarColoresTema()
                    formulariosActualizados += 1
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub


End Class
