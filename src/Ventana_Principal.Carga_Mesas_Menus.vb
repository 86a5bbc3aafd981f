Option Compare Text
Imports System.Math
Imports System.Net.Mail
Imports System.Data.OleDb ' Libreria de oledb
Imports System.Data.SQLite
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Deployment.Application
Imports Newtonsoft.Json
Partial Public Class Ventana_Principal
    Inherits System.Windows.Forms.Form
#Region "Menu Configuracion"
#End Region 'Form Designer
    'Revisión----------------------------------------------------------------
    Private Sub MDIParent1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' ════ CRÍTICO: OCULTAR FORMULARIO INMEDIATAMENTE EN PRIMER LUGAR ════
        ' La ventana sale instantáneamente al abrir la app, invisible al usuario
        Me.Opacity = 0 ' Invisible desde el primer ciclo de vida

        ' ════ INICIALIZACIÓN DEL MOTOR DE DI (PRIMERO DE TODO) ════
        Try
            ' A bootstrapper failure is ignored, and loading continues.
            CallaviaBootstrapper.Initialize()
        Catch ex As Exception
            ' Silencioso
        End Try

        ' ════ PRIMERO: REPARAR BASE DE DATOS ════
        ' La ventana NO DEBE ABRIR si hay daño en la BD
        Try
            Funciones.Carga_Incial()
        Catch ex As Exception
            ' Si hay error de reparación, asegurar que la ventana está lista para cerrarse
            Me.Opacity = 1
            ' This is the only startup step whose failure leaves Load; every other step swallows
            ' its exception. Opacity is restored first so the window is not left at 0 when the
            ' rethrow propagates.
            Throw ' Relanzar para que se cierre la aplicación
        End Try

        ' ════ SEGUNDO: INICIALIZAR SISTEMA DE ESTILOS ════
        Try
            CallaviaStyleManager.Instance.ReloadConfigurationFromDatabase()
        Catch ex As Exception
            ' Continuar sin detener el inicio de la aplicación
        End Try

        ' TERCERO: Disparar aviso de version portable
        AvisarVersionPortableEnBackground()

        ' ════ LEER API_MODE DESDE CONFIGURACION_SISTEMA ════
        Try
            ' Option Compare Text makes these comparisons case-insensitive, so a stored
            ' "development" is accepted and kept in that casing. Any other value, or a failed
            ' read, leaves API_MODE unchanged.
            Dim ApiModeDeBD As String = ConfigurationService.Instance.GetConfigValue("API_MODE", "Production")
            If ApiModeDeBD = "Development" OrElse ApiModeDeBD = "Production" Then
                Variables_Generales.API_MODE = ApiModeDeBD
            End If
        Catch ex As Exception
            ' Mantener el valor actual
        End Try

        If Variables_Generales.Nombre_Pc = "DEV-PC01" Or Variables_Generales.Nombre_Pc = "DEV-PC02" Or Variables_Generales.Nombre_Pc = "DEV-PC03" Or Variables_Generales.Nombre_Pc = "DEV-PC04" Then
            PanelEntorno.Visible = True
            ' The label and checkbox are refreshed only on PCs where the panel is shown.
            ActualizarIndicadorEntorno()
        Else
            PanelEntorno.Visible = False
        End If

        ActualizarVisibilidadMenus()

        ' ════ APLICAR VISIBILIDAD INICIAL SEGUN MODO INSTALADOR ════
        ActualizarVisibilidadPorModoInstalador()

        ' INYECTAR MENÚ DE ALQUILERES DINÁMICAMENTE
        Variables_Generales.Modo_Inventario = ConfigurationService.Instance.GetConfigValue("Modo_Inventario", Variables_Generales.Modo_Inventario)
        ConfigurarMenuAlquiler()

        ' ════ INYECTAR BOTÓN TEMPORAL "V1.5" EN ESQUINA TOP-RIGHT ════
        Try
            ' This PC list repeats the one used for PanelEntorno; keep both in sync. The button
            ' appears in Development mode on any PC, or on these PCs in any mode.
            Dim esAutorizado As Boolean = (Variables_Generales.Nombre_Pc = "DEV-PC02") OrElse (Variables_Generales.Nombre_Pc = "DEV-PC01") OrElse (Variables_Generales.Nombre_Pc = "DEV-PC03") OrElse (Variables_Generales.Nombre_Pc = "DEV-PC04")
            If Variables_Generales.API_MODE = "Development" OrElse esAutorizado Then
                ' Crear botón naranja, posición absoluta top-right
                Dim btnV15 As New System.Windows.Forms.Button()
                btnV15.Name = "BtnAbrirV15"
                btnV15.Text = "V1.5"
                btnV15.Size = New System.Drawing.Size(60, 28)
                btnV15.Font = New System.Drawing.Font("Segoe UI", 8, System.Drawing.FontStyle.Bold)
                btnV15.BackColor = System.Drawing.Color.FromArgb(243, 156, 18)  ' Naranja
                btnV15.ForeColor = System.Drawing.Color.White
                btnV15.FlatStyle = System.Windows.Forms.FlatStyle.Flat
                btnV15.FlatAppearance.BorderSize = 0
                btnV15.Cursor = System.Windows.Forms.Cursors.Hand
                btnV15.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
                ' With a width of 60, this leaves a 10-pixel margin at the right edge. The
                ' top-right anchor keeps that margin when the form is resized.
                btnV15.Location = New System.Drawing.Point(Me.ClientSize.Width - 70, 5)
                ' Si PanelEntorno es visible, colocar a su izquierda
                If PanelEntorno IsNot Nothing AndAlso PanelEntorno.Visible = True Then
                    ' The x offset of 68 is the 60-pixel button width plus an 8-pixel gap. The y
                    ' value centres the button on the panel: a 40-pixel panel gives Top + 6.
                    btnV15.Location = New System.Drawing.Point(PanelEntorno.Left - 68, PanelEntorno.Top + CInt((PanelEntorno.Height - 28) / 2))
                End If
                AddHandler btnV15.Click, AddressOf BtnAbrirV15_Click
                Me.Controls.Add(btnV15)
                ' The button is added after the designer controls, so it must be brought to the
                ' front to draw above them.
                btnV15.BringToFront()
            End If
        Catch ex As Exception
            ' Silencioso - no afectar carga principal
        End Try

        ' ════ ÚLTIMO: La aplicación está lista para presentarse ════
        Me.Opacity = 1  ' Hacer visible después de que TODO está validado

        ' ════ 4. REINTENTOS: Procesar pendientes que quedaron en queue ════
        Try
            FrmErrorReport.ReintentarPendientesAsync()
        Catch ex As Exception
            ' Silencioso
        End Try

        ' ════ 5. INICIAR SINCRONIZACIÓN REMOTA DEL INBOX ════
        Try
            ' In direct-boot mode the inbox sync is never started from here.
            If Not Variables_Generales.DirectBootV15 Then
                IniciarServicioInboxSync()
            End If
        Catch ex As Exception
            ' Silencioso
        End Try

        ' ════ BOOT DIRECTO A V1.5 ════
        ' Si hay conexión abierta, abrir V1.5 como ventana principal
        Dim sinConexion As Boolean = True
        Try
            ' Any error reading the connection state leaves sinConexion True, which disables
            ' direct boot.
            sinConexion = (Variables_Generales.Conexion_Datos Is Nothing OrElse Variables_Generales.Conexion_Datos.State <> ConnectionState.Open)
        Catch
        End Try

        ' Direct boot happens only with an open data connection. Without one, the app stays on
        ' this MDI window and the inbox sync was not started either.
        If Variables_Generales.DirectBootV15 AndAlso Not sinConexion Then
            Try
                ' Ocultar el MDI padre
                Me.WindowState = FormWindowState.Minimized
                Me.ShowInTaskbar = False
                Me.Hide()

                ' Abrir VentanaPrincipalV15 como ventana principal
                Dim frmV15 As New VentanaPrincipalV15()
                ' The MDI parent is only hidden, not closed, so closing V1.5 has to end the
                ' application explicitly.
                AddHandler frmV15.FormClosed, Sub(s, ev) Application.Exit()
                frmV15.Show()
            Catch ex As Exception
                ' Fallback: volver a mostrar MDI
                Me.Show()
                Me.WindowState = FormWindowState.Maximized
                Me.ShowInTaskbar = True
                Try
                    ' This uses the default instance of the login form; a failure here is ignored.
                    FrmLoginNew.ShowDialog()
                Catch ex2 As Exception
                End Try
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lee configuraciones del servidor e inicia la sincronización pull-based del inbox.
    ''' </summary>
    Private Sub IniciarServicioInboxSync()
        Try
            Dim apiUrl As String = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            Dim webhookToken As String = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            ' The stored Business_Id takes precedence; the in-memory value is only the fallback
            ' default.
            Dim businessId As String = ConfigurationService.Instance.GetConfigValue("Business_Id",
                If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "", Variables_Generales.Business_Id))

            ' "default" counts as an unset business id. An empty webhook token does not stop
            ' configuration.
            If String.IsNullOrEmpty(apiUrl) OrElse String.IsNullOrEmpty(businessId) OrElse businessId = "default" Then
                ' No hay API_URL o BusinessId para sync — esperar
                Return
            End If

            ' Configure must run before Start.
            RemoteInboxSyncService.Instance.Configure(apiUrl, businessId, webhookToken, "")
            RemoteInboxSyncService.Instance.Start()
        Catch ex As Exception
            ' Silencioso: se reintenta en el próximo inicio
        End Try
    End Sub

#Region "Alquileres"
    ''' <summary>
    ''' Inyecta dinámicamente el menú de Alquileres en el menú Referencias del sistema 
    ''' SÓLO SI el Modo_Inventario es "Alquiler"
    ''' </summary>
    Public Sub ConfigurarMenuAlquiler()
        Try
            ' Sólo crear el menú si estamos en modo de inventario de alquiler
            If Variables_Generales.Modo_Inventario <> "Alquiler" Then Return

            ' Verificar si existe el menú Referencias
            If ReferenciasToolStripMenuItem Is Nothing Then Return

            ' A later call (FrmConfiguracionGeneral) finds the items already there.
            If ReferenciasToolStripMenuItem.DropDownItems.ContainsKey("MnuAlquilerArticulos") Then Return

            ' Crear separador
            Dim separadorAlquiler As New ToolStripSeparator()
            ' If an exception occurs partway, the items already added stay in the menu.
            ReferenciasToolStripMenuItem.DropDownItems.Add(separadorAlquiler)

            ' ═══ ITEM 1: Artículos de Alquiler ═══
            Dim mnuArticulos As New ToolStripMenuItem("&Artículos de Alquiler")
            mnuArticulos.Name = "MnuAlquilerArticulos"
            AddHandler mnuArticulos.Click, AddressOf MnuAlquilerArticulos_Click
            ReferenciasToolStripMenuItem.DropDownItems.Add(mnuArticulos)

            ' ═══ ITEM 2: Nuevo Préstamo ═══
            Dim mnuPrestamo As New ToolStripMenuItem("&Nuevo Préstamo")
            mnuPrestamo.Name = "MnuAlquilerPrestamo"
            AddHandler mnuPrestamo.Click, AddressOf MnuAlquilerPrestamo_Click
            ReferenciasToolStripMenuItem.DropDownItems.Add(mnuPrestamo)

            ' ═══ ITEM 3: Registrar Devolución ═══
            Dim mnuDevolucion As New ToolStripMenuItem("&Registrar Devolución")
            mnuDevolucion.Name = "MnuAlquilerDevolucion"
            AddHandler mnuDevolucion.Click, AddressOf MnuAlquilerDevolucion_Click
            ReferenciasToolStripMenuItem.DropDownItems.Add(mnuDevolucion)

            ' ═══ ITEM 4: Préstamos Activos ═══
            Dim mnuActivos As New ToolStripMenuItem("&Préstamos Activos")
            mnuActivos.Name = "MnuAlquilerActivos"
            AddHandler mnuActivos.Click, AddressOf MnuAlquilerActivos_Click
            ReferenciasToolStripMenuItem.DropDownItems.Add(mnuActivos)

            FrmPrestamosActivos.VerificarVencimientosAlIniciar()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Abre el Catálogo de Artículos de Alquiler
    ''' </summary>
    Private Sub MnuAlquilerArticulos_Click(sender As Object, e As EventArgs)
        Dim frm As New FrmArticulosAlquiler()
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Abre el formulario de Nuevo Préstamo
    ''' </summary>
    Private Sub MnuAlquilerPrestamo_Click(sender As Object, e As EventArgs)
        Dim frm As New FrmNuevoPrestamo()
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Abre el formulario de Registro de Devolución
    ''' </summary>
    Private Sub MnuAlquilerDevolucion_Click(sender As Object, e As EventArgs)
        Dim frm As New FrmDevolucion()
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Abre la grilla de Préstamos Activos
    ''' </summary>
    Private Sub MnuAlquilerActivos_Click(sender As Object, e As EventArgs)
        Dim frm As New FrmPrestamosActivos()
        frm.ShowDialog()
        frm.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Visibilidad de menus por Modo_Instalador
    ''' Este metodo SOLO AUMENTA visibilidad (nunca oculta).
    ''' </summary>
    Private Sub ActualizarVisibilidadPorModoInstalador()
        Try
            ' An empty or missing Modo_Instalador is treated as "CM", which is not EM, so only
            ' items that are already visible stay visible.
            Dim modoInst As String = If(String.IsNullOrEmpty(Variables_Generales.Modo_Instalador), "CM", Variables_Generales.Modo_Instalador)
            Dim esEM As Boolean = (modoInst = "EM")

            ' EM exclusivo
            If ConsolidadoToolStripMenuItem IsNot Nothing Then
                ' If(x, True, esEM) is x OrElse esEM, so this can only show an item, never hide
                ' it. For example, a hidden item stays hidden in CM and becomes visible in EM.
                ConsolidadoToolStripMenuItem.Visible = If(ConsolidadoToolStripMenuItem.Visible, True, esEM)
            End If
            If PresupuestoToolStripMenuItem IsNot Nothing Then
                PresupuestoToolStripMenuItem.Visible = If(PresupuestoToolStripMenuItem.Visible, True, esEM)
            End If
            If ControlCajaToolStripMenuItem IsNot Nothing Then
                ControlCajaToolStripMenuItem.Visible = If(ControlCajaToolStripMenuItem.Visible, True, esEM)
            End If
            If EstadoDeResultadosToolStripMenuItem IsNot Nothing Then
                EstadoDeResultadosToolStripMenuItem.Visible = If(EstadoDeResultadosToolStripMenuItem.Visible, True, esEM)
            End If
        Catch ex As Exception
            ' Silencioso: no bloquear carga si falla visibilidad.
        End Try
    End Sub
#Region "Mesas"

    Private Sub Mesa01_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mesa01.Click, Mesa02.Click, Mesa03.Click, Mesa04.Click, Mesa05.Click, Mesa06.Click, Mesa07.Click, Mesa08.Click, Mesa09.Click, Mesa11.Click, Mesa12.Click, Mesa13.Click, Mesa14.Click, Mesa15.Click, Mesa16.Click, Mesa17.Click, Mesa18.Click, Mesa19.Click, Mesa10.Click, Mesa20.Click, Mesa00.Click, Mesa30.Click, Mesa29.Click, Mesa28.Click, Mesa27.Click, Mesa26.Click, Mesa25.Click, Mesa24.Click, Mesa23.Click, Mesa22.Click, Mesa21.Click, Mesa50.Click, Mesa49.Click, Mesa48.Click, Mesa47.Click, Mesa46.Click, Mesa45.Click, Mesa44.Click, Mesa43.Click, Mesa42.Click, Mesa41.Click, Mesa40.Click, Mesa39.Click, Mesa38.Click, Mesa37.Click, Mesa36.Click, Mesa35.Click, Mesa34.Click, Mesa33.Click, Mesa32.Click, Mesa31.Click

        ' Each click creates a new FrmVentas and replaces the one held in
        ' Variables_Generales.Mesa, disposing the previous one.
        If Variables_Generales.Mesa IsNot Nothing Then Variables_Generales.Mesa.Dispose()
        Variables_Generales.Mesa = New FrmVentas
        ' The table name comes from the focused control, not from sender, so this relies on the
        ' clicked button having taken focus.
        Variables_Generales.Nombre_Mesa = Me.ActiveControl.Name
        Variables_Generales.Casilla = Me.ActiveControl
        If Variables_Generales.Nombre_Mesa = "Mesa00" Then
            Variables_Generales.Mesa.Text = "Caja"
        Else
            ' Substring(4) drops the four-letter "Mesa" prefix, so "Mesa07" gives the title "Mesa
            ' 07". Mesa00 is handled above as "Caja".
            Variables_Generales.Mesa.Text = "Mesa " & Me.ActiveControl.Name.Substring(4)
            Select Case Variables_Generales.Modo_App
                Case Is = 1
                    Variables_Generales.Mesa.Text = "Puesto " & Me.ActiveControl.Name.Substring(4)
            End Select
        End If

        ' When a priority cash count is pending, the ticket is not shown. Mesa, Nombre_Mesa and
        ' Casilla have still been replaced above.
        If Variables_Generales.Arqueo_Prioritario = "Si" AndAlso Variables_Generales.Arqueo_Realizado = "No" Then

        Else

            Variables_Generales.Mesa.ShowDialog()
            Variables_Generales.Mesa.Dispose()
        End If

    End Sub

    Private Sub Cajon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cajon.Click

        Funciones_Alternas.Abrir_Cajon()
    End Sub

    Private Sub Confirmado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Confirmado.Click

        Try

            If Me.Lista_Domicilios.Rows.Count > 0 Then

                ' A null CurrentRow or an uncommitted new row makes Remove throw. The catch then
                ' skips opening the drawer, so the drawer opens only after a successful removal.
                Lista_Domicilios.Rows.Remove(Me.Lista_Domicilios.CurrentRow)

                Funciones_Alternas.Abrir_Cajon()

            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub MDIParent1_Closed(sender As Object, e As EventArgs) Handles MyBase.FormClosed
        Try
            ' Detener sincronización remota antes de cerrar conexiones
            Try
                ' Sync is stopped before the connections below are closed.
                RemoteInboxSyncService.Instance.Stop()
            Catch
            End Try
            ' If any Close throws, the remaining closes and the exit calls are skipped.
            Variables_Generales.Conexion_Datos.Close()
            Variables_Generales.Conexion_Registros.Close()
            Variables_Generales.Conexion_Configuracion.Close()
            Application.Exit()
            Application.ExitThread()
            ' Disposed before End: under Mono the message boxes it owns would reach it from their finalizers at exit.
            Me.Dispose()
            End
        Catch ex As Exception

        End Try

    End Sub

    ' Handler temporal para boton V1.5
    Private Sub BtnAbrirV15_Click(sender As Object, e As EventArgs)
        Try
            Dim v15 As New VentanaPrincipalV15()
            ' Here V1.5 opens as a modal dialog over this window, while in direct boot it opens
            ' modeless as the main window.
            v15.ShowDialog()
            v15.Dispose()
        Catch ex As Exception
            MsgBox("Error abriendo V1.5: " & ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub


#End Region

#Region "Menu Inventarios"

    Private Sub ProductosToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ProductosToolStripMenuItem1.Click
        FrmProductos.ShowDialog()

    End Sub
    Private Sub MPInsumosToolStripMenuItem_Click(sender As System.Object, e As EventArgs) Handles Tsp_Insumos.Click
        FrmInsumos_Legacy.ShowDialog()
    End Sub
    Private Sub ItemsAsignadosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Tsp_Insumos_Asigandos.Click
        ' This needs at least one permissions row; an empty table throws here because there is no
        ' handler.
        If Variables_Generales.Usuario_Permisos.Rows(0)("Modificar_Asignaciones") = "Si" Then
            FrmAsignados.ShowDialog()
        Else
            MsgBox("Esta opcion esta restringida", MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, Variables_Generales.Nombre_Empresa)
        End If
    End Sub
    Private Sub InventarioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Tsp_Inventario.Click
        FrmInventario.ShowDialog()
    End Sub

    Private Sub MovimientosInventarioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MovimientosInventarioToolStripMenuItem.Click
        FrmMovimientos.ShowDialog()
    End Sub

    Private Sub FacturasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FacturasToolStripMenuItem.Click
        FrmIngresos.ShowDialog()
    End Sub

    Private Sub CreditosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreditosToolStripMenuItem.Click
        FrmCreditos.ShowDialog()
    End Sub

#End Region

#Region "Menu Egresos"

    Private Sub EgresosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EgresosToolStripMenuItem.Click
        FrmEgresos.ShowDialog()
    End Sub

    Private Sub RubrosEgresosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RubrosEgresosToolStripMenuItem.Click
        FrmRubros.ShowDialog()
    End Sub

    Private Sub ArqueoToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles ArqueoToolStripMenuItem.Click
        FrmArqueo.ShowDialog()
    End Sub

#End Region

#Region "Menu Clientes y Usuarios"
    Private Sub ClientesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClientesToolStripMenuItem.Click
        FrmClientes.ShowDialog()
    End Sub
    Private Sub UsuariosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UsuariosToolStripMenuItem.Click
        Try
            ' Usar el formulario de usuarios existente
            Dim formUsuarios As New FrmUsuarios()
            formUsuarios.ShowDialog()
            formUsuarios.Dispose()
        Catch ex As Exception
            ' Solo manejo errores de apertura del formulario existente
            Console.WriteLine($"Error abriendo formulario de usuarios: {ex.Message}")
            MessageBox.Show($"Error abriendo formulario de usuarios: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


    Private Sub UsuariosNewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UsuariosNewToolStripMenuItem.Click
        ' MODO EVOLUTIVO: Formulario en mantenimiento - muestra diálogo si está en producción
        If Variables_Generales.API_MODE = "Production" Then
            MessageBox.Show("El formulario de usuarios está en mantenimiento. Por favor, intente más tarde.", "Mantenimiento", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            ' Abrir el formulario de usuarios modernizado
            Dim formUsuarios As New FrmUsuarios_New()
            formUsuarios.ShowDialog()
            formUsuarios.Dispose()

        Catch ex As Exception
            ' Solo manejo errores de apertura del formulario
            Console.WriteLine($"Error abriendo formulario de usuarios: {ex.Message}")
            MessageBox.Show($"Error abriendo formulario de usuarios: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

#Region "Menu Seguridad"
    Private Sub Login_Click(sender As Object, e As EventArgs) Handles Login.Click
        ' Mostrar el formulario de login nuevo
        Dim loginForm As New FrmLoginNew()
        Dim resultado As DialogResult = loginForm.ShowDialog()
        loginForm.Dispose()

        ' Si el login fue exitoso, mostrar mensaje de bienvenida
        If resultado = DialogResult.OK Then
            MessageBox.Show($"Bienvenido, {Variables_Generales.Usuario}!", "Login Exitoso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Si se canceló el login, cerrar el programa
            Console.WriteLine("Login cancelado - cerrando programa")
            ' Any result other than OK, including closing the dialog, closes the main window.
            Me.Close()
        End If
    End Sub

#End Region

#Region "Menu Configuración"
    Private Sub ConfiguracionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfiguracionToolStripMenuItem.Click
        FrmConfiguracion.ShowDialog()
    End Sub

    Private Sub ConfiguracionDesarrolloToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfiguracionDesarrolloToolStripMenuItem.Click
        Try
            ' Abrir nueva configuración general
            Dim formConfig As New FrmConfiguracionGeneral()
            formConfig.ShowDialog()
            formConfig.Dispose()

        Catch ex As Exception
            MessageBox.Show($"Error abriendo configuración: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Control - API_MODE"

    ''' <summary>
    ''' Actualiza el indicador visual de entorno
    ''' </summary>
    Private Sub ActualizarIndicadorEntorno()
        Try
            Dim entorno As String = Variables_Generales.API_MODE
            LblEntorno.Text = $"Entorno: {entorno}"

            If entorno = "Development" Then
                LblEntorno.ForeColor = Color.Orange
                ' Changing Checked raises CheckedChanged only when the value actually differs.
                ' That handler writes API_MODE back to the configuration and calls this method
                ' again. On re-entry Checked already matches, so the recursion stops after one
                ' round.
                ChkModoDesarrollo.Checked = True
            Else
                ' Any mode other than Development is shown green and unchecked.
                LblEntorno.ForeColor = Color.Green
                ChkModoDesarrollo.Checked = False
            End If

        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub


    ''' <summary>
    ''' Actualiza la visibilidad de menus segun el modo actual
    ''' </summary>
    Private Sub ActualizarVisibilidadMenus()
        Try
            ' These four items are shown only in Development.
            ' ActualizarVisibilidadPorModoInstalador never touches them.
            Dim esDesarrollo As Boolean = (Variables_Generales.API_MODE = "Development")

            ' Ocultar menus exclusivos de desarrollo cuando estamos en produccion
            UsuariosNewToolStripMenuItem.Visible = esDesarrollo
            ConfiguracionDesarrolloToolStripMenuItem.Visible = esDesarrollo
            TestLayoutInsumosToolStripMenuItem.Visible = esDesarrollo
            PanelDesarrolloToolStripMenuItem.Visible = esDesarrollo

        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub


    ''' <summary>
    ''' Cambio de modo al marcar el check - activa/desactiva menus de desarrollo
    ''' </summary>
    Private Sub ChkModoDesarrollo_CheckedChanged(sender As Object, e As EventArgs) Handles ChkModoDesarrollo.CheckedChanged
        Try
            If ChkModoDesarrollo.Checked Then
                Variables_Generales.API_MODE = "Development"
            Else
                ' Unchecking always means Production, whatever the previous mode was.
                Variables_Generales.API_MODE = "Production"
            End If

            ' Persistir en BD
            Try
                ConfigurationService.Instance.SetConfigValue("API_MODE", Variables_Generales.API_MODE, "String", "Entorno de la API: Development (local) o Production (VPS)")
            Catch ex2 As Exception
            End Try

            ' Actualizar solo indicador visual y menus
            ActualizarIndicadorEntorno()
            ActualizarVisibilidadMenus()

        Catch ex As Exception
            MessageBox.Show($"Error cambiando modo: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


#End Region

End Class
