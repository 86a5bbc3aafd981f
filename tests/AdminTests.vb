' Administracion del legado: usuarios, configuracion, progreso, ayuda y actualizacion, ventanas, V1.5 y pantallas sin menu.
Public Class AdminTests

    Implements IDisposable

    ''' <summary>
    ''' A new instance is built for each test, so this field captures the theme colours as they are
    ''' before the test runs. Dispose writes them back, so a theme change made in one test does not
    ''' recolour forms in later tests.
    ''' </summary>
    Private ReadOnly _colores As Color() = {Color_Fondo, Color_Form, Color_Form_Oscuro, Color_Label}
    ''' <summary>
    ''' Snapshot of the session globals. Dispose casts them back by position, so index 0 must stay
    ''' the permissions DataTable, 1 the user name and 2 the internet flag.
    ''' </summary>
    Private ReadOnly _sesion As Object() = {Usuario_Permisos, Usuario, HayConexionInternet}

    ''' <summary>
    ''' Each test calls this first. The environment must be prepared before the configuration is
    ''' loaded from it, and the login step runs last.
    ''' </summary>
    Private Sub Preparar()
        Entorno.Preparar()
        Carga_Configuracion()
        ' Any exception from the login step is swallowed. A test that needs a particular user or
        ' permission logs in again itself, as several tests below do.
        Try : Permisos_Usuario() : Catch : End Try
    End Sub

    ''' <summary>
    ''' Runs after each test. It clears the environment and puts back every global the tests change:
    ''' session, colours and the theme stored in the style manager singleton.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
        Usuario_Permisos = CType(_sesion(0), DataTable) : Usuario = CStr(_sesion(1)) : HayConexionInternet = CBool(_sesion(2))
        Color_Fondo = _colores(0) : Color_Form = _colores(1) : Color_Form_Oscuro = _colores(2) : Color_Label = _colores(3)
        ' The theme is held in a private field of the shared CallaviaStyleManager instance, so it
        ' outlives the test and is reset by reflection. If that field is renamed, GetField returns
        ' Nothing and this line throws.
        GetType(CallaviaStyleManager).GetField("_currentTheme", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(CallaviaStyleManager.Instance, TypeDefinitions.CallaviaTema.Azul)
    End Sub

    ' Inicia sesion con el boton Login de la barra de la ventana principal (FrmLoginNew) y la devuelve.
    Private Shared Function EntrarDesdeLaBarra(nombre As String, clave As String) As Ventana_Principal
        ' The callback registered under this key runs when the login form is shown. It fills in
        ' name and password and clicks Confirmar, so the login started by the bar button finishes
        ' without user input.
        Entorno.AlMostrar("FrmLogin_Legacy") = Sub(f)
                                                   Dim login = DirectCast(f, FrmLoginNew)
                                                   login.Cmb_Usuario.Text = nombre
                                                   login.Txt_Contraseña.Text = clave
                                                   login.Confirmar.PerformClick()
                                               End Sub
        ' This is the My.Forms default instance, the same main window that the other tests and the
        ' login code act on.
        Dim principal = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        principal.Login.PerformClick()
        Return principal
    End Function

    ''' <summary>
    ''' First throws when no card has that name. A test therefore fails here if the user list was
    ''' not rebuilt after a save, rename or delete.
    ''' </summary>
    Private Shared Function Tarjeta(frm As FrmUsuarios, nombre As String) As UserCard
        Return frm.flpUsersList.Controls.OfType(Of UserCard).First(Function(c) c.UserName = nombre)
    End Function

    ' Un usuario creado en FrmUsuarios y luego con dos permisos marcados (sus datos y permisos a la vista,
    ' guardados con su nombre completo) inicia sesion y solo tiene esos; la clave se guarda con hash, un cambio
    ' de clave con la confirmacion distinta se rechaza y el bueno vale para entrar; editar luego su nombre lo
    ' guarda sin perder la clave nueva; desactivarlo lo saca de la lista.
    <Fact>
    Public Sub Usuarios_crea_usuario_con_dos_permisos_que_inicia_sesion_solo_con_ellos()
        Preparar()
        ' Every confirmation prompt in this test is answered Yes; the delete at the end depends on
        ' that answer.
        Entorno.RespuestaDialogos = DialogResult.Yes
        Dim frm As New FrmUsuarios()
        frm.Show()
        ' Waits for the status label to show view mode before pressing New, which shows the form
        ' has finished loading.
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo visualización"))
        frm.btnNewUser.PerformClick()
        frm.txtUsername.Text = "Lucia"
        frm.txtPassword.Text = "clave123"
        frm.txtPasswordConfirm.Text = "clave123"
        frm.cmbRole.SelectedItem = "Empleado"
        frm.btnSave.PerformClick()
        ' The save is checked only after its success message appears. On failure, the assertion
        ' message lists every dialog shown.
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))
        Dim guardada = CStr(Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Lucia'"))
        ' Two checks together prove the password was hashed: the stored text differs from the
        ' plain password, and PasswordHasher still verifies it.
        Assert.True(guardada <> "clave123" AndAlso PasswordHasher.VerifyPassword("clave123", guardada), String.Join(vbLf, Entorno.Dialogos))
        ' A newly created user starts with no permissions, so this column is still "No" until the
        ' second save.
        Assert.Equal("No", Valor("Datos", "SELECT Modificar_Asignaciones FROM Usuarios WHERE Nombre = 'Lucia'"))

        ' A double click on the card panel enters edit mode. A single click, used further down,
        ' only shows the user.
        Disparar(Tarjeta(frm, "Lucia").pnlUserCard, "DoubleClick")
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo edición"))
        ' Controles(frm) must contain the text box, so the field is really placed in the form's
        ' control tree and not only declared.
        Assert.True(Controles(frm).Contains(frm.txtUsername) AndAlso frm.txtUsername.Visible AndAlso frm.txtUsername.Text = "Lucia")
        ' Tras el escalado de DpiFormBaseOptimized cada etiqueta cabe en su texto (Mono no dibuja la linea que
        ' no cabe) y ningun boton tapa el texto de otro.
        Assert.All({frm.lblUsername, frm.lblRole, frm.lblEstado, frm.lblTitle}, Sub(l) Assert.True(l.Height >= l.Font.Height AndAlso l.Width >= l.PreferredSize.Width, l.Name & " " & l.Size.ToString()))
        ' A right edge at or left of the next button's left edge means the two buttons in each
        ' pair do not overlap horizontally.
        Assert.True(frm.btnDelete.Right <= frm.btnRefresh.Left AndAlso frm.btnSave.Right <= frm.btnCancel.Left)
        frm.tcUserDetails.SelectedTab = frm.tpPermissions
        Assert.True(Controles(frm).Contains(frm.dgvPermissions) AndAlso frm.dgvPermissions.Visible)
        For Each fila As DataGridViewRow In frm.dgvPermissions.Rows
            ' Permission rows are matched by the code in their Tag. These two codes are the ones
            ' that later show up as Modificar_Asignaciones and Historial_Facturas.
            If {"MOD_ASIGNACIONES", "HIST_FACTURAS"}.Contains(CStr(fila.Tag)) Then fila.Cells("colAccess").Value = True
        Next
        frm.tcUserDetails.SelectedTab = frm.tpInformation
        ' The old "guardado" message is cleared so that the wait below can only be satisfied by
        ' this second save.
        Entorno.Dialogos.Clear()
        frm.btnSave.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))
        ' No full name was typed, so the stored full name is expected to equal the user name.
        Assert.True("Lucia" = CStr(Valor("Datos", "SELECT Nombre_Completo FROM Usuarios WHERE Nombre = 'Lucia'")), String.Join(vbLf, Entorno.Dialogos))

        Disparar(Tarjeta(frm, "Lucia").pnlUserCard, "Click")
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo visualización"))
        frm.tcUserDetails.SelectedTab = frm.tpPassword
        frm.txtPassword.Text = "nueva123"
        frm.txtPasswordConfirm.Text = "nueva124"
        frm.btnChangePassword.PerformClick()
        ' Only a failed change leaves the stored hash equal to the one read before, which the next
        ' line checks.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no coinciden"))
        Assert.Equal(guardada, Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Lucia'"))
        frm.txtPasswordConfirm.Text = "nueva123"
        frm.btnChangePassword.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("cambiada")))
        Assert.NotEqual("nueva123", Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Lucia'"))

        ' Logging in with "nueva123" proves the second, matching attempt replaced the password.
        Dim principal = EntrarDesdeLaBarra("Lucia", "nueva123")
        Assert.True(Entorno.Dialogos.Any(Function(d) d.Contains("Bienvenido, Lucia")), String.Join(vbLf, Entorno.Dialogos))
        ' The granted permissions are the columns of the session row that hold "Si". Activo is
        ' left out because it is "Si" for any active user without being a permission.
        Dim concedidos = Usuario_Permisos.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName <> "Activo").Where(Function(c) Usuario_Permisos.Rows(0)(c).ToString() = "Si").Select(Function(c) c.ColumnName)
        ' Both lists are sorted so that column order in the table does not matter. Only the two
        ' rows ticked above may appear.
        Assert.Equal({"Historial_Facturas", "Modificar_Asignaciones"}, concedidos.OrderBy(Function(c) c).ToArray())
        ' Modificar_Asignaciones is what makes this menu item available. The user in the
        ' FrmUsuarios_New test has no permissions and gets it hidden.
        Assert.True(principal.Tsp_Insumos_Asigandos.Available)
        Assert.Equal("No", Usuario_Permisos.Rows(0)("Visualizar_Totales"))

        Entorno.Dialogos.Clear()
        Disparar(Tarjeta(frm, "Lucia").pnlUserCard, "DoubleClick")
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo edición"))
        frm.tcUserDetails.SelectedTab = frm.tpInformation
        frm.txtUsername.Text = "Luciana"
        frm.btnSave.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))
        ' The rename is saved with empty password boxes. Verifying "nueva123" under the new name
        ' shows that the edit kept the stored hash instead of overwriting it.
        Assert.True(PasswordHasher.VerifyPassword("nueva123", CStr(Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Luciana'"))), String.Join(vbLf, Entorno.Dialogos))

        Entorno.Dialogos.Clear()
        Disparar(Tarjeta(frm, "Luciana").pnlUserCard, "Click")
        ' Waits until the detail fields show the renamed user, so Delete acts on Luciana.
        Esperar(Function() frm.txtUsername.Text = "Luciana")
        frm.btnDelete.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("eliminado")))
        ' Deleting is a soft delete. The row stays with Activo = "No", while the card leaves the
        ' list.
        Assert.Equal("No", Valor("Datos", "SELECT Activo FROM Usuarios WHERE Nombre = 'Luciana'"))
        Assert.DoesNotContain(frm.flpUsersList.Controls.OfType(Of UserCard), Function(c) c.UserName = "Luciana")
    End Sub

    ' Visible propio del control (el de Mono tambien mira al padre, que aqui no se muestra).
    Private Shared Function Marcado(control As Control) As Boolean
        ' is_visible exists only in Mono's Control, and reading it gives the control's own flag.
        ' The main window tested with this helper is never shown.
        Return CBool(GetType(Control).GetField("is_visible", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(control))
    End Function

    ' Impresora, cantidad de mesas y tema guardados en FrmConfiguracion (y venta unica y precios en la
    ' avanzada) siguen en vigor tras reiniciar
    ' (la ventana principal muestra esas mesas); el tema llega a los formularios abiertos.
    <Fact>
    Public Sub Configuracion_impresora_mesas_y_tema_siguen_tras_reiniciar()
        Preparar()
        Dim usuarios As New FrmUsuarios()
        usuarios.Show()
        Dim login As New FrmLoginNew()
        ' FrmUsuarios and FrmLoginNew are opened before the theme changes so there are open forms
        ' whose buttons must be recoloured.
        login.Show()
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmConfiguracion
        frm.Show()
        ' The dialog's printer is preset, so the Busqueda button has a known name to copy into
        ' Txt_Impresora_Factura.
        frm.PrintDialog1.PrinterSettings.PrinterName = Entorno.ImpresoraPdf
        frm.Busqueda.PerformClick()
        Assert.Equal(Entorno.ImpresoraPdf, frm.Txt_Impresora_Factura.Text)

        ' The callback runs when the advanced form opens. It sets single sale and three prices,
        ' raises Leave so the price count is taken, then closes the form.
        Entorno.AlMostrar("FrmConfiguracion_Avanzada") = Sub(f)
                                                             Dim a = DirectCast(f, FrmConfiguracion_Avanzada)
                                                             a.Rdb_Venta_Uni_Act.Checked = True
                                                             a.Cmb_Precios.Text = "3"
                                                             Disparar(a.Cmb_Precios, "Leave")
                                                             a.Cerrar.PerformClick()
                                                         End Sub
        frm.Avanzada.PerformClick()
        ' The query joins the two columns with Access's & operator, and String.Join turns the
        ' single returned object into text, so the expected value is "Si|3".
        Assert.Equal("Si|3", String.Join("|", Valor("Datos", "SELECT Venta_Unica & '|' & Cantidad_Precios FROM Configuracion")))
        ' Re-enabled for the same Mono reason noted in the group test: the owner stays disabled
        ' after its dialog closes itself.
        frm.Enabled = True

        ' The combo's item order follows the enum, so the enum value used as an index selects the
        ' Verde theme.
        frm.Cmb_Tema_Callavia.SelectedIndex = CInt(TypeDefinitions.CallaviaTema.Verde)
        ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, so the event is
        ' raised by hand to apply the theme.
        Disparar(frm.Cmb_Tema_Callavia, "SelectionChangeCommitted")
        Dim verde = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Verde, TypeDefinitions.CallaviaElementType.Boton)
        Assert.Equal(verde, usuarios.btnNewUser.BackColor)
        Assert.Equal(verde, login.Confirmar.BackColor)

        frm.Cmb_Cantidad_Mesas.Text = "31"
        Disparar(frm.Cmb_Cantidad_Mesas, "Leave")
        ' The message about reopening shows that the new table count is stored but not applied to
        ' the open main window.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("cuando vuelva a abrir"))

        ' Reinicio: lo que el arranque lee de nuevo de las bases.
        Impresora_Factura = ""
        ' The globals are set to values other than the saved ones, so any match afterwards can
        ' only come from reloading the databases.
        Cantidad_Mesas = 21
        ' Resetting to Azul means Verde after the reload must have been read from the database.
        GetType(CallaviaStyleManager).GetField("_currentTheme", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(CallaviaStyleManager.Instance, TypeDefinitions.CallaviaTema.Azul)
        CallaviaStyleManager.Instance.ReloadConfigurationFromDatabase()
        Carga_Configuracion()
        ' The order matches start-up: theme, then configuration globals, then the main window
        ' built from them.
        ConfiguradorUI.ConfigurarVentanaPrincipal()
        Assert.Equal(Entorno.ImpresoraPdf, Impresora_Factura)
        Assert.Equal(TypeDefinitions.CallaviaTema.Verde, CallaviaStyleManager.Instance.ObtenerTemaActual())
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        ' After the reset to 21, Mesa30 can only be marked because 31 tables were loaded, and
        ' Mesa31 left unmarked shows the count stops there.
        Assert.True(Marcado(vp.Mesa30))
        Assert.False(Marcado(vp.Mesa31))
    End Sub

    ' Un grupo creado en FrmGestion_Grupos con la impresora "Orden 2" y asignado a un producto en
    ' FrmConfiguracion_Inventario manda la orden de ese producto a esa impresora y no a la de ordenes.
    <Fact>
    Public Sub Grupo_de_productos_manda_su_orden_a_su_impresora()
        Preparar()
        Entorno.RespuestaDialogos = DialogResult.Yes
        Impresora_Orden = ""
        ' With the order printer empty and only printer 2 set to the PDF printer, the captured
        ' print output can only come from an order sent to printer 2.
        Impresora_Orden_2 = Entorno.ImpresoraPdf
        ' Every entry of Orden from 0 to 50 starts as "No".
        For i = 0 To 50 : Orden(i) = "No" : Next
        Instruccion = "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Limonada', 4000, False, '')"
        Fun_Ejecutar_Consulta("Datos")
        Instruccion = "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Arepa', 6000, False, '')"
        Fun_Ejecutar_Consulta("Datos")
        ' The products are inserted through the legacy globals, so the product list used by the
        ' sales form is refilled afterwards.
        Llenar_Cmb_Productos()

        Dim conf = Global.Callavia.My.MyProject.Forms.FrmConfiguracion_Inventario
        conf.Show()
        conf.Cmb_Tipo.Text = "Grupos"
        ' With type "Grupos", Cmb_Insumo further down takes the group name "Bebidas".
        Disparar(conf.Cmb_Tipo, "Leave")
        ' Only Bebidas is created while "Orden 2" is set on purpose. The next two groups reuse
        ' whatever the combo holds, then row 1 is deleted; the count check below expects Postres,
        ' the second group created, to be gone.
        Entorno.AlMostrar("FrmGestion_Grupos") = Sub(f)
                                                     Dim g = DirectCast(f, FrmGestion_Grupos)
                                                     g.Txt_Grupo.Text = "Bebidas"
                                                     g.Cmb_Impresoras.Text = "Orden 2"
                                                     g.Confirmar.PerformClick()
                                                     For Each otro In {"Postres", "Cafe"}
                                                         g.Txt_Grupo.Text = otro
                                                         g.Confirmar.PerformClick()
                                                     Next
                                                     g.Grupos.CurrentCell = g.Grupos.Rows(1).Cells("Grupo")
                                                     g.Eliminar.PerformClick()
                                                     g.Cerrar.PerformClick()
                                                 End Sub
        conf.Gestion.PerformClick()
        Assert.Equal("Orden 2", Valor("Datos", "SELECT Impresora FROM Grupos_Productos WHERE Grupo = 'Bebidas'"))
        Assert.Equal(0, CInt(Valor("Datos", "SELECT COUNT(*) FROM Grupos_Productos WHERE Grupo = 'Postres'")))
        ' No dialog starting with "Error" means that creating and deleting the groups raised no
        ' error message.
        Assert.DoesNotContain(Entorno.Dialogos, Function(d) d.StartsWith("Error"))
        ' Mono deja deshabilitado al dueño de un dialogo que se desecha en su propio manejador (Cerrar).
        conf.Enabled = True
        conf.Cmb_Item.Text = "Limonada"
        conf.Cmb_Insumo.Text = "Bebidas"
        conf.Confirmar.PerformClick()
        Assert.Equal("Bebidas", Valor("Datos", "SELECT Grupo FROM Productos WHERE Producto = 'Limonada'"))
        conf.Cerrar.PerformClick()

        Nombre_Mesa = "Mesa04"
        ' Nombre_Mesa and Casilla are set before the sales form is created so it opens for table
        ' 04.
        Casilla = Global.Callavia.My.MyProject.Forms.Ventana_Principal.Mesa04
        Mesa = New FrmVentas
        Mesa.Show()
        For Each p In {"Limonada", "Arepa"}
            Mesa.Cmb_Producto.Text = p
            Disparar(Mesa.Cmb_Producto, "Leave")
            Mesa.Txt_Cantidad.Text = "1"
            ' OnKeyPress is protected, so it is called by reflection with Enter (character 13) to
            ' add the typed quantity of the product as a line.
            Mesa.Txt_Cantidad.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Mesa.Txt_Cantidad, {New KeyPressEventArgs(ChrW(13))})
        Next
        ' Only output printed after this moment is read, so nothing printed earlier in the session
        ' counts.
        Dim desde = DateTime.Now
        Mesa.Solo_Orden.PerformClick()
        Dim impreso = String.Join(vbLf, Entorno.Impresos(desde))
        ' Limonada's group sends it to printer 2. Arepa has no group and goes to the empty order
        ' printer, so it must not appear.
        Assert.True(impreso.Contains("Limonada") AndAlso Not impreso.Contains("Arepa"), impreso & String.Join(vbLf, Entorno.Dialogos))
    End Sub

    ' Un control privado del formulario (campo WithEvents o no).
    Private Shared Function Hallar(Of T As Control)(f As Control, nombre As String) As T
        ' Both public and non-public instance members are searched because the designer's controls
        ' may not be public.
        Dim banderas = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim prop = f.GetType().GetProperty(nombre, banderas)
        ' A WithEvents member is a property in VB, so it is looked up first and a plain field is
        ' the fallback. A missing name makes GetField return Nothing and GetValue throw, and a
        ' wrong T makes DirectCast throw.
        Return DirectCast(If(prop IsNot Nothing, prop.GetValue(f), f.GetType().GetField(nombre, banderas).GetValue(f)), T)
    End Function

    ' El primer elemento de una lista se puede elegir: el primer usuario del login entra con su clave
    ' (una clave errada se rechaza) y FrmConfiguracion_Inventario guarda la regla del primer producto.
    <Fact>
    Public Sub Listas_el_primer_elemento_se_elige_en_el_login_y_en_la_configuracion_de_inventario()
        Preparar()
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo, Modificar_Asignaciones) VALUES ('Ana', '1234', 'Propietario', 'Si', 'Si')")
        ' Both passwords are stored as plain text, which the login accepts. The wrong password
        ' tried below is Beto's real one.
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo, Modificar_Asignaciones) VALUES ('Beto', '99', 'Administrador', 'Si', 'Si')")
        Dim botonesEnteros As Boolean
        Entorno.AlMostrar("FrmLogin_Legacy") = Sub(f)
                                               Dim login = DirectCast(f, FrmLoginNew)
                                               ' Checked inside the callback because the form is
                                               ' only shown while it runs. Both buttons must lie
                                               ' fully inside the client area.
                                               botonesEnteros = login.ClientRectangle.Contains(login.Confirmar.Bounds) AndAlso login.ClientRectangle.Contains(login.Cerrar.Bounds)
                                               login.Cmb_Usuario.SelectedIndex = 0
                                               login.Txt_Contraseña.Text = "99"
                                               ' The first click uses Beto's password for the user
                                               ' at index 0 and is rejected. The second uses "1234"
                                               ' and logs in, which the assertions below expect to
                                               ' be Ana.
                                               login.Confirmar.PerformClick()
                                               login.Txt_Contraseña.Text = "1234"
                                               login.Confirmar.PerformClick()
                                           End Sub
        ' Permisos_Usuario shows the login form, which starts the callback registered above.
        Permisos_Usuario()
        Dim principal = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        Assert.True(principal.Txt_Usuario.Text = "Ana", String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal("Propietario", principal.Txt_Rol.Text)
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Contraseña Incorrecta"))
        Assert.True(botonesEnteros)

        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio) VALUES ('Limonada', 4000)")
        Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo) VALUES ('Empaque vaso', False)")
        Dim conf As New FrmConfiguracion_Inventario()
        conf.Show()
        conf.Cmb_Item.SelectedIndex = 0
        ' Each list holds a single inserted item here, so index 0 checks that the first element
        ' can be chosen.
        conf.Cmb_Insumo.SelectedIndex = 0
        conf.Txt_Cantidad.Text = "1"
        conf.Confirmar.PerformClick()
        Assert.Equal("Limonada|Empaque vaso", Valor("Datos", "SELECT Item & '|' & Insumo FROM Configuracion_Inventario"))
    End Sub

    Private Shared Function Fin(Of T)(tarea As Task(Of T)) As T
        ' Waiting until the task is completed before reading Result means a faulted task throws
        ' its error into the test instead of leaving it blocked.
        Esperar(Function() tarea.IsCompleted)
        Return tarea.Result
    End Function

    ' Los servicios de autenticacion solo aceptan la clave guardada del usuario (ninguna fija), la cambian con
    ' un hash con sal, la sesion vale hasta cerrarla y cada permiso es el que marca la fila del usuario.
    <Fact>
    Public Sub Autenticacion_con_la_clave_guardada_sesion_hasta_cerrarla_y_permisos_de_la_fila()
        Preparar()
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo, Visualizar_Arqueo, Visualizar_Totales) VALUES ('Ana', '1234', 'Propietario', 'Si', 'Si', 'No')")
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Beto', '99', 'Empleado', 'Si')")
        ' "admin"/"admin" is not a stored user, and rejecting it shows there is no built-in
        ' account.
        Assert.False(Fin(AuthenticateUserUseCase.Instance.AuthenticateAsync(New LoginRequest("admin", "admin"))).Success)
        Assert.Equal("Propietario", Fin(AuthenticateUserUseCase.Instance.AuthenticateAsync(New LoginRequest("Ana", "1234"))).User("Role"))
        Dim modelo As New LoginViewModel With {.Username = "admin", .Password = "admin"}
        modelo.LoginCommand.Execute(Nothing)
        ' The view model reports the failure through ErrorMessage, and a later successful login
        ' clears it to an empty string.
        Assert.Equal("Usuario o contraseña incorrectos", modelo.ErrorMessage)
        modelo.Username = "Ana" : modelo.Password = "1234"
        modelo.LoginCommand.Execute(Nothing)
        Assert.Equal("", modelo.ErrorMessage)

        Dim servicio = DependencyContainer.Instance.Resolve(Of IAuthenticationService)()
        Dim controlador As New AuthenticationController(servicio, DependencyContainer.Instance.Resolve(Of ISessionRepository)())
        ' The session token is a GUID in text form. Validation accepts that GUID, rejects a fresh
        ' random one, and rejects the same GUID once Logout has finished.
        Dim sesion = Guid.Parse(Fin(controlador.Login("Ana", "1234")).SessionToken.Value)
        Assert.True(Fin(controlador.ValidateSession(sesion)))
        Assert.False(Fin(controlador.ValidateSession(Guid.NewGuid())))
        controlador.Logout(sesion).Wait()
        Assert.False(Fin(controlador.ValidateSession(sesion)))

        Assert.True(SecurityService.Instance.HasPermission("Ana", "Visualizar_Arqueo"))
        ' Ana's row has Visualizar_Arqueo "Si" and Visualizar_Totales "No", so HasPermission must
        ' read each column of the user's row.
        Assert.False(SecurityService.Instance.HasPermission("Ana", "Visualizar_Totales"))

        Assert.True(Fin(servicio.ChangePasswordAsync("Ana", "1234", "Nueva#2026")) AndAlso Fin(servicio.ChangePasswordAsync("Beto", "99", "Nueva#2026")))
        ' Both users now have the same password but different stored values, so each hash carries
        ' its own salt.
        Assert.NotEqual(Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Ana'"), Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Beto'"))
        Assert.True(Fin(servicio.AuthenticateAsync("Beto", "Nueva#2026")).IsSuccess)
    End Sub

    ' Lo escrito en una lista que es uno de sus elementos se acepta al salir de ella (Fun_Cmb_Leave) y la regla
    ' se guarda; lo escrito que no esta en la lista se rechaza con el mensaje y se borra.
    <Fact>
    Public Sub Listas_lo_escrito_se_acepta_solo_si_esta_en_la_lista()
        Preparar()
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio) VALUES ('Limonada', 4000)")
        Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo) VALUES ('Empaque vaso', False)")
        Dim conf As New FrmConfiguracion_Inventario()
        conf.Show()
        ' Lo que hace el teclado en la caja de texto del combo de Mono.
        Dim escrito = Campo(Of TextBox)(conf.Cmb_Item, "textbox_ctrl")
        For Each texto In {"Pera", "Limonada"}
            ' A key press with the first letter comes before the Text is set, as when a user
            ' types. Leave then checks the text against the list.
            Disparar(escrito, "OnKeyPress", New KeyPressEventArgs(texto(0)))
            escrito.Text = texto
            Disparar(conf.Cmb_Item, "Leave")
        Next
        ' One dialog in total means "Pera" was rejected and "Limonada", which is in the list, was
        ' accepted silently.
        Assert.Equal(1, Entorno.Dialogos.Count)
        conf.Cmb_Insumo.SelectedIndex = 0
        conf.Txt_Cantidad.Text = "1"
        conf.Confirmar.PerformClick()
        Assert.Equal("Limonada|Empaque vaso", Valor("Datos", "SELECT Item & '|' & Insumo FROM Configuracion_Inventario"))
    End Sub

    ' El puntaje de uso sale de los datos del mes (ventas, arqueos, confirmaciones de inventario y
    ' danos); el asesor entra con su clave y registra un equipo y el inicio de su visita en Firebase.
    <Fact>
    Public Sub Progreso_puntaje_de_los_datos_y_equipos_en_firebase()
        Preparar()
        ' Four sales of 25000 from the first of the month give 100000, the base for the damage
        ' allowance in the comment below.
        Dim mes As New Date(Today.Year, Today.Month, 1)
        For d = 0 To 3
            Ejecutar("Registros", $"INSERT INTO Ingresos (ID, Fecha, Producto, Cantidad, Precio, Total, Estado) VALUES ({d + 1}, '{mes.AddDays(d).ToShortDateString}', 'Almuerzo', 1, 25000, 25000, 'Activa')")
        Next
        For d = 0 To 1
            Ejecutar("Registros", $"INSERT INTO Arqueo (ID, Fecha, Diferencia) VALUES ({d + 1}, '{mes.AddDays(d).ToShortDateString}', 0)")
            Ejecutar("Registros", $"INSERT INTO Verificacion_Inventario (Insumo, Tipo, Fecha) VALUES ('Pan', 'Confirmacion', '{mes.AddDays(d).ToShortDateString}')")
        Next
        Ejecutar("Datos", "INSERT INTO Insumos (Insumo, Costo, Inventario) VALUES ('Pan', 250, 10)")
        ' A damage of -2 units of Pan at cost 250 makes the 500 in damages.
        Ejecutar("Registros", $"INSERT INTO Movimientos_Inventario (Fecha, Insumo, Cantidad, Tipo) VALUES ('{Today.ToShortDateString}', 'Pan', -2, 'Daño')")

        Dim frm = Global.Callavia.My.MyProject.Forms.FrmProgreso
        frm.Show()
        ' 2 arqueos y 2 confirmaciones en 4 dias de venta (50% = 1,25 cada uno), sin diferencia (2,5) y
        ' danos por $500 de $1.000 permitidos (1% de $100.000: 50% = 1,25).
        Assert.Equal("50%", frm.Txt_Arqueo.Text)
        Assert.Equal("50%", frm.Txt_Inventario.Text)
        Assert.Equal("50%", frm.Txt_Daños.Text)
        ' The 6.25 comes from arqueo 1,25 + inventory 1,25 + no difference 2,5 + damages 1,25.
        Assert.Equal(Format(6.25D, "##,##0.00"), frm.Txt_Puntaje.Text)

        frm.Mostrar.PerformClick()
        frm.Txt_Clave_Asesor.Text = "CLAVE_ASESOR_1"
        frm.Asesor.PerformClick()
        ' The assessor's name must be the one stored for the test key "CLAVE_ASESOR_1".
        Assert.Equal("Carlos Mendoza", frm.Txt_Asesor.Text)
        frm.Tbp_Progreso_Contenedor.SelectedTab = frm.Tbp_Equipos
        For Each serial In {"SER-1", "SER-2"}
            frm.Cmb_Tipo.Text = "Impresora"
            frm.Cmb_Propietario.Text = "Propio"
            frm.Cmb_Marca.Text = "Epson"
            frm.Txt_Serial.Text = serial
            frm.Agregar_Equipo.PerformClick()
        Next
        ' The new-row placeholder is skipped and the serials are sorted, so the check needs both
        ' equipos present and nothing else.
        Assert.Equal({"SER-1", "SER-2"}, frm.Equipos.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("Serial").Value)).OrderBy(Function(x) x).ToArray())
        frm.Tbp_Progreso_Contenedor.SelectedTab = frm.Tbp_Asesorias
        frm.Confirmar_Hora.PerformClick()
        Assert.NotEqual("", frm.Txt_Hora_Inicio.Text)
        Dim movil = IO.File.ReadAllText(Ruta & "Firebase movil-rtdb.example.json")
        ' The start time on screen must also be in the file under Ruta that stands for the
        ' Firebase database.
        Assert.Contains(frm.Txt_Hora_Inicio.Text, movil)
    End Sub

    ' Ayuda Remota avisa si el programa no esta y corre el configurado; Actualizar Software responde
    ' con la version publicada en el sustituto del API y Acerca de con la del programa.
    <Fact>
    Public Sub Ayuda_remota_actualizar_y_acerca_de()
        Preparar()
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        vp.AyudaRemotaToolStripMenuItem.PerformClick()
        ' No path is configured yet, so the first click only gives the "not installed" message.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no está instalada"))
        ' Ruta's trailing backslash is trimmed before combining so the file paths are valid here.
        Dim marca = IO.Path.Combine(Ruta.TrimEnd("\"c), "ayuda.txt")
        Dim programa = IO.Path.Combine(Ruta.TrimEnd("\"c), "AyudaRemota.sh")
        IO.File.WriteAllText(programa, "#!/bin/sh" & vbLf & "echo corrio > '" & marca & "'" & vbLf)
        ' The script must be executable before the menu item can start it.
        Process.Start("chmod", "+x """ & programa & """").WaitForExit()
        ConfigurationService.Instance.SetConfigValue("AyudaRemota_RutaLocal", programa, "String", "")
        vp.AyudaRemotaToolStripMenuItem.PerformClick()
        ' The script runs as a separate process, so the marker file is waited for instead of
        ' checked at once.
        Esperar(Function() IO.File.Exists(marca))
        Assert.True(IO.File.Exists(marca))

        Using api = Entorno.IniciarApi("{""versiones"":{""callavia_desktop"":{""version"":""9.9.9.9"",""stable"":true}}}")
            Entorno.Dialogos.Clear()
            vp.ActualizarSoftwareToolStripMenuItem.PerformClick()
            ' The wait needs both the menu item enabled again and at least one message, so the
            ' check has finished.
            Esperar(Function() vp.ActualizarSoftwareToolStripMenuItem.Enabled AndAlso Entorno.Dialogos.Count > 0)
            Assert.True(Entorno.Dialogos.Any(Function(d) d.Contains("Nueva versión disponible: 9.9.9.9")), String.Join(vbLf, Entorno.Dialogos))
        End Using
        Entorno.Dialogos.Clear()
        vp.AboutToolStripMenuItem.PerformClick()
        ' The expected text is built from the assembly version of the program itself.
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("La Version de su software es: " & GetType(Ventana_Principal).Assembly.GetName().Version.ToString()))
    End Sub

    ' El cambio de entorno guarda API_MODE y muestra u oculta los menus de desarrollo; las ventanas hijas
    ' se crean, se ordenan y se cierran todas.
    <Fact>
    Public Sub Entorno_y_ventanas_hijas()
        Preparar()
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        vp.ChkModoDesarrollo.Checked = True
        ' Checking and then unchecking raises the change handler even if the box was already
        ' unchecked, so Production is really written.
        vp.ChkModoDesarrollo.Checked = False
        Assert.Equal("Production", API_MODE)
        Assert.Equal("Production", ConfigurationService.Instance.GetConfigValue("API_MODE", ""))
        Assert.False(vp.UsuariosNewToolStripMenuItem.Available)
        ' The hidden item still answers a click, with a maintenance message.
        vp.UsuariosNewToolStripMenuItem.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("en mantenimiento"))
        vp.ChkModoDesarrollo.Checked = True
        Assert.Equal("Development", ConfigurationService.Instance.GetConfigValue("API_MODE", ""))
        Assert.True(vp.UsuariosNewToolStripMenuItem.Available AndAlso vp.PanelDesarrolloToolStripMenuItem.Available)

        vp.NewWindowToolStripMenuItem.PerformClick()
        vp.NewWindowToolStripMenuItem.PerformClick()
        Assert.Equal(2, vp.MdiChildren.Length)
        vp.CascadeToolStripMenuItem.PerformClick()
        ' After Cascade, the two child windows must be at different locations.
        Assert.NotEqual(vp.MdiChildren(0).Location, vp.MdiChildren(1).Location)
        vp.TileVerticalToolStripMenuItem.PerformClick()
        vp.TileHorizontalToolStripMenuItem.PerformClick()
        vp.ArrangeIconsToolStripMenuItem.PerformClick()
        vp.CloseAllToolStripMenuItem.PerformClick()
        ' The tile and arrange commands only need to run without error, and Close All must leave
        ' no child windows.
        Assert.Empty(vp.MdiChildren)
    End Sub

    ' El boton V1.5 abre V1.5; con Shell_V15 = "Si" el arranque va directo a V1.5 sin pedir sesion y con
    ' "No" la pide.
    <Fact>
    Public Sub Boton_V15_y_arranque_directo()
        Preparar()
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        Dim abierta As Boolean = False
        ' The V1.5 window closes as soon as it is shown, so the test only records that it opened.
        Entorno.AlMostrar("VentanaPrincipalV15") = Sub(f)
                                                       abierta = True
                                                       f.Close()
                                                   End Sub
        ' The click handler is private, so it is called by reflection with no sender.
        GetType(Ventana_Principal).GetMethod("BtnAbrirV15_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(vp, {Nothing, EventArgs.Empty})
        Assert.True(abierta, String.Join(vbLf, Entorno.Dialogos))

        ' An active user is inserted before the start-up path runs.
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Ana', '1234', 'Propietario', 'Si')")
        ConfigurationService.Instance.SetConfigValue("Shell_V15", "Si", "String", "")
        Entorno.Dialogos.Clear()
        Permisos_Usuario()
        ' With Shell_V15 set to "Si", Permisos_Usuario sets DirectBootV15 and opens no dialog
        ' titled "Login Usuarios".
        Assert.True(DirectBootV15)
        Assert.DoesNotContain(Entorno.Dialogos, Function(d) d.StartsWith("Login Usuarios"))
        ConfigurationService.Instance.SetConfigValue("Shell_V15", "No", "String", "")
        ' Cancel closes the login shown by the "No" path without logging anyone in.
        Entorno.RespuestaDialogos = DialogResult.Cancel
        Permisos_Usuario()
        Assert.False(DirectBootV15)
        Assert.Contains(Entorno.Dialogos, Function(d) d.StartsWith("Login Usuarios"))
    End Sub

    ' El asistente de FrmUsuarios pregunta al agente (sustituto en el puerto 3000) y muestra su respuesta;
    ' FrmUsuarios_New (modo Development) crea un usuario, que inicia sesion sin permisos.
    <Fact>
    Public Sub Usuarios_asistente_pregunta_al_agente_y_usuarios_new_crea()
        Preparar()
        Using api = Entorno.IniciarApi("{}")
            Dim frm As New FrmUsuarios()
            frm.Show()
            ' El panel esta oculto en el diseno de FrmUsuarios; se le pregunta por su metodo publico.
            Dim respuesta = frm.agentHelpPanel.SendMessageAsync("como doy permisos")
            ' The chat box is private to AgentHelpPanel and is read by reflection.
            Dim chat = DirectCast(GetType(AgentHelpPanel).GetField("rtbAgentChat", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm.agentHelpPanel), RichTextBox)
            Esperar(Function() chat.Text.Contains("Asistente:"))
            Assert.True(chat.Text.Contains("Comando recibido: message"), chat.Text)
            Assert.Contains("como doy permisos", chat.Text)
        End Using

        Dim nuevo As New FrmUsuarios_New()
        nuevo.Show()
        nuevo.BtnNuevo.PerformClick()
        nuevo.TxtUsuario.Text = "Marta"
        nuevo.TxtNombre.Text = "Marta Diaz"
        nuevo.TxtPassword.Text = "clave9"
        nuevo.CmbEstado.SelectedIndex = 0
        nuevo.CmbRol.SelectedItem = "Empleado"
        nuevo.BtnGuardar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Usuario creado correctamente"))
        ' Index 0 of CmbEstado is expected to store Activo as "Si".
        Assert.Equal("Empleado|Si", Valor("Datos", "SELECT Rol & '|' & Activo FROM Usuarios WHERE Nombre = 'Marta'"))
        Assert.NotEqual("clave9", Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Marta'"))

        Dim principal = EntrarDesdeLaBarra("Marta", "clave9")
        Assert.Equal("Marta|Empleado", principal.Txt_Usuario.Text & "|" & principal.Txt_Rol.Text)
        ' The user was created with no permissions, so the assignments menu item stays hidden.
        Assert.False(principal.Tsp_Insumos_Asigandos.Available)
        Assert.Equal("No", Usuario_Permisos.Rows(0)("Visualizar_Totales"))
    End Sub

    ' Las pantallas sin menu funcionan al crearlas: informe de productos en Excel, consumos internos del
    ' mes, ayuda (sin el programa de ayuda remota avisa), panel de desarrollo, bus de comandos de la prueba de insumos (su costo conserva
    ' los decimales), usuarios (nuevo, ordenado y editado, y legado) y la
    ' configuracion de desarrollo.
    <Fact>
    Public Sub Pantallas_sin_menu_funcionan_al_crearlas()
        Preparar()
        Entorno.RespuestaDialogos = DialogResult.Yes
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Costo) VALUES ('Arepa', 6000, 2500)")
        Dim informes As New FrmInformes()
        informes.Show()
        informes.Cmb_Tipo.Text = "Productos"
        ' The report is written into Ruta itself, without the trailing backslash.
        informes.Txt_Ruta_Carpeta.Text = Ruta.TrimEnd("\"c)
        informes.Crear.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("creado con exito"))
        ' The report file is opened as an SQLite database, the format it has here. Its first table
        ' is the sheet.
        Using c As New SQLite.SQLiteConnection("Data Source=" & IO.Path.Combine(Ruta.TrimEnd("\"c), "Informe Productos.xlsx"))
            c.Open()
            Dim hoja = c.GetSchema("Tables").Rows(0)("TABLE_NAME").ToString()
            Using cmd As New SQLite.SQLiteCommand("SELECT Producto FROM [" & hoja & "] WHERE Precio = 6000 AND Costo = 2500", c)
                Assert.Equal("Arepa", CStr(cmd.ExecuteScalar()))
            End Using
        End Using

        Ejecutar("Registros", $"INSERT INTO Movimientos_Internos (Fecha, Producto, Cantidad, Tipo, Estado) VALUES ('{Today.ToShortDateString}', 'Arepa', 1, 'Refrigerio', 'Activo')")
        Ejecutar("Registros", $"INSERT INTO Movimientos_Internos (Fecha, Producto, Cantidad, Tipo, Estado) VALUES ('{Today.AddMonths(-1).ToShortDateString}', 'Arepa', 2, 'Cortesia', 'Activo')")
        Dim internos As New FrmMovimientos_Internos()
        internos.Show()
        ' One movement is from this month and one from last month, so a single row shows that the
        ' list is filtered to the current month.
        Assert.Equal(1, internos.Lista_Movimientos.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))

        Dim ayuda As New FrmAyuda()
        ayuda.Show()
        ayuda.Ayuda.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Ayuda Remota no está instalada"))

        Dim panel As New FrmPanelDesarrollo()
        panel.Show()
        Dim lista = Hallar(Of ListBox)(panel, "lstFormularios")
        ' Picks the first list entry whose text starts with two spaces, so the analysis runs on
        ' one of those entries.
        lista.SelectedItem = lista.Items.Cast(Of Object).First(Function(x) x.ToString().StartsWith("  "))
        Entorno.Dialogos.Clear()
        Hallar(Of Button)(panel, "btnAnalizar").PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("ANÁLISIS DETALLADO"))

        Dim prueba As New FrmInsumos_Test_Layout()
        prueba.Show()
        prueba.Txt_Insumo.Text = "Harina"
        prueba.Txt_Costo.Text = "5,5"
        Disparar(prueba.Txt_Costo, "Leave")
        Assert.Equal("5,5", prueba.Txt_Costo.Text)
        prueba.BtnNuevo.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Item 'Harina' creado exitosamente"))

        ' Ana gives the grid a second row, so the reverse sort later changes the row order.
        Ejecutar("Datos", "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Ana', '1234', 'Empleado', 'Si')")
        Dim usuariosNew As New FrmUsuariosNew()
        usuariosNew.Show()
        ' btnAdd being enabled shows the form has finished loading the users.
        Esperar(Function() usuariosNew.btnAdd.Enabled)
        usuariosNew.btnAdd.PerformClick()
        usuariosNew.txtUsername.Text = "Rosa"
        usuariosNew.txtPassword.Text = "rosa123"
        usuariosNew.txtPasswordConfirm.Text = "rosa123"
        usuariosNew.cmbRole.SelectedItem = "Empleado"
        Entorno.Dialogos.Clear()
        usuariosNew.btnSave.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))
        Assert.Equal("Empleado", Valor("Datos", "SELECT Rol FROM Usuarios WHERE Nombre = 'Rosa'"))
        Dim claveRosa = CStr(Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Rosa'"))
        Assert.True(claveRosa <> "rosa123" AndAlso PasswordHasher.VerifyPassword("rosa123", claveRosa))
        ' Con la lista ordenada al reves por nombre, editar la fila de Rosa carga a Rosa; su nombre, clave y un permiso se guardan.
        usuariosNew.dgvUsers.Sort(usuariosNew.colUsername, System.ComponentModel.ListSortDirection.Descending)
        ' The row is found by its cell value, not its index, because sorting moved the rows away
        ' from the order of the data.
        usuariosNew.dgvUsers.CurrentCell = usuariosNew.dgvUsers.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("colUsername").Value) = "Rosa").Cells("colUsername")
        usuariosNew.btnEdit.PerformClick()
        ' The save button reads "Actualizar" once the form is in edit mode.
        Esperar(Function() usuariosNew.btnSave.Text = "Actualizar")
        Assert.Equal("Rosa", usuariosNew.txtUsername.Text)
        usuariosNew.txtUsername.Text = "Rosalia"
        usuariosNew.txtPassword.Text = "nueva456"
        usuariosNew.txtPasswordConfirm.Text = "nueva456"
        ' The VIS_TOTALES row is the permission stored in the Visualizar_Totales column, which the
        ' check below expects to be "Si".
        usuariosNew.dgvPermissions.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Tag) = "VIS_TOTALES").Cells("colAccess").Value = True
        Entorno.Dialogos.Clear()
        usuariosNew.btnSave.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))
        Assert.True(PasswordHasher.VerifyPassword("nueva456", CStr(Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Rosalia'"))), String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal("Si", Valor("Datos", "SELECT Visualizar_Totales FROM Usuarios WHERE Nombre = 'Rosalia'"))

        Dim legado As New FrmUsuarios_Legacy()
        legado.Show()
        legado.Txt_Nombre.Text = "pedro"
        legado.Cmb_Rol.Text = "Administrador"
        legado.Txt_Contraseña.Text = "77"
        legado.Agregar.PerformClick()
        ' For an Administrador, the legacy form is expected to store Modificar_Productos "No" and
        ' Ajustes_Ventas "Si". The row is read back by the name "Pedro".
        Assert.Equal("Administrador|No|Si", String.Join("|", Valor("Datos", "SELECT Rol & '|' & Modificar_Productos & '|' & Ajustes_Ventas FROM Usuarios WHERE Nombre = 'Pedro'")))
        Assert.NotEqual("77", Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Pedro'"))

        Dim desarrollo As New FrmConfiguracion_Desarrollo()
        desarrollo.Show()
        Dim modos = Hallar(Of ComboBox)(desarrollo, "CmbModoPrograma")
        ' The last mode in the list is chosen, and its text is kept to compare with the saved
        ' value.
        modos.SelectedIndex = modos.Items.Count - 1
        Dim modo = modos.SelectedItem.ToString()
        Hallar(Of CheckBox)(desarrollo, "ChkFuncionesWeb").Checked = False
        Hallar(Of Button)(desarrollo, "BtnGuardar").PerformClick()
        Assert.Equal(modo, ConfigurationService.Instance.GetConfigValue("Modo_Programa", ""))
        ' The unchecked box is stored as the text "False".
        Assert.Equal("False", ConfigurationService.Instance.GetConfigValue("FuncionesWebHabilitadas", ""))
    End Sub

    ' La configuracion general (Development) hace la copia de seguridad, prueba el API y el webhook contra
    ' el sustituto, migra Access a la callavia.db de Ruta, la sube al servidor y guarda los datos de la empresa.
    <Fact>
    Public Sub Configuracion_general_respaldo_pruebas_migracion_y_empresa()
        Preparar()
        Entorno.RespuestaDialogos = DialogResult.Yes
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Costo) VALUES ('Arepa', 6000, 2500)")
        Using api = Entorno.IniciarApi("{""businesses"":[{""businessId"":""neg-5"",""webToken"":""tok-5""}]}")
            ConfigurationService.Instance.SetConfigValue("API_Url_Produccion", "http://127.0.0.1:5258", "String", "")
            ConfigurationService.Instance.SetConfigValue("Webhook_Token", "tok-5", "String", "")
            ConfigurationService.Instance.SetConfigValue("Business_Id", "neg-5", "String", "")
            Dim frm As New FrmConfiguracionGeneral()
            frm.Show()
            Dim pestanas = Hallar(Of TabControl)(frm, "TabMain")
            pestanas.SelectedTab = Hallar(Of TabPage)(frm, "TabRutas")
            Hallar(Of Button)(frm, "BtnBackup").PerformClick()
            ' Single fails unless exactly one Backup_ folder exists, and that folder must hold
            ' three .accdb files.
            Dim respaldo = IO.Directory.GetDirectories(Ruta.TrimEnd("\"c), "Backup_*").Single()
            Assert.Equal(3, IO.Directory.GetFiles(respaldo, "*.accdb").Length)

            pestanas.SelectedTab = Hallar(Of TabPage)(frm, "TabAvanzado")
            Hallar(Of ComboBox)(frm, "CmbEntorno").SelectedItem = "Development"
            Hallar(Of TextBox)(frm, "TxtApiUrlDesarrollo").Text = "http://127.0.0.1:5258/health"
            Hallar(Of Button)(frm, "BtnProbarApi").PerformClick()
            Dim estadoApi = Hallar(Of Label)(frm, "LblApiStatus")
            ' The wait ends on success or on an error text, so a failure reaches the assertion
            ' with the label's text.
            Esperar(Function() estadoApi.Text.StartsWith("200") OrElse estadoApi.Text.StartsWith("Error"))
            Assert.StartsWith("200", estadoApi.Text)
            pestanas.SelectedTab = Hallar(Of TabPage)(frm, "TabAgente")
            Hallar(Of TextBox)(frm, "TxtWebhookUrl").Text = "http://127.0.0.1:5258/health"
            Hallar(Of Button)(frm, "BtnProbarWebhook").PerformClick()
            Dim estadoWebhook = Hallar(Of Label)(frm, "LblWebhookStatus")
            Esperar(Function() estadoWebhook.Text.StartsWith("Respuesta") OrElse estadoWebhook.Text.StartsWith("Error"))
            Assert.StartsWith("Respuesta: 200", estadoWebhook.Text)

            pestanas.SelectedTab = Hallar(Of TabPage)(frm, "TabDesarrollo")
            Hallar(Of Button)(frm, "BtnDevMigrar").PerformClick()
            ' Any of three outcomes ends the wait, and only "Migración completada" passes. The
            ' message lists the dialogs on failure.
            Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("Migración completada") OrElse d.Contains("falló") OrElse d.StartsWith("Error")))
            Assert.True(Entorno.Dialogos.Any(Function(d) d.Contains("Migración completada")), String.Join(vbLf, Entorno.Dialogos))
            Using c As New SQLite.SQLiteConnection("Data Source=" & IO.Path.Combine(Ruta.TrimEnd("\"c), "callavia.db"))
                c.Open()
                ' The migrated database uses the lowercase table productos with a nombre column.
                Using cmd As New SQLite.SQLiteCommand("SELECT COUNT(*) FROM productos WHERE nombre = 'Arepa'", c)
                    Assert.Equal(1L, CLng(cmd.ExecuteScalar()))
                End Using
            End Using
            Hallar(Of Button)(frm, "BtnDevSyncPostgres").PerformClick()
            Dim estadoSync = Hallar(Of Label)(frm, "LblDevSyncStatus")
            Esperar(Function() estadoSync.Text.StartsWith("OK") OrElse estadoSync.Text.StartsWith("Error"), 20)
            Assert.StartsWith("OK", estadoSync.Text)
            Assert.Contains("Arepa", IO.File.ReadAllText(api.Archivo))

            pestanas.SelectedTab = Hallar(Of TabPage)(frm, "TabEmpresa")
            Hallar(Of TextBox)(frm, "TxtNombreEmpresa").Text = "Cafe Luna"
            Hallar(Of Button)(frm, "BtnGuardar").PerformClick()
            Assert.Equal("Cafe Luna", Nombre_Empresa)
            ' The company name must be in both the global and the Principal table.
            Assert.Equal("Cafe Luna", Valor("Datos", "SELECT Nombre_Empresa FROM Principal"))
        End Using
    End Sub

End Class
