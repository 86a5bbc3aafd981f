' Runs the whole application startup. It resolves the database folder, opens the three Access
' databases and loads company data: configuration-service values come first, and the PRINCIPAL
' table fills the gaps. It then applies theme colours, logo and background, runs the first-start
' wizard or background linking, validates the licence and lays out the table buttons. All steps
' share module-level state: Ruta, the shared Comando/Lector/Instruccion objects, the connections
' and the colour globals. Each step that runs a reader must close it before the next one, and
' Comando.Connection is switched between the configuration and data databases as it goes.
' Carga_Incial_UltimoPaso records the last step reached. Option Compare Text makes every = and <>
' string comparison here case-insensitive, including the Pc_Auxiliar and Nombre_Pc checks.
Option Compare Text

Imports System.Management
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.OleDb.OleDbCommand
Imports System.IO
Imports System.Deployment.Application

Partial Module Funciones

    '--------------------------------------------------------------------{CARGADO Y DESCARGADO DE CONFIGURACION INICIAL, LOGO, FONDO, ETC}--------------------------------------------------------------------

    Public Sub Carga_Incial()

        ' The step marker is overwritten at each stage, so after a failure its value shows how far
        ' startup got.
        Variables_Generales.Carga_Incial_UltimoPaso = "1-Inicio"

        Dim DataTable As DataTable
        Dim Ultimo_ID_Registrado As String

        'RESTRICCION PARA ESTABLECER Txt_Buscador
        Restriccion = "Carga"
        ' Restriccion must be set before this call, because the call reads it. The check on Ruta
        ' below relies on Ruta being available once this call returns.
        Restricciones.Restriccion_Version()

        ' The inline If turns Nothing into the literal "null", so the marker can tell a missing
        ' path from an empty one.
        Variables_Generales.Carga_Incial_UltimoPaso = "2-PostCarga (Ruta=" & If(Ruta Is Nothing, "null", Ruta) & ")"

        'VERIFICAR QUE SE OBTUVO UNA RUTA VALIDA ANTES DE CONTINUAR
        If String.IsNullOrEmpty(Ruta) Then
            ' Startup stops here before any connection string is built, since every database file
            ' name is appended to Ruta.
            MsgBox("Error crítico: No se pudo determinar la ruta de la base de datos." & vbNewLine & vbNewLine &
                   "Nombre de PC: " & Nombre_Pc & vbNewLine &
                   "Verifique la configuración en Restricciones.vb" & vbNewLine & vbNewLine &
                   "La aplicación no puede continuar sin esta información.",
                   MsgBoxStyle.Critical, "Error de Inicialización")
            Return
        End If

        'ASEGURAR QUE LA RUTA TERMINE EN BARRA INVERTIDA
        If Not Ruta.EndsWith("\") Then
            ' File names are concatenated straight onto Ruta, so without the separator a folder
            ' C:\App would produce C:\AppDatos.accdb instead of C:\App\Datos.accdb.
            Ruta = Ruta & "\"
        End If

        '2. PARA PCS AUXILIARES----------------------------------------------------------------------

        'Config_Auxiliar(1) ALISTAR LAS RUTAS DEL *ACCESS*
        'Config_Auxiliar(2) ESTABLECER BASES DE DATO "DATOS" y "REGISTROS"
        'Config_Auxiliar(3) ESTABLECER BASE DE DATOS "CONFIGURACION"

        'CONFIGURACION DE RUTAS SEGUN TIPO DE PC AUXILIAR
        If Pc_Auxiliar = "Si" Or Pc_Auxiliar = "Caja" Then Config_Auxiliar(1)

        'ASEGURAR PLANTILLAS BD - copia Datos.accdb/Registros.accdb de templates si no existen
        Try
            ' Any exception from preparing the template databases is swallowed, and the
            ' connections below are created whether or not the files exist.
            EnsureBDTemplates(Ruta)
        Catch ex As Exception

        End Try
        '-{BASE DE DATOS}---------------------------------

        'ESTABLECER BASES DE DATOS
        Conexion_Datos = New OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;" & _
        "Data Source=" & Ruta & "Datos.accdb;" & _
        "Persist Security Info=False;")

        ' Registros.accdb holds the Ingresos table, which is queried near the end of this method
        ' to take the last registered ID.
        Conexion_Registros = New OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;" & _
        "Data Source=" & Ruta & "Registros.accdb;" & _
        "Persist Security Info=False;")

        ' Config.accdb holds the Configuracion table, which gives the subscription limit, the
        ' upgrade flag and the version column. This connection is closed near the end of this
        ' method.
        Conexion_Configuracion = New OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;" & _
         "Data Source=" & Ruta & "Config.accdb;" & _
         "Persist Security Info=False;")

        '3. ABRIR CONEXION A LAS BD DE "CONFIGURACION" "DATOS" y "REGISTROS"
        Conectarse()

        'CARGAR Business_Id, Nombre_Empresa Y DATOS DE CONTACTO DESDE ConfigService
        Try
            ' Business_Id viene de ConfigService.
            Dim bizIdFromConfig As String = ConfigurationService.Instance.GetConfigValue("Business_Id", "")
            ' Each configuration-service value replaces the global only when it is non-empty.
            ' Otherwise the global keeps whatever it already held, and the PRINCIPAL read below
            ' may fill it.
            If Not String.IsNullOrEmpty(bizIdFromConfig) Then Business_Id = bizIdFromConfig

            ' Resto del branding desde ConfigService.
            Dim nombreComercial As String = ConfigurationService.Instance.GetConfigValue("Nombre_Comercial", "")
            ' The null-conditional call means a missing local value yields Nothing, which
            ' IsNullOrEmpty treats the same as an empty string.
            If String.IsNullOrEmpty(nombreComercial) Then
                ' Fallback: el valor guardado en LocalConfig[LicenseEmpresa].
                nombreComercial = LocalConfigurationService.Instance.GetValue("LicenseEmpresa", "")?.ToString()
            End If
            If Not String.IsNullOrEmpty(nombreComercial) Then Nombre_Empresa = nombreComercial

            ' Si Business_Id esta poblado pero LicenseEmpresa vacio,
            ' persistir Nombre_Empresa para las proximas cargas.
            If Not String.IsNullOrEmpty(bizIdFromConfig) Then
                ' The local name is written only when a Business_Id came from the service, the
                ' local LicenseEmpresa is still empty and a company name is known. Later starts
                ' then find it through the fallback above.
                Dim lectorLicenseEmpresa As String = LocalConfigurationService.Instance.GetValue("LicenseEmpresa", "")?.ToString()
                If String.IsNullOrEmpty(lectorLicenseEmpresa) Then
                    If Not String.IsNullOrEmpty(Nombre_Empresa) Then
                        ' The stored value is normalised, so a name of " Mi Tienda " is saved as
                        ' "MI TIENDA".
                        LocalConfigurationService.Instance.SetValue("LicenseEmpresa", Nombre_Empresa.Trim().ToUpper())
                    End If
                End If
            End If

            ' The contact fields are read one by one inside the same Try. If the service throws
            ' partway through, the fields already read keep their new values and the rest keep
            ' their old ones.
            Dim nitEmpresa As String = ConfigurationService.Instance.GetConfigValue("NIT_Empresa", "")
            If Not String.IsNullOrEmpty(nitEmpresa) Then Nit_Empresa = nitEmpresa

            Dim telEmpresa As String = ConfigurationService.Instance.GetConfigValue("Telefono_Empresa", "")
            If Not String.IsNullOrEmpty(telEmpresa) Then Telefono = telEmpresa

            Dim dirEmpresa As String = ConfigurationService.Instance.GetConfigValue("Direccion_Empresa", "")
            If Not String.IsNullOrEmpty(dirEmpresa) Then Direccion_Empresa = dirEmpresa

            Dim ciudadEmpresa As String = ConfigurationService.Instance.GetConfigValue("Ciudad_Empresa", "")
            If Not String.IsNullOrEmpty(ciudadEmpresa) Then Ciudad_Empresa = ciudadEmpresa
        Catch
            ' Si ConfigService no esta listo aun, las siguientes operaciones online lo reintentaran
        End Try

        '4. CARGAR CONFIGURACION (DATOS, FONDO, IMAGEN, COLORES)
        '################################################################################################################################################
        If Pc_Auxiliar = "Si" Or Pc_Auxiliar = "Caja" Then Config_Auxiliar(2)

        ' A "Caja" PC runs configuration steps 2 and 3, a "Si" PC runs only step 2, and
        ' "Principal" runs neither.
        If Pc_Auxiliar = "Caja" Then Config_Auxiliar(3)


        ' Only the principal PC opens the online database. The client and arqueo synchronisation
        ' at the end of this method is gated on the same condition.
        If Pc_Auxiliar = "Principal" Then
            'CONECTAR BD ONLINE
            Conectar_BD_Online()
        End If

        ' These four menu entries are shown only on the two listed machine names. Because of
        ' Option Compare Text, the name match ignores case.
        If Nombre_Pc = "DEV-PC01" Or Nombre_Pc = "DEV-PC02" Then Ventana_Principal.ConsolidadoToolStripMenuItem.Visible = True
        If Nombre_Pc = "DEV-PC01" Or Nombre_Pc = "DEV-PC02" Then Ventana_Principal.PresupuestoToolStripMenuItem.Visible = True
        If Nombre_Pc = "DEV-PC01" Or Nombre_Pc = "DEV-PC02" Then Ventana_Principal.ControlCajaToolStripMenuItem.Visible = True
        If Nombre_Pc = "DEV-PC01" Or Nombre_Pc = "DEV-PC02" Then Ventana_Principal.EstadoDeResultadosToolStripMenuItem.Visible = True

        ' The defaults mean that an empty Configuracion table never triggers an upgrade, and a
        ' non-network deployment never rewrites the version.
        Dim Actualizacion_Programa As String = "No"
        Dim VersionFormateada2 As String = "0"
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then

            Dim v As Version = System.Deployment.Application.ApplicationDeployment. _
               CurrentDeployment.CurrentVersion

            VersionFormateada2 = String.Format("{0}.{1}.{2}.{3}", _
                v.Major, v.Minor, v.Build, v.Revision)
        End If

        'ACTUALIZAR VERSION DEL SISTEMA
        Comando.CommandType = CommandType.Text
        ' The shared command is pointed at the configuration database here and switched back to
        ' Datos after the version update.
        Comando.Connection = Conexion_Configuracion
        Instruccion = "Select * FROM Configuracion"
        Comando.CommandText = Instruccion
        Lector = Comando.ExecuteReader
        If Lector.HasRows Then
            While Lector.Read()
                ' The code reads column 1 as the subscription date and column 2 as the upgrade
                ' flag. If there are several rows, the last row read wins. The licence check later
                ' assigns Variables_Generales.Limite_Suscripcion from the licence result.
                Limite_Suscripcion = CDate(Lector.GetValue(1))
                Actualizacion_Programa = Lector.GetValue(2)
            End While
        End If
        ' The reader must be closed before the UPDATE and the following ExecuteReader calls,
        ' because they reuse the same shared command.
        Lector.Close()
        ' The UPDATE runs only when a real deployed version string was produced, so neither the
        ' default "0" nor an empty string is ever written.
        If VersionFormateada2 <> "0" Then
            If VersionFormateada2 <> "" Then
                Instruccion = "UPDATE Configuracion SET Version = '" & VersionFormateada2 & "' "
                Fun_Ejecutar_Consulta("Configuracion")
            End If
        End If

        'VOLVER A COMANDO PRINCIPAL BD DATOS
        Comando.Connection = Conexion_Datos
        '################################################################################################################################################

        'CARGAR ULTIMOS DATOS INGRESADOS A "Ventana_Principal" DESDE BD PRINCIPAL {DATOS}

        Variables_Generales.Carga_Incial_UltimoPaso = "3-SELECT PRINCIPAL"
        ' The shared command now runs on the Datos connection, and each row of PRINCIPAL drives
        ' branding, colours, logo and window configuration.
        Instruccion = "Select * FROM PRINCIPAL"
        Comando.CommandText = Instruccion
        Lector = Comando.ExecuteReader
        If Lector.HasRows Then
            While Lector.Read()
                Variables_Generales.Carga_Incial_UltimoPaso = "4-PRINCIPAL Read"
                ' Si Business_Id no esta en memoria se lee todo de PRINCIPAL;
                ' si ya esta, solo se completan los campos que falten.
                ' Ruta y colores se leen siempre de PRINCIPAL.
                If String.IsNullOrEmpty(Business_Id) Then
                    ' This branch reads ordinals 0 and 4 to 8 as Business_Id, name, NIT, phone,
                    ' city and address. A DBNull becomes an empty string rather than raising an
                    ' error.
                    Business_Id = If(IsDBNull(Lector.GetValue(0)), "", Lector.GetValue(0).ToString())
                    Nombre_Empresa = If(IsDBNull(Lector.GetValue(4)), "", Lector.GetValue(4).ToString())
                    Nit_Empresa = If(IsDBNull(Lector.GetValue(5)), "", Lector.GetValue(5).ToString())
                    Telefono = If(IsDBNull(Lector.GetValue(6)), "", Lector.GetValue(6).ToString())
                    Ciudad_Empresa = If(IsDBNull(Lector.GetValue(7)), "", Lector.GetValue(7).ToString())
                    Direccion_Empresa = If(IsDBNull(Lector.GetValue(8)), "", Lector.GetValue(8).ToString())
                Else
                    HidratarDesdePrincipalSiFaltante(Lector)
                End If
                ' Columns 9 and 10 hold file names relative to the database folder. For example,
                ' "fondo.jpg" becomes Ruta plus "fondo.jpg".
                Ruta_Fondo = Ruta & Lector.GetValue(9)
                Ruta_Imagen = Ruta & Lector.GetValue(10)

                ' Color.FromName does not fail on an unrecognised name. It returns a colour whose
                ' ARGB value is zero, which then flows into the four colour globals.
                Dim Color1 As Color = Color.FromName(Lector.GetValue(11))
                Dim Color2 As Color = Color.FromName(Lector.GetValue(12))
                Dim Color3 As Color = Color.FromName(Lector.GetValue(13))
                Dim Color4 As Color = Color.FromName(Lector.GetValue(14))

                Color_Fondo = Color1
                Color_Form = Color2
                Color_Form_Oscuro = Color3
                Color_Label = Color4
                Variables_Generales.Carga_Incial_UltimoPaso = "4a-PRINCIPAL Colores legacy leidos"

                ' Override de tema si la empresa usa un tema registrado.
                ' El tema Personalizado no se toca aqui; sigue el legacy.
                Variables_Generales.Carga_Incial_UltimoPaso = "4aa-PreTemaOverride (BusinessId=" & If(String.IsNullOrEmpty(Business_Id), "null", Business_Id) & ")"
                If Not String.IsNullOrEmpty(Business_Id) Then
                    Try
                        Dim nombreTema As String = ConfigurationService.Instance.GetConfigValue("Tema_Callavia_Actual", "")
                        Dim temaEnum As TypeDefinitions.CallaviaTema
                        ' The enum parse uses the case-sensitive overload, so a stored theme name
                        ' that differs only in case is ignored. The Personalizado theme also keeps
                        ' the legacy PRINCIPAL colours.
                        If Not String.IsNullOrEmpty(nombreTema) AndAlso [Enum].TryParse(nombreTema, temaEnum) AndAlso temaEnum <> TypeDefinitions.CallaviaTema.Personalizado Then
                            Dim colorPrimario As Color = CallaviaStyleManager.Instance.ObtenerColor(temaEnum, TypeDefinitions.CallaviaElementType.Boton)
                            Color_Form = colorPrimario
                            ' The dark variant scales each channel to 75 percent. For example, a
                            ' primary colour of (200, 100, 40) gives (150, 75, 30).
                            Color_Form_Oscuro = Color.FromArgb(CInt(colorPrimario.R * 0.75), CInt(colorPrimario.G * 0.75), CInt(colorPrimario.B * 0.75))
                            Color_Fondo = Color.White
                            ' The label colour is chosen to contrast with the primary colour,
                            ' while the background becomes plain white.
                            Color_Label = CallaviaStyleManager.ObtenerColorTextoContraste(colorPrimario)
                        End If
                    Catch
                        ' Sin tema resuelto localmente, el legacy queda como fallback.
                    End Try
                End If
                Variables_Generales.Carga_Incial_UltimoPaso = "4ab-PostTemaOverride"

                ' Carga del logo con prioridad: Logo_RutaLocal (archivo local) > Logo_URL
                ' (descarga por red) > Ruta_Imagen legacy (PRINCIPAL).
                Dim logoURL As String = ""
                Try
                    ' Any failure reading the key leaves logoURL empty, which skips the download
                    ' route.
                    logoURL = ConfigurationService.Instance.GetConfigValue("Logo_URL", "")
                Catch ex As Exception
                    logoURL = ""
                End Try

                Dim logoRutaLocal As String = ""
                Try
                    logoRutaLocal = ConfigurationService.Instance.GetConfigValue("Logo_RutaLocal", "")
                Catch
                End Try

                Dim logoCargadoPorConfig As Boolean = False

                ' Ruta 1: archivo local (sin red)
                If Not String.IsNullOrEmpty(logoRutaLocal) AndAlso System.IO.File.Exists(logoRutaLocal) Then
                    Try
                        Ventana_Principal.Logo.Image = Image.FromFile(logoRutaLocal)
                        logoCargadoPorConfig = True
                    Catch
                        ' Si falla (archivo dañado o bloqueado), se pasa a la Ruta 2.
                    End Try
                End If

                ' Ruta 2: descarga HTTP desde Logo_URL
                If Not logoCargadoPorConfig AndAlso Not String.IsNullOrWhiteSpace(logoURL) AndAlso logoURL.StartsWith("http", StringComparison.OrdinalIgnoreCase) Then
                    ' A Nothing result leaves logoCargadoPorConfig False, so the legacy file route
                    ' below is still tried.
                    Dim logoImagen As Image = ImageDownloadService.DescargarImagen(logoURL)
                    If logoImagen IsNot Nothing Then
                        Ventana_Principal.Logo.Image = logoImagen
                        logoCargadoPorConfig = True
                    End If
                End If

                ' Ruta 3 (legacy): archivo en la ruta de PRINCIPAL
                Variables_Generales.Carga_Incial_UltimoPaso = "4c-PreLogoLegacy"
                ' The legacy image is used only when neither configured source produced a logo.
                ' Any error is ignored and leaves the logo unchanged.
                If Not logoCargadoPorConfig AndAlso Not Ruta_Imagen Is Nothing AndAlso File.Exists(Ruta_Imagen) Then
                    Try
                        Ventana_Principal.Logo.Image = Image.FromFile(Ruta_Imagen)
                    Catch
                    End Try
                End If
                Variables_Generales.Carga_Incial_UltimoPaso = "4d-PreConfigurarVentanaPrincipal"
                Try
                    ' The window configuration runs after the final colour globals are set, so
                    ' that it picks up either the theme override or the legacy colours.
                    ConfiguradorUI.ConfigurarVentanaPrincipal()
                Catch exCfg As Exception
                    Variables_Generales.Carga_Incial_UltimoPaso = "4d-ConfigurarVentanaPrincipal ERROR: " & exCfg.Message
                End Try
                Variables_Generales.Carga_Incial_UltimoPaso = "4e-PostConfigurarVentanaPrincipal"
            End While
        End If

        ' If PRINCIPAL has no rows, Ruta_Fondo, Ruta_Imagen and the colours keep whatever values
        ' they had before this method ran.
        Lector.Close()

        Try
            ' Errors from the checks are discarded, and startup continues.
            Verificaciones()
        Catch

        End Try
        Variables_Generales.Carga_Incial_UltimoPaso = "4f-PreTrimNombreEmpresa"
        ' The If coalesces Nothing to an empty string, so the Trim cannot fail on a missing name.
        Nombre_Empresa = If(Nombre_Empresa, "").Trim()
        Try
            Dim fondoRutaLocal As String = ""
            Try
                fondoRutaLocal = ConfigurationService.Instance.GetConfigValue("Fondo_RutaLocal", "")
            Catch
            End Try
            ' A configured local background takes priority over the PRINCIPAL file. If neither
            ' file exists, the current background is left as it is.
            If Not String.IsNullOrEmpty(fondoRutaLocal) AndAlso System.IO.File.Exists(fondoRutaLocal) Then
                Ventana_Principal.BackgroundImage = Image.FromFile(fondoRutaLocal)
            ElseIf Not String.IsNullOrEmpty(Ruta_Fondo) AndAlso System.IO.File.Exists(Ruta_Fondo) Then
                Ventana_Principal.BackgroundImage = Image.FromFile(Ruta_Fondo)
            End If
        Catch ex As Exception

        End Try
        Ventana_Principal.Text() = "Callavia"

        Variables_Generales.Carga_Incial_UltimoPaso = "4b-PreVerificaciones"
        '----------------------------------------------------------------------
        ' VINCULACION AUTOMATICA: si hay Business_Id se lanza la vinculacion en background.
        ' En el primer arranque (Business_Id vacio) el usuario pasa por FrmPrimerArranque.
        Try

            ' When only the old key "BusinessId" exists, its value is copied to "Business_Id" and
            ' the old key is deleted, so later reads use just one name.
            If String.IsNullOrEmpty(ConfigurationService.Instance.GetConfigValue("Business_Id", "")) Then
                ' Migrar la clave antigua "BusinessId" a la clave canonica "Business_Id".
                Dim bizIdConfig As String = ConfigurationService.Instance.GetConfigValue("BusinessId", "")
                If Not String.IsNullOrEmpty(bizIdConfig) Then
                    ConfigurationService.Instance.SetConfigValue("Business_Id", bizIdConfig, "String", "ID del negocio para sincronizacion (clave canonica)")
                    ConfigurationService.Instance.DeleteConfigValue("BusinessId")
                End If
            End If

            Dim bizIdVinculacion As String = ConfigurationService.Instance.GetConfigValue("Business_Id", "")

            ' An empty Business_Id after the migration sends the user through the first-start
            ' wizard before anything else continues.
            If String.IsNullOrEmpty(bizIdVinculacion) Then
                ' Sin Business_Id: primer arranque, o el Business_Id fue borrado.
                ' En ambos casos se ejecuta el wizard completo.

                ' Ocultar la ventana principal para que no aparezca detras del wizard.
                Try : Ventana_Principal.Hide() : Catch : End Try

                Dim wizard As New FrmPrimerArranque()
                ' Any result other than OK closes the connections and leaves this method, so
                ' startup never goes on without a Business_Id.
                If wizard.ShowDialog() <> DialogResult.OK Then
                    ' El usuario cancelo el wizard: no se arranca sin Business_Id.
                    CerrarConexionesYSalir()
                    Exit Sub
                End If

                ' 1. Obtenemos el ID recién configurado por el Wizard
                bizIdVinculacion = ConfigurationService.Instance.GetConfigValue("Business_Id", "")
                ' 2. Hidratar variables inmediatamente para evitar el reinicio
                Try
                    ' Unlike the first hydration block, NIT, phone, address and city are assigned
                    ' even when the service returns empty. This replaces any earlier values with
                    ' what the wizard saved.
                    Dim nombreAux As String = ConfigurationService.Instance.GetConfigValue("Nombre_Comercial", "")

                    ' Fallback: LicenseEmpresa en LocalConfig.
                    If String.IsNullOrEmpty(nombreAux) Then
                        nombreAux = LocalConfigurationService.Instance.GetValue("LicenseEmpresa", "")?.ToString()
                    End If

                    If Not String.IsNullOrEmpty(nombreAux) Then Nombre_Empresa = nombreAux
                    Nit_Empresa = ConfigurationService.Instance.GetConfigValue("NIT_Empresa", "")
                    Telefono = ConfigurationService.Instance.GetConfigValue("Telefono_Empresa", "")
                    Direccion_Empresa = ConfigurationService.Instance.GetConfigValue("Direccion_Empresa", "")
                    Ciudad_Empresa = ConfigurationService.Instance.GetConfigValue("Ciudad_Empresa", "")
                    Business_Id = bizIdVinculacion
                Catch
                End Try

                ' 3. Recargar colores y logo sin reiniciar la aplicación
                Try
                    ' Leer la configuracion que acaba de escribir FrmPrimerArranque
                    CallaviaStyleManager.Instance.ReloadConfigurationFromDatabase()

                    ' The theme is taken from Variables_Generales after the style manager reloads
                    ' from the database, rather than from the configuration key read earlier. The
                    ' darkening and contrast rules match the earlier override.
                    Dim temaReload As TypeDefinitions.CallaviaTema = Variables_Generales.Tema_Callavia_Actual
                    If temaReload <> TypeDefinitions.CallaviaTema.Personalizado Then
                        Dim colorPrimario As Color = CallaviaStyleManager.Instance.ObtenerColor(temaReload, TypeDefinitions.CallaviaElementType.Boton)
                        Color_Form = colorPrimario
                        Color_Form_Oscuro = Color.FromArgb(CInt(colorPrimario.R * 0.75), CInt(colorPrimario.G * 0.75), CInt(colorPrimario.B * 0.75))
                        Color_Fondo = Color.White
                        Color_Label = CallaviaStyleManager.ObtenerColorTextoContraste(colorPrimario)

                        Try
                            ConfiguradorUI.ConfigurarVentanaPrincipal()
                        Catch ex As Exception
                            ' El siguiente reinicio re-aplicará el color.
                        End Try
                    End If
                Catch ex As Exception
                    ' Si falla, el siguiente reinicio cargará el tema correcto
                End Try
                Try
                    ' Only the local logo and background paths are reapplied here. The URL
                    ' download route is not used on this path.
                    Dim rutaLogoLocal As String = ConfigurationService.Instance.GetConfigValue("Logo_RutaLocal", "")
                    If Not String.IsNullOrEmpty(rutaLogoLocal) AndAlso System.IO.File.Exists(rutaLogoLocal) Then
                        Ventana_Principal.Logo.Image = Image.FromFile(rutaLogoLocal)
                    End If
                    Dim rutaFondoLocal As String = ConfigurationService.Instance.GetConfigValue("Fondo_RutaLocal", "")
                    If Not String.IsNullOrEmpty(rutaFondoLocal) AndAlso System.IO.File.Exists(rutaFondoLocal) Then
                        Ventana_Principal.BackgroundImage = Image.FromFile(rutaFondoLocal)
                    End If
                Catch ex As Exception
                End Try

                ' Mostrar la Ventana Principal ya configurada
                Try : Ventana_Principal.Show() : Catch : End Try
            End If

            ' This holds both when a Business_Id already existed and when the wizard has just
            ' produced one.
            If Not String.IsNullOrEmpty(bizIdVinculacion) Then

                ' The linking work runs off the UI thread, and Tarea_Arranque keeps the task
                ' reference. Inside it, the local outbox is emptied before credentials are
                ' fetched, and a failure in any step skips the rest of the inner Try. The log
                ' upload still runs afterwards.
                Tarea_Arranque = Task.Run(Sub()
                             Try
                                 ' Vaciar la cola local de eventos antes del primer login.
                                 SyncOutboxService.Instance.VaciarLoteLocal()

                                 Dim creds As ClientAuthService.CredencialesVinculacion = ClientAuthService.Instance.ObtenerYValidarCredenciales()


                                 ' Linking starts only when credentials carry a displayable
                                 ' company ID. Otherwise the skip is logged and linking waits for
                                 ' a later run.
                                 If creds IsNot Nothing AndAlso Not String.IsNullOrEmpty(creds.IdEmpresaMostrar) Then
                                     SyncVincularService.Instance.IniciarVinculacion(creds.IdEmpresaMostrar)
                                 Else
                                     LogService.Instance.Log(TypeDefinitions.LogType.ConfigInfo, "VINCULACION_STARTUP_SKIP", "IdEmpresaMostrar no disponible al arrancar: vinculacion pospuesta")
                                 End If

                                 ' The null-conditional passes Nothing when no credentials came
                                 ' back. Each of the two clean-up calls has its own Try, so one
                                 ' failing does not stop the other.
                                 Try : ConfigurationRequestService.Instance.ReconciliarBinariosDesdeConfig(creds?.IdEmpresaMostrar) : Catch : End Try
                                 Try : ConfigurationRequestService.Instance.PurgarPendientesDescartadosSiQueda() : Catch : End Try
                             Catch
                             End Try

                             ' Enviar los logs acumulados durante el arranque.
                             Try : SyncOutboxService.Instance.PostSync_Logs() : Catch : End Try

                         End Sub)

            End If

        Catch
        End Try

        ' Cargar formato de impresión desde la nube
        Try
            ' "POS" is the default format when the key is absent. If the service throws,
            ' Formato_Impresion keeps its previous value.
            Formato_Impresion = ConfigurationService.Instance.GetConfigValue("Formato_Impresion", "POS")
        Catch
        End Try

        '-{Version_del_Software}----------------------------------------
        'VALIDACION DE ACTIVACION
        Try
            ' PCs de administración interna: usar el nombre del equipo
            Dim bizNombre As String
            ' The licence check uses the machine name on the two listed PCs. Elsewhere it uses the
            ' locally stored company name, with Nombre_Empresa as the default and again as the
            ' fallback when the stored value is blank.
            If Nombre_Pc = "DEV-PC01" OrElse Nombre_Pc = "DEV-PC02" Then
                bizNombre = Environment.MachineName.ToUpper()
            Else
                ' En PCs de cliente se usa el nombre guardado localmente.
                bizNombre = LocalConfigurationService.Instance.GetValue("LicenseEmpresa", Nombre_Empresa)?.ToString()
                If String.IsNullOrWhiteSpace(bizNombre) Then
                    bizNombre = Nombre_Empresa
                End If
            End If

            ' Se repite solo si el usuario toca "Reintentar" en FrmSinInternet.
            Dim result As LicenseValidationResult
            Dim acceso As Boolean = False
            ' Valido and Advertencia end the loop. RequiereInternet repeats it only when the
            ' dialog returns Retry, and Bloqueado always exits. Any other status leaves acceso
            ' False, so ValidarAlIniciar is called again at once.
            Do
                result = LicenseVerificationService.Instance.ValidarAlIniciar(bizNombre)

                Select Case result.Status
                    Case LicenseStatus.Valido, LicenseStatus.Advertencia
                        acceso = True

                    Case LicenseStatus.RequiereInternet
                        ' Necesita conexión para validar la licencia.
                        Dim frmSinInt As New FrmSinInternet() With {.EmpresaNombre = Nombre_Empresa}
                        Using frmSinInt
                            If frmSinInt.ShowDialog() <> DialogResult.Retry Then
                                CerrarConexionesYSalir() : Exit Sub
                            End If
                            ' Retry: se vuelve a validar.
                        End Using

                    Case LicenseStatus.Bloqueado
                        ' PcAuthorized separates the two blocked cases: this PC is not allowed by
                        ' the subscription, or the subscription itself has expired.
                        If Not result.PcAuthorized Then
                            ' Esta PC no está autorizada en la suscripción vigente.
                            Dim frmPcNo As New FrmPcNoAutorizada() With {
                                .EmpresaNombre = Nombre_Empresa,
                                .RutaAyudaRemota = ObtenerRutaAyudaRemota()
                            }
                            Using frmPcNo
                                frmPcNo.ShowDialog()
                            End Using
                        Else
                            ' Suscripción vencida.
                            Dim frmSinSus As New FrmSinSuscripcion() With {
                                .EmpresaNombre = Nombre_Empresa,
                                .RutaAyudaRemota = ObtenerRutaAyudaRemota(),
                                .CodigoError = "NX-SUB-001"
                            }
                            Using frmSinSus
                                frmSinSus.ShowDialog()
                            End Using
                        End If
                        ' Both blocked dialogs end here, closing the connections and leaving
                        ' startup whatever the user chose.
                        CerrarConexionesYSalir() : Exit Sub
                End Select
            Loop While Not acceso

            ' Guardar el límite de la suscripción
            Variables_Generales.Limite_Suscripcion = result.SubscriptionLimit

            ' Si la suscripción está por vencer, avisar con MsgBox.
            If result.Status = LicenseStatus.Advertencia Then
                ' The warning message is shown only after access is granted, and it does not stop
                ' startup.
                MsgBox(result.Message, MsgBoxStyle.Exclamation, Nombre_Empresa)
            End If
        Catch ex As Exception
            ' Any exception during the licence check, including one thrown by its dialogs, stops
            ' the application.
            MsgBox("Error al verificar la activación del programa. Contacte a Callavia Digital." & vbNewLine & ex.Message, MsgBoxStyle.Critical, Nombre_Empresa)
            CerrarConexionesYSalir()
            Exit Sub
        End Try

        'GUARDAR ID DESDE INGRESOS DIARIOS
        Instruccion = "Select MAX(ID) As ID FROM Ingresos"
        ' MAX over an empty Ingresos table still returns one row, with a DBNull value. So Rows(0)
        ' exists, and ToString gives an empty string.
        Dim AdaptadorSqlBuscar As New OleDbDataAdapter(Instruccion, Conexion_Registros)
        DataTable = New DataTable
        AdaptadorSqlBuscar.Fill(DataTable)
        Ultimo_ID_Registrado = DataTable.Rows(0)("ID").ToString

        ' An empty result becomes 0, and implicit conversion stores it in the string as "0". For
        ' example, a table whose largest ID is 152 writes '152' into Principal.ID.
        If Ultimo_ID_Registrado = "" Then Ultimo_ID_Registrado = 0
        Instruccion = "UPDATE Principal Set "
        Instruccion = Instruccion & "ID ='" & Ultimo_ID_Registrado & "' "
        Fun_Ejecutar_Consulta("Datos")


        Llenar_Cmb_Productos()


        'RESTRICCION PARA RUTA EN BD {CARGA_INICIAL}
        Restriccion = "Inicial"
        ' This is the second restriction step, run after the licence is confirmed and the product
        ' list is loaded.
        Restricciones.Restriccion_Version()

        'Si "Upgrade" esta en "Si" se lanza la actualizacion del software
        Comando.Connection = Conexion_Configuracion
        ' The flag is reset to "No" before the update is started. Otherwise the upgrade would
        ' start again on every later start.
        If Actualizacion_Programa = "Si" Then
            Instruccion = "UPDATE Configuracion SET Upgrade = 'No'"
            Comando.CommandText = Instruccion
            Comando.ExecuteNonQuery()
            Ventana_Principal.ActualizarSoftwareToolStripMenuItem.PerformClick()
        End If
        ' Nothing after this point uses the configuration connection, and the shared command is
        ' returned to Datos below.
        Conexion_Configuracion.Close()

        'PREGUNTAR USUARIO AL INICIO
        If Nombre_Pc <> "DEV-PC02" And Nombre_Pc <> "J-OFICINA" And Nombre_Pc <> "CALLAVIA-SF" Then
            ' The user prompt is skipped only on the three listed machine names, and the
            ' comparisons ignore case.
            FrmIntro.ShowDialog()
        End If
        '##############################################################################

        Restriccion = "Inicial-2"
        Restricciones.Restriccion_Version()


        'RESTRICCIONES DE USUARIOS Y CONFIGURACIONES
        Permisos_Usuario()
        ' These calls run after the user dialog, so the permissions and settings they apply follow
        ' whoever was chosen in it.
        Carga_Configuracion()
        Comprobacion_Restricciones()


        'COMPROBACIONES INICIALES
        Comando.CommandType = CommandType.Text
        ' The table queries below need the shared command on the Datos connection, because the
        ' configuration connection was just closed.
        Comando.Connection = Conexion_Datos

        'PERSONALIZAR MESAS
        Variables_Generales.Carga_Incial_UltimoPaso = "5-OcultarMesas (Cantidad_Mesas=" & Cantidad_Mesas & ")"
        ' With exactly 3 tables, the buttons Mesa03 to Mesa20 are hidden. Only direct children of
        ' the main window are searched, and Exit For stops after the first button with a matching
        ' name.
        If Cantidad_Mesas = 3 Then
            Try
                For Mi As Integer = 3 To 20
                    Dim NombreMesa As String
                    If Mi < 10 Then
                        NombreMesa = "Mesa0" & Mi.ToString
                    Else
                        NombreMesa = "Mesa" & Mi.ToString
                    End If
                    For Each btn As Control In Ventana_Principal.Controls
                        If TypeOf btn Is Button Then
                            If btn.Name = NombreMesa Then
                                btn.Visible = False
                                Exit For
                            End If
                        End If
                    Next
                Next
            Catch ex As Exception

            End Try
        End If

        ' The thresholds add groups of ten buttons. For example, 45 tables shows Mesa21 to Mesa40
        ' and moves the delivery list down by 90 plus 83 pixels. The anchoring step further down
        ' then resets the list's Top from the lowest visible table.
        If Cantidad_Mesas >= 31 Then
            Ventana_Principal.Mesa21.Visible = True
            Ventana_Principal.Mesa22.Visible = True
            Ventana_Principal.Mesa23.Visible = True
            Ventana_Principal.Mesa24.Visible = True
            Ventana_Principal.Mesa25.Visible = True
            Ventana_Principal.Mesa26.Visible = True
            Ventana_Principal.Mesa27.Visible = True
            Ventana_Principal.Mesa28.Visible = True
            Ventana_Principal.Mesa29.Visible = True
            Ventana_Principal.Mesa30.Visible = True

            Ventana_Principal.Lista_Domicilios.Top += 90
            Ventana_Principal.Confirmado.Top += 90
            If Cantidad_Mesas >= 41 Then
                Ventana_Principal.Mesa31.Visible = True
                Ventana_Principal.Mesa32.Visible = True
                Ventana_Principal.Mesa33.Visible = True
                Ventana_Principal.Mesa34.Visible = True
                Ventana_Principal.Mesa35.Visible = True
                Ventana_Principal.Mesa36.Visible = True
                Ventana_Principal.Mesa37.Visible = True
                Ventana_Principal.Mesa38.Visible = True
                Ventana_Principal.Mesa39.Visible = True
                Ventana_Principal.Mesa40.Visible = True
                Ventana_Principal.Lista_Domicilios.Top += 83
                Ventana_Principal.Confirmado.Top += 83
                ' The third group needs exactly 51 tables, not 51 or more.
                If Cantidad_Mesas = 51 Then
                    Ventana_Principal.Mesa41.Visible = True
                    Ventana_Principal.Mesa42.Visible = True
                    Ventana_Principal.Mesa43.Visible = True
                    Ventana_Principal.Mesa44.Visible = True
                    Ventana_Principal.Mesa45.Visible = True
                    Ventana_Principal.Mesa46.Visible = True
                    Ventana_Principal.Mesa47.Visible = True
                    Ventana_Principal.Mesa48.Visible = True
                    Ventana_Principal.Mesa49.Visible = True
                    Ventana_Principal.Mesa50.Visible = True
                    Ventana_Principal.Lista_Domicilios.Top += 83
                    Ventana_Principal.Confirmado.Top += 83
                End If
            End If
        End If

        ' Aplicar BackgroundImage de Mesa01 como imagen por defecto a las demás mesas
        ' que no tengan imagen propia.
        Try
            ' Mesa01's background becomes the default picture, and the same Image instance is
            ' assigned to every table button that has none.
            Dim imgDefault As Image = Nothing
            If Ventana_Principal.Mesa01 IsNot Nothing AndAlso Ventana_Principal.Mesa01.BackgroundImage IsNot Nothing Then
                imgDefault = Ventana_Principal.Mesa01.BackgroundImage
            End If
            If imgDefault IsNot Nothing Then
                For Each ctrl As Control In Ventana_Principal.Controls
                    Dim btn = TryCast(ctrl, Button)
                    If btn IsNot Nothing AndAlso btn.Name.StartsWith("Mesa") AndAlso btn.BackgroundImage Is Nothing Then
                        btn.BackgroundImage = imgDefault
                        btn.BackgroundImageLayout = ImageLayout.Zoom
                    End If
                Next
            End If
        Catch
        End Try

        ' Anclar el panel de domicilios debajo de la última mesa VISIBLE.
        Try
            ' The lowest visible button whose name starts with "Mesa" is found by comparing Bottom
            ' values.
            Dim ultimaMesa As Button = Nothing
            For Each ctrl As Control In Ventana_Principal.Controls
                Dim btn = TryCast(ctrl, Button)
                If btn IsNot Nothing AndAlso btn.Name.StartsWith("Mesa") AndAlso btn.Visible Then
                    If ultimaMesa Is Nothing OrElse btn.Bottom > ultimaMesa.Bottom Then
                        ultimaMesa = btn
                    End If
                End If
            Next
            If ultimaMesa IsNot Nothing AndAlso Ventana_Principal.Lista_Domicilios IsNot Nothing Then
                ' The list is placed 8 pixels below that button. For example, a Bottom of 400 puts
                ' the list's Top at 408.
                Ventana_Principal.Lista_Domicilios.Top = ultimaMesa.Bottom + 8
            End If
        Catch
        End Try
        Try
            If Ventana_Principal.Confirmado IsNot Nothing AndAlso Ventana_Principal.Lista_Domicilios IsNot Nothing Then
                ' The confirmation control is then stacked 8 pixels below the repositioned list.
                Ventana_Principal.Confirmado.Top = Ventana_Principal.Lista_Domicilios.Bottom + 8
            End If
        Catch
        End Try

        Variables_Generales.Carga_Incial_UltimoPaso = "6-LoopMesas (Cantidad_Mesas=" & Cantidad_Mesas & ")"
        ' Names are zero-padded below 10. For example, 3 tables queries Mesa00, Mesa01 and Mesa02.
        For I As Integer = 0 To Cantidad_Mesas - 1
            If I < 10 Then
                Nombre_Mesa = "Mesa0" & I
            Else
                Nombre_Mesa = "Mesa" & I
            End If
            ' A table with a saved row in Mesa is shown with a green button. The button is matched
            ' by name among the main window's direct children.
            Instruccion = "Select * FROM Mesa" & " WHERE Mesa= " & "'" & Nombre_Mesa & "'"
            Comando.CommandText() = Instruccion
            Lector = Comando.ExecuteReader
            If Lector.HasRows Then
                For Each btn As Control In Ventana_Principal.Controls
                    If TypeOf btn Is Button Then
                        If btn.Name = Nombre_Mesa Then
                            btn.BackColor = Color.LawnGreen
                        End If
                    End If
                Next
            End If
            ' The reader is closed on every iteration, because the next ExecuteReader reuses the
            ' shared command.
            Lector.Close()
        Next

        ' Only the principal PC, which opened the online database earlier in this method,
        ' synchronises clients and arqueos.
        If Pc_Auxiliar = "Principal" Then

            Variables_Generales.Carga_Incial_UltimoPaso = "7-SyncOnline"
            'SINCRONIZAR TABLA "Clientes" LOCAL CON LA BD ONLINE
            Cargar_Tabla_Clientes_Online()


            'ACTUALIZAR TABLA "Arqueos Online"
            Cargar_Tabla_Arqueos_Online()

        End If

        ' This marker is reached only when every step above finished without leaving the method
        ' early.
        Variables_Generales.Carga_Incial_UltimoPaso = "8-Fin OK"

    End Sub


End Module
