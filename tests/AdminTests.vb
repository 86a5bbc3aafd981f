' Administracion del legado: usuarios, configuracion, progreso, ayuda y actualizacion, ventanas, V1.5 y pantallas sin menu.
Public Class AdminTests

    Implements IDisposable

    Private ReadOnly _colores As Color() = {Color_Fondo, Color_Form, Color_Form_Oscuro, Color_Label}

    Private Sub Preparar()
        Entorno.Preparar()
        DependencyContainer.Instance.Clear()
        Carga_Configuracion()
        Try : Permisos_Usuario() : Catch : End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Entorno.Cerrar()
        Color_Fondo = _colores(0) : Color_Form = _colores(1) : Color_Form_Oscuro = _colores(2) : Color_Label = _colores(3)
        GetType(CallaviaStyleManager).GetField("_currentTheme", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(CallaviaStyleManager.Instance, TypeDefinitions.CallaviaTema.Azul)
        Entorno.RespuestaDialogos = DialogResult.OK
    End Sub

    Private Shared Sub Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 10)
        Dim limite = DateTime.Now.AddSeconds(segundos)
        Do Until condicion() OrElse DateTime.Now > limite
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Private Shared Function Valor(base As String, sql As String) As Object
        Instruccion = sql
        Dim t = Fun_Cargar_Datos_Multiples(base)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ' Los manejadores privados de un control corren al dispararse su evento (DoubleClick, ...).
    Private Shared Sub Disparar(control As Control, evento As String)
        GetType(Control).GetMethod("On" & evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    Private Shared Function Tarjeta(frm As FrmUsuarios, nombre As String) As UserCard
        Return frm.flpUsersList.Controls.OfType(Of UserCard).First(Function(c) c.UserName = nombre)
    End Function

    ' J24: un usuario creado en FrmUsuarios y luego con dos permisos marcados inicia sesion y solo tiene esos;
    ' un cambio de clave con la confirmacion distinta se rechaza; desactivarlo lo saca de la lista.
    <Fact>
    Public Sub Usuarios_crea_usuario_con_dos_permisos_que_inicia_sesion_solo_con_ellos()
        Preparar()
        Entorno.RespuestaDialogos = DialogResult.Yes
        Dim frm As New FrmUsuarios()
        frm.Show()
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo visualización"))
        frm.btnNewUser.PerformClick()
        frm.txtUsername.Text = "Lucia"
        frm.txtPassword.Text = "clave123"
        frm.txtPasswordConfirm.Text = "clave123"
        frm.cmbRole.SelectedItem = "Empleado"
        frm.btnSave.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))
        Assert.True("clave123" = CStr(Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Lucia'")), String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal("No", Valor("Datos", "SELECT Modificar_Asignaciones FROM Usuarios WHERE Nombre = 'Lucia'"))

        Disparar(Tarjeta(frm, "Lucia").pnlUserCard, "DoubleClick")
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo edición"))
        For Each fila As DataGridViewRow In frm.dgvPermissions.Rows
            If {"MOD_ASIGNACIONES", "HIST_FACTURAS"}.Contains(CStr(fila.Tag)) Then fila.Cells("colAccess").Value = True
        Next
        Entorno.Dialogos.Clear()
        frm.btnSave.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("guardado")))

        Disparar(Tarjeta(frm, "Lucia").pnlUserCard, "Click")
        Esperar(Function() frm.lblStatus.Text.StartsWith("Modo visualización"))
        frm.txtPassword.Text = "nueva123"
        frm.txtPasswordConfirm.Text = "nueva124"
        frm.btnChangePassword.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no coinciden"))
        Assert.Equal("clave123", Valor("Datos", "SELECT Contraseña FROM Usuarios WHERE Nombre = 'Lucia'"))

        Entorno.AlMostrar("FrmLogin_Legacy") = Sub(f)
                                               Dim login = DirectCast(f, FrmLoginNew)
                                               login.Cmb_Usuario.Text = "Lucia"
                                               login.Txt_Contraseña.Text = "clave123"
                                               login.Confirmar.PerformClick()
                                           End Sub
        Dim principal = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        principal.Login.PerformClick()
        Assert.True(Entorno.Dialogos.Any(Function(d) d.Contains("Bienvenido, Lucia")), String.Join(vbLf, Entorno.Dialogos))
        Dim concedidos = Usuario_Permisos.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName <> "Activo").Where(Function(c) CStr(Usuario_Permisos.Rows(0)(c).ToString()) = "Si").Select(Function(c) c.ColumnName)
        Assert.Equal({"Historial_Facturas", "Modificar_Asignaciones"}, concedidos.OrderBy(Function(c) c).ToArray())
        Assert.True(principal.Tsp_Insumos_Asigandos.Available)
        Assert.Equal("No", Usuario_Permisos.Rows(0)("Visualizar_Totales"))

        Entorno.Dialogos.Clear()
        Disparar(Tarjeta(frm, "Lucia").pnlUserCard, "Click")
        Esperar(Function() frm.txtUsername.Text = "Lucia")
        frm.btnDelete.PerformClick()
        Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("eliminado")))
        Assert.Equal("No", Valor("Datos", "SELECT Activo FROM Usuarios WHERE Nombre = 'Lucia'"))
        Assert.DoesNotContain(frm.flpUsersList.Controls.OfType(Of UserCard), Function(c) c.UserName = "Lucia")
    End Sub

    ' Lanza el evento como lo haria el usuario (OnLeave, OnSelectionChangeCommitted, ...).
    Private Shared Sub Evento(control As Control, metodo As String)
        control.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(control, {EventArgs.Empty})
    End Sub

    ' Visible propio del control (el de Mono tambien mira al padre, que aqui no se muestra).
    Private Shared Function Marcado(control As Control) As Boolean
        Return CBool(GetType(Control).GetField("is_visible", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(control))
    End Function

    ' J25: impresora, cantidad de mesas y tema guardados en FrmConfiguracion siguen en vigor tras reiniciar
    ' (la ventana principal muestra esas mesas); el tema llega a los formularios abiertos.
    <Fact>
    Public Sub Configuracion_impresora_mesas_y_tema_siguen_tras_reiniciar()
        Preparar()
        Dim usuarios As New FrmUsuarios()
        usuarios.Show()
        Dim login As New FrmLoginNew()
        login.Show()
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmConfiguracion
        frm.Show()
        frm.PrintDialog1.PrinterSettings.PrinterName = Entorno.ImpresoraPdf
        frm.Busqueda.PerformClick()
        Assert.Equal(Entorno.ImpresoraPdf, frm.Txt_Impresora_Factura.Text)

        frm.Cmb_Tema_Callavia.SelectedIndex = CInt(TypeDefinitions.CallaviaTema.Verde)
        Evento(frm.Cmb_Tema_Callavia, "OnSelectionChangeCommitted")
        Dim verde = CallaviaStyleManager.Instance.ObtenerColor(TypeDefinitions.CallaviaTema.Verde, TypeDefinitions.CallaviaElementType.Boton)
        Assert.Equal(verde, usuarios.btnNewUser.BackColor)
        Assert.Equal(verde, login.Confirmar.BackColor)

        frm.Cmb_Cantidad_Mesas.Text = "31"
        Evento(frm.Cmb_Cantidad_Mesas, "OnLeave")
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("cuando vuelva a abrir"))

        ' Reinicio: lo que el arranque lee de nuevo de las bases.
        Impresora_Factura = ""
        Cantidad_Mesas = 21
        GetType(CallaviaStyleManager).GetField("_currentTheme", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(CallaviaStyleManager.Instance, TypeDefinitions.CallaviaTema.Azul)
        CallaviaStyleManager.Instance.ReloadConfigurationFromDatabase()
        Carga_Configuracion()
        ConfiguradorUI.ConfigurarVentanaPrincipal()
        Assert.Equal(Entorno.ImpresoraPdf, Impresora_Factura)
        Assert.Equal(TypeDefinitions.CallaviaTema.Verde, CallaviaStyleManager.Instance.ObtenerTemaActual())
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        Assert.True(Marcado(vp.Mesa30))
        Assert.False(Marcado(vp.Mesa31))
    End Sub

    ' J25: un grupo creado en FrmGestion_Grupos con la impresora "Orden 2" y asignado a un producto en
    ' FrmConfiguracion_Inventario manda la orden de ese producto a esa impresora y no a la de ordenes.
    <Fact>
    Public Sub Grupo_de_productos_manda_su_orden_a_su_impresora()
        Preparar()
        Impresora_Orden = ""
        Impresora_Orden_2 = Entorno.ImpresoraPdf
        For i = 0 To 50 : Orden(i) = "No" : Next
        Instruccion = "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Limonada', 4000, False, '')"
        Fun_Ejecutar_Consulta("Datos")
        Instruccion = "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Arepa', 6000, False, '')"
        Fun_Ejecutar_Consulta("Datos")
        Llenar_Cmb_Productos()

        Dim conf = Global.Callavia.My.MyProject.Forms.FrmConfiguracion_Inventario
        conf.Show()
        conf.Cmb_Tipo.Text = "Grupos"
        Evento(conf.Cmb_Tipo, "OnLeave")
        Entorno.AlMostrar("FrmGestion_Grupos") = Sub(f)
                                                     Dim g = DirectCast(f, FrmGestion_Grupos)
                                                     g.Txt_Grupo.Text = "Bebidas"
                                                     g.Cmb_Impresoras.Text = "Orden 2"
                                                     g.Confirmar.PerformClick()
                                                     g.Cerrar.PerformClick()
                                                 End Sub
        conf.Gestion.PerformClick()
        Assert.Equal("Orden 2", Valor("Datos", "SELECT Impresora FROM Grupos_Productos WHERE Grupo = 'Bebidas'"))
        conf.Cmb_Item.Text = "Limonada"
        conf.Cmb_Insumo.Text = "Bebidas"
        conf.Confirmar.PerformClick()
        Assert.Equal("Bebidas", Valor("Datos", "SELECT Grupo FROM Productos WHERE Producto = 'Limonada'"))

        Nombre_Mesa = "Mesa04"
        Casilla = Global.Callavia.My.MyProject.Forms.Ventana_Principal.Mesa04
        Mesa = New FrmVentas
        Mesa.Show()
        For Each p In {"Limonada", "Arepa"}
            Mesa.Cmb_Producto.Text = p
            Evento(Mesa.Cmb_Producto, "OnLeave")
            Mesa.Txt_Cantidad.Text = "1"
            Mesa.Txt_Cantidad.GetType().GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Mesa.Txt_Cantidad, {New KeyPressEventArgs(ChrW(13))})
        Next
        Dim desde = DateTime.Now
        Mesa.Solo_Orden.PerformClick()
        Dim impreso = String.Join(vbLf, Entorno.Impresos(desde))
        Assert.True(impreso.Contains("Limonada") AndAlso Not impreso.Contains("Arepa"), impreso & String.Join(vbLf, Entorno.Dialogos))
    End Sub

    <Fact>
    Public Sub Sondeo()
        Preparar()
        Dim salida As New List(Of String)
        For Each t In {GetType(FrmUsuarios), GetType(FrmUsuarios_New), GetType(FrmConfiguracion), GetType(FrmConfiguracion_Avanzada), GetType(FrmConfiguracion_Inventario), GetType(FrmGestion_Grupos), GetType(FrmConfiguracionGeneral), GetType(FrmProgreso), GetType(FrmInformes), GetType(FrmMovimientos_Internos), GetType(FrmAyuda), GetType(FrmPanelDesarrollo), GetType(FrmInsumos_Test_Layout), GetType(FrmUsuariosNew), GetType(FrmUsuarios_Legacy), GetType(FrmConfiguracion_Desarrollo)}
            Entorno.Dialogos.Clear()
            Try
                Dim f = CType(Activator.CreateInstance(t), Form)
                f.Show()
                Esperar(Function() False, 2)
                salida.Add(t.Name & ": OK " & String.Join(" | ", Entorno.Dialogos))
                f.Close()
            Catch ex As Exception
                salida.Add(t.Name & ": " & ex.ToString() & " | " & String.Join(" | ", Entorno.Dialogos))
            End Try
        Next
        IO.File.WriteAllLines("/tmp/admin/sondeo.txt", salida)
    End Sub

End Class
