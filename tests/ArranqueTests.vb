Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection

' Arranque: primer uso, licencia, intro, inicio de sesion e informe de errores; y el asignador masivo de V1.5.
Public Class ArranqueTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
        Business_Id = Nothing
    End Sub

    Private Const Negocio As String = "{""businesses"":[{""installationCode"":""INST-77"",""businessId"":""neg-77"",""displayName"":""Cafe Sol"",""legalName"":""Cafe Sol SAS"",""webToken"":""tok-77"",""isActiveNow"":true}]," &
        """versiones"":{""callavia_desktop"":{""version"":""9.9.9.9"",""stable"":true}}}"

    ' El asistente de primer uso vincula el negocio por su codigo de instalacion y rechaza uno desconocido.
    <Fact>
    Public Sub Primer_arranque_vincula_por_codigo_y_rechaza_el_desconocido()
        Entorno.Preparar()
        Using api = Entorno.IniciarApi(Negocio)
            Dim asistente As New FrmPrimerArranque()
            asistente.Show()
            Dim estado = Campo(Of Label)(asistente, "LblEstado")
            Campo(Of TextBox)(asistente, "TxtBusinessId").Text = "NO-EXISTE"
            Llamar(asistente, "BtnConectar_Click", asistente, EventArgs.Empty)
            Assert.True(Esperar(Function() estado.Text.StartsWith("Código no encontrado")), estado.Text)

            Campo(Of TextBox)(asistente, "TxtBusinessId").Text = "INST-77"
            Llamar(asistente, "BtnConectar_Click", asistente, EventArgs.Empty)
            Assert.True(Esperar(Function() Campo(Of Panel)(asistente, "PnlConfirmacion").Visible), estado.Text)
            Llamar(asistente, "BtnContinuar_Click", asistente, EventArgs.Empty)
            Assert.True(Esperar(Function() ConfigurationService.Instance.GetConfigValue("Business_Id", "") = "neg-77"), estado.Text)
            Assert.Equal("tok-77", ConfigurationService.Instance.GetConfigValue("Webhook_Token", ""))
        End Using
    End Sub

    ' Con un negocio vinculado, la carga inicial consulta la licencia; el sustituto siempre la niega y
    ' el programa muestra FrmSinSuscripcion y se cierra. Sin servidor, pide internet (FrmSinInternet).
    <Fact>
    Public Sub Licencia_negada_muestra_sin_suscripcion_y_sin_servidor_pide_internet()
        Entorno.Preparar()
        ConfigurationService.Instance.SetConfigValue("Business_Id", "neg-77", "String", "")
        Using api = Entorno.IniciarApi(Negocio)
            Assert.Equal(LicenseStatus.Bloqueado, LicenseVerificationService.Instance.ValidarAlIniciar("CAFE SOL").Status)
            Carga_Incial()
            ' Al negar la licencia Carga_Incial cierra con Application.Exit, que deja una salida pendiente en la
            ' cola de mensajes: un dialogo la consume para que no cierre el siguiente.
            MessageBox.Show("")
        End Using
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no cuenta con una suscripción activa"))
        Assert.Equal(ConnectionState.Closed, Conexion_Datos.State)

        Entorno.Dialogos.Clear()
        Assert.Equal(LicenseStatus.RequiereInternet, LicenseVerificationService.Instance.ValidarAlIniciar("CAFE SOL").Status)
    End Sub

    ' La intro avanza su barra y se cierra sola.
    <Fact>
    Public Sub Intro_se_cierra_sola()
        Entorno.Preparar()
        Dim intro As New FrmIntro()
        intro.Show()
        Assert.True(Esperar(Function() intro.IsDisposed OrElse Not intro.Visible, 25))
    End Sub

    ' Con un usuario Propietario el arranque pide sesion; la clave errada se rechaza y la correcta deja
    ' usuario y rol en la ventana principal.
    <Fact>
    Public Sub Inicio_de_sesion_rechaza_clave_errada_y_llena_usuario_y_rol()
        Entorno.Preparar()
        Instruccion = "INSERT INTO Usuarios (Nombre, Contraseña, Rol, Activo) VALUES ('Ana', '1234', 'Propietario', 'Si')"
        Fun_Ejecutar_Consulta("Datos")
        Dim rechazo As String = Nothing
        Entorno.AlMostrar("FrmLogin_Legacy") = Sub(f)
                                                   Dim login = DirectCast(f, FrmLoginNew)
                                                   login.Cmb_Usuario.Text = "Ana"
                                                   login.Txt_Contraseña.Text = "mala"
                                                   login.Confirmar.PerformClick()
                                                   rechazo = If(login.Visible AndAlso login.Txt_Contraseña.Text = "", "rechazada", "aceptada")
                                                   login.Txt_Contraseña.Text = "1234"
                                                   login.Confirmar.PerformClick()
                                               End Sub
        Permisos_Usuario()
        Assert.Equal("rechazada", rechazo)
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Contraseña Incorrecta"))
        Assert.Equal("Ana", Global.Callavia.My.MyProject.Forms.Ventana_Principal.Txt_Usuario.Text)
        Assert.Equal("Propietario", Global.Callavia.My.MyProject.Forms.Ventana_Principal.Txt_Rol.Text)
    End Sub

    ' El informe de un error llega al API; sin servidor queda en cola y ReintentarPendientesAsync lo envia.
    <Fact>
    Public Sub Informe_de_error_llega_al_api_o_queda_en_cola()
        Entorno.Preparar()
        Dim pendientes = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "PriraDor", "error_reports_pending")
        If Directory.Exists(pendientes) Then Directory.Delete(pendientes, True)
        Dim sinServidor As New FrmErrorReport(New InvalidOperationException("fallo sin red"), "prueba")
        sinServidor.Show()
        Campo(Of Button)(sinServidor, "_btnEnviar").PerformClick()
        Assert.True(Esperar(Function() Directory.Exists(pendientes) AndAlso Directory.GetFiles(pendientes).Length = 1))

        Using api = Entorno.IniciarApi("{}")
            Dim informe As New FrmErrorReport(New InvalidOperationException("fallo de prueba"), "prueba")
            informe.Show()
            Campo(Of Button)(informe, "_btnEnviar").PerformClick()
            Assert.True(Esperar(Function() File.ReadAllText(api.Archivo).Contains("fallo de prueba")))
            FrmErrorReport.ReintentarPendientesAsync()
            Assert.True(Esperar(Function() File.ReadAllText(api.Archivo).Contains("fallo sin red")))
            Assert.True(Esperar(Function() Directory.GetFiles(pendientes).Length = 0))
        End Using
    End Sub

    ' Los insumos marcados se asignan a los productos marcados y se descuentan al vender en el POS.
    <Fact>
    Public Sub Asignador_masivo_crea_recetas_que_la_venta_descuenta()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        Dim svc = V15DataServiceFactory.GetService()
        svc.ExecuteNonQuery("INSERT INTO insumos (nombre, costo, inventario) VALUES ('Pan', 500, 100)")
        svc.ExecuteNonQuery("INSERT INTO insumos (nombre, costo, inventario) VALUES ('Carne', 1500, 50)")
        svc.ExecuteNonQuery("INSERT INTO productos (nombre, precio, activo) VALUES ('Perro', 8000, 1)")

        Dim asignador As New FrmAsignadorMasivoV15()
        asignador.Show()
        Dim insumos = asignador.GridInsumos
        For Each fila As DataGridViewRow In insumos.Rows
            fila.Cells("Sel").Value = True
            fila.Cells("Cantidad").Value = If(CStr(fila.Cells("Insumo").Value) = "Pan", 1.0, 0.5)
        Next
        asignador.GridProductos.Rows(0).Cells("Sel").Value = True
        asignador.BtnAsignar.PerformClick()
        Assert.Equal(2, CInt(svc.ExecuteScalar("SELECT COUNT(*) FROM recetas")))
        Assert.Equal(1250.0, CDbl(svc.ExecuteScalar("SELECT costo FROM productos WHERE nombre = 'Perro'")))

        Dim producto = CInt(svc.ExecuteScalar("SELECT id FROM productos WHERE nombre = 'Perro'"))
        VentaV15Service.RegistrarVenta({New VentaV15Service.LineaVenta With {.ProductoId = producto, .Nombre = "Perro", .Cantidad = 3, .Precio = 8000}}.ToList(),
                                       {New VentaV15Service.PagoVenta With {.Medio = "Efectivo", .Monto = 24000}}.ToList(), 0, "", "local")
        Assert.Equal(97.0, CDbl(svc.ExecuteScalar("SELECT inventario FROM insumos WHERE nombre = 'Pan'")))
        Assert.Equal(48.5, CDbl(svc.ExecuteScalar("SELECT inventario FROM insumos WHERE nombre = 'Carne'")))
    End Sub

End Class
