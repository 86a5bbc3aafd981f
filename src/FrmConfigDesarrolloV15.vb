' Edits V1.5 settings across five tabs built in code: feature flags and sales options, theme,
' invoice printing, server connection and database. Printing and connection values are loaded
' while their tabs are built, and module and printing values again on Load. Guardar writes
' everything back in a fixed order, with printing values also going into the legacy Configuracion
' table. The database tab runs three async jobs: an Access-to-SQLite migration whose events are
' marshalled to the UI thread and tallied in form fields, an upload to the server, and a
' three-step download from the Panel. Option Compare Text makes every = string comparison here
' case-insensitive.
Option Compare Text

Imports System.Net.Http
Imports System.Text

''' <summary>
''' Fields such as BtnGuardar, RdbFormatoPOS and BtnMigrarLegacy are assigned in the builders below.
''' Because the Handles clauses further down bind to those fields, assigning a new control to one of
''' them is what attaches its Click or CheckedChanged handler. Building such a control into a local
''' variable instead would leave it without its handler.
''' </summary>
Public Class FrmConfigDesarrolloV15
    Inherits DpiFormBaseOptimized

    ' --- Migracion legacy Access -> SQLite (v1.5) ---
    ' Feature: migra TODAS las tablas de Datos.accdb y Registros.accdb via
    ' CallaviaFullMigrationService y actualiza una UI minima (progress + log).
    Private _migLegacyStartTime As DateTime
    ''' <summary>
    ''' Kept in a field so the four event subscriptions made in BtnMigrarLegacy_Click can later be
    ''' removed from the same instance. It is set back to Nothing when a run finishes normally.
    ''' </summary>
    Private _migLegacySvc As CallaviaFullMigrationService
    ''' <summary>
    ''' Running total of rows reported through TableMigrated during one migration run. It is zeroed
    ''' at the start of each run and read for the closing summary. It is only changed on the UI
    ''' thread, because its event handler marshals itself there first.
    ''' </summary>
    Private _migLegacyTotalFilas As Integer = 0
    ''' <summary>
    ''' Number of TableError events seen in the current run, with the same reset and UI-thread rules
    ''' as the row total. It feeds the summary label, the final log line and the closing message
    ''' box.
    ''' </summary>
    Private _migLegacyTablasError As Integer = 0

    ''' <summary>
    ''' Shared layout metrics for the Modulo tab. Labels start at x=16 and are LABEL_W wide, so they
    ''' end at 216. CTRL_X places the matching input 4 px after that, and CTRL_W is the width of the
    ''' combo boxes placed there.
    ''' </summary>
    Private Const LABEL_W As Integer = 200
    Private Const CTRL_X As Integer = 220
    Private Const CTRL_W As Integer = 280
    ''' <summary>
    ''' Vertical step between consecutive rows inside a group box, also used as the height of the
    ''' bottom buttons. In the Funcionalidades box the rows therefore sit at fy 30, 68, 106, 144,
    ''' 182 and 220.
    ''' </summary>
    Private Const ROW_H As Integer = 38

    ' URL y token por defecto de la API de produccion.
    Private Const DEFAULT_API_URL As String = "https://api.vendor.example"
    ''' <summary>
    ''' Fallbacks for the Conexion tab. CargarConfigConexion shows the URL when neither URL key has
    ''' a value, and shows the token when Webhook_Token is empty. SembrarDefaultsV15 seeds both URL
    ''' keys with the URL but does not seed the token, so the token reaches the store only when
    ''' Guardar writes the text box back.
    ''' </summary>
    Private Const DEFAULT_API_TOKEN As String = "YOUR_API_TOKEN"

    ''' <summary>
    ''' Construction order matters: InitializeComponent first, then BuildUI, then the DPI setup.
    ''' BuildUI creates every control and already loads the printing and connection values. The Load
    ''' event later reloads the module and printing settings from storage.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        BuildUI()
        ' Runs after BuildUI so every control is already on the form, and passes the same 720x700
        ' size that BuildUI gives the window.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, New Size(720, 700), True)
    End Sub

    ''' <summary>
    ''' Creates the bottom button bar and the tab control, then fills the tabs. The two bottom
    ''' buttons must exist before AplicarTemaConfigDesarrollo runs, because it styles them directly.
    ''' </summary>
    Private Sub BuildUI()
        Text = "Config Desarrollo V1.5"
        Size = New Size(720, 700)
        MinimumSize = New Size(640, 550)
        BackColor = Color.FromArgb(245, 245, 248)

        ' Panel inferior
        PanelBottom = New Panel()
        PanelBottom.Dock = DockStyle.Bottom
        PanelBottom.Height = 60
        PanelBottom.BackColor = Color.FromArgb(236, 240, 241)
        PanelBottom.Padding = New Padding(12)

        ' Guardar -> Cancelar
        BtnGuardar = New Button()
        BtnGuardar.Text = "Guardar"
        BtnGuardar.Size = New Size(130, ROW_H)
        ' The panel has not been added to the form yet, so its width is still the Panel default of
        ' 200 and this X is -90. With the right anchor, what is kept is the distance to the right
        ' edge: Guardar ends 160 px from it and Cancelar (X 50, width 130) ends 20 px from it.
        ' That leaves a 10 px gap between the two buttons once the panel stretches to the window
        ' width.
        BtnGuardar.Location = New Point(PanelBottom.Width - 290, 11)
        BtnGuardar.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        BtnGuardar.ForeColor = Color.White
        BtnGuardar.FlatStyle = FlatStyle.Flat
        BtnGuardar.FlatAppearance.BorderSize = 0
        PanelBottom.Controls.Add(BtnGuardar)

        BtnCancelar = New Button()
        BtnCancelar.Text = "Cancelar"
        BtnCancelar.Size = New Size(130, ROW_H)
        BtnCancelar.Location = New Point(PanelBottom.Width - 150, 11)
        BtnCancelar.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        BtnCancelar.ForeColor = Color.White
        BtnCancelar.FlatStyle = FlatStyle.Flat
        BtnCancelar.FlatAppearance.BorderSize = 0
        PanelBottom.Controls.Add(BtnCancelar)

        ' Applied here, before the tabs exist, because it only touches BtnGuardar and BtnCancelar.
        ' BtnGuardar_Click calls it again after a new theme is saved.
        AplicarTemaConfigDesarrollo()

        ' TabControl
        TabMain = New TabControl()
        TabMain.Dock = DockStyle.Fill
        TabMain.Font = New Font("Segoe UI", 10)

        ' Each builder creates one TabPage field. BuildTabImpresion and BuildTabConexion load
        ' their stored values at the end, and BuildTabBaseDatos fills the database status label
        ' while building.
        BuildTabModulo()
        BuildTabApariencia()
        BuildTabImpresion()
        BuildTabConexion()
        BuildTabBaseDatos()

        TabMain.TabPages.Add(TabModulo)
        TabMain.TabPages.Add(TabApariencia)
        TabMain.TabPages.Add(TabImpresion)
        TabMain.TabPages.Add(TabConexion)
        TabMain.TabPages.Add(TabBaseDatos)

        ' TabMain is added before PanelBottom so it sits first in the Controls collection.
        ' WinForms docks controls from the last in the collection to the first, so the bottom
        ' panel claims its 60 px strip and the Fill tab control takes what remains. Reversing the
        ' two adds would let the tab control spread under the bottom bar.
        Controls.Add(TabMain)
        Controls.Add(PanelBottom)
    End Sub

    ' ===== TAB MODULO =====
    Private Sub BuildTabModulo()
        ' Stacks four group boxes vertically. y tracks the top of the next box and grows by its
        ' height plus 12, while fy restarts at 30 inside each box. With these heights the boxes
        ' start at 16, 298, 470 and 642, which runs past the visible tab area; that is why
        ' AutoScroll is turned on.
        TabModulo = New TabPage("Modulo")
        TabModulo.BackColor = Color.FromArgb(44, 62, 80)
        TabModulo.AutoScroll = True
        TabModulo.Padding = New Padding(16)

        Dim y As Integer = 16

        ' --- GroupBox: Funcionalidades ---
        Dim gbFunc As New GroupBox()
        gbFunc.Text = "Funcionalidades"
        gbFunc.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbFunc.ForeColor = Color.White
        gbFunc.Location = New Point(16, y)
        ' 270 px leaves room for the six rows: the last check box starts at fy 220 and ends at
        ' 248.
        gbFunc.Size = New Size(650, 270)

        Dim fy As Integer = 30
        ChkPreciosMultiples = CrearCheckBox("Precios multiples", fy, gbFunc)
        fy += ROW_H

        Dim lblPM As New Label()
        lblPM.Text = "Cantidad de precios:"
        ' Indented to x=40 so it reads as belonging to the Precios multiples check box. The +3
        ' nudges the 24 px label down to line up with the 28 px spinner beside it.
        lblPM.Location = New Point(40, fy + 3)
        lblPM.Size = New Size(LABEL_W, 24)
        lblPM.Font = New Font("Segoe UI", 9.5F)
        gbFunc.Controls.Add(lblPM)

        NudCantidadPrecios = New NumericUpDown()
        ' X is 240 instead of CTRL_X because this label starts 24 px further right: 40 plus
        ' LABEL_W gives 240.
        NudCantidadPrecios.Location = New Point(240, fy)
        NudCantidadPrecios.Size = New Size(80, 28)
        NudCantidadPrecios.Minimum = 1
        ' Range 1 to 3. CargarConfigModulo clamps stored values to the same bounds before
        ' assigning, because NumericUpDown.Value throws ArgumentOutOfRangeException for anything
        ' outside Minimum..Maximum.
        NudCantidadPrecios.Maximum = 3
        NudCantidadPrecios.Value = 1
        NudCantidadPrecios.Font = New Font("Segoe UI", 10)
        gbFunc.Controls.Add(NudCantidadPrecios)
        fy += ROW_H

        ChkCotizaciones = CrearCheckBox("Cotizaciones", fy, gbFunc)
        fy += ROW_H

        ChkImportacionPDFs = CrearCheckBox("Importacion PDFs", fy, gbFunc)
        fy += ROW_H

        ChkAsignacionInsumos = CrearCheckBox("Asignacion automatica insumos", fy, gbFunc)
        fy += ROW_H

        ChkFormulariosEmpresa = CrearCheckBox("Formularios Empresa", fy, gbFunc)
        fy += ROW_H

        TabModulo.Controls.Add(gbFunc)
        y += gbFunc.Height + 12

        ' --- GroupBox: Configuracion de Ventas ---
        Dim gbVentas As New GroupBox()
        gbVentas.Text = "Configuracion de Ventas"
        gbVentas.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbVentas.ForeColor = Color.White
        gbVentas.Location = New Point(16, y)
        gbVentas.Size = New Size(650, 160)

        fy = 30
        Dim lblMV As New Label()
        lblMV.Text = "Modo de venta:"
        lblMV.Location = New Point(16, fy + 3)
        lblMV.Size = New Size(LABEL_W, 24)
        lblMV.Font = New Font("Segoe UI", 9.5F)
        gbVentas.Controls.Add(lblMV)

        CmbModoVenta = New ComboBox()
        CmbModoVenta.Location = New Point(CTRL_X, fy)
        CmbModoVenta.Size = New Size(CTRL_W, 28)
        CmbModoVenta.DropDownStyle = ComboBoxStyle.DropDownList
        CmbModoVenta.Font = New Font("Segoe UI", 9.5F)
        ' These strings are stored verbatim as Mod_ModoVenta, and CargarConfigModulo reselects one
        ' only when Items.Contains finds it. Item matching uses Equals, so it is case-sensitive
        ' even under Option Compare Text, and renaming an item here stops values already saved
        ' from being reselected.
        CmbModoVenta.Items.AddRange(New Object() {
            "Domicilio/Mesa/Llevar",
            "Solo Mostrador",
            "Solo Domicilio",
            "Mesa/Llevar"
        })
        ' This selection stays visible when the stored value matches nothing in the list, because
        ' CargarConfigModulo leaves the selection alone in that case.
        CmbModoVenta.SelectedIndex = 0
        gbVentas.Controls.Add(CmbModoVenta)
        fy += ROW_H

        Dim lblCM As New Label()
        lblCM.Text = "Cantidad de mesas:"
        lblCM.Location = New Point(16, fy + 3)
        lblCM.Size = New Size(LABEL_W, 24)
        lblCM.Font = New Font("Segoe UI", 9.5F)
        gbVentas.Controls.Add(lblCM)

        NudCantidadMesas = New NumericUpDown()
        NudCantidadMesas.Location = New Point(CTRL_X, fy)
        NudCantidadMesas.Size = New Size(80, 28)
        NudCantidadMesas.Minimum = 1
        NudCantidadMesas.Maximum = 100
        ' 21 matches the value SembrarDefaultsV15 seeds for Mod_CantidadMesas and the parse
        ' default used when loading it.
        NudCantidadMesas.Value = 21
        NudCantidadMesas.Font = New Font("Segoe UI", 10)
        gbVentas.Controls.Add(NudCantidadMesas)
        fy += ROW_H

        Dim lblLI As New Label()
        lblLI.Text = "Limite impresion:"
        lblLI.Location = New Point(16, fy + 3)
        lblLI.Size = New Size(LABEL_W, 24)
        lblLI.Font = New Font("Segoe UI", 9.5F)
        gbVentas.Controls.Add(lblLI)

        NudLimiteImpresion = New NumericUpDown()
        NudLimiteImpresion.Location = New Point(CTRL_X, fy)
        NudLimiteImpresion.Size = New Size(80, 28)
        NudLimiteImpresion.Minimum = 1
        NudLimiteImpresion.Maximum = 99
        ' Range 1 to 99 for Mod_LimiteImpresion. The loader clamps stored numbers into it, so a
        ' saved 150 appears as 99 and is written back as 99 on the next Guardar.
        NudLimiteImpresion.Value = 21
        NudLimiteImpresion.Font = New Font("Segoe UI", 10)
        gbVentas.Controls.Add(NudLimiteImpresion)

        TabModulo.Controls.Add(gbVentas)
        y += gbVentas.Height + 12

        ' --- GroupBox: Seguridad y Clientes ---
        Dim gbSeg As New GroupBox()
        gbSeg.Text = "Seguridad y Clientes"
        gbSeg.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbSeg.ForeColor = Color.White
        gbSeg.Location = New Point(16, y)
        gbSeg.Size = New Size(650, 160)

        fy = 30
        ChkClientesCallavia = CrearCheckBox("Tabla Clientes Callavia", fy, gbSeg)
        fy += ROW_H

        Dim lblTI As New Label()
        lblTI.Text = "Tipo identificacion:"
        lblTI.Location = New Point(16, fy + 3)
        lblTI.Size = New Size(LABEL_W, 24)
        lblTI.Font = New Font("Segoe UI", 9.5F)
        gbSeg.Controls.Add(lblTI)

        CmbTipoIdentificacion = New ComboBox()
        CmbTipoIdentificacion.Location = New Point(CTRL_X, fy)
        CmbTipoIdentificacion.Size = New Size(CTRL_W, 28)
        CmbTipoIdentificacion.DropDownStyle = ComboBoxStyle.DropDownList
        CmbTipoIdentificacion.Font = New Font("Segoe UI", 9.5F)
        CmbTipoIdentificacion.Items.AddRange(New Object() {
            "Telefono",
            "Cedula/NIT",
            "Codigo interno"
        })
        ' Same exact-match rule as the sale mode list: only 'Telefono', 'Cedula/NIT' or 'Codigo
        ' interno' stored under Mod_TipoIdentificacion is reselected on load.
        CmbTipoIdentificacion.SelectedIndex = 0
        gbSeg.Controls.Add(CmbTipoIdentificacion)
        fy += ROW_H

        Dim lblSeg As New Label()
        lblSeg.Text = "Modo seguridad:"
        lblSeg.Location = New Point(16, fy + 3)
        lblSeg.Size = New Size(LABEL_W, 24)
        lblSeg.Font = New Font("Segoe UI", 9.5F)
        gbSeg.Controls.Add(lblSeg)

        CmbSeguridad = New ComboBox()
        CmbSeguridad.Location = New Point(CTRL_X, fy)
        CmbSeguridad.Size = New Size(CTRL_W, 28)
        CmbSeguridad.DropDownStyle = ComboBoxStyle.DropDownList
        CmbSeguridad.Font = New Font("Segoe UI", 9.5F)
        CmbSeguridad.Items.AddRange(New Object() {
            "Nombre de PC (actual)",
            "Cifrado local",
            "BD centralizada",
            "CallaviaAPI"
        })
        CmbSeguridad.SelectedIndex = 0
        gbSeg.Controls.Add(CmbSeguridad)

        TabModulo.Controls.Add(gbSeg)
        y += gbSeg.Height + 12

        ' --- GroupBox: Modulos activables ---
        Dim gbModulos As New GroupBox()
        gbModulos.Text = "Modulos activables"
        gbModulos.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbModulos.ForeColor = Color.White
        gbModulos.Location = New Point(16, y)
        gbModulos.Size = New Size(650, 150)

        fy = 30
        ChkModuloAlquiler = CrearCheckBox("Productos alquiler (menu Referencias)", fy, gbModulos)
        fy += ROW_H
        ChkModuloServicios = CrearCheckBox("Servicios (menu Referencias)", fy, gbModulos)
        fy += ROW_H

        Dim lblModNote As New Label()
        ' This form only stores the two Mod_Modulo* flags; it does not rebuild any menu itself.
        lblModNote.Text = "Los modulos apagados desaparecen del menu. El cambio se ve al reabrir V1.5."
        lblModNote.Location = New Point(20, fy)
        lblModNote.Size = New Size(600, 22)
        lblModNote.Font = New Font("Segoe UI", 8.5F)
        lblModNote.ForeColor = Color.FromArgb(170, 180, 190)
        gbModulos.Controls.Add(lblModNote)

        TabModulo.Controls.Add(gbModulos)

    End Sub

    ''' <summary>
    ''' Places a check box at x=20 and the given y inside the container, adds it there and returns
    ''' it so the caller can keep it in a field. The fixed 400 px width leaves room for the longest
    ''' caption used here.
    ''' </summary>
    Private Function CrearCheckBox(texto As String, y As Integer, container As Control) As CheckBox
        Dim chk As New CheckBox()
        chk.Text = texto
        chk.Location = New Point(20, y)
        chk.Size = New Size(400, 28)
        chk.Font = New Font("Segoe UI", 9.5F)
        container.Controls.Add(chk)
        Return chk
    End Function

    ' ===== TAB APARIENCIA =====
    Private Sub BuildTabApariencia()
        ' Lists one display name per theme and preselects the current one. GuardarTema later maps
        ' the chosen name back to its enum value, so the names produced by ObtenerNombreTema are
        ' the only link between the list and the enum.
        TabApariencia = New TabPage("Apariencia")
        TabApariencia.BackColor = Color.FromArgb(44, 62, 80)
        TabApariencia.Padding = New Padding(16)

        Dim y As Integer = 24

        Dim lblTema As New Label()
        lblTema.Text = "Tema de color:"
        lblTema.Location = New Point(16, y + 3)
        lblTema.Size = New Size(LABEL_W, 28)
        lblTema.Font = New Font("Segoe UI", 11, FontStyle.Bold)
        TabApariencia.Controls.Add(lblTema)
        y += 40

        CmbTema = New ComboBox()
        CmbTema.Location = New Point(16, y)
        CmbTema.Size = New Size(350, 32)
        CmbTema.DropDownStyle = ComboBoxStyle.DropDownList
        CmbTema.Font = New Font("Segoe UI", 10)
        ' Items follow the enum's declared order. If two enum values produce the same display
        ' name, the list shows it twice and GuardarTema applies whichever value comes first.
        For Each tema As TypeDefinitions.CallaviaTema In [Enum].GetValues(GetType(TypeDefinitions.CallaviaTema))
            CmbTema.Items.Add(CallaviaStyleManager.Instance.ObtenerNombreTema(tema))
        Next
        Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()
        Dim nombreActual = CallaviaStyleManager.Instance.ObtenerNombreTema(temaActual)
        ' Items.Contains compares with Equals, so the current name must match the listed text
        ' exactly. Otherwise the first theme in the list is shown, and saving without touching the
        ' box would then apply that first theme.
        If CmbTema.Items.Contains(nombreActual) Then
            CmbTema.SelectedItem = nombreActual
        ElseIf CmbTema.Items.Count > 0 Then
            CmbTema.SelectedIndex = 0
        End If
        TabApariencia.Controls.Add(CmbTema)
        y += 50

        Dim lblNota As New Label()
        lblNota.Text = "El tema se aplicara al guardar y se vera al reabrir los formularios."
        lblNota.Location = New Point(16, y)
        lblNota.Size = New Size(500, 24)
        lblNota.Font = New Font("Segoe UI", 9)
        lblNota.ForeColor = Color.FromArgb(120, 120, 120)
        TabApariencia.Controls.Add(lblNota)
    End Sub

    ' ===== TAB IMPRESION =====
    Private Sub BuildTabImpresion()
        ' Builds three stacked groups (format, printers, parameters) plus a note, then loads
        ' current values into them with CargarConfigImpresion.
        TabImpresion = New TabPage("Impresion")
        TabImpresion.BackColor = Color.FromArgb(44, 62, 80)
        TabImpresion.Padding = New Padding(16)
        TabImpresion.AutoScroll = True

        Dim y As Integer = 20

        Dim lblTitle As New Label()
        lblTitle.Text = "Formato de impresion de facturas"
        lblTitle.Location = New Point(16, y)
        lblTitle.Size = New Size(500, 28)
        lblTitle.Font = New Font("Segoe UI", 11, FontStyle.Bold)
        lblTitle.ForeColor = Color.White
        TabImpresion.Controls.Add(lblTitle)
        y += 40

        Dim gbFormato As New GroupBox()
        gbFormato.Text = "Seleccione el formato"
        gbFormato.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbFormato.ForeColor = Color.White
        gbFormato.Location = New Point(16, y)
        gbFormato.Size = New Size(620, 180)

        Dim fy As Integer = 32
        RdbFormatoPOS = New RadioButton()
        RdbFormatoPOS.Text = "POS  (tickets 58mm / 80mm - impresoras termicas)"
        RdbFormatoPOS.Location = New Point(20, fy)
        RdbFormatoPOS.Size = New Size(560, 28)
        RdbFormatoPOS.Font = New Font("Segoe UI", 10)
        RdbFormatoPOS.ForeColor = Color.White
        ' RdbFormatoPOS is already assigned, so turning it on here raises CheckedChanged, and
        ' RdbFormatoPOS_CheckedChanged writes 'POS' into Variables_Generales.Formato_Impresion
        ' during construction. CargarConfigImpresion then overwrites that with the stored format.
        RdbFormatoPOS.Checked = True
        gbFormato.Controls.Add(RdbFormatoPOS)
        fy += 36

        Dim lblPosDesc As New Label()
        lblPosDesc.Text = "Ideal para puntos de venta con impresora de recibos. Salida rapida y economica."
        lblPosDesc.Location = New Point(44, fy)
        lblPosDesc.Size = New Size(540, 20)
        lblPosDesc.Font = New Font("Segoe UI", 9)
        lblPosDesc.ForeColor = Color.FromArgb(180, 180, 180)
        gbFormato.Controls.Add(lblPosDesc)
        fy += 32

        RdbFormatoCarta = New RadioButton()
        RdbFormatoCarta.Text = "Carta  (hoja tamaño carta 8.5x11 - impresoras laser / tinta)"
        RdbFormatoCarta.Location = New Point(20, fy)
        RdbFormatoCarta.Size = New Size(560, 28)
        RdbFormatoCarta.Font = New Font("Segoe UI", 10)
        RdbFormatoCarta.ForeColor = Color.White
        gbFormato.Controls.Add(RdbFormatoCarta)
        fy += 36

        Dim lblCartaDesc As New Label()
        lblCartaDesc.Text = "Ideal para facturas formales con logo, colores corporativos y datos del cliente."
        lblCartaDesc.Location = New Point(44, fy)
        lblCartaDesc.Size = New Size(540, 20)
        lblCartaDesc.Font = New Font("Segoe UI", 9)
        lblCartaDesc.ForeColor = Color.FromArgb(180, 180, 180)
        gbFormato.Controls.Add(lblCartaDesc)

        TabImpresion.Controls.Add(gbFormato)
        y += gbFormato.Height + 16

        Dim gbImp As New GroupBox()
        gbImp.Text = "Impresoras"
        gbImp.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbImp.ForeColor = Color.White
        gbImp.Location = New Point(16, y)
        gbImp.Size = New Size(620, 160)

        Dim iy As Integer = 30
        ' Rows are 42 px apart. Each call returns the read-only text box that receives the chosen
        ' printer name.
        TxtImpFactura = CrearFilaImpresora(gbImp, "Factura:", iy, 1)
        iy += 42
        TxtImpOrden = CrearFilaImpresora(gbImp, "Orden:", iy, 2)
        iy += 42
        TxtImpOrden2 = CrearFilaImpresora(gbImp, "Orden 2:", iy, 3)

        TabImpresion.Controls.Add(gbImp)
        y += gbImp.Height + 16

        Dim gbParam As New GroupBox()
        gbParam.Text = "Parametros"
        gbParam.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        gbParam.ForeColor = Color.White
        gbParam.Location = New Point(16, y)
        gbParam.Size = New Size(620, 120)

        Dim py As Integer = 32

        Dim lblEF As New Label()
        lblEF.Text = "Extension de factura:"
        lblEF.Location = New Point(20, py + 3)
        lblEF.Size = New Size(180, 24)
        lblEF.Font = New Font("Segoe UI", 9.5F)
        lblEF.ForeColor = Color.White
        gbParam.Controls.Add(lblEF)

        CmbExtensionFactura = New ComboBox()
        CmbExtensionFactura.Location = New Point(210, py)
        CmbExtensionFactura.Size = New Size(90, 28)
        CmbExtensionFactura.DropDownStyle = ComboBoxStyle.DropDownList
        CmbExtensionFactura.Font = New Font("Segoe UI", 10)
        ' The extension choices are the strings '1' to '3'. Loading and saving both convert
        ' through text, so Extension_Factura 2 matches '2', and a selected '3' parses back to 3.
        CmbExtensionFactura.Items.AddRange(New Object() {"1", "2", "3"})
        gbParam.Controls.Add(CmbExtensionFactura)
        py += 40

        Dim lblCO As New Label()
        lblCO.Text = "Cantidad de ordenes:"
        lblCO.Location = New Point(20, py + 3)
        lblCO.Size = New Size(180, 24)
        lblCO.Font = New Font("Segoe UI", 9.5F)
        lblCO.ForeColor = Color.White
        gbParam.Controls.Add(lblCO)

        NudCantidadOrdenes = New NumericUpDown()
        NudCantidadOrdenes.Location = New Point(210, py)
        NudCantidadOrdenes.Size = New Size(90, 28)
        NudCantidadOrdenes.Minimum = 1
        NudCantidadOrdenes.Maximum = 9
        NudCantidadOrdenes.Value = 1
        NudCantidadOrdenes.Font = New Font("Segoe UI", 10)
        gbParam.Controls.Add(NudCantidadOrdenes)

        TabImpresion.Controls.Add(gbParam)
        y += gbParam.Height + 16

        Dim lblNote As New Label()
        lblNote.Text = "Todo se aplica al presionar Guardar. Impresoras y parametros se guardan tambien en la configuracion V1.0 (misma BD que usa el modulo de Ventas al imprimir)."
        lblNote.Location = New Point(16, y)
        lblNote.Size = New Size(620, 40)
        lblNote.Font = New Font("Segoe UI", 9)
        lblNote.ForeColor = Color.FromArgb(140, 140, 140)
        TabImpresion.Controls.Add(lblNote)

        ' Loaded here so the tab is filled as soon as it exists. The Load event calls it again,
        ' which re-reads the same sources.
        CargarConfigImpresion()
    End Sub

    ''' <summary>
    ''' Creates one row of label, text box and 'Elegir...' button. The text box is read-only, so a
    ''' printer name can only change through the PrintDialog the button opens. The lambda captures
    ''' this row's tb, so every button writes to its own box.
    ''' </summary>
    Private Function CrearFilaImpresora(container As GroupBox, etiqueta As String, y As Integer, tipo As Integer) As TextBox
        Dim lbl As New Label()
        lbl.Text = etiqueta
        lbl.Location = New Point(20, y + 5)
        lbl.Size = New Size(90, 24)
        lbl.Font = New Font("Segoe UI", 9.5F)
        lbl.ForeColor = Color.White
        container.Controls.Add(lbl)

        Dim tb As New TextBox()
        tb.Location = New Point(115, y)
        tb.Size = New Size(360, 28)
        tb.Font = New Font("Segoe UI", 9.5F)
        tb.ReadOnly = True
        tb.BackColor = Color.FromArgb(52, 73, 94)
        tb.ForeColor = Color.White
        tb.BorderStyle = BorderStyle.FixedSingle
        container.Controls.Add(tb)

        Dim btn As New Button()
        btn.Text = "Elegir..."
        btn.Size = New Size(110, 30)
        btn.Location = New Point(487, y - 1)
        btn.FlatStyle = FlatStyle.Flat
        btn.FlatAppearance.BorderSize = 0
        btn.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        btn.ForeColor = Color.White
        btn.BackColor = Color.FromArgb(41, 128, 185)
        AddHandler btn.Click, Sub()
                                  Try
                                      Using pd As New PrintDialog()
                                          If pd.ShowDialog() = DialogResult.OK Then
                                              ' Only OK copies the printer; cancelling leaves the
                                              ' previous name. An error opening the dialog shows a
                                              ' warning instead of escaping the handler.
                                              tb.Text = pd.PrinterSettings.PrinterName
                                          End If
                                      End Using
                                  Catch ex As Exception
                                      MessageBox.Show("Error eligiendo impresora: " & ex.Message, "Impresion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                  End Try
                              End Sub
        container.Controls.Add(btn)

        Return tb
    End Function

    ''' <summary>
    ''' Two separate Try blocks, so a failure reading the format does not stop the printer fields
    ''' from loading, and vice versa. The format comes from the configuration store, while printers,
    ''' extension and order count come from Variables_Generales.
    ''' </summary>
    Private Sub CargarConfigImpresion()
        Try
            Variables_Generales.Formato_Impresion = ConfigurationService.Instance.GetConfigValue("Formato_Impresion", "POS")
            ' Any stored value other than Carta selects POS. Option Compare Text makes this =
            ' case-insensitive, so 'carta' also picks Carta, while 'A4' or an empty value falls
            ' back to POS.
            If Variables_Generales.Formato_Impresion = "Carta" Then
                ' Changing Checked fires the CheckedChanged handlers, which write the same format
                ' back into Variables_Generales.Formato_Impresion. The global and the radio
                ' buttons therefore agree after loading.
                RdbFormatoPOS.Checked = False
                RdbFormatoCarta.Checked = True
            Else
                RdbFormatoCarta.Checked = False
                RdbFormatoPOS.Checked = True
            End If
        Catch ex As Exception
        End Try

        Try
            ' Mapear a los controles del tab
            If TxtImpFactura IsNot Nothing Then
                ' If(x, "") turns a Nothing printer name into an empty box instead of leaving the
                ' previous text in place.
                TxtImpFactura.Text = If(Variables_Generales.Impresora_Factura, "")
            End If
            If TxtImpOrden IsNot Nothing Then
                TxtImpOrden.Text = If(Variables_Generales.Impresora_Orden, "")
            End If
            If TxtImpOrden2 IsNot Nothing Then
                TxtImpOrden2.Text = If(Variables_Generales.Impresora_Orden_2, "")
            End If
            If CmbExtensionFactura IsNot Nothing Then
                ' Matched as text: Extension_Factura 2 becomes '2' and is selected. A value such
                ' as 5 or 0 is not in the list, so the first entry, '1', is shown instead, and
                ' that is also what gets saved next time.
                Dim ext As String = Variables_Generales.Extension_Factura.ToString()
                If CmbExtensionFactura.Items.Contains(ext) Then
                    CmbExtensionFactura.SelectedItem = ext
                Else
                    CmbExtensionFactura.SelectedIndex = 0
                End If
            End If
            If NudCantidadOrdenes IsNot Nothing Then
                ' Clamps to the spinner's 1..9 before assigning, since an out-of-range Value would
                ' throw: 12 shows as 9 and 0 as 1. CDec makes Math.Min and Math.Max work on
                ' Decimal, the same type as Minimum and Maximum.
                NudCantidadOrdenes.Value = Math.Max(NudCantidadOrdenes.Minimum, Math.Min(NudCantidadOrdenes.Maximum, CDec(Variables_Generales.Cantidad_Ordenes)))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the format first in its own Try. It then saves the printers and parameters in three
    ''' steps, in this order: the legacy Configuracion table, the in-memory globals, and the
    ''' configuration store. Errors here are caught inside the method, so none reach
    ''' BtnGuardar_Click.
    ''' </summary>
    Private Sub GuardarConfigImpresion()
        ' Formato
        Try
            Dim formato = If(RdbFormatoCarta.Checked, "Carta", "POS")
            Variables_Generales.Formato_Impresion = formato
            ConfigurationService.Instance.SetConfigValue("Formato_Impresion", formato, "String", "Formato de impresion de facturas: POS o Carta")
        Catch ex As Exception
        End Try

        ' Impresoras y parametros
        Try
            Dim imp_factura = If(TxtImpFactura Is Nothing, "", TxtImpFactura.Text.Trim())
            Dim imp_orden = If(TxtImpOrden Is Nothing, "", TxtImpOrden.Text.Trim())
            Dim imp_orden2 = If(TxtImpOrden2 Is Nothing, "", TxtImpOrden2.Text.Trim())
            ' Starts at 1 so an empty selection saves 1. The items are '1' to '3', so TryParse
            ' succeeds for any selected item.
            Dim ext As Integer = 1
            If CmbExtensionFactura IsNot Nothing AndAlso CmbExtensionFactura.SelectedItem IsNot Nothing Then
                Integer.TryParse(CmbExtensionFactura.SelectedItem.ToString(), ext)
            End If
            Dim cant_ord As Integer = If(NudCantidadOrdenes Is Nothing, 1, CInt(NudCantidadOrdenes.Value))

            ' 1) Actualizar la tabla heredada Configuracion (V1.0)
            Try
                ' Single quotes in printer names are doubled so the text stays inside its SQL
                ' literal; a name like Caja'2 is written as 'Caja''2'. With no WHERE clause, the
                ' statement sets these columns on every row of Configuracion. It travels through
                ' the shared Instruccion global, so it must be set right before
                ' Fun_Ejecutar_Consulta runs. Its own Try lets the later steps run even when this
                ' update fails.
                Variables_Generales.Instruccion = "UPDATE Configuracion SET Impresora_Factura ='" & imp_factura.Replace("'", "''") & "', Impresora_Orden ='" & imp_orden.Replace("'", "''") & "', Impresora_Orden_2 ='" & imp_orden2.Replace("'", "''") & "', Extension_Factura ='" & CStr(ext) & "', Cantidad_Ordenes = " & cant_ord
                Funciones.Fun_Ejecutar_Consulta("Datos")
            Catch
            End Try

            ' 2) Actualizar memoria global (Variables_Generales) para uso inmediato
            Variables_Generales.Impresora_Factura = imp_factura
            ' Globals are updated after the legacy table, so code reading Variables_Generales sees
            ' the new printers immediately without reloading.
            Variables_Generales.Impresora_Orden = imp_orden
            Variables_Generales.Impresora_Orden_2 = imp_orden2
            Variables_Generales.Extension_Factura = ext
            Variables_Generales.Cantidad_Ordenes = cant_ord

            ' 3) Persistir tambien en motor moderno para futuras lecturas V1.5
            ConfigurationService.Instance.SetConfigValue("Impresora_Factura", imp_factura, "String", "Impresora de facturas")
            ' The same five values go into the configuration store as typed entries.
            ' Extension_Factura and Cantidad_Ordenes are written as their decimal text, for
            ' example '2' and '3'.
            ConfigurationService.Instance.SetConfigValue("Impresora_Orden", imp_orden, "String", "Impresora de ordenes (cocina)")
            ConfigurationService.Instance.SetConfigValue("Impresora_Orden_2", imp_orden2, "String", "Impresora de ordenes secundaria")
            ConfigurationService.Instance.SetConfigValue("Extension_Factura", ext.ToString(), "Integer", "Extension de factura (1-3)")
            ConfigurationService.Instance.SetConfigValue("Cantidad_Ordenes", cant_ord.ToString(), "Integer", "Cantidad de ordenes a imprimir")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the global format in step with the radio buttons as soon as the user clicks, before
    ''' Guardar. The button being turned off also raises CheckedChanged, so each handler writes only
    ''' when its own button is now checked. Closing with Cancelar leaves the global as clicked,
    ''' while the stored value stays as it was.
    ''' </summary>
    Private Sub RdbFormatoPOS_CheckedChanged(sender As Object, e As EventArgs) Handles RdbFormatoPOS.CheckedChanged
        If RdbFormatoPOS.Checked Then
            Variables_Generales.Formato_Impresion = "POS"
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of the POS handler. It writes 'Carta', the value CargarConfigImpresion tests
    ''' for.
    ''' </summary>
    Private Sub RdbFormatoCarta_CheckedChanged(sender As Object, e As EventArgs) Handles RdbFormatoCarta.CheckedChanged
        If RdbFormatoCarta.Checked Then
            Variables_Generales.Formato_Impresion = "Carta"
        End If
    End Sub

    ' ===== TAB CONEXION =====
    Private Sub BuildTabConexion()
        ' Places its controls inside a docked, auto-scrolling panel rather than directly on the
        ' page, so they scroll together when the window is short. It then loads stored values with
        ' CargarConfigConexion.
        TabConexion = New TabPage("Conexion")
        TabConexion.BackColor = Color.FromArgb(44, 62, 80)
        TabConexion.Padding = New Padding(24)

        ' Contenedor fijo visible
        Dim container As New Panel()
        container.Dock = DockStyle.Fill
        container.AutoScroll = True
        container.BackColor = Color.Transparent
        TabConexion.Controls.Add(container)

        Dim SETUP_X As Integer = 24
        Dim Y As Integer = 20
        Dim TOTAL_W As Integer = 580
        Dim LABEL_W2 As Integer = 160
        ' Derived column layout: inputs start at 24 + 160 + 12 = 196 and are 580 − 160 − 12 = 408
        ' wide. They therefore end at 604, the same right edge as the full-width labels (24 +
        ' 580).
        Dim CTRL_X2 As Integer = SETUP_X + LABEL_W2 + 12
        Dim CTRL_W2 As Integer = TOTAL_W - LABEL_W2 - 12

        ' Titulo
        Dim lblTitle As New Label()
        lblTitle.Text = "Conexion con Servidor"
        lblTitle.Location = New Point(SETUP_X, Y)
        lblTitle.Size = New Size(TOTAL_W, 30)
        lblTitle.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblTitle.ForeColor = Color.White
        container.Controls.Add(lblTitle)
        Y += 36

        Dim lblDesc As New Label()
        lblDesc.Text = "Configura la URL de la API y el token de autenticacion para sincronizar con el Panel."
        lblDesc.Location = New Point(SETUP_X, Y)
        lblDesc.Size = New Size(TOTAL_W, 22)
        lblDesc.Font = New Font("Segoe UI", 9.5F)
        lblDesc.ForeColor = Color.FromArgb(170, 180, 190)
        container.Controls.Add(lblDesc)
        Y += 40

        ' --- URL API ---
        Dim lblUrl As New Label()
        lblUrl.Text = "URL del API:"
        lblUrl.Location = New Point(SETUP_X, Y + 4)
        lblUrl.Size = New Size(LABEL_W2, 22)
        lblUrl.Font = New Font("Segoe UI", 10)
        lblUrl.ForeColor = Color.White
        container.Controls.Add(lblUrl)

        TxtApiUrl = New TextBox()
        TxtApiUrl.Location = New Point(CTRL_X2, Y)
        TxtApiUrl.Size = New Size(CTRL_W2, 30)
        TxtApiUrl.Font = New Font("Segoe UI", 10)
        TxtApiUrl.BackColor = Color.FromArgb(52, 73, 94)
        TxtApiUrl.ForeColor = Color.White
        TxtApiUrl.BorderStyle = BorderStyle.FixedSingle
        container.Controls.Add(TxtApiUrl)
        Y += 44

        ' --- Token API ---
        Dim lblToken As New Label()
        lblToken.Text = "Token / API Key:"
        lblToken.Location = New Point(SETUP_X, Y + 4)
        lblToken.Size = New Size(LABEL_W2, 22)
        lblToken.Font = New Font("Segoe UI", 10)
        lblToken.ForeColor = Color.White
        container.Controls.Add(lblToken)

        TxtApiToken = New TextBox()
        TxtApiToken.Location = New Point(CTRL_X2, Y)
        TxtApiToken.Size = New Size(CTRL_W2, 30)
        TxtApiToken.Font = New Font("Segoe UI", 10)
        TxtApiToken.BackColor = Color.FromArgb(52, 73, 94)
        TxtApiToken.ForeColor = Color.White
        TxtApiToken.BorderStyle = BorderStyle.FixedSingle
        ' Masks the token while typing; the unmasked text is still what Guardar stores.
        TxtApiToken.UseSystemPasswordChar = True
        container.Controls.Add(TxtApiToken)
        Y += 44

        ' --- Business ID ---
        Dim lblBiz As New Label()
        lblBiz.Text = "Business ID:"
        lblBiz.Location = New Point(SETUP_X, Y + 4)
        lblBiz.Size = New Size(LABEL_W2, 22)
        lblBiz.Font = New Font("Segoe UI", 10)
        lblBiz.ForeColor = Color.White
        container.Controls.Add(lblBiz)

        TxtBusinessId = New TextBox()
        TxtBusinessId.Location = New Point(CTRL_X2, Y)
        TxtBusinessId.Size = New Size(CTRL_W2, 30)
        TxtBusinessId.Font = New Font("Segoe UI", 10)
        TxtBusinessId.BackColor = Color.FromArgb(52, 73, 94)
        TxtBusinessId.ForeColor = Color.White
        TxtBusinessId.BorderStyle = BorderStyle.FixedSingle
        container.Controls.Add(TxtBusinessId)
        Y += 52

        ' --- Boton probar conexion ---
        BtnProbarConexion = New Button()
        BtnProbarConexion.Text = "Probar Conexion"
        ' Reuses the class-level LABEL_W (200) as the button width.
        BtnProbarConexion.Size = New Size(LABEL_W, 42)
        BtnProbarConexion.Location = New Point(SETUP_X, Y)
        BtnProbarConexion.FlatStyle = FlatStyle.Flat
        BtnProbarConexion.FlatAppearance.BorderSize = 0
        BtnProbarConexion.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        BtnProbarConexion.ForeColor = Color.White
        BtnProbarConexion.BackColor = Color.FromArgb(41, 128, 185)
        container.Controls.Add(BtnProbarConexion)
        Y += 52

        ' --- Status ---
        LblConexionStatus = New Label()
        LblConexionStatus.Location = New Point(SETUP_X, Y)
        LblConexionStatus.Size = New Size(TOTAL_W, 44)
        LblConexionStatus.Font = New Font("Segoe UI", 9.5F)
        LblConexionStatus.AutoSize = False
        LblConexionStatus.Text = ""
        LblConexionStatus.ForeColor = Color.FromArgb(130, 145, 160)
        container.Controls.Add(LblConexionStatus)
        Y += 54

        ' --- Separador ---
        Dim panelSep As New Panel()
        panelSep.Location = New Point(SETUP_X, Y)
        panelSep.Size = New Size(TOTAL_W, 1)
        panelSep.BackColor = Color.FromArgb(60, 80, 100)
        container.Controls.Add(panelSep)
        Y += 24

        ' --- Nota ---
        Dim lblNota As New Label()
        lblNota.Text = "Estos valores se usan para sincronizar datos con el servidor (Sync SQLite -> PostgreSQL)" & vbCrLf &
                       "y para recibir comandos del agente. El token debe coincidir con el configurado en el VPS."
        lblNota.Location = New Point(SETUP_X, Y)
        lblNota.Size = New Size(TOTAL_W, 44)
        lblNota.Font = New Font("Segoe UI", 9)
        lblNota.ForeColor = Color.FromArgb(130, 145, 160)
        container.Controls.Add(lblNota)

        CargarConfigConexion()
    End Sub

    ''' <summary>
    ''' The URL falls back from API_Url_Produccion to Webhook_Url to DEFAULT_API_URL. The token uses
    ''' Webhook_Token, or DEFAULT_API_TOKEN when that is empty. For Business ID, GetConfigValue gets
    ''' Variables_Generales.Business_Id as its default, or 'default' when that is empty. Any
    ''' exception leaves the boxes as they were.
    ''' </summary>
    Private Sub CargarConfigConexion()
        Try
            Dim apiUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            If String.IsNullOrEmpty(apiUrl) Then
                apiUrl = ConfigurationService.Instance.GetConfigValue("Webhook_Url", "")
            End If
            If String.IsNullOrEmpty(apiUrl) Then
                apiUrl = DEFAULT_API_URL
            End If
            TxtApiUrl.Text = apiUrl

            Dim token = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            If String.IsNullOrEmpty(token) Then
                token = DEFAULT_API_TOKEN
            End If
            TxtApiToken.Text = token

            TxtBusinessId.Text = ConfigurationService.Instance.GetConfigValue("Business_Id",
                If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "default", Variables_Generales.Business_Id))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the one URL box to both URL keys, so the loader's fallback chain and the sync button
    ''' read the same address. There is no Try here: an exception goes to BtnGuardar_Click and skips
    ''' the printing and theme saves that follow. Values are trimmed before storing.
    ''' </summary>
    Private Sub GuardarConfigConexion()
        ConfigurationService.Instance.SetConfigValue("API_Url_Produccion", TxtApiUrl.Text.Trim(), "String", "URL de la API de produccion")
        ConfigurationService.Instance.SetConfigValue("Webhook_Url", TxtApiUrl.Text.Trim(), "String", "URL del webhook")
        ConfigurationService.Instance.SetConfigValue("Webhook_Token", TxtApiToken.Text.Trim(), "String", "Token de autenticacion API")
        ConfigurationService.Instance.SetConfigValue("Business_Id", TxtBusinessId.Text.Trim(), "String", "ID del negocio para sincronizacion")
    End Sub

    ' ===== TAB BASE DE DATOS =====
    Private Sub BuildTabBaseDatos()
        ' Builds the database tab inside an auto-scrolling panel. It holds the status line, the
        ' folder button, the legacy migration controls with progress bar and live log, the upload
        ' to the server, and the download from the Panel.
        TabBaseDatos = New TabPage("Base de Datos V1.5")
        TabBaseDatos.BackColor = Color.FromArgb(44, 62, 80)
        TabBaseDatos.Padding = New Padding(24)

        Dim container As New Panel()
        container.Dock = DockStyle.Fill
        container.AutoScroll = True
        container.BackColor = Color.Transparent
        TabBaseDatos.Controls.Add(container)

        Dim SETUP_X As Integer = 24
        Dim Y As Integer = 20
        Dim TOTAL_W As Integer = 560

        ' Titulo
        Dim lblTitle As New Label()
        lblTitle.Text = "Motor de Datos"
        lblTitle.Location = New Point(SETUP_X, Y)
        lblTitle.Size = New Size(TOTAL_W, 30)
        lblTitle.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblTitle.ForeColor = Color.White
        container.Controls.Add(lblTitle)
        Y += 36

        ' Desc
        Dim lblDesc As New Label()
        lblDesc.Text = "V1 Legacy usa Access. V1.5 usa SQLite (callavia.db). Esta seccion controla migracion + sincronizacion."
        lblDesc.Location = New Point(SETUP_X, Y)
        lblDesc.Size = New Size(TOTAL_W, 22)
        lblDesc.Font = New Font("Segoe UI", 9.5F)
        lblDesc.ForeColor = Color.FromArgb(170, 180, 190)
        container.Controls.Add(lblDesc)
        Y += 34

        ' Estado BD
        LblDbStatus = New Label()
        LblDbStatus.Location = New Point(SETUP_X, Y)
        LblDbStatus.Size = New Size(TOTAL_W, 44)
        LblDbStatus.Font = New Font("Segoe UI", 9.5F)
        LblDbStatus.AutoSize = False
        ' Fills the label before it is added to the container. ActualizarStatusBD only sets Text
        ' and ForeColor, so the label does not need to be on screen yet.
        ActualizarStatusBD()
        container.Controls.Add(LblDbStatus)
        Y += 54

        ' Boton abrir carpeta
        Dim BtnAbrir As New Button()
        BtnAbrir.Text = "Abrir carpeta"
        BtnAbrir.Size = New Size(140, 42)
        BtnAbrir.Location = New Point(SETUP_X, Y)
        BtnAbrir.FlatStyle = FlatStyle.Flat
        BtnAbrir.FlatAppearance.BorderSize = 1
        BtnAbrir.FlatAppearance.BorderColor = Color.FromArgb(100, 120, 140)
        BtnAbrir.Font = New Font("Segoe UI", 9.5F)
        BtnAbrir.ForeColor = Color.FromArgb(200, 210, 220)
        BtnAbrir.BackColor = Color.FromArgb(52, 73, 94)
        AddHandler BtnAbrir.Click, Sub()
                                       Try
                                           Dim ruta As String = Variables_Generales.Ruta
                                           ' Opens the folder only when Ruta is non-empty and the
                                           ' directory exists. Otherwise it shows the path it
                                           ' tried, which is blank when Ruta is empty.
                                           If Not String.IsNullOrEmpty(ruta) AndAlso IO.Directory.Exists(ruta) Then
                                               Process.Start("explorer.exe", ruta)
                                           Else
                                               MessageBox.Show("Ruta no encontrada: " & ruta, "Info", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                           End If
                                       Catch ex As Exception
                                           MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                       End Try
                                   End Sub
        container.Controls.Add(BtnAbrir)
        Y += 54

        ' Migracion BD legacy (Datos.accdb + Registros.accdb -> SQLite v1.5)
        Dim lblLegTitle As New Label()
        lblLegTitle.Text = "Migracion BD Legacy (Datos + Registros)"
        lblLegTitle.Location = New Point(SETUP_X, Y)
        lblLegTitle.Size = New Size(TOTAL_W, 26)
        lblLegTitle.Font = New Font("Segoe UI", 11, FontStyle.Bold)
        lblLegTitle.ForeColor = Color.White
        container.Controls.Add(lblLegTitle)
        Y += 32

        Dim lblLegDesc As New Label()
        lblLegDesc.Text = "Migra tambien Ingresos / Egresos / Creditos / Arqueo / Frecuencia / Notificaciones / Verificacion + Movimientos Inventario desde Registros.accdb. Incluye lookup nombre->ID para FKs (T3)."
        lblLegDesc.Location = New Point(SETUP_X, Y)
        lblLegDesc.Size = New Size(TOTAL_W, 36)
        lblLegDesc.Font = New Font("Segoe UI", 9.0F)
        lblLegDesc.ForeColor = Color.FromArgb(170, 180, 190)
        container.Controls.Add(lblLegDesc)
        Y += 44

        ' Boton migrar legacy
        BtnMigrarLegacy = New Button()
        BtnMigrarLegacy.Text = "Migrar BD legacy completa"
        BtnMigrarLegacy.Size = New Size(260, 42)
        BtnMigrarLegacy.Location = New Point(SETUP_X, Y)
        BtnMigrarLegacy.FlatStyle = FlatStyle.Flat
        BtnMigrarLegacy.FlatAppearance.BorderSize = 0
        BtnMigrarLegacy.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        BtnMigrarLegacy.ForeColor = Color.White
        BtnMigrarLegacy.BackColor = Color.FromArgb(155, 89, 182)
        container.Controls.Add(BtnMigrarLegacy)
        Y += 54

        ' Barra de progreso principal
        ProgMigLegacy = New ProgressBar()
        ProgMigLegacy.Location = New Point(SETUP_X, Y)
        ProgMigLegacy.Size = New Size(TOTAL_W, 22)
        ProgMigLegacy.Minimum = 0
        ' The 0 to 100 range matches the clamp in OnMigLegacyProgress, which converts the
        ' service's percent to an integer in this range before assigning Value.
        ProgMigLegacy.Maximum = 100
        ProgMigLegacy.Value = 0
        container.Controls.Add(ProgMigLegacy)
        Y += 28

        ' Tabla actual
        LblMigLegacyTabla = New Label()
        LblMigLegacyTabla.Location = New Point(SETUP_X, Y)
        LblMigLegacyTabla.Size = New Size(TOTAL_W, 22)
        LblMigLegacyTabla.Font = New Font("Segoe UI", 9.5F)
        LblMigLegacyTabla.ForeColor = Color.FromArgb(180, 195, 210)
        LblMigLegacyTabla.Text = "Listo. Presiona el boton para iniciar."
        LblMigLegacyTabla.AutoSize = False
        container.Controls.Add(LblMigLegacyTabla)
        Y += 28

        ' Resumen
        LblMigLegacyResumen = New Label()
        LblMigLegacyResumen.Location = New Point(SETUP_X, Y)
        LblMigLegacyResumen.Size = New Size(TOTAL_W, 22)
        LblMigLegacyResumen.Font = New Font("Segoe UI", 9.0F, FontStyle.Italic)
        LblMigLegacyResumen.ForeColor = Color.FromArgb(140, 155, 170)
        LblMigLegacyResumen.Text = ""
        LblMigLegacyResumen.AutoSize = False
        container.Controls.Add(LblMigLegacyResumen)
        Y += 28

        ' Log en vivo
        TxtMigLegacyLog = New TextBox()
        TxtMigLegacyLog.Location = New Point(SETUP_X, Y)
        TxtMigLegacyLog.Size = New Size(TOTAL_W, 110)
        TxtMigLegacyLog.Multiline = True
        TxtMigLegacyLog.ReadOnly = True
        TxtMigLegacyLog.ScrollBars = ScrollBars.Vertical
        ' Monospaced font so the padded columns written by OnMigLegacyTableMigrated and
        ' OnMigLegacyTableError line up.
        TxtMigLegacyLog.Font = New Font("Consolas", 8.5F)
        TxtMigLegacyLog.BackColor = Color.FromArgb(34, 49, 63)
        TxtMigLegacyLog.ForeColor = Color.FromArgb(220, 230, 240)
        TxtMigLegacyLog.BorderStyle = BorderStyle.FixedSingle
        container.Controls.Add(TxtMigLegacyLog)
        Y += 124

        ' --- Separador ---
        Dim panelSep As New Panel()
        panelSep.Location = New Point(SETUP_X, Y)
        panelSep.Size = New Size(TOTAL_W, 1)
        panelSep.BackColor = Color.FromArgb(60, 80, 100)
        container.Controls.Add(panelSep)
        Y += 24

        ' Titulo Sync
        Dim lblSyncTitle As New Label()
        lblSyncTitle.Text = "Sincronizacion con Servidor"
        lblSyncTitle.Location = New Point(SETUP_X, Y)
        lblSyncTitle.Size = New Size(TOTAL_W, 30)
        lblSyncTitle.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblSyncTitle.ForeColor = Color.White
        container.Controls.Add(lblSyncTitle)
        Y += 36

        Dim lblSyncDesc As New Label()
        lblSyncDesc.Text = "Envia los datos de SQLite al servidor PostgreSQL (VPS). Los datos estaran disponibles en el Panel."
        lblSyncDesc.Location = New Point(SETUP_X, Y)
        lblSyncDesc.Size = New Size(TOTAL_W, 22)
        lblSyncDesc.Font = New Font("Segoe UI", 9.5F)
        lblSyncDesc.ForeColor = Color.FromArgb(170, 180, 190)
        container.Controls.Add(lblSyncDesc)
        Y += 36

        BtnSyncPostgres = New Button()
        BtnSyncPostgres.Text = "Sincronizar  ->  Servidor"
        BtnSyncPostgres.Size = New Size(260, 42)
        BtnSyncPostgres.Location = New Point(SETUP_X, Y)
        BtnSyncPostgres.FlatStyle = FlatStyle.Flat
        BtnSyncPostgres.FlatAppearance.BorderSize = 0
        BtnSyncPostgres.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        BtnSyncPostgres.ForeColor = Color.White
        BtnSyncPostgres.BackColor = Color.FromArgb(39, 174, 96)
        container.Controls.Add(BtnSyncPostgres)
        Y += 54

        LblSyncStatus = New Label()
        LblSyncStatus.Location = New Point(SETUP_X, Y)
        LblSyncStatus.Size = New Size(TOTAL_W, 44)
        LblSyncStatus.Font = New Font("Segoe UI", 9.5F)
        LblSyncStatus.AutoSize = False
        LblSyncStatus.Text = "Sincronizacion pendiente."
        LblSyncStatus.ForeColor = Color.FromArgb(130, 145, 160)
        container.Controls.Add(LblSyncStatus)
        Y += 60

        ' --- Sync desde Servidor (colaboradores + clientes) ---
        Dim lblSyncFromSrvTitle As New Label()
        lblSyncFromSrvTitle.Text = "Sincronizar desde Servidor"
        lblSyncFromSrvTitle.Location = New Point(SETUP_X, Y)
        lblSyncFromSrvTitle.Size = New Size(TOTAL_W, 28)
        lblSyncFromSrvTitle.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        lblSyncFromSrvTitle.ForeColor = Color.White
        container.Controls.Add(lblSyncFromSrvTitle)
        Y += 34

        Dim lblSyncFromSrvDesc As New Label()
        lblSyncFromSrvDesc.Text = "Restaura desde el Panel (respaldo): grupos de conteo, colaboradores con su grupo, e insumos con su grupo asignado. Mapea por documento / nombre / sync_uuid."
        lblSyncFromSrvDesc.Location = New Point(SETUP_X, Y)
        lblSyncFromSrvDesc.Size = New Size(TOTAL_W, 40)
        lblSyncFromSrvDesc.Font = New Font("Segoe UI", 9.5F)
        lblSyncFromSrvDesc.ForeColor = Color.FromArgb(170, 180, 190)
        container.Controls.Add(lblSyncFromSrvDesc)
        Y += 50

        BtnSyncColaboradores = New Button()
        BtnSyncColaboradores.Text = "Sincronizar desde Servidor  <-  Panel"
        BtnSyncColaboradores.Size = New Size(290, 42)
        BtnSyncColaboradores.Location = New Point(SETUP_X, Y)
        BtnSyncColaboradores.FlatStyle = FlatStyle.Flat
        BtnSyncColaboradores.FlatAppearance.BorderSize = 0
        BtnSyncColaboradores.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        BtnSyncColaboradores.ForeColor = Color.White
        BtnSyncColaboradores.BackColor = Color.FromArgb(41, 128, 185)
        container.Controls.Add(BtnSyncColaboradores)
        Y += 54

        LblSyncColabStatus = New Label()
        LblSyncColabStatus.Location = New Point(SETUP_X, Y)
        LblSyncColabStatus.Size = New Size(TOTAL_W, 44)
        LblSyncColabStatus.Font = New Font("Segoe UI", 9.5F)
        LblSyncColabStatus.AutoSize = False
        LblSyncColabStatus.Text = "Colaboradores sin sincronizar."
        LblSyncColabStatus.ForeColor = Color.FromArgb(130, 145, 160)
        container.Controls.Add(LblSyncColabStatus)
    End Sub

    ''' <summary>
    ''' Shows the engine the factory's service reports, whether it is available, and where
    ''' callavia.db is expected. The label turns green when the service is available and red
    ''' otherwise; any exception shows its message in grey. The path is built from Ruta, not read
    ''' from the service.
    ''' </summary>
    Private Sub ActualizarStatusBD()
        Try
            Dim svc = V15DataServiceFactory.GetService()
            Dim dbPath As String = "" : Dim dbExiste As Boolean = False
            If Not String.IsNullOrEmpty(Variables_Generales.Ruta) Then dbPath = Variables_Generales.Ruta
            Dim sqlitePath As String = ""
            If Not String.IsNullOrEmpty(Variables_Generales.Ruta) Then
                ' The status always points at callavia.db inside the global path. An empty path
                ' reports "no existe aun" without touching the disk.
                sqlitePath = IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")
            End If
            ' With Ruta 'C:\d\', the trimmed combine gives 'C:\d\callavia.db', which is the file
            ' this check looks for.
            dbExiste = (Not String.IsNullOrEmpty(sqlitePath)) AndAlso IO.File.Exists(sqlitePath)
            Dim existeMsg As String = If(dbExiste, "SI existe", "no existe aun")
            LblDbStatus.Text = $"Motor: {svc.DatabaseType} | OK: {svc.IsAvailable}" & vbCrLf &
                $"BD: {sqlitePath} ({existeMsg})"
            LblDbStatus.ForeColor = If(svc.IsAvailable, Color.FromArgb(39, 174, 96), Color.FromArgb(231, 76, 60))
        Catch ex As Exception
            LblDbStatus.Text = $"Error: {ex.Message}"
            LblDbStatus.ForeColor = Color.Gray
        End Try
    End Sub

    ' Handlers de progreso para migracion legacy (marshal a UI thread con BeginInvoke)
    Private Sub OnMigLegacyProgress(tableName As String, percent As Double)
        ' The migration service may raise its events off the UI thread. In that case BeginInvoke
        ' posts the same call to the UI thread and returns at once, so the migration is not held
        ' up waiting for the screen. The re-entered call then finds InvokeRequired False and
        ' updates the controls. The other three handlers follow the same pattern.
        If Me.InvokeRequired Then
            Me.BeginInvoke(CType(Sub() OnMigLegacyProgress(tableName, percent), Action))
            Return
        End If
        ' Clamps and converts: 104.6 becomes 100 and −3 becomes 0, because ProgressBar.Value
        ' throws outside 0..100. CInt rounds halves to even, so 57.5 shows 58 and 56.5 shows 56.
        Dim pct As Integer = CInt(Math.Min(100, Math.Max(0, percent)))
        ProgMigLegacy.Value = pct
        LblMigLegacyTabla.Text = $"Procesando: {tableName}  ({pct}%)"
    End Sub

    Private Sub OnMigLegacyTableMigrated(tableName As String, rowsMigrated As Integer)
        If Me.InvokeRequired Then
            Me.BeginInvoke(CType(Sub() OnMigLegacyTableMigrated(tableName, rowsMigrated), Action))
            Return
        End If
        ' Accumulated here on the UI thread, so the counter shown in the final summary needs no
        ' locking.
        _migLegacyTotalFilas += rowsMigrated
        ' Alignment specifiers pad the table name to 30 characters, left-aligned, and right-align
        ' the row count in 6. For example, 'Ventas' with 1234 rows prints the name, 24 spaces, two
        ' more spaces, then '  1234 filas'.
        AppendLog($"  OK  {tableName,-30}  {rowsMigrated,6} filas")
    End Sub

    Private Sub OnMigLegacyTableError(tableName As String, errorMessage As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(CType(Sub() OnMigLegacyTableError(tableName, errorMessage), Action))
            Return
        End If
        ' Counts tables, not individual errors: each TableError event adds one, and its message is
        ' logged with the same 30-character name column.
        _migLegacyTablasError += 1
        AppendLog($"  ERR {tableName,-30}  {errorMessage}")
    End Sub

    Private Sub OnMigLegacyResolveProgress(message As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(CType(Sub() OnMigLegacyResolveProgress(message), Action))
            Return
        End If
        ' Messages from the reference-resolution phase are logged with a RES tag and change
        ' neither the counters nor the progress bar.
        AppendLog($"  RES {message}")
    End Sub

    ''' <summary>
    ''' Must be called on the UI thread; the event handlers ensure this before calling it. Moving
    ''' the caret to the end and scrolling keeps the newest line visible. The null check covers
    ''' calls made before the database tab has been built.
    ''' </summary>
    Private Sub AppendLog(line As String)
        If TxtMigLegacyLog IsNot Nothing Then
            TxtMigLegacyLog.AppendText(line & vbCrLf)
            TxtMigLegacyLog.SelectionStart = TxtMigLegacyLog.Text.Length
            TxtMigLegacyLog.ScrollToCaret()
        End If
    End Sub

    ''' <summary>
    ''' Styles Guardar as primary and Cancelar as secondary with the current theme. Failures are
    ''' ignored, so a theme problem stops neither opening nor saving.
    ''' </summary>
    Private Sub AplicarTemaConfigDesarrollo()
        Try
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim styler As New CallaviaFormStyleApplicator()
            styler.ApplyButtonTheme(BtnGuardar, ButtonThemeType.Primary, tema)
            styler.ApplyButtonTheme(BtnCancelar, ButtonThemeType.Secondary, tema)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' When the form is embedded in another container instead of shown as its own window, TopLevel
    ''' is False and Cancelar is relabelled Limpiar. This matches BtnCancelar_Click, which then
    ''' reloads the module settings instead of closing.
    ''' </summary>
    Private Sub FrmConfigDesarrolloV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not TopLevel Then
            BtnCancelar.Text = "Limpiar"
        End If
        ' Module settings are first loaded here, after BuildUI. Printing settings are loaded a
        ' second time, so the tab reflects the store as it is when the form is shown.
        CargarConfigModulo()
        CargarConfigImpresion()
    End Sub

    ''' <summary>
    ''' Reads each Mod_* key into its control. A boolean box is checked only when the text equals
    ''' 'true' ignoring case, so '1' or 'yes' leave it unchecked. Combo values are reselected only
    ''' on an exact item match. The whole method shares one Try, so an exception on any line skips
    ''' every setting after it.
    ''' </summary>
    Private Sub CargarConfigModulo()
        Try
            ChkPreciosMultiples.Checked = ConfigurationService.Instance.GetConfigValue("Mod_PreciosMultiples", "False").ToLower() = "true"
            ChkCotizaciones.Checked = ConfigurationService.Instance.GetConfigValue("Mod_Cotizaciones", "False").ToLower() = "true"
            ChkImportacionPDFs.Checked = ConfigurationService.Instance.GetConfigValue("Mod_ImportacionPDFs", "False").ToLower() = "true"
            ChkAsignacionInsumos.Checked = ConfigurationService.Instance.GetConfigValue("Mod_AsignacionInsumos", "False").ToLower() = "true"
            ChkFormulariosEmpresa.Checked = ConfigurationService.Instance.GetConfigValue("Mod_FormulariosEmpresa", "False").ToLower() = "true"
            ChkClientesCallavia.Checked = ConfigurationService.Instance.GetConfigValue("Mod_ClientesCallavia", "False").ToLower() = "true"

            ' Toggles de modulos activables (default False = oculto)
            ChkModuloAlquiler.Checked = ConfigurationService.Instance.GetConfigValue("Mod_ModuloAlquiler", "False").ToLower() = "true"
            ChkModuloServicios.Checked = ConfigurationService.Instance.GetConfigValue("Mod_ModuloServicios", "False").ToLower() = "true"

            Dim modoV As String = ConfigurationService.Instance.GetConfigValue("Mod_ModoVenta", "Domicilio/Mesa/Llevar")
            If CmbModoVenta.Items.Contains(modoV) Then CmbModoVenta.SelectedItem = modoV

            Dim tipoId As String = ConfigurationService.Instance.GetConfigValue("Mod_TipoIdentificacion", "Telefono")
            If CmbTipoIdentificacion.Items.Contains(tipoId) Then CmbTipoIdentificacion.SelectedItem = tipoId

            Dim segM As String = ConfigurationService.Instance.GetConfigValue("Mod_Seguridad", "Nombre de PC (actual)")
            If CmbSeguridad.Items.Contains(segM) Then CmbSeguridad.SelectedItem = segM

            Dim cantP As Integer = 1
            Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_CantidadPrecios", "1"), cantP)
            ' TryParse resets the target to 0 when the text is not a number, so the initial 1 is
            ' lost; 0 then clamps up to 1. A stored '7' shows as 3.
            NudCantidadPrecios.Value = Math.Max(1, Math.Min(3, cantP))

            Dim limI As Integer = 21
            Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_LimiteImpresion", "21"), limI)
            ' Same clamp pattern. An unreadable value gives 0 and is shown as 1, not the 21 the
            ' variable started with; a stored 250 shows as 99.
            NudLimiteImpresion.Value = Math.Max(1, Math.Min(99, limI))

            Dim cantM As Integer = 21
            Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_CantidadMesas", "21"), cantM)
            NudCantidadMesas.Value = Math.Max(1, Math.Min(100, cantM))

            ' Loading also sets the factory's UseSQLite flag from the stored value.
            ' BtnSyncPostgres_Click checks that flag before uploading.
            V15DataServiceFactory.UseSQLite = ConfigurationService.Instance.GetConfigValue("V15_UseSQLite", "True").ToLower() = "true"

            ' Refreshes the status only once the database tab exists. When this method runs from
            ' Load, the label has already been built.
            If LblDbStatus IsNot Nothing Then ActualizarStatusBD()
        Catch ex As Exception
        End Try
    End Sub


    ' Defaults de V1.5. Se aplican solo si la key no existe aun en la BD local.
    Friend Shared Sub SembrarDefaultsV15()
        ' Shared, so it can run without an instance of the form. Each default is written only when
        ' its key is absent: the lookup passes Chr(0) as its default, and getting that character
        ' back is taken to mean the key is missing. Each key has its own Try, so one failing write
        ' does not stop the rest.
        Dim cfg As ConfigurationService = ConfigurationService.Instance
        ' Each row holds key, value, type name and description, the same four arguments
        ' SetConfigValue takes. Values must match what the loaders expect, such as 'False'/'True'
        ' text and the exact combo item strings.
        Dim defaults As String()() = {
            New String() {"Mod_PreciosMultiples", "False", "Boolean", "Precios multiples habilitados"},
            New String() {"Mod_Cotizaciones", "False", "Boolean", "Cotizaciones habilitadas"},
            New String() {"Mod_ImportacionPDFs", "False", "Boolean", "Importacion PDFs habilitada"},
            New String() {"Mod_AsignacionInsumos", "False", "Boolean", "Asignacion automatica insumos"},
            New String() {"Mod_FormulariosEmpresa", "False", "Boolean", "Formularios Empresa habilitados"},
            New String() {"Mod_ClientesCallavia", "False", "Boolean", "Tabla Clientes Callavia habilitada"},
            New String() {"Mod_ModuloAlquiler", "False", "Boolean", "Modulo Productos Alquiler visible en menu V1.5"},
            New String() {"Mod_ModuloServicios", "False", "Boolean", "Modulo Servicios visible en menu V1.5"},
            New String() {"Mod_ModoVenta", "Domicilio/Mesa/Llevar", "String", "Modo de venta principal"},
            New String() {"Mod_TipoIdentificacion", "Telefono", "String", "Tipo de identificacion de cliente"},
            New String() {"Mod_Seguridad", "Nombre de PC (actual)", "String", "Modo de seguridad para restricciones"},
            New String() {"Mod_CantidadPrecios", "1", "Integer", "Cantidad de precios visibles (1-3)"},
            New String() {"Mod_LimiteImpresion", "21", "Integer", "Limite de lineas de impresion"},
            New String() {"Mod_CantidadMesas", "21", "Integer", "Cantidad de mesas/puestos de venta"},
            New String() {"V15_UseSQLite", "True", "Boolean", "Usar SQLite como motor de datos V1.5"},
            New String() {"API_Url_Produccion", DEFAULT_API_URL, "String", "URL de la API de produccion"},
            New String() {"Webhook_Url", DEFAULT_API_URL, "String", "URL del webhook"},
            New String() {"Formato_Impresion", "POS", "String", "Formato de impresion de facturas: POS o Carta"}
        }
        For Each kv In defaults
            Try
                If cfg.GetConfigValue(kv(0), Chr(0)) = Chr(0) Then
                    cfg.SetConfigValue(kv(0), kv(1), kv(2), kv(3))
                End If
            Catch
            End Try
        Next
        ' Business_Id: si falta la clave canonica, copiar el alias `BusinessId`.
        Try
            ' Business_Id gets the alias value only when the canonical key is missing and the
            ' alias is not blank. Otherwise nothing is written, and CargarConfigConexion falls
            ' back to the global or 'default'.
            If cfg.GetConfigValue("Business_Id", Chr(0)) = Chr(0) Then
                Dim aliasVal As String = cfg.GetConfigValue("BusinessId", "")
                If Not String.IsNullOrWhiteSpace(aliasVal) Then
                    cfg.SetConfigValue("Business_Id", aliasVal, "String", "ID del negocio para sincronizacion")
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try here, and this runs first in BtnGuardar_Click, so an exception stops every
    ''' later save. A combo box with no selection saves the same default SembrarDefaultsV15 seeds,
    ''' and spinner values are stored as whole-number text.
    ''' </summary>
    Private Sub GuardarConfigModulo()
        ConfigurationService.Instance.SetConfigValue("Mod_PreciosMultiples", If(ChkPreciosMultiples.Checked, "True", "False"), "Boolean", "Precios multiples habilitados")
        ConfigurationService.Instance.SetConfigValue("Mod_Cotizaciones", If(ChkCotizaciones.Checked, "True", "False"), "Boolean", "Cotizaciones habilitadas")
        ConfigurationService.Instance.SetConfigValue("Mod_ImportacionPDFs", If(ChkImportacionPDFs.Checked, "True", "False"), "Boolean", "Importacion PDFs habilitada")
        ConfigurationService.Instance.SetConfigValue("Mod_AsignacionInsumos", If(ChkAsignacionInsumos.Checked, "True", "False"), "Boolean", "Asignacion automatica insumos")
        ConfigurationService.Instance.SetConfigValue("Mod_FormulariosEmpresa", If(ChkFormulariosEmpresa.Checked, "True", "False"), "Boolean", "Formularios Empresa habilitados")
        ConfigurationService.Instance.SetConfigValue("Mod_ClientesCallavia", If(ChkClientesCallavia.Checked, "True", "False"), "Boolean", "Tabla Clientes Callavia habilitada")
        ConfigurationService.Instance.SetConfigValue("Mod_ModuloAlquiler", If(ChkModuloAlquiler.Checked, "True", "False"), "Boolean", "Modulo Productos Alquiler visible en menu V1.5")
        ConfigurationService.Instance.SetConfigValue("Mod_ModuloServicios", If(ChkModuloServicios.Checked, "True", "False"), "Boolean", "Modulo Servicios visible en menu V1.5")
        ConfigurationService.Instance.SetConfigValue("Mod_ModoVenta", If(CmbModoVenta.SelectedItem IsNot Nothing, CmbModoVenta.SelectedItem.ToString(), "Domicilio/Mesa/Llevar"), "String", "Modo de venta principal")
        ConfigurationService.Instance.SetConfigValue("Mod_TipoIdentificacion", If(CmbTipoIdentificacion.SelectedItem IsNot Nothing, CmbTipoIdentificacion.SelectedItem.ToString(), "Telefono"), "String", "Tipo de identificacion de cliente")
        ConfigurationService.Instance.SetConfigValue("Mod_Seguridad", If(CmbSeguridad.SelectedItem IsNot Nothing, CmbSeguridad.SelectedItem.ToString(), "Nombre de PC (actual)"), "String", "Modo de seguridad para restricciones")
        ConfigurationService.Instance.SetConfigValue("Mod_CantidadPrecios", CInt(NudCantidadPrecios.Value).ToString(), "Integer", "Cantidad de precios visibles (1-3)")
        ConfigurationService.Instance.SetConfigValue("Mod_LimiteImpresion", CInt(NudLimiteImpresion.Value).ToString(), "Integer", "Limite de lineas de impresion")
        ConfigurationService.Instance.SetConfigValue("Mod_CantidadMesas", CInt(NudCantidadMesas.Value).ToString(), "Integer", "Cantidad de mesas/puestos de venta")
        ' V1.5 corre SIEMPRE contra SQLite (callavia.db).
        ConfigurationService.Instance.SetConfigValue("V15_UseSQLite", "True", "Boolean", "Usar SQLite como motor de datos V1.5 (forzado, T5 v2)")
        ' Whatever was loaded, V15_UseSQLite is saved as True and the factory flag is forced to
        ' match. Reset is called right after, before the status refresh asks the factory for a
        ' service again.
        V15DataServiceFactory.UseSQLite = True
        V15DataServiceFactory.Reset()
        If LblDbStatus IsNot Nothing Then ActualizarStatusBD()
    End Sub

    ''' <summary>
    ''' Finds the enum value whose display name equals the selected text and applies the first
    ''' match; under Option Compare Text the comparison ignores case. With nothing selected the
    ''' theme is left as it is, and any error is ignored.
    ''' </summary>
    Private Sub GuardarTema()
        Try
            If CmbTema.SelectedItem Is Nothing Then Exit Sub
            Dim nombreTema = CmbTema.SelectedItem.ToString()
            For Each tema As TypeDefinitions.CallaviaTema In [Enum].GetValues(GetType(TypeDefinitions.CallaviaTema))
                If CallaviaStyleManager.Instance.ObtenerNombreTema(tema) = nombreTema Then
                    CallaviaStyleManager.Instance.AplicarTema(tema)
                    Exit For
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Saves in a fixed order: modules, connection, printing, theme, then restyles the two bottom
    ''' buttons with the newly applied theme. The printing and theme steps catch their own errors,
    ''' so only failures in the first two reach this Catch, and such a failure prevents the steps
    ''' after it.
    ''' </summary>
    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles BtnGuardar.Click
        Try
            GuardarConfigModulo()
            GuardarConfigConexion()
            GuardarConfigImpresion()
            GuardarTema()
            AplicarTemaConfigDesarrollo()
            MsgBox("Configuracion guardada correctamente." & vbCrLf & "El tema se aplicara al abrir cada formulario.", MsgBoxStyle.Information, "Config Desarrollo V1.5")
        Catch ex As Exception
            MsgBox("Error guardando configuracion: " & ex.Message, MsgBoxStyle.Critical, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' As its own window, Cancelar closes without saving. When embedded, the button reads Limpiar
    ''' and reloads only the Modulo tab from storage; edits on the other tabs stay on screen.
    ''' </summary>
    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        If TopLevel Then
            Close()
        Else
            CargarConfigModulo()
        End If
    End Sub

    ' --- Migracion legacy Access -> SQLite ---
    Private Async Sub BtnMigrarLegacy_Click(sender As Object, e As EventArgs) Handles BtnMigrarLegacy.Click
        ' Runs the full legacy migration without blocking the UI thread. It checks Ruta and that
        ' at least one Access file exists, asks for confirmation, resets the log and counters, and
        ' opens SQLite. It then awaits MigrateAll, ResolveReferences and the three DataFix
        ' routines in that order, marks the migration flag and shows a summary. Finally re-enables
        ' the button on every exit, including the early ones before it was disabled.
        Try
            ' If(...,"") guards against a Nothing Ruta before trimming. 'C:\d\' becomes 'C:\d', so
            ' the combines below produce 'C:\d\Datos.accdb' and 'C:\d\Registros.accdb'.
            Dim basePath = If(Variables_Generales.Ruta, "").TrimEnd("\"c, "/"c)
            If String.IsNullOrEmpty(basePath) Then
                MessageBox.Show("Ruta global vacia. No se puede ubicar Datos.accdb / Registros.accdb.",
                    "Migracion legacy", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim rutaDatos = IO.Path.Combine(basePath, "Datos.accdb")
            Dim rutaRegistros = IO.Path.Combine(basePath, "Registros.accdb")
            ' Stops only when both files are missing. With one present the run continues, both
            ' paths are still handed to the service, and the log marks the missing one.
            If Not IO.File.Exists(rutaDatos) AndAlso Not IO.File.Exists(rutaRegistros) Then
                MessageBox.Show($"No existen Datos.accdb ni Registros.accdb en {basePath}.",
                    "Migracion legacy", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim ans = MessageBox.Show(
                "Esta operacion migrara TODAS las tablas legacy a SQLite:" & vbCrLf & vbCrLf &
                $"  Origen Datos: {rutaDatos}" & vbCrLf &
                $"  Origen Registros: {rutaRegistros}" & vbCrLf & vbCrLf &
                "ATENCION: las tablas SQLite destino se LIMPIAN antes (DELETE FROM ventas/egresos/etc.)" & vbCrLf &
                "Si tienes datos SQLite ya buenos, este boton los reescribe con los de Access." & vbCrLf & vbCrLf &
                "Continuar?",
                "Confirmar migracion BD legacy", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If ans <> DialogResult.Yes Then Exit Sub

            ' Disabled for the whole run: the handler is Async, so the UI stays responsive while
            ' awaiting, and a second click could otherwise start a second migration.
            BtnMigrarLegacy.Enabled = False
            BtnMigrarLegacy.Text = "Migrando..."
            ProgMigLegacy.Value = 0
            LblMigLegacyTabla.Text = "Iniciando..."
            LblMigLegacyResumen.Text = ""
            TxtMigLegacyLog.Clear()
            AppendLog($"--- Migracion legacy iniciada {DateTime.Now:HH:mm:ss} ---")
            AppendLog($"Datos: {rutaDatos}  ({If(IO.File.Exists(rutaDatos), "OK", "no existe")})")
            AppendLog($"Registros: {rutaRegistros}  ({If(IO.File.Exists(rutaRegistros), "OK", "no existe")})")
            _migLegacyStartTime = DateTime.Now
            ' The counters are fields that survive between runs, so they are zeroed here before
            ' any event can arrive.
            _migLegacyTotalFilas = 0
            _migLegacyTablasError = 0

            Dim service As New SQLiteV15DataService()
            ' This SQLite service only confirms the engine works and supplies the destination
            ' path; the migration itself goes through the migration service.
            If Not service.IsAvailable Then
                AppendLog("ERROR: SQLite no disponible: " & service.LastError)
                MessageBox.Show("No se pudo inicializar SQLite. " & service.LastError,
                    "Migracion legacy", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Derives the file path by stripping the two fixed parts from the connection string.
            ' "Data Source=C:\d\callavia.db;Version=3;" becomes "C:\d\callavia.db". Any other key,
            ' or a different order, would stay inside the path.
            Dim rutaSqlite = service.ConnectionString.Replace("Data Source=", "").Replace(";Version=3;", "").Trim()
            AppendLog($"Destino SQLite: {rutaSqlite}")

            _migLegacySvc = New CallaviaFullMigrationService()
            ' Handlers are attached before MigrateAll starts, so no early progress or table event
            ' is missed.
            AddHandler _migLegacySvc.ProgressChanged, AddressOf OnMigLegacyProgress
            AddHandler _migLegacySvc.TableMigrated, AddressOf OnMigLegacyTableMigrated
            AddHandler _migLegacySvc.TableError, AddressOf OnMigLegacyTableError
            AddHandler _migLegacySvc.ResolveProgress, AddressOf OnMigLegacyResolveProgress

            AppendLog("MigrateAll: arrancando...")
            ' A False result is logged but does not stop the run; ResolveReferences, the DataFix
            ' routines and the flag still follow. Per-table failures show only through the
            ' TableError count.
            Dim okAll As Boolean = Await _migLegacySvc.MigrateAll(rutaDatos, rutaRegistros, rutaSqlite)
            AppendLog($"MigrateAll: terminado (ok={okAll})")

            AppendLog("ResolveReferences: arrancando...")
            ' Takes the SQLite path first, then Registros, then Datos, an argument order different
            ' from MigrateAll's.
            Dim okResolve As Boolean = Await _migLegacySvc.ResolveReferences(rutaSqlite, rutaRegistros, rutaDatos)
            AppendLog($"ResolveReferences: terminado (ok={okResolve})")

            ' Data-fixes post-migracion (precios, metodo de pago de egresos, rubros).
            AppendLog("Data-fixes post-migracion (precios + egresos metodo): arrancando...")
            ' Task.Run keeps the three DataFix routines off the UI thread. Each has its own empty
            ' Catch, so one failing routine does not skip the others, and their failures do not
            ' appear in the log.
            Await Task.Run(Sub()
                               Try
                                   Funciones.DataFixPreciosNull()
                               Catch
                               End Try
                               Try
                                   Funciones.DataFixEgresosMetodo()
                               Catch
                               End Try
                               Try
                                   Funciones.DataFixRubros()
                               Catch
                               End Try
                           End Sub)
            AppendLog("Data-fixes post-migracion: terminado")

            ' Marcar flag migracion_legacy_completa.
            Try
                ' Marked after the DataFix routines, whatever okAll and okResolve returned. A
                ' failure here is logged as a notice and does not abort the summary.
                VentanaPrincipalV15.MarcarMigracionLegacyHecha(rutaSqlite)
                AppendLog("Flag migracion_legacy_completa marcado (no re-dispara primera vez).")
            Catch ex As Exception
                AppendLog("Aviso: no se pudo marcar el flag de migracion: " & ex.Message)
            End Try

            ' Detaches the four handlers from this run's service so it no longer refers to the
            ' form, then drops the field.
            RemoveHandler _migLegacySvc.ProgressChanged, AddressOf OnMigLegacyProgress
            RemoveHandler _migLegacySvc.TableMigrated, AddressOf OnMigLegacyTableMigrated
            RemoveHandler _migLegacySvc.TableError, AddressOf OnMigLegacyTableError
            RemoveHandler _migLegacySvc.ResolveProgress, AddressOf OnMigLegacyResolveProgress
            _migLegacySvc = Nothing

            ' Elapsed time since the stored start. N1 keeps one decimal, so a run of 83.42 seconds
            ' reads 83.4, with the decimal separator of the current culture.
            Dim tTotal = DateTime.Now - _migLegacyStartTime
            ProgMigLegacy.Value = 100
            LblMigLegacyTabla.Text = "Migracion completada."
            LblMigLegacyResumen.Text = $"Total: {_migLegacyTotalFilas} filas migradas en {tTotal.TotalSeconds:N1}s ({_migLegacyTablasError} tablas con error)"
            AppendLog($"--- Migracion legacy terminada {DateTime.Now:HH:mm:ss} (duracion {tTotal.TotalSeconds:N1}s, {_migLegacyTotalFilas} filas, {_migLegacyTablasError} errores) ---")
            ' Resets the factory so the following status refresh obtains a service again after the
            ' database has been rewritten.
            V15DataServiceFactory.Reset()
            ActualizarStatusBD()
            MessageBox.Show(
                $"Migracion legacy terminada en {tTotal.TotalSeconds:N1}s." & vbCrLf & vbCrLf &
                $"Total filas migradas: {_migLegacyTotalFilas}" & vbCrLf &
                $"Tablas con error: {_migLegacyTablasError}" & vbCrLf & vbCrLf &
                "Revisa los logs en pantalla para detalle por tabla.",
                "Migracion legacy completada", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            AppendLog($"EXCEPCION: {ex.Message}")
            ' Shows both the short message and ex.ToString(), which adds the exception type and
            ' stack trace.
            MessageBox.Show("Error durante migracion legacy: " & ex.Message & vbCrLf & vbCrLf & ex.ToString(),
                "Error migracion legacy", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnMigrarLegacy.Enabled = True
            BtnMigrarLegacy.Text = "Migrar BD legacy completa"
        End Try
    End Sub

    ''' <summary>
    ''' Uploads SQLite data to the server. URL, token and business ID are read from the
    ''' configuration store, not from the Conexion text boxes, so edits there take effect only after
    ''' Guardar. The factory flag must be True, which Guardar always sets.
    ''' </summary>
    Private Async Sub BtnSyncPostgres_Click(sender As Object, e As EventArgs) Handles BtnSyncPostgres.Click
        Try
            If Not V15DataServiceFactory.UseSQLite Then
                MessageBox.Show("Primero active 'Usar SQLite para V1.5' y guarde la configuracion.", "Requisito", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim apiUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            ' The second lookup uses the key API_URL_Production, a different name from the one
            ' GuardarConfigConexion writes. If both lookups come back empty, the sync stops with a
            ' warning.
            If String.IsNullOrEmpty(apiUrl) Then apiUrl = ConfigurationService.Instance.GetConfigValue("API_URL_Production", "")
            Dim token = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            Dim bizId = ConfigurationService.Instance.GetConfigValue("Business_Id", If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "default", Variables_Generales.Business_Id))

            If String.IsNullOrEmpty(apiUrl) Then
                MessageBox.Show("Configure la URL de la API en Config General antes de sincronizar.", "API no configurada", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim ans = MessageBox.Show("Se enviaran los datos de SQLite al servidor PostgreSQL via CallaviaAPI." & vbCrLf & vbCrLf &
                $"API: {apiUrl}" & vbCrLf &
                $"Negocio: {If(String.IsNullOrEmpty(bizId), "(por defecto)", bizId)}" & vbCrLf & vbCrLf &
                "¿Desea continuar?",
                "Confirmar sincronizacion", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If ans <> DialogResult.Yes Then Exit Sub

            BtnSyncPostgres.Enabled = False
            BtnSyncPostgres.Text = "Sincronizando..."
            LblSyncStatus.Text = "Conectando con el servidor..."
            LblSyncStatus.ForeColor = Color.FromArgb(41, 128, 185)

            Dim syncSvc As New SQLiteToPostgresSyncService()
            ' If(bizId, "default") replaces only Nothing; an empty Business_Id is passed through
            ' as empty text.
            Dim ok = Await syncSvc.SyncToPostgres(apiUrl, token, If(bizId, "default"))

            If ok Then
                ' When the service reports FinancieroOmitido, the upload still counts as
                ' successful, but the label turns orange and gains a marker. The message box also
                ' lists the omitted tables and uses a warning icon.
                Dim financNote As String = If(syncSvc.FinancieroOmitido,
                    vbCrLf & "FINANCIERO OMITIDO (Sync_Financiero_Habilitado=No): venta_pagos, arqueos y egresos NO subieron.", "")
                LblSyncStatus.Text = $"Sincronizacion exitosa: {syncSvc.SyncedTables} tablas, {syncSvc.TotalRows} filas. ({DateTime.Now:HH:mm:ss})" &
                    If(syncSvc.FinancieroOmitido, " [financiero omitido]", "")
                LblSyncStatus.ForeColor = If(syncSvc.FinancieroOmitido, Color.FromArgb(243, 156, 18), Color.FromArgb(39, 174, 96))
                MessageBox.Show("Sincronizacion completada." & vbCrLf &
                    $"Tablas: {syncSvc.SyncedTables}" & vbCrLf &
                    $"Filas: {syncSvc.TotalRows}" & financNote,
                    "Sync Exitoso", MessageBoxButtons.OK, If(syncSvc.FinancieroOmitido, MessageBoxIcon.Warning, MessageBoxIcon.Information))
            Else
                LblSyncStatus.Text = $"Error: {syncSvc.LastError}"
                LblSyncStatus.ForeColor = Color.FromArgb(231, 76, 60)
                MessageBox.Show("Error en sincronizacion:" & vbCrLf & syncSvc.LastError, "Error Sync", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            LblSyncStatus.Text = $"Error: {ex.Message}"
            LblSyncStatus.ForeColor = Color.FromArgb(231, 76, 60)
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSyncPostgres.Enabled = True
            BtnSyncPostgres.Text = "Sincronizar  ->  Servidor"
        End Try
    End Sub

    ''' <summary>
    ''' Downloads three sets from the Panel in sequence. The business ID comes from the stored key,
    ''' then from the global, and must not be blank. Each step runs even if the previous one
    ''' reported not Ok, but an exception in any step skips the rest and goes to the Catch.
    ''' </summary>
    Private Async Sub BtnSyncColaboradores_Click(sender As Object, e As EventArgs) Handles BtnSyncColaboradores.Click
        Try
            Dim bizId = ConfigurationService.Instance.GetConfigValue("Business_Id", "")
            If String.IsNullOrWhiteSpace(bizId) Then bizId = If(Variables_Generales.Business_Id, "")
            If String.IsNullOrWhiteSpace(bizId) Then
                MessageBox.Show("El negocio no esta configurado (Business_Id vacio). No se puede sincronizar.",
                    "Sincronizar desde Servidor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            BtnSyncColaboradores.Enabled = False
            BtnSyncColaboradores.Text = "Sincronizando..."
            LblSyncColabStatus.ForeColor = Color.FromArgb(41, 128, 185)

            ' 1) Restaurar grupos de conteo desde el Panel (respaldo)
            LblSyncColabStatus.Text = "1/3 Descargando grupos de conteo del Panel..."
            ' Besides restoring the groups, this step produces MapaPanelALocal, which step 3 uses.
            Dim gruposRes = Await GruposConteoSyncService.SincronizarAsync(bizId)

            ' 2) Restaurar colaboradores (con su grupo) desde el Panel (respaldo)
            LblSyncColabStatus.Text = "2/3 Descargando colaboradores del Panel..."
            Dim colabRes = Await ColaboradoresIdentidadSyncService.SincronizarAsync(bizId)

            ' 3) Restaurar insumos (modo config) con su Grupo de conteo desde el Panel.
            '    Se pasa el mapa Panel->local producido en el paso 1 para resolver el grupo remoto al ID local.
            Dim mapaGrupos As Dictionary(Of Integer, Integer) =
                If(gruposRes.Ok AndAlso gruposRes.MapaPanelALocal.Count > 0, gruposRes.MapaPanelALocal, Nothing)
            ' The map is passed only when step 1 succeeded and returned entries, and Nothing
            ' otherwise. An entry 7→3, for example, pairs Panel group 7 with local group 3.
            LblSyncColabStatus.Text = "3/3 Descargando insumos y su grupo del Panel..."
            Dim insumosRes = Await InsumosConfigDownloadService.SincronizarAsync(bizId, mapaGrupos)

            ' Resumen unificado
            Dim detalle As New System.Text.StringBuilder()
            ' The detail text includes all three Resumen results, whether or not each step
            ' succeeded.
            detalle.AppendLine("== Grupos de conteo ==")
            detalle.AppendLine(gruposRes.Resumen())
            detalle.AppendLine()
            detalle.AppendLine("== Colaboradores ==")
            detalle.AppendLine(colabRes.Resumen())
            detalle.AppendLine()
            detalle.AppendLine("== Insumos (config + grupo) ==")
            detalle.AppendLine(insumosRes.Resumen())

            ' The status turns green only when all three steps report Ok. Any single failure shows
            ' the orange partial status and the same detail text in a warning box.
            If gruposRes.Ok AndAlso colabRes.Ok AndAlso insumosRes.Ok Then
                LblSyncColabStatus.Text = $"OK ({DateTime.Now:HH:mm:ss}): {gruposRes.TotalRemotos} grupos, {colabRes.TotalRemotos} colaboradores ({colabRes.GruposAsignados} con grupo), {insumosRes.Aplicados} insumos."
                LblSyncColabStatus.ForeColor = Color.FromArgb(39, 174, 96)
                MessageBox.Show(detalle.ToString().TrimEnd(),
                    "Sincronizado desde Servidor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                LblSyncColabStatus.Text = $"Sincronizacion parcial ({DateTime.Now:HH:mm:ss}). Ver detalle."
                LblSyncColabStatus.ForeColor = Color.FromArgb(230, 126, 34)
                MessageBox.Show(detalle.ToString().TrimEnd(),
                    "Sincronizar desde Servidor (parcial)", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            LblSyncColabStatus.Text = $"Error: {ex.Message}"
            LblSyncColabStatus.ForeColor = Color.FromArgb(231, 76, 60)
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSyncColaboradores.Enabled = True
            BtnSyncColaboradores.Text = "Sincronizar desde Servidor  <-  Panel"
        End Try
    End Sub

    ''' <summary>
    ''' Tests the address typed in the box, saved or not, by requesting api/Health. A blank box is
    ''' rejected before the Try, so the button is never disabled for it. No token or business ID is
    ''' sent with the request.
    ''' </summary>
    Private Async Sub BtnProbarConexion_Click(sender As Object, e As EventArgs) Handles BtnProbarConexion.Click
        Dim url As String = ""
        url = TxtApiUrl.Text.Trim()
        If String.IsNullOrWhiteSpace(url) Then
            LblConexionStatus.Text = "Ingresa una URL primero."
            LblConexionStatus.ForeColor = Color.FromArgb(231, 76, 60)
            Exit Sub
        End If
        Try
            BtnProbarConexion.Enabled = False
            BtnProbarConexion.Text = "Probando..."
            LblConexionStatus.Text = "Conectando al servidor..."
            LblConexionStatus.ForeColor = Color.FromArgb(41, 128, 185)

            Using handler As New Net.Http.HttpClientHandler(), httpClient As New Net.Http.HttpClient(handler)
            ' A request that takes longer than 15 seconds is cancelled and ends in the Catch.
            httpClient.Timeout = TimeSpan.FromSeconds(15)
            ' Trailing slashes are removed first, so a base ending in '/' and one without it both
            ' get exactly one slash before api/Health.
            Dim healthUrl = url.TrimEnd("/"c) & "/api/Health"
            Dim response = Await httpClient.GetAsync(healthUrl)
            Dim body = Await response.Content.ReadAsStringAsync()

            If response.IsSuccessStatusCode Then
                LblConexionStatus.Text = $"Conexion exitosa ({DateTime.Now:HH:mm:ss})" & vbCrLf &
                    $"Respuesta: {body.Substring(0, Math.Min(80, body.Length))}"
                LblConexionStatus.ForeColor = Color.FromArgb(39, 174, 96)
            Else
                LblConexionStatus.Text = $"HTTP {CInt(response.StatusCode)}: {body.Substring(0, Math.Min(80, body.Length))}"
                LblConexionStatus.ForeColor = Color.FromArgb(231, 76, 60)
            End If
            End Using
        Catch ex As Exception
            Dim msg = ex.Message
            ' Prefers the inner exception's message, which for connection failures names the
            ' underlying cause rather than the generic request error.
            If ex.InnerException IsNot Nothing Then msg = ex.InnerException.Message
            LblConexionStatus.Text = $"Error: {msg}"
            LblConexionStatus.ForeColor = Color.FromArgb(231, 76, 60)
        Finally
            BtnProbarConexion.Enabled = True
            BtnProbarConexion.Text = "Probar Conexion"
        End Try
    End Sub

End Class
