' Handles the main MDI window's menu commands: permission-gated and plain dialogs for inventory,
' budget, cash control and reports, window arrangement, version display and software updates.
' Updates are checked in two ways: from the manual menu entry, or by a background notice in
' portable installs. Both use UpdateService.Instance, whose CurrentState decides each branch and
' is reset afterwards. Applying an update ends in AplicarActualizacionConReinicio, which either
' restarts or exits the application. Option Compare Text makes the = and <> string comparisons
' here case-insensitive, so permission values, form names and API_MODE match regardless of letter
' case.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Callavia.Servicio_de_Domicilios

Partial Public Class Ventana_Principal
    Inherits System.Windows.Forms.Form

    Private Sub ConfiguracionInventarioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Configuracion_InventarioToolStripMenuItem.Click
        ' Reads the first row of the user's permission table. Only the value "Si", in any letter
        ' case, opens the configuration dialog; any other value shows the restriction notice
        ' instead.
        If Usuario_Permisos.Rows(0)("Modificar_Asignaciones") = "Si" Then
            FrmConfiguracion_Inventario.ShowDialog()
        Else
            MsgBox("Esta opcion esta restringida", MsgBoxStyle.Exclamation + vbOKOnly + vbMsgBoxSetForeground, Nombre_Empresa)
        End If
    End Sub

    Private Sub FidelizacionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FidelizacionToolStripMenuItem.Click
        ' Unlike the inventory configuration entry, this and the following report dialogs open
        ' modally without a permission check, blocking the main window until they close.
        FrmFidelizacion.ShowDialog()
    End Sub

    Private Sub NotificacionesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NotificacionesToolStripMenuItem.Click
        FrmNotificaciones.ShowDialog()
    End Sub

    Private Sub PresupuestoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PresupuestoToolStripMenuItem.Click
        FrmPresupuesto.ShowDialog()
    End Sub

    Private Sub ProgresoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProgresoToolStripMenuItem.Click
        FrmProgreso.ShowDialog()
    End Sub

    Private Sub ConsolidadoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConsolidadoToolStripMenuItem.Click
        FrmConsolidacion.ShowDialog()
    End Sub

    Private Sub ControlCajaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ControlCajaToolStripMenuItem.Click
        FrmControl_Caja.ShowDialog()
    End Sub

    Private Sub EstadoDeResultadosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EstadoDeResultadosToolStripMenuItem.Click
        FrmEstado_Resultados.ShowDialog()
    End Sub

    Private Sub VerificacionInventarioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VerificacionInventarioToolStripMenuItem.Click
        ' Looks for an already open instance by name so that a minimized or covered window is
        ' restored and raised; the name comparison is case-insensitive.
        For Each FORMA As Form In My.Application.OpenForms
            If FORMA.Name = "FrmVerificacion_Inventario" Then
                FORMA.BringToFront()
                FORMA.WindowState = FormWindowState.Normal
            End If
        Next
        ' Opens non-modally, unlike the other dialogs here, so verification can stay open beside
        ' the main window. Show on the default instance reuses the open form rather than creating
        ' a second one.
        FrmVerificacion_Inventario.Show()
    End Sub

    Private Sub AyudaRemotaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AyudaRemotaToolStripMenuItem.Click
        Try
            ' Any exception from launching remote help is reported with its message instead of
            ' escaping the click handler.
            LanzarAyudaRemota()
        Catch ex As Exception
            MsgBox("No se pudo abrir Ayuda Remota: " & ex.Message, MsgBoxStyle.Exclamation, "Callavia")
        End Try
    End Sub

    Private Sub AplicarActualizacionConReinicio()
        ' The automatic restart is attempted only for ClickOnce deployments; other installs go
        ' straight to the manual-reopen message and exit.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            Try
                MessageBox.Show("Actualización aplicada. La aplicación se reiniciará.",
                                "Listo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Application.Restart()
                Return
            Catch
                ' Si falla el reinicio, se conserva el comportamiento anterior como respaldo.
            End Try
        End If
        MessageBox.Show("Actualización aplicada. La aplicación se cerrará y será necesario volverla a abrir.",
                        "Reinicio manual requerido", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Reached for non-ClickOnce installs and also when Restart throws inside the Try. The
        ' application closes, and the user must relaunch it to run the updated version.
        Application.Exit()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ' CurrentDeployment is only read inside this check.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            Dim Versión_software As String
            Dim Versión As Version
            Versión = System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion
            Versión_software = Versión.Major & "." & Versión.Minor & "." & Versión.Build & "." & Versión.Revision()
            Versión = Nothing
            MsgBox("La Version de su software es: " + Versión_software + " ", MsgBoxStyle.Information + vbOKOnly, Nombre_Empresa)
        Else
            ' Sin ClickOnce (instalacion portable): la version que usa el actualizador, o la del programa
            Dim Versión_portable As String = PortableModeHelper.VersionPortable()
            ' Uses the portable version string when it is not empty, otherwise the assembly
            ' version from My.Application.Info.
            MsgBox("La Version de su software es: " + If(Versión_portable <> "", Versión_portable, My.Application.Info.Version.ToString()) + " ", MsgBoxStyle.Information + vbOKOnly, Nombre_Empresa)
        End If
    End Sub


    Private Sub ShowNewForm(ByVal sender As Object, ByVal e As EventArgs) Handles NewToolStripMenuItem.Click, NewWindowToolStripMenuItem.Click, NewToolStripButton.Click
        ' Create a new instance of the form to be created.
        Dim ChildForm As New System.Windows.Forms.Form
        ' Make it a child of this MDI form before showing it.
        ChildForm.MdiParent = Me

        ' m_ChildFormNumber is a class-level counter that only grows, so closing windows does not
        ' reuse numbers: the third window opened is titled "Ventana 3" whatever was closed before
        ' it.
        m_ChildFormNumber += 1
        ChildForm.Text = "Ventana " & m_ChildFormNumber

        ChildForm.Show()
    End Sub

    Private Sub OpenFile(ByVal sender As Object, ByVal e As EventArgs) Handles OpenToolStripMenuItem.Click, OpenToolStripButton.Click
        Dim OpenFileDialog As New OpenFileDialog
        OpenFileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        OpenFileDialog.Filter = "Archivos de texto (*.txt)|*.txt|Todos los archivos (*.*)|*.*"
        If (OpenFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            Dim FileName As String = OpenFileDialog.FileName
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        Dim SaveFileDialog As New SaveFileDialog
        SaveFileDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        SaveFileDialog.Filter = "Archivos de texto (*.txt)|*.txt|Todos los archivos (*.*)|*.*"

        If (SaveFileDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK) Then
            Dim FileName As String = SaveFileDialog.FileName
        End If
    End Sub

    Private Sub ExitToolsStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub CutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutToolStripMenuItem.Click
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
    End Sub

    Private Sub ToolBarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolBarToolStripMenuItem.Click
        ' Visibility follows the menu item's Checked state as it stands when the click is handled.
        ToolStrip.Visible = ToolBarToolStripMenuItem.Checked
    End Sub

    Private Sub StatusBarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StatusBarToolStripMenuItem.Click
        StatusStrip.Visible = StatusBarToolStripMenuItem.Checked
    End Sub

    Private Sub CascadeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CascadeToolStripMenuItem.Click
        ' This and the following layout entries rearrange only the MDI children of this window.
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub TileVerticalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TileVerticalToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub ArrangeIconsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ArrangeIconsToolStripMenuItem.Click
        Me.LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    Private Sub CloseAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseAllToolStripMenuItem.Click
        ' Close all child forms of the parent.
        For Each ChildForm As Form In Me.MdiChildren
            ' Closes each MDI child in turn; a child whose FormClosing handler cancels the close
            ' stays open.
            ChildForm.Close()
        Next
    End Sub

    ' Función para abrir el formulario de prueba del escáner de DPI - REMOVIDA
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        MessageBox.Show("Formulario de prueba DPI no disponible", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub PanelDesarrolloToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PanelDesarrolloToolStripMenuItem.Click
        Try
            ' Verificar si estamos en modo Development
            If API_MODE <> "Development" Then
                ' The mode check is case-insensitive, so "development" in any letter case also
                ' counts as Development mode.
                MessageBox.Show("Panel de desarrollo solo disponible en modo Development", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            MessageBox.Show("Panel de desarrollo solo disponible en modo Debug", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error abriendo panel de desarrollo: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub TestLayoutInsumosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TestLayoutInsumosToolStripMenuItem.Click
        Try
            ' Verificar si estamos en modo Development
            If API_MODE <> "Development" Then
                MessageBox.Show("Test Layout Insumos solo disponible en modo Development", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            MessageBox.Show("Test Layout Insumos solo disponible en modo Debug", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error abriendo formulario de prueba: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Comprueba manualmente si hay actualización y, si la hay, la aplica y reinicia.
    ''' </summary>
    Private Async Sub ActualizarSoftwareToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ActualizarSoftwareToolStripMenuItem.Click
        ' Uses the shared UpdateService.Instance. This handler and
        ' AvisarVersionPortableEnBackground both read its CurrentState and both call ResetState.
        Dim servicio = Callavia.UpdateService.Instance
        ' Disabling the item and changing its caption during the awaits keeps a second click from
        ' starting an overlapping check. The original caption is saved so that Finally can restore
        ' it.
        Me.ActualizarSoftwareToolStripMenuItem.Enabled = False
        Dim textoOriginal = Me.ActualizarSoftwareToolStripMenuItem.Text
        Me.ActualizarSoftwareToolStripMenuItem.Text = "Comprobando..."
        Try
            Dim resultado = Await servicio.CheckForUpdateAsync()
            ' The await yields to the UI, so the window may have closed in the meantime; if it
            ' has, no controls are touched and no dialogs are shown.
            If Me.IsDisposed Then Return
            ' Branches on the service's CurrentState rather than on the returned result, which
            ' only supplies the message text.
            Select Case servicio.CurrentState
                Case UpdateState.UpdateAvailable
                    ' Portable installs get download instructions instead of an update offer. The
                    ' Return still runs Finally, so the menu item is re-enabled and the state is
                    ' reset.
                    If PortableModeHelper.EsPortable() Then
                        MessageBox.Show($"{resultado.Message}{vbCrLf}{vbCrLf}" &
                                        "Esta instalación es PORTABLE (sin actualización automática): descarga el paquete nuevo desde descargas.example con el navegador, cierra Callavia y reemplaza el contenido de la carpeta de la aplicación.",
                                        "Actualización disponible", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If
                    If MessageBox.Show($"{resultado.Message}{vbCrLf}{vbCrLf}¿Deseas actualizar ahora?",
                                       "Actualización disponible", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                        Me.ActualizarSoftwareToolStripMenuItem.Text = "Actualizando..."
                        ' The restart is triggered only when ApplyUpdateAsync returns True and the
                        ' state has moved to RestartRequired. A True result with any other state,
                        ' or False without the Error state, ends with no message.
                        If Await servicio.ApplyUpdateAsync() AndAlso servicio.CurrentState = UpdateState.RestartRequired Then
                            ' Reiniciar para arrancar la versión nueva (ver AplicarActualizacionConReinicio).
                            AplicarActualizacionConReinicio()
                        ElseIf servicio.CurrentState = UpdateState.Error Then
                            ' LastResult may be Nothing; in that case a fixed error text is shown
                            ' instead.
                            MessageBox.Show(If(servicio.LastResult IsNot Nothing, servicio.LastResult.Message, "Error al aplicar la actualización."),
                                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                Case UpdateState.NoUpdate
                    MessageBox.Show(resultado.Message, "Actualización", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case UpdateState.Error
                    MessageBox.Show(resultado.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Select
        Catch ex As Exception
            If Not Me.IsDisposed Then
                MessageBox.Show($"Error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' The cleanup also runs after early Returns and caught exceptions, but it is skipped
            ' when the window was disposed during an await.
            If Not Me.IsDisposed Then
                Me.ActualizarSoftwareToolStripMenuItem.Enabled = True
                Me.ActualizarSoftwareToolStripMenuItem.Text = textoOriginal
                ' Clears the service state so that the outcome of this check does not carry over
                ' to the next manual or background check.
                servicio.ResetState()
            End If
        End Try
    End Sub


    ' Solo en instalación PORTABLE: UNA comprobación silenciosa en segundo plano; si hay
    ' versión nueva, UN único aviso con el mensaje de actualización; si no hay, no hay
    ' diálogo (se limpia el estado). Nada se aplica automáticamente.
    Private Async Sub AvisarVersionPortableEnBackground()
        Try
            ' Non-portable installs return before any delay or network check.
            If Not PortableModeHelper.EsPortable() Then Return
            ' Pequeño retardo antes de la comprobación.
            Await Task.Delay(8000)
            ' Checked again after each await, because the window may close during the 8000 ms (8
            ' s) delay or during the check itself.
            If Me.IsDisposed Then Return

            Dim servicio = Callavia.UpdateService.Instance
            Dim resultado = Await servicio.CheckForUpdateAsync()
            If Me.IsDisposed Then Return

            ' Only UpdateAvailable shows a notice; the NoUpdate and Error states pass silently.
            ' Unlike the manual handler, nothing is offered for installation.
            If servicio.CurrentState = UpdateState.UpdateAvailable Then
                ' Passing Me makes the main window the owner of the notice.
                MessageBox.Show(Me, $"{resultado.Message}{vbCrLf}{vbCrLf}" &
                    "Esta instalación es PORTABLE (sin actualización automática): descarga el paquete nuevo desde descargas.example con el navegador, cierra Callavia y reemplaza el contenido de la carpeta de la aplicación.",
                    "Versión nueva disponible", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Runs whether or not an update was found. An exception from the check or the dialog
            ' skips this call, because the empty Catch does nothing.
            servicio.ResetState()
        Catch
            ' Silencioso: ante cualquier fallo de red o servicio no se muestra nada.
        End Try
    End Sub

End Class
