' Builds a tabbed settings dialog entirely in code, fills it from Variables_Generales and
' ConfigurationService on Load, and writes everything back on save. The constructor runs CrearUI,
' which creates each tab and assigns its controls to fields; those assignments also attach the
' Handles-based handlers. CargarDatos then fills the controls. BtnGuardar_Click calls one Guardar
' method per tab, and these update globals, the configuration store, the Principal table and the
' main window. The development tab exists only when API_MODE is "Development", so its controls
' otherwise stay Nothing. Option Compare Text makes = and <> on strings case-insensitive
' throughout.
Option Compare Text

Imports Callavia.TypeDefinitions

''' <summary>
''' Formulario de configuración general V1 — Callavia Desktop.
''' TabControl con secciones.
''' </summary>
Partial Public Class FrmConfiguracionGeneral

    ' Valores originales para restaurar
    Private _origNombre As String
    ''' <summary>
    ''' Together with _origNombre, these hold the company values as CargarDatos found them, and only
    ''' BtnRestaurarEmpresa_Click reads them. They stay Nothing until the form has loaded. They are
    ''' not refreshed by saving, because a successful save closes the form.
    ''' </summary>
    Private _origNit As String
    Private _origTel As String
    Private _origCiudad As String
    Private _origDir As String

    ''' <summary>
    ''' Sets up a fixed, non-resizable 720×600 dialog and builds every control at once. Because of
    ''' this, every field the handlers and CargarDatos use already exists before Load fires. Since
    ''' the window cannot be resized, all layout below uses absolute pixel coordinates.
    ''' </summary>
    Public Sub New()
        Me.Text = "Configuración General - Callavia Desktop"
        Me.Size = New System.Drawing.Size(720, 600)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.BackColor = System.Drawing.Color.FromArgb(245, 245, 248)
        CrearUI()
    End Sub

    ' ─── CONSTRUCCIÓN DE UI ───────────────────────────────────────────────────

    Private Sub CrearUI()
        ' TabControl
        TabMain = New TabControl()
        ' The tab control covers y = 16 to 496, which leaves the strip from y = 510 for the save
        ' and cancel buttons and the status label created below.
        TabMain.Location = New Point(16, 16)
        TabMain.Size = New Size(680, 480)
        TabMain.Font = New Font("Segoe UI", 10)
        Me.Controls.Add(TabMain)

        ' Crear tabs
        CrearTabEmpresa()
        ' Tabs appear in the order these methods add them. CrearTabDesarrollo runs last and adds
        ' nothing outside Development mode, so the other tabs keep the same positions in both
        ' modes.
        CrearTabApariencia()
        CrearTabImpresion()
        CrearTabModulos()
        CrearTabAgente()
        CrearTabRutas()
        CrearTabAvanzado()
        CrearTabDesarrollo()

        ' Botones inferiores
        BtnGuardar = CrearBoton("Guardar Todo", New Point(460, 510), New Size(120, 40), Color.FromArgb(0, 120, 215), True)
        Me.Controls.Add(BtnGuardar)
        BtnCancelar = CrearBoton("Cancelar", New Point(590, 510), New Size(100, 40), Color.FromArgb(149, 165, 166), False)
        Me.Controls.Add(BtnCancelar)

        ' Label de estado
        LblEstado = New Label()
        LblEstado.Location = New Point(20, 518)
        LblEstado.Size = New Size(420, 24)
        LblEstado.Font = New Font("Segoe UI", 9)
        LblEstado.ForeColor = Color.Gray
        Me.Controls.Add(LblEstado)
    End Sub

    ''' <summary>
    ''' Builds a flat, borderless button with white text on the given background; the bold flag only
    ''' changes font weight. The caller must add the button to a container and, when a handler is
    ''' attached by Handles, store it in the matching field.
    ''' </summary>
    Private Function CrearBoton(texto As String, loc As Point, sz As Size, bgColor As Color, bold As Boolean) As Button
        Dim btn As New Button() With {
            .Text = texto,
            .Location = loc,
            .Size = sz,
            .Font = New Font("Segoe UI", 10, If(bold, FontStyle.Bold, FontStyle.Regular)),
            .BackColor = bgColor,
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat
        }
        btn.FlatAppearance.BorderSize = 0
        btn.Cursor = Cursors.Hand
        Return btn
    End Function

    ' ─── TAB EMPRESA (con restaurar) ──────────────────────────────────────────

    Private Sub CrearTabEmpresa()
        ' AutoScroll lets this page scroll if its controls ever extend past the visible tab area.
        TabEmpresa = New TabPage("Empresa")
        TabEmpresa.BackColor = Color.White
        TabEmpresa.Padding = New Padding(20)
        TabEmpresa.AutoScroll = True
        TabMain.TabPages.Add(TabEmpresa)

        ' Rows are stacked every 42 pixels from 16, so the seven fields sit at y = 16, 58, 100,
        ' 142, 184, 226 and 268. AgregarCampo derives each text box's position and width from lblW
        ' and txtW.
        Dim y = 16
        Dim lblW = 150
        Dim txtW = 480
        ' The text box field is passed ByRef, so the control that AgregarCampo creates ends up in
        ' TxtNombreEmpresa and the other fields. The load, save and restore methods read those
        ' fields afterwards.
        AgregarCampo(TabEmpresa, "Nombre Empresa:", TxtNombreEmpresa, y, lblW, txtW)
        y += 42
        AgregarCampo(TabEmpresa, "NIT / ID Fiscal:", TxtNit, y, lblW, txtW)
        y += 42
        AgregarCampo(TabEmpresa, "Teléfono:", TxtTelefono, y, lblW, txtW)
        y += 42
        AgregarCampo(TabEmpresa, "Ciudad:", TxtCiudad, y, lblW, txtW)
        y += 42
        AgregarCampo(TabEmpresa, "Dirección:", TxtDireccion, y, lblW, txtW)
        y += 42
        AgregarCampo(TabEmpresa, "Email:", TxtEmail, y, lblW, txtW)
        y += 42
        AgregarCampo(TabEmpresa, "Representante:", TxtRepresentante, y, lblW, txtW)

        ' Botón Restaurar
        y += 50
        ' The last field row is at 268, so the restore button lands at y = 318. The hint sits
        ' beside it at x = 140, 6 pixels lower to line up with the button text.
        BtnRestaurarEmpresa = CrearBoton("Restaurar", New Point(20, y), New Size(110, 32), Color.FromArgb(192, 57, 43), False)
        TabEmpresa.Controls.Add(BtnRestaurarEmpresa)

        Dim lblHint = New Label()
        lblHint.Text = "Estos datos aparecen en facturas e impresiones. Se guardan en la tabla PRINCIPAL."
        lblHint.Location = New Point(140, y + 6)
        lblHint.Size = New Size(500, 22)
        lblHint.Font = New Font("Segoe UI", 8.5, FontStyle.Italic)
        lblHint.ForeColor = Color.Gray
        TabEmpresa.Controls.Add(lblHint)
    End Sub

    ''' <summary>
    ''' Puts back only the five values captured by CargarDatos. Email and Representante are not in
    ''' that snapshot, so they keep whatever is typed. Nothing is written to storage here; the
    ''' restored text is saved only if the user then clicks save.
    ''' </summary>
    Private Sub BtnRestaurarEmpresa_Click(sender As Object, e As EventArgs) Handles BtnRestaurarEmpresa.Click
        TxtNombreEmpresa.Text = _origNombre
        TxtNit.Text = _origNit
        TxtTelefono.Text = _origTel
        TxtCiudad.Text = _origCiudad
        TxtDireccion.Text = _origDir
        LblEstado.Text = "Datos de empresa restaurados."
        LblEstado.ForeColor = Color.Orange
    End Sub

    ' ─── TAB APARIENCIA ───────────────────────────────────────────────────────

    Private Sub CrearTabApariencia()
        ' Logo URL, status and a 150×150 preview run down the left. The background controls start
        ' in a second column at x = 190, aligned to the preview's top so they sit beside it.
        TabApariencia = New TabPage("Apariencia / Logo")
        TabApariencia.BackColor = Color.White
        TabApariencia.Padding = New Padding(20)
        TabMain.TabPages.Add(TabApariencia)

        Dim y = 16

        ' Logo
        Dim lblLogo = New Label()
        lblLogo.Text = "URL del Logo (Dropbox, web, etc.):"
        lblLogo.Location = New Point(20, y)
        lblLogo.Size = New Size(400, 20)
        lblLogo.Font = New Font("Segoe UI", 9.5)
        TabApariencia.Controls.Add(lblLogo)
        y += 24

        TxtLogoUrl = New TextBox()
        TxtLogoUrl.Location = New Point(20, y)
        TxtLogoUrl.Size = New Size(430, 26)
        TxtLogoUrl.Font = New Font("Segoe UI", 9.5)
        TabApariencia.Controls.Add(TxtLogoUrl)

        ' Preview goes to BtnPreviewLogo_Click, which loads local paths from disk and downloads
        ' anything else. The "..." button fills the box from a file dialog.
        BtnPreviewLogo = CrearBoton("Preview", New Point(458, y - 1), New Size(78, 28), Color.FromArgb(0, 120, 215), True)
        TabApariencia.Controls.Add(BtnPreviewLogo)

        BtnSeleccionarLogo = CrearBoton("...", New Point(542, y - 1), New Size(40, 28), Color.FromArgb(52, 73, 94), False)
        TabApariencia.Controls.Add(BtnSeleccionarLogo)

        y += 32
        LblLogoStatus = New Label()
        LblLogoStatus.Text = ""
        LblLogoStatus.Location = New Point(20, y)
        LblLogoStatus.Size = New Size(400, 18)
        LblLogoStatus.Font = New Font("Segoe UI", 8.5)
        LblLogoStatus.ForeColor = Color.Gray
        TabApariencia.Controls.Add(LblLogoStatus)

        y += 22
        PicPreviewLogo = New PictureBox()
        PicPreviewLogo.Location = New Point(20, y)
        PicPreviewLogo.Size = New Size(150, 150)
        ' Zoom fits the image inside the 150×150 box while keeping its aspect ratio, so logos of
        ' any size can be previewed.
        PicPreviewLogo.SizeMode = PictureBoxSizeMode.Zoom
        PicPreviewLogo.BackColor = Color.FromArgb(240, 240, 240)
        PicPreviewLogo.BorderStyle = BorderStyle.FixedSingle
        TabApariencia.Controls.Add(PicPreviewLogo)

        ' Fondo
        Dim lblFondoUrl = New Label()
        lblFondoUrl.Text = "URL del Fondo (opcional):"
        lblFondoUrl.Location = New Point(190, y)
        lblFondoUrl.Size = New Size(300, 20)
        lblFondoUrl.Font = New Font("Segoe UI", 9.5)
        TabApariencia.Controls.Add(lblFondoUrl)

        TxtFondoUrl = New TextBox()
        TxtFondoUrl.Location = New Point(190, y + 24)
        TxtFondoUrl.Size = New Size(350, 26)
        TxtFondoUrl.Font = New Font("Segoe UI", 9.5)
        TabApariencia.Controls.Add(TxtFondoUrl)

        ' Probar only checks that the background URL can be downloaded and reports the result in
        ' LblFondoStatus. The downloaded image is not displayed on this tab.
        BtnPreviewFondo = CrearBoton("Probar", New Point(546, y + 23), New Size(70, 28), Color.FromArgb(52, 73, 94), False)
        TabApariencia.Controls.Add(BtnPreviewFondo)

        LblFondoStatus = New Label()
        LblFondoStatus.Text = ""
        LblFondoStatus.Location = New Point(190, y + 56)
        LblFondoStatus.Size = New Size(400, 18)
        LblFondoStatus.Font = New Font("Segoe UI", 8.5)
        LblFondoStatus.ForeColor = Color.Gray
        TabApariencia.Controls.Add(LblFondoStatus)

        Dim lblHint = New Label()
        lblHint.Text = "Formatos: PNG, JPG, BMP, ICO." & vbCrLf &
                       "URLs de Dropbox se normalizan (?raw=1)." & vbCrLf &
                       "Usa '...' para seleccionar archivo local." & vbCrLf &
                       "Vacío = imagen local por defecto."
        lblHint.Location = New Point(190, y + 80)
        lblHint.Size = New Size(420, 70)
        lblHint.Font = New Font("Segoe UI", 8.5, FontStyle.Italic)
        lblHint.ForeColor = Color.FromArgb(120, 120, 120)
        TabApariencia.Controls.Add(lblHint)

        ' Tema de color
        y += 170
        ' Before this, y was at the preview's top; adding 170 clears both the 150-pixel preview
        ' and the background hint, which ends at y + 150. That leaves about 20 pixels before the
        ' separator.
        Dim sep As New Label()
        sep.BorderStyle = BorderStyle.Fixed3D
        sep.Location = New Point(16, y)
        sep.Size = New Size(620, 2)
        TabApariencia.Controls.Add(sep)

        y += 10
        Dim lblTema = New Label()
        lblTema.Text = "Tema de color:"
        lblTema.Location = New Point(16, y + 3)
        lblTema.Size = New Size(160, 22)
        lblTema.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        TabApariencia.Controls.Add(lblTema)

        CmbTemaColor = New ComboBox()
        CmbTemaColor.Location = New Point(190, y)
        CmbTemaColor.Size = New Size(280, 28)
        CmbTemaColor.DropDownStyle = ComboBoxStyle.DropDownList
        CmbTemaColor.Font = New Font("Segoe UI", 10)
        ' Fills the combo with one display name per CallaviaTema value, in enum order. CargarDatos
        ' and GuardarApariencia convert between names and enum values by comparing these same
        ' strings. If two themes shared a display name, only the first could be chosen.
        For Each t As CallaviaTema In [Enum].GetValues(GetType(CallaviaTema))
            CmbTemaColor.Items.Add(CallaviaStyleManager.Instance.ObtenerNombreTema(t))
        Next
        TabApariencia.Controls.Add(CmbTemaColor)

        Dim lblTemaHint = New Label()
        lblTemaHint.Text = "El tema se aplica al guardar y se refleja al abrir cada formulario."
        lblTemaHint.Location = New Point(190, y + 32)
        lblTemaHint.Size = New Size(420, 18)
        lblTemaHint.Font = New Font("Segoe UI", 8.5, FontStyle.Italic)
        lblTemaHint.ForeColor = Color.FromArgb(120, 120, 120)
        TabApariencia.Controls.Add(lblTemaHint)
    End Sub

    ''' <summary>
    ''' Puts the chosen file path in the logo box and previews it at once; only GuardarApariencia
    ''' persists it. If the file cannot be decoded as an image, the path stays in the box and only
    ''' the status turns red.
    ''' </summary>
    Private Sub BtnSeleccionarLogo_Click(sender As Object, e As EventArgs) Handles BtnSeleccionarLogo.Click
        Using dlg As New OpenFileDialog()
            dlg.Title = "Seleccionar imagen de logo"
            dlg.Filter = "Imágenes|*.png;*.jpg;*.jpeg;*.bmp;*.ico|Todos|*.*"
            If dlg.ShowDialog() = DialogResult.OK Then
                TxtLogoUrl.Text = dlg.FileName
                Try
                    PicPreviewLogo.Image = Image.FromFile(dlg.FileName)
                    LblLogoStatus.Text = "Logo local cargado."
                    LblLogoStatus.ForeColor = Color.Green
                Catch ex As Exception
                    LblLogoStatus.Text = "Error leyendo imagen."
                    LblLogoStatus.ForeColor = Color.Red
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the logo preview, this does not check IO.File.Exists first. The trimmed text goes
    ''' straight to the synchronous DescargarImagen. A Nothing result and an exception both leave a
    ''' red status; the exception case also shows its message.
    ''' </summary>
    Private Sub BtnPreviewFondo_Click(sender As Object, e As EventArgs) Handles BtnPreviewFondo.Click
        Dim url = TxtFondoUrl.Text.Trim()
        If String.IsNullOrWhiteSpace(url) Then
            LblFondoStatus.Text = "Ingresa una URL."
            LblFondoStatus.ForeColor = Color.Orange
            Return
        End If
        Try
            LblFondoStatus.Text = "Descargando..."
            LblFondoStatus.ForeColor = Color.Gray
            Dim img = ImageDownloadService.DescargarImagen(url)
            If img IsNot Nothing Then
                LblFondoStatus.Text = "Fondo descargado OK."
                LblFondoStatus.ForeColor = Color.Green
            Else
                LblFondoStatus.Text = "No se pudo descargar."
                LblFondoStatus.ForeColor = Color.Red
            End If
        Catch ex As Exception
            LblFondoStatus.Text = "Error: " & ex.Message
            LblFondoStatus.ForeColor = Color.Red
        End Try
    End Sub

    ' ─── TAB IMPRESIÓN ────────────────────────────────────────────────────────

    Private Sub CrearTabImpresion()
        ' Both radio buttons are added to the same tab page, which makes them mutually exclusive.
        ' POS starts checked, so one format is selected even before CargarDatos runs.
        TabImpresion = New TabPage("Impresión")
        TabImpresion.BackColor = Color.White
        TabImpresion.Padding = New Padding(20)
        TabMain.TabPages.Add(TabImpresion)

        Dim y = 20
        Dim x = 20

        Dim lblTitulo As New Label()
        lblTitulo.Text = "Formato de Impresión de Facturas"
        lblTitulo.Font = New Font("Segoe UI", 11, FontStyle.Bold)
        lblTitulo.ForeColor = Color.FromArgb(52, 73, 94)
        lblTitulo.Location = New Point(x, y)
        lblTitulo.Size = New Size(500, 26)
        TabImpresion.Controls.Add(lblTitulo)
        y += 32

        Dim lblDesc As New Label()
        lblDesc.Text = "Selecciona cómo se imprimirán las facturas al cerrar una venta."
        lblDesc.Font = New Font("Segoe UI", 9, FontStyle.Regular)
        lblDesc.ForeColor = Color.Gray
        lblDesc.Location = New Point(x, y)
        lblDesc.Size = New Size(540, 18)
        TabImpresion.Controls.Add(lblDesc)
        y += 28

        ' RadioButton POS
        RdbFormatoPOS = New RadioButton()
        RdbFormatoPOS.Text = "Formato POS (rollo térmico 58mm / 80mm)"
        RdbFormatoPOS.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        RdbFormatoPOS.Location = New Point(x, y)
        RdbFormatoPOS.Size = New Size(440, 24)
        RdbFormatoPOS.Checked = True
        TabImpresion.Controls.Add(RdbFormatoPOS)
        y += 22

        Dim lblPOS As New Label()
        lblPOS.Text = "  Imprime en rollo continuo. Configuración de impresora desde Tab Avanzado."
        lblPOS.Font = New Font("Segoe UI", 8, FontStyle.Regular)
        lblPOS.ForeColor = Color.Gray
        lblPOS.Location = New Point(x + 18, y)
        lblPOS.Size = New Size(520, 16)
        TabImpresion.Controls.Add(lblPOS)
        y += 28

        ' RadioButton Carta
        RdbFormatoCarta = New RadioButton()
        RdbFormatoCarta.Text = "Formato Carta (hoja 8.5"" × 11"" — logo y colores empresa)"
        RdbFormatoCarta.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        RdbFormatoCarta.Location = New Point(x, y)
        RdbFormatoCarta.Size = New Size(540, 24)
        TabImpresion.Controls.Add(RdbFormatoCarta)
        y += 22

        Dim lblCarta As New Label()
        lblCarta.Text = "  Genera factura de hoja entera con logo, colores de empresa y tabla de artículos." & vbCrLf & "  Soporta múltiples páginas. Ideal para impresoras de oficina o PDF."
        lblCarta.Font = New Font("Segoe UI", 8, FontStyle.Regular)
        lblCarta.ForeColor = Color.Gray
        lblCarta.Location = New Point(x + 18, y)
        lblCarta.Size = New Size(520, 32)
        TabImpresion.Controls.Add(lblCarta)
        y += 44

        ' Separador
        Dim sep As New Label()
        sep.BorderStyle = BorderStyle.Fixed3D
        sep.Location = New Point(x, y)
        sep.Size = New Size(600, 2)
        TabImpresion.Controls.Add(sep)
        y += 12

        ' Botón previsualizar
        BtnImpresionPreview = CrearBoton("Vista previa de factura Carta", New Point(x, y), New Size(220, 32), Color.FromArgb(0, 120, 215), True)
        ' The preview always renders the letter-size layout through CartaFacturaRenderer,
        ' whichever format radio button is checked.
        TabImpresion.Controls.Add(BtnImpresionPreview)
        y += 46

        ' Stays empty until GuardarImpresion writes the saved format here. A successful save
        ' closes the form, so this text is seen mainly when a later save step fails and the form
        ' stays open.
        LblImpresionInfo = New Label()
        LblImpresionInfo.Text = ""
        LblImpresionInfo.Font = New Font("Segoe UI", 8.5, FontStyle.Regular)
        LblImpresionInfo.ForeColor = Color.FromArgb(39, 174, 96)
        LblImpresionInfo.Location = New Point(x, y)
        LblImpresionInfo.Size = New Size(600, 20)
        TabImpresion.Controls.Add(LblImpresionInfo)
        y += 28

        ' Tip
        Dim lblTip As New Label()
        lblTip.Text = "Tip: Los colores y el logo de la factura Carta se toman de la configuración" & vbCrLf & "de Apariencia (Tab anterior). Configura el logo y los colores primero."
        lblTip.Font = New Font("Segoe UI", 8.5, FontStyle.Italic)
        lblTip.ForeColor = Color.FromArgb(130, 130, 130)
        lblTip.Location = New Point(x, y)
        lblTip.Size = New Size(600, 36)
        TabImpresion.Controls.Add(lblTip)
    End Sub

    ''' <summary>
    ''' Builds a sample invoice and shows it in a print preview dialog. It uses the company globals
    ''' with fixed fallbacks for blank fields, the stored logo path and the current theme colors.
    ''' Text typed on the Empresa tab shows up only after a save. The logo likewise comes from the
    ''' stored Logo_URL, not from the logo text box.
    ''' </summary>
    Private Sub BtnImpresionPreview_Click(sender As Object, e As EventArgs) Handles BtnImpresionPreview.Click
        Try
            ' Crear factura de demostración con datos actuales
            Dim factura As New FacturaDatos()
            factura.NumeroFactura = "00001"
            factura.Fecha = DateTime.Now.ToShortDateString()
            factura.Estado = "Efectivo"

            ' Datos de empresa (reales desde Variables_Generales)
            factura.NombreEmpresa = If(String.IsNullOrWhiteSpace(Variables_Generales.Nombre_Empresa), "Empresa Demo", Variables_Generales.Nombre_Empresa)
            factura.Nit = If(String.IsNullOrWhiteSpace(Variables_Generales.Nit_Empresa), "NIT: 000000000-0", Variables_Generales.Nit_Empresa)
            factura.Telefono = If(String.IsNullOrWhiteSpace(Variables_Generales.Telefono), "Tel: 000 000 0000", Variables_Generales.Telefono)
            factura.Ciudad = If(String.IsNullOrWhiteSpace(Variables_Generales.Ciudad_Empresa), "Ciudad, Departamento", Variables_Generales.Ciudad_Empresa)
            factura.Direccion = If(String.IsNullOrWhiteSpace(Variables_Generales.Direccion_Empresa), "Cra 1 # 2-3", Variables_Generales.Direccion_Empresa)

            ' Logo si existe
            Dim logoPath = ConfigurationService.Instance.GetConfigValue("Logo_URL", "")
            If Not String.IsNullOrWhiteSpace(logoPath) AndAlso IO.File.Exists(logoPath) Then
                Try
                    factura.LogoImage = Image.FromFile(logoPath)
                Catch
                End Try
            End If

            ' Colores de empresa (tema actual del programa)
            factura.ColorPrimario = Variables_Generales.Color_Form
            factura.ColorSecundario = Variables_Generales.Color_Form_Oscuro
            factura.ColorTextoHeader = Variables_Generales.Color_Label

            ' Items de demo
            For i = 1 To 5
                ' Item i has quantity i and unit price 10000·i, so its total is 10000·i². For i =
                ' 3 that is 3 × 30000 = 90000. The five totals are 10000, 40000, 90000, 160000 and
                ' 250000.
                factura.Items.Add(New ItemFactura() With {
                    .Producto = "Producto de ejemplo " & i,
                    .Cantidad = i,
                    .PrecioUnitario = 10000 * i,
                    .Total = 10000 * i * i
                })
            Next

            ' Descuento de ejemplo
            factura.Items.Add(New ItemFactura() With {
                .Producto = "Descuento especial",
                .Cantidad = 1,
                .PrecioUnitario = 0,
                .Total = -5000,
                .EsDescuento = True
            })

            ' Totales
            factura.Subtotal = factura.Items.Where(Function(x) Not x.EsDescuento).Sum(Function(x) x.Total)
            ' The EsDescuento filter leaves the -5000 row out, so Subtotal is 550000. Descuento is
            ' set separately to the 5000 that matches that row, and Total becomes 550000 - 5000 =
            ' 545000.
            factura.Descuento = 5000
            factura.Efectivo = 200000
            factura.Cambio = 200000 - factura.Subtotal + factura.Descuento
            factura.Total = factura.Subtotal - factura.Descuento
            factura.MensajePie = "¡Gracias por su compra!"

            ' Renderizar
            Dim renderer As New CartaFacturaRenderer(factura)
            Dim doc As New System.Drawing.Printing.PrintDocument()
            ' PaperSize is given in hundredths of an inch, so 850 × 1100 is 8.5 × 11 inches.
            doc.DefaultPageSettings.PaperSize = New System.Drawing.Printing.PaperSize("Letter", 850, 1100)
            ' Page drawing and page breaks are left to the renderer's PrintPage handler. Each job (the
            ' preview and a print started from it) gets a new renderer, so it starts at the first item.
            AddHandler doc.BeginPrint, Sub(s, ev) renderer = New CartaFacturaRenderer(factura)
            AddHandler doc.PrintPage, Sub(s, ev) renderer.PrintPage(s, ev)

            ' The dialog gets its document, is passed to ImprimirDesdeVista with the invoice
            ' printer and a description, and is then sized, titled and shown modally. Afterwards
            ' it is disposed explicitly.
            Dim dlg As New PrintPreviewDialog()
            dlg.Document = doc
            ImprimirDesdeVista(dlg, Impresora_Factura, "la factura de ejemplo")
            dlg.Width = 850
            dlg.Height = 700
            dlg.Text = "Vista previa — Factura Carta"
            dlg.ShowDialog()
            dlg.Dispose()

        Catch ex As Exception
            MessageBox.Show("Error en vista previa: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ─── TAB MÓDULOS ───────────────────────────────────────────────────────────────────────

    Private Sub CrearTabModulos()
        TabModulos = New TabPage("Módulos")
        TabModulos.BackColor = Color.White
        TabModulos.Padding = New Padding(20)
        TabMain.TabPages.Add(TabModulos)

        Dim y = 20
        Dim x = 20

        ' Título sección modos de inventario
        Dim lblTitulo As New Label()
        lblTitulo.Text = "Modo de Inventario"
        lblTitulo.Font = New Font("Segoe UI", 11, FontStyle.Bold)
        lblTitulo.ForeColor = Color.FromArgb(44, 62, 80)
        lblTitulo.Location = New Point(x, y)
        lblTitulo.Size = New Size(400, 24)
        TabModulos.Controls.Add(lblTitulo)
        y += 30

        Dim lblDesc As New Label()
        lblDesc.Text = "Selecciona cómo el sistema gestiona los artículos del negocio:"
        lblDesc.Font = New Font("Segoe UI", 9.5)
        lblDesc.ForeColor = Color.Gray
        lblDesc.Location = New Point(x, y)
        lblDesc.Size = New Size(540, 20)
        TabModulos.Controls.Add(lblDesc)
        y += 30

        ' Combo modo de inventario
        CmbModoInventario = New ComboBox()
        CmbModoInventario.DropDownStyle = ComboBoxStyle.DropDownList
        CmbModoInventario.Font = New Font("Segoe UI", 10)
        CmbModoInventario.Location = New Point(x, y)
        CmbModoInventario.Size = New Size(300, 28)
        ' These two strings are the exact values that CargarDatos looks up and GuardarModulos
        ' stores in Modo_Inventario. A stored value that matches neither makes CargarDatos fall
        ' back to the first item.
        CmbModoInventario.Items.Add("Tradicional")
        CmbModoInventario.Items.Add("Alquiler")
        TabModulos.Controls.Add(CmbModoInventario)
        y += 40

        ' Descripción de cada modo
        Dim lblTrad As New Label()
        lblTrad.Text = "Tradicional: Los productos salen definitivamente del stock al venderse."
        lblTrad.Font = New Font("Segoe UI", 9, FontStyle.Italic)
        lblTrad.ForeColor = Color.FromArgb(100, 100, 100)
        lblTrad.Location = New Point(x, y)
        lblTrad.Size = New Size(560, 20)
        TabModulos.Controls.Add(lblTrad)
        y += 22

        Dim lblAlq As New Label()
        lblAlq.Text = "Alquiler: Los artículos se prestan y regresan. El menú 'Alquiler' se activa automáticamente al guardar."
        lblAlq.Font = New Font("Segoe UI", 9, FontStyle.Italic)
        lblAlq.ForeColor = Color.FromArgb(100, 100, 100)
        lblAlq.Location = New Point(x, y)
        lblAlq.Size = New Size(580, 40)
        TabModulos.Controls.Add(lblAlq)
    End Sub

    ' ─── TAB AGENTE / WEBHOOK ─────────────────────────────────────────────────

    Private Sub CrearTabAgente()
        ' Each check box and text field here maps to one configuration key, read in CargarDatos
        ' and written in GuardarAgente. The only control that acts right away is the Probar
        ' button.
        TabAgente = New TabPage("Agente / Webhook")
        TabAgente.BackColor = Color.White
        TabAgente.Padding = New Padding(20)
        TabMain.TabPages.Add(TabAgente)

        Dim y = 16

        ChkFuncionesWeb = New CheckBox()
        ChkFuncionesWeb.Text = "  Habilitar Funciones Web (API, sincronización online)"
        ChkFuncionesWeb.Location = New Point(20, y)
        ChkFuncionesWeb.Size = New Size(620, 24)
        ChkFuncionesWeb.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(ChkFuncionesWeb)
        y += 30

        ChkNotificaciones = New CheckBox()
        ChkNotificaciones.Text = "  Habilitar Notificaciones (en la app y vía webhook)"
        ChkNotificaciones.Location = New Point(20, y)
        ChkNotificaciones.Size = New Size(620, 24)
        ChkNotificaciones.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(ChkNotificaciones)
        y += 30

        ChkWebhookActivo = New CheckBox()
        ChkWebhookActivo.Text = "  Habilitar Listener de Webhook (recibir comandos del agente)"
        ChkWebhookActivo.Location = New Point(20, y)
        ChkWebhookActivo.Size = New Size(620, 24)
        ChkWebhookActivo.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(ChkWebhookActivo)
        y += 36

        ' URL Webhook
        Dim lblWebhookUrl = New Label()
        lblWebhookUrl.Text = "URL del Webhook:"
        lblWebhookUrl.Location = New Point(20, y + 2)
        lblWebhookUrl.Size = New Size(160, 20)
        lblWebhookUrl.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(lblWebhookUrl)
        TxtWebhookUrl = New TextBox()
        TxtWebhookUrl.Location = New Point(155, y)
        TxtWebhookUrl.Size = New Size(370, 26)
        TxtWebhookUrl.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(TxtWebhookUrl)
        BtnProbarWebhook = CrearBoton("Probar", New Point(533, y - 1), New Size(78, 28), Color.FromArgb(39, 174, 96), True)
        TabAgente.Controls.Add(BtnProbarWebhook)
        y += 34

        ' Token
        Dim lblToken = New Label()
        lblToken.Text = "Token / API Key:"
        lblToken.Location = New Point(20, y + 2)
        lblToken.Size = New Size(160, 20)
        lblToken.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(lblToken)
        TxtWebhookToken = New TextBox()
        TxtWebhookToken.Location = New Point(155, y)
        TxtWebhookToken.Size = New Size(456, 26)
        TxtWebhookToken.Font = New Font("Segoe UI", 9.5)
        ' The token is masked on screen only; GuardarAgente and BtnProbarWebhook_Click still read
        ' it as plain text.
        TxtWebhookToken.UseSystemPasswordChar = True
        TabAgente.Controls.Add(TxtWebhookToken)
        y += 34

        ' Polling
        Dim lblPoll = New Label()
        lblPoll.Text = "Polling (seg):"
        lblPoll.Location = New Point(20, y + 2)
        lblPoll.Size = New Size(130, 20)
        lblPoll.Font = New Font("Segoe UI", 9.5)
        TabAgente.Controls.Add(lblPoll)
        NudPollingInterval = New NumericUpDown()
        NudPollingInterval.Location = New Point(155, y)
        NudPollingInterval.Size = New Size(80, 26)
        NudPollingInterval.Font = New Font("Segoe UI", 9.5)
        ' CargarDatos clamps the stored value into this 5..300 range before assigning it, because
        ' assigning a NumericUpDown a Value outside Minimum..Maximum throws.
        NudPollingInterval.Minimum = 5
        NudPollingInterval.Maximum = 300
        NudPollingInterval.Value = 30
        NudPollingInterval.Increment = 5
        TabAgente.Controls.Add(NudPollingInterval)

        LblWebhookStatus = New Label()
        LblWebhookStatus.Text = ""
        LblWebhookStatus.Location = New Point(250, y + 2)
        LblWebhookStatus.Size = New Size(360, 20)
        LblWebhookStatus.Font = New Font("Segoe UI", 8.5)
        LblWebhookStatus.ForeColor = Color.Gray
        TabAgente.Controls.Add(LblWebhookStatus)
        y += 34

        Dim lblNotificRecientes = New Label()
        lblNotificRecientes.Text = "Últimas notificaciones:"
        lblNotificRecientes.Location = New Point(20, y)
        lblNotificRecientes.Size = New Size(200, 18)
        lblNotificRecientes.Font = New Font("Segoe UI", 8.5, FontStyle.Bold)
        TabAgente.Controls.Add(lblNotificRecientes)
        y += 20

        ' Only BtnProbarWebhook_Click adds entries, inserting at index 0 so the newest result is
        ' on top. The list is not persisted and starts empty each time the form opens.
        LstNotificaciones = New ListBox()
        LstNotificaciones.Location = New Point(20, y)
        LstNotificaciones.Size = New Size(620, 80)
        LstNotificaciones.Font = New Font("Consolas", 8.5)
        LstNotificaciones.BackColor = Color.FromArgb(30, 30, 30)
        LstNotificaciones.ForeColor = Color.FromArgb(0, 255, 128)
        TabAgente.Controls.Add(LstNotificaciones)
    End Sub

    ' ─── TAB RUTAS ────────────────────────────────────────────────────────────

    Private Sub CrearTabRutas()
        ' Shows the active data folder, the sizes of the three Access files in it, and a box for a
        ' new folder that is stored as Ruta_Datos_Custom. This form saves that path but does not
        ' switch any connection itself.
        TabRutas = New TabPage("Rutas de Datos")
        TabRutas.BackColor = Color.White
        TabRutas.Padding = New Padding(20)
        TabMain.TabPages.Add(TabRutas)

        Dim y = 16

        LblRutaActual = New Label()
        LblRutaActual.Text = "Ruta actual:"
        LblRutaActual.Location = New Point(20, y)
        LblRutaActual.Size = New Size(620, 22)
        LblRutaActual.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        LblRutaActual.ForeColor = Color.FromArgb(0, 120, 215)
        TabRutas.Controls.Add(LblRutaActual)
        y += 30

        ' These placeholder texts last until CargarDatos calls CargarTamañosArchivos, which
        ' rewrites each label with a size or "no encontrado".
        LblArchivosDatos = CrearLabelArchivo("Datos.accdb: --", New Point(20, y))
        TabRutas.Controls.Add(LblArchivosDatos)
        LblArchivosRegistros = CrearLabelArchivo("Registros.accdb: --", New Point(230, y))
        TabRutas.Controls.Add(LblArchivosRegistros)
        LblArchivosConfig = CrearLabelArchivo("Config.accdb: --", New Point(450, y))
        TabRutas.Controls.Add(LblArchivosConfig)
        y += 30

        Dim lblNuevaRuta = New Label()
        lblNuevaRuta.Text = "Nueva ruta de bases de datos:"
        lblNuevaRuta.Location = New Point(20, y)
        lblNuevaRuta.Size = New Size(620, 20)
        lblNuevaRuta.Font = New Font("Segoe UI", 9.5)
        TabRutas.Controls.Add(lblNuevaRuta)
        y += 24

        TxtRutaDatos = New TextBox()
        TxtRutaDatos.Location = New Point(20, y)
        TxtRutaDatos.Size = New Size(460, 26)
        TxtRutaDatos.Font = New Font("Segoe UI", 9.5)
        TabRutas.Controls.Add(TxtRutaDatos)
        BtnSeleccionarRuta = CrearBoton("...", New Point(488, y - 1), New Size(40, 28), Color.FromArgb(52, 73, 94), False)
        TabRutas.Controls.Add(BtnSeleccionarRuta)
        BtnVerificarRuta = CrearBoton("Verificar", New Point(536, y - 1), New Size(85, 28), Color.FromArgb(41, 128, 185), True)
        TabRutas.Controls.Add(BtnVerificarRuta)
        y += 40

        ' Backup copies the files in Variables_Generales.Ruta, not the folder typed in the box
        ' above.
        BtnBackup = CrearBoton("Hacer Backup de BD actual", New Point(20, y), New Size(220, 34), Color.FromArgb(39, 174, 96), True)
        TabRutas.Controls.Add(BtnBackup)
        y += 50

        Dim lblWarning = New Label()
        lblWarning.Text = "PRECAUCIÓN: Cambiar la ruta requiere que los archivos .accdb existan." & vbCrLf & "El cambio se aplica después de reiniciar la aplicación."
        lblWarning.Location = New Point(20, y)
        lblWarning.Size = New Size(620, 40)
        lblWarning.Font = New Font("Segoe UI", 9, FontStyle.Italic)
        lblWarning.ForeColor = Color.FromArgb(192, 57, 43)
        TabRutas.Controls.Add(lblWarning)
    End Sub

    ''' <summary>
    ''' The fixed 200-pixel width fits the 210- and 220-pixel spacing the callers use (x = 20, 230,
    ''' 450), leaving a gap between labels. Text longer than the width is cut off.
    ''' </summary>
    Private Function CrearLabelArchivo(text As String, loc As Point) As Label
        Return New Label() With {
            .Text = text,
            .Location = loc,
            .Size = New Size(200, 18),
            .Font = New Font("Segoe UI", 8.5),
            .ForeColor = Color.FromArgb(80, 80, 80)
        }
    End Function

    ''' <summary>
    ''' Only checks that the three files exist in the typed folder; nothing is opened or saved.
    ''' allOk ends True only when all three are found, and it picks the message box caption and
    ''' icon.
    ''' </summary>
    Private Sub BtnVerificarRuta_Click(sender As Object, e As EventArgs) Handles BtnVerificarRuta.Click
        Dim ruta = TxtRutaDatos.Text.Trim()
        If String.IsNullOrWhiteSpace(ruta) Then
            MessageBox.Show("Ingresa una ruta primero.", "Verificar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' A trailing backslash is added so plain concatenation works: "D:\BD" becomes "D:\BD\",
        ' and the first file checked is "D:\BD\Datos.accdb".
        If Not ruta.EndsWith("\") Then ruta &= "\"
        Dim allOk = True
        Dim msg = ""
        For Each db In {"Datos.accdb", "Registros.accdb", "Config.accdb"}
            If IO.File.Exists(ruta & db) Then
                msg &= "  " & db & " → OK" & vbCrLf
            Else
                msg &= "  " & db & " → NO ENCONTRADO" & vbCrLf
                allOk = False
            End If
        Next
        MessageBox.Show(msg, If(allOk, "Verificación exitosa", "Archivos faltantes"), MessageBoxButtons.OK,
                        If(allOk, MessageBoxIcon.Information, MessageBoxIcon.Warning))
    End Sub

    ''' <summary>
    ''' Creates a new subfolder under Variables_Generales.Ruta named "Backup_" plus the current time
    ''' in yyyyMMdd_HHmmss format, so backups taken in different seconds do not collide. Missing
    ''' source files are skipped without notice, and existing target files are overwritten.
    ''' </summary>
    Private Sub BtnBackup_Click(sender As Object, e As EventArgs) Handles BtnBackup.Click
        Try
            ' Ruta is joined by plain concatenation, so it must already end with a separator for
            ' the backup folder to land inside it.
            Dim backupDir = Variables_Generales.Ruta & "Backup_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "\"
            IO.Directory.CreateDirectory(backupDir)
            For Each db In {"Datos.accdb", "Registros.accdb", "Config.accdb"}
                Dim src = Variables_Generales.Ruta & db
                If IO.File.Exists(src) Then IO.File.Copy(src, backupDir & db, True)
            Next
            MessageBox.Show("Backup creado en:" & vbCrLf & backupDir, "Backup Exitoso", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error creando backup: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CargarTamañosArchivos()
        ActualizarLabelArchivo("Datos.accdb", LblArchivosDatos)
        ActualizarLabelArchivo("Registros.accdb", LblArchivosRegistros)
        ActualizarLabelArchivo("Config.accdb", LblArchivosConfig)
    End Sub

    ''' <summary>
    ''' Shows each file's size in green, or "no encontrado" in red. CargarTamañosArchivos calls this
    ''' once for each of the three databases during load.
    ''' </summary>
    Private Sub ActualizarLabelArchivo(nombre As String, lbl As Label)
        Dim path = Variables_Generales.Ruta & nombre
        If IO.File.Exists(path) Then
            Dim fi As New IO.FileInfo(path)
            ' The "/" operator divides in floating point and CLng rounds half to even. So 1536
            ' bytes is 1.5 and shows 2 KB, 2560 bytes is 2.5 and also shows 2 KB, and 512 bytes is
            ' 0.5 and shows 0 KB.
            Dim kb = CLng(fi.Length / 1024)
            lbl.Text = nombre & ": " & kb.ToString() & " KB"
            lbl.ForeColor = Color.FromArgb(39, 174, 96)
        Else
            lbl.Text = nombre & ": no encontrado"
            lbl.ForeColor = Color.Red
        End If
    End Sub

    ' ─── TAB AVANZADO ────────────────────────────────────────────────────────

    Private Sub CrearTabAvanzado()
        ' Groups the API environment choice, the two API base URLs, a debug flag and an in-form
        ' diagnostic log. In Development it also shows a button that opens the experimental
        ' products form.
        TabAvanzado = New TabPage("Avanzado")
        TabAvanzado.BackColor = Color.White
        TabAvanzado.Padding = New Padding(20)
        TabMain.TabPages.Add(TabAvanzado)

        Dim y = 16

        LblVersionApp = New Label()
        LblVersionApp.Text = "Versión: --"
        LblVersionApp.Location = New Point(20, y)
        LblVersionApp.Size = New Size(300, 18)
        LblVersionApp.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        LblVersionApp.ForeColor = Color.FromArgb(0, 120, 215)
        TabAvanzado.Controls.Add(LblVersionApp)

        LblBusinessId = New Label()
        LblBusinessId.Text = "Business ID: --"
        LblBusinessId.Location = New Point(330, y)
        LblBusinessId.Size = New Size(300, 18)
        LblBusinessId.Font = New Font("Segoe UI", 9)
        LblBusinessId.ForeColor = Color.FromArgb(100, 100, 100)
        TabAvanzado.Controls.Add(LblBusinessId)
        y += 30

        Dim lblEntorno = New Label()
        lblEntorno.Text = "Entorno de API:"
        lblEntorno.Location = New Point(20, y + 2)
        lblEntorno.Size = New Size(120, 20)
        lblEntorno.Font = New Font("Segoe UI", 9.5)
        TabAvanzado.Controls.Add(lblEntorno)
        CmbEntorno = New ComboBox()
        CmbEntorno.Location = New Point(145, y)
        CmbEntorno.Size = New Size(150, 26)
        CmbEntorno.DropDownStyle = ComboBoxStyle.DropDownList
        CmbEntorno.Font = New Font("Segoe UI", 9.5)
        ' These two strings are the values API_MODE holds. CargarDatos selects the current mode by
        ' value, and ActualizarLabelEntorno treats anything other than "Development" as
        ' production.
        CmbEntorno.Items.AddRange({"Production", "Development"})
        TabAvanzado.Controls.Add(CmbEntorno)
        ' Left empty here. ActualizarLabelEntorno fills it and does nothing while no environment
        ' is selected.
        LblEntornoActual = New Label()
        LblEntornoActual.Location = New Point(305, y + 2)
        LblEntornoActual.Size = New Size(200, 20)
        LblEntornoActual.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        TabAvanzado.Controls.Add(LblEntornoActual)
        y += 34

        ' With label width 150 and total width 520, each text box starts at x = 175 and is 365
        ' wide. Rows here are 32 pixels apart, compared with 42 on the Empresa tab.
        AgregarCampoCompacto(TabAvanzado, "URL Producción:", TxtApiUrlProduccion, y, 150, 520)
        y += 32
        AgregarCampoCompacto(TabAvanzado, "URL Desarrollo:", TxtApiUrlDesarrollo, y, 150, 520)
        y += 34
        BtnProbarApi = CrearBoton("Probar Conexión API", New Point(20, y), New Size(180, 30), Color.FromArgb(41, 128, 185), True)
        TabAvanzado.Controls.Add(BtnProbarApi)
        LblApiStatus = New Label()
        LblApiStatus.Text = ""
        LblApiStatus.Location = New Point(210, y + 6)
        LblApiStatus.Size = New Size(400, 18)
        LblApiStatus.Font = New Font("Segoe UI", 8.5)
        LblApiStatus.ForeColor = Color.Gray
        TabAvanzado.Controls.Add(LblApiStatus)
        y += 40

        ChkModoDebug = New CheckBox()
        ChkModoDebug.Text = "  Modo Debug (más información en consola)"
        ChkModoDebug.Location = New Point(20, y)
        ChkModoDebug.Size = New Size(400, 22)
        ChkModoDebug.Font = New Font("Segoe UI", 9.5)
        TabAvanzado.Controls.Add(ChkModoDebug)
        y += 30

        Dim lblLogTitle = New Label()
        lblLogTitle.Text = "Log de diagnóstico:"
        lblLogTitle.Location = New Point(20, y)
        lblLogTitle.Size = New Size(200, 18)
        lblLogTitle.Font = New Font("Segoe UI", 8.5, FontStyle.Bold)
        TabAvanzado.Controls.Add(lblLogTitle)
        y += 20

        ' A read-only, append-only log filled through AgregarLog. It exists only for this form
        ' instance and is not saved.
        TxtLogDiagnostico = New TextBox()
        TxtLogDiagnostico.Location = New Point(20, y)
        TxtLogDiagnostico.Size = New Size(620, 80)
        TxtLogDiagnostico.Multiline = True
        TxtLogDiagnostico.ScrollBars = ScrollBars.Vertical
        TxtLogDiagnostico.ReadOnly = True
        TxtLogDiagnostico.BackColor = Color.FromArgb(30, 30, 30)
        TxtLogDiagnostico.ForeColor = Color.FromArgb(0, 255, 128)
        TxtLogDiagnostico.Font = New Font("Consolas", 8.5)
        TabAvanzado.Controls.Add(TxtLogDiagnostico)
        y += 90

        Dim lblLabTitle = New Label()
        lblLabTitle.Text = "Laboratorio:"
        lblLabTitle.Location = New Point(20, y)
        lblLabTitle.Size = New Size(200, 18)
        lblLabTitle.Font = New Font("Segoe UI", 8.5, FontStyle.Bold)
        TabAvanzado.Controls.Add(lblLabTitle)
        y += 22
        BtnProductosV15 = CrearBoton("Abrir Productos (experimental V1.5)", New Point(20, y), New Size(280, 32), Color.FromArgb(0, 150, 136), False)
        ' Visibility is decided once, during construction. Changing the environment and saving
        ' does not show or hide the button until the form is opened again. Under Option Compare
        ' Text, any casing of "development" also counts.
        BtnProductosV15.Visible = (Variables_Generales.API_MODE = "Development")
        TabAvanzado.Controls.Add(BtnProductosV15)
    End Sub

    ''' <summary>
    ''' Same pattern as AgregarCampo, but with a 5-pixel gap and a 20-pixel-high label. The ByRef
    ''' parameter hands the created text box back to the caller's field.
    ''' </summary>
    Private Sub AgregarCampoCompacto(tab As TabPage, labelText As String, ByRef txt As TextBox, y As Integer, lblW As Integer, totalW As Integer)
        Dim lbl = New Label()
        lbl.Text = labelText
        lbl.Location = New Point(20, y + 2)
        lbl.Size = New Size(lblW, 20)
        lbl.Font = New Font("Segoe UI", 9.5)
        tab.Controls.Add(lbl)
        txt = New TextBox()
        txt.Location = New Point(20 + lblW + 5, y)
        txt.Size = New Size(totalW - lblW - 5, 26)
        txt.Font = New Font("Segoe UI", 9.5)
        tab.Controls.Add(txt)
    End Sub

    ''' <summary>
    ''' Opens the products form without a modal loop, so this dialog stays usable alongside it.
    ''' Errors thrown while constructing or showing it are reported in a message box instead of
    ''' propagating.
    ''' </summary>
    Private Sub BtnProductosV15_Click(sender As Object, e As EventArgs) Handles BtnProductosV15.Click
        Try
            Dim frm = New Callavia.FrmProductosV15()
            frm.Show()
        Catch ex As Exception
            MessageBox.Show("Error abriendo Productos V1.5: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one timestamped line per call, for example "[14:05:09] Configuración guardada.".
    ''' </summary>
    Private Sub AgregarLog(msg As String)
        If TxtLogDiagnostico IsNot Nothing Then
            ' The Nothing check lets this be called even when the log box was never created; in
            ' that case the message is dropped.
            TxtLogDiagnostico.AppendText($"[{DateTime.Now:HH:mm:ss}] {msg}{vbCrLf}")
        End If
    End Sub

    ' ─── HELPER: AGREGAR CAMPO ────────────────────────────────────────────────

    Private Sub AgregarCampo(tab As TabPage, labelText As String, ByRef txt As TextBox, y As Integer, lblW As Integer, txtW As Integer)
        ' The text box starts 10 pixels after the label and fills the rest of txtW. With lblW 150
        ' and txtW 480, it sits at x = 180 and is 320 wide, so label and box end together at x =
        ' 500.
        Dim lbl = New Label()
        lbl.Text = labelText
        lbl.Location = New Point(20, y + 2)
        lbl.Size = New Size(lblW, 22)
        lbl.Font = New Font("Segoe UI", 9.5)
        tab.Controls.Add(lbl)

        txt = New TextBox()
        txt.Location = New Point(20 + lblW + 10, y)
        txt.Size = New Size(txtW - lblW - 10, 26)
        txt.Font = New Font("Segoe UI", 9.5)
        tab.Controls.Add(txt)
    End Sub

    ' ─── FORM LOAD ────────────────────────────────────────────────────────────

    Private Sub FrmConfiguracionGeneral_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs after the constructor has built every control, which CargarDatos needs because it
        ' uses them all without Nothing checks.
        CargarDatos()
    End Sub

    ''' <summary>
    ''' Fills every tab inside one Try. The first failure skips all later sections, which keep their
    ''' construction defaults, and the error goes to LblEstado and the log. Loading also writes
    ''' globals: Formato_Impresion and, in Development, Modo_Programa and the SQLite factory flag.
    ''' These stay changed even if the dialog is then cancelled.
    ''' </summary>
    Private Sub CargarDatos()
        Try
            ' Empresa
            TxtNombreEmpresa.Text = Variables_Generales.Nombre_Empresa
            TxtNit.Text = Variables_Generales.Nit_Empresa
            TxtTelefono.Text = Variables_Generales.Telefono
            TxtCiudad.Text = Variables_Generales.Ciudad_Empresa
            TxtDireccion.Text = Variables_Generales.Direccion_Empresa
            ' Email and representative have no globals; they come only from ConfigurationService,
            ' which is also where GuardarDatosEmpresa writes them.
            TxtEmail.Text = ConfigurationService.Instance.GetConfigValue("Email_Empresa", "")
            TxtRepresentante.Text = ConfigurationService.Instance.GetConfigValue("Representante_Empresa", "")

            ' Backup para restaurar
            _origNombre = Variables_Generales.Nombre_Empresa
            ' Together with _origNombre above, this snapshot holds the globals as they were when
            ' the form loaded; the restore button reads it.
            _origNit = Variables_Generales.Nit_Empresa
            _origTel = Variables_Generales.Telefono
            _origCiudad = Variables_Generales.Ciudad_Empresa
            _origDir = Variables_Generales.Direccion_Empresa

            ' Impresión
            Variables_Generales.Formato_Impresion = ConfigurationService.Instance.GetConfigValue("Formato_Impresion", "POS")
            ' The stored format is first copied into the global. Only "Carta", in any casing under
            ' Option Compare Text, selects the letter format. Anything else, including a missing
            ' key that yields "POS", selects POS.
            If Variables_Generales.Formato_Impresion = "Carta" Then
                RdbFormatoCarta.Checked = True
            Else
                RdbFormatoPOS.Checked = True
            End If

            ' Módulos — modo de inventario
            Dim modoInv As String = If(String.IsNullOrEmpty(Variables_Generales.Modo_Inventario), "Tradicional", Variables_Generales.Modo_Inventario)
            ' An empty or Nothing mode means "Tradicional". Items.Contains compares exactly, so a
            ' stored "alquiler" differing only in case is not found, and the first item is
            ' selected instead.
            If CmbModoInventario.Items.Contains(modoInv) Then
                CmbModoInventario.SelectedItem = modoInv
            Else
                CmbModoInventario.SelectedIndex = 0
            End If

            ' Apariencia
            Dim logoUrl = ConfigurationService.Instance.GetConfigValue("Logo_URL", "")
            TxtLogoUrl.Text = logoUrl
            ' A non-empty stored logo starts CargarPreviewLogo, an Async Sub that is not awaited,
            ' so loading continues while the image downloads. Unlike BtnPreviewLogo_Click, this
            ' path does not check for a local file first.
            If Not String.IsNullOrWhiteSpace(logoUrl) Then
                CargarPreviewLogo(logoUrl)
            End If

            TxtFondoUrl.Text = ConfigurationService.Instance.GetConfigValue("Fondo_URL", "")

            ' The current theme is matched by display name. If that name is not in the list, the
            ' first theme is shown; the Count guard avoids setting index 0 on an empty combo,
            ' which would throw.
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim nombreTema = CallaviaStyleManager.Instance.ObtenerNombreTema(temaActual)
            If CmbTemaColor.Items.Contains(nombreTema) Then
                CmbTemaColor.SelectedItem = nombreTema
            ElseIf CmbTemaColor.Items.Count > 0 Then
                CmbTemaColor.SelectedIndex = 0
            End If

            ' Agente
            ChkFuncionesWeb.Checked = ConfigurationService.Instance.GetConfigValue("FuncionesWebHabilitadas", "False").ToLower() = "true"
            ' These flags are stored as text. After ToLower, anything other than "true" leaves the
            ' box unchecked, and a missing key uses the default given: "True" only for
            ' notifications.
            ChkNotificaciones.Checked = ConfigurationService.Instance.GetConfigValue("NotificacionesHabilitadas", "True").ToLower() = "true"
            ChkWebhookActivo.Checked = ConfigurationService.Instance.GetConfigValue("WebhookListenerActivo", "False").ToLower() = "true"
            ' Reads "Webhook_Url" and, when it is absent, falls back to the value under
            ' "Webhook_URL", which is passed as the default. GuardarAgente writes only
            ' "Webhook_Url".
            TxtWebhookUrl.Text = ConfigurationService.Instance.GetConfigValue("Webhook_Url", ConfigurationService.Instance.GetConfigValue("Webhook_URL", ""))
            TxtWebhookToken.Text = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            ' TryParse sets pollingVal to 0 when the text is not a number, so the 30 assigned
            ' above does not survive: "abc" gives 0, and the clamp raises it to 5. Valid numbers
            ' are clamped into 5..300, so "600" becomes 300, before the NumericUpDown sees them.
            Dim pollingRaw = ConfigurationService.Instance.GetConfigValue("Polling_Interval", "30")
            Dim pollingVal = 30
            Integer.TryParse(pollingRaw, pollingVal)
            If pollingVal < 5 Then pollingVal = 5
            If pollingVal > 300 Then pollingVal = 300
            NudPollingInterval.Value = pollingVal

            ' Rutas
            LblRutaActual.Text = "Ruta actual: " & Variables_Generales.Ruta
            ' The box shows the stored Ruta_Datos_Custom, which may differ from the active Ruta
            ' shown in the label above.
            TxtRutaDatos.Text = ConfigurationService.Instance.GetConfigValue("Ruta_Datos_Custom", "")
            CargarTamañosArchivos()

            ' Avanzado
            CmbEntorno.SelectedItem = Variables_Generales.API_MODE
            ' Called explicitly because SelectedIndexChanged fires only when the selection
            ' actually changes. This call updates the label either way.
            ActualizarLabelEntorno()
            ' Each URL tries the primary key first, then the alternate key, then a built-in
            ' default; the development default is the global API_URL_DEVELOPMENT. GuardarAvanzado
            ' writes only the primary keys.
            TxtApiUrlProduccion.Text = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", ConfigurationService.Instance.GetConfigValue("API_URL_Production", "https://api.servicio.example"))
            TxtApiUrlDesarrollo.Text = ConfigurationService.Instance.GetConfigValue("API_Url_Desarrollo", ConfigurationService.Instance.GetConfigValue("API_URL_Development", Variables_Generales.API_URL_DEVELOPMENT))
            ChkModoDebug.Checked = ConfigurationService.Instance.GetConfigValue("Modo_Debug", "False").ToLower() = "true"

            ' Versión desde ClickOnce
            Dim version = "Dev"
            ' The version is known only for network-deployed installs. Otherwise, or if the
            ' deployment API throws, the label shows "Dev". The format is
            ' Major.Minor.Build.Revision.
            Try
                If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
                    Dim v = System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion
                    version = $"{v.Major}.{v.Minor}.{v.Build}.{v.Revision}"
                End If
            Catch
            End Try
            LblVersionApp.Text = $"Versión: {version}"
            LblBusinessId.Text = $"Business ID: {If(String.IsNullOrWhiteSpace(Variables_Generales.Business_Id), "(no definido)", Variables_Generales.Business_Id)}"

            ' Desarrollo (solo si es dev)
            If Variables_Generales.API_MODE = "Development" AndAlso TabDesarrollo IsNot Nothing Then
                ' TabDesarrollo is Nothing unless the mode was Development when the form was
                ' built. Checking API_MODE alone would not prove the development controls exist,
                ' so both conditions are needed.
                CargarDesarrollo()
            End If
            AgregarLog("Configuración cargada correctamente.")
            LblEstado.Text = "Configuración cargada correctamente."
        Catch ex As Exception
            LblEstado.Text = "Error al cargar: " & ex.Message
            LblEstado.ForeColor = Color.Red
            AgregarLog($"ERROR carga: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Text naming an existing local file is loaded straight from disk. Any other text is treated
    ''' as a URL and passed to the asynchronous CargarPreviewLogo, so this handler returns before
    ''' that download finishes.
    ''' </summary>
    Private Sub BtnPreviewLogo_Click(sender As Object, e As EventArgs) Handles BtnPreviewLogo.Click
        Dim url = TxtLogoUrl.Text.Trim()
        If String.IsNullOrWhiteSpace(url) Then
            LblLogoStatus.Text = "Ingresa una URL primero."
            LblLogoStatus.ForeColor = Color.Orange
            Return
        End If
        ' Si es un archivo local, no descargar
        If IO.File.Exists(url) Then
            ' A decoding failure shows the exception message and leaves the previous preview image
            ' in place.
            Try
                PicPreviewLogo.Image = Image.FromFile(url)
                LblLogoStatus.Text = "Logo local cargado."
                LblLogoStatus.ForeColor = Color.Green
            Catch ex As Exception
                LblLogoStatus.Text = "Error: " & ex.Message
                LblLogoStatus.ForeColor = Color.Red
            End Try
        Else
            CargarPreviewLogo(url)
        End If
    End Sub

    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it and every error must be caught inside,
    ''' which the Try does. The preview button is disabled during the download and re-enabled in
    ''' Finally on every path. After Await, execution resumes on the UI thread, which is what lets
    ''' it update the controls.
    ''' </summary>
    Private Async Sub CargarPreviewLogo(url As String)
        Try
            LblLogoStatus.Text = "Descargando..."
            LblLogoStatus.ForeColor = Color.Gray
            BtnPreviewLogo.Enabled = False

            ' A Nothing result means no image was obtained; the old preview stays and the status
            ' asks the user to check the URL.
            Dim img = Await ImageDownloadService.DescargarImagenAsync(url)

            If img IsNot Nothing Then
                PicPreviewLogo.Image = img
                LblLogoStatus.Text = "Logo cargado correctamente."
                LblLogoStatus.ForeColor = Color.Green
            Else
                LblLogoStatus.Text = "No se pudo descargar. Verifica la URL."
                LblLogoStatus.ForeColor = Color.Red
            End If
        Catch ex As Exception
            LblLogoStatus.Text = "Error: " & ex.Message
            LblLogoStatus.ForeColor = Color.Red
        Finally
            BtnPreviewLogo.Enabled = True
        End Try
    End Sub

    ' ─── RUTA BROWSER ─────────────────────────────────────────────────────────

    Private Sub BtnSeleccionarRuta_Click(sender As Object, e As EventArgs) Handles BtnSeleccionarRuta.Click
        ' Browsing starts from the active data folder and only fills the text box. Verifying and
        ' saving the path are separate steps.
        Using dlg As New FolderBrowserDialog()
            dlg.Description = "Selecciona la carpeta donde están los archivos .accdb"
            dlg.SelectedPath = Variables_Generales.Ruta
            If dlg.ShowDialog() = DialogResult.OK Then
                ' BtnVerificarRuta_Click adds a trailing backslash when one is missing, so the
                ' path can be stored here with or without it.
                TxtRutaDatos.Text = dlg.SelectedPath
            End If
        End Using
    End Sub

    ' ─── ENTORNO (Producción / Desarrollo) ───────────────────────────────────

    Private Sub CmbEntorno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbEntorno.SelectedIndexChanged
        ActualizarLabelEntorno()
    End Sub

    ''' <summary>
    ''' Reflects the combo's current choice, not the saved mode. With no selection, the label keeps
    ''' its previous text.
    ''' </summary>
    Private Sub ActualizarLabelEntorno()
        If CmbEntorno.SelectedItem IsNot Nothing Then
            If CmbEntorno.SelectedItem.ToString() = "Development" Then
                LblEntornoActual.Text = "DESARROLLO (localhost)"
                LblEntornoActual.ForeColor = Color.Orange
            Else
                LblEntornoActual.Text = "PRODUCCIÓN (VPS)"
                LblEntornoActual.ForeColor = Color.Green
            End If
        End If
    End Sub

    ' ─── GUARDAR TODO ─────────────────────────────────────────────────────────

    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs) Handles BtnGuardar.Click
        ' Runs the tab save methods in a fixed order and stops at the first exception that escapes
        ' one of them. Earlier sections stay saved, later ones are skipped, and the form stays
        ' open showing the error. Some failures are caught inside their own method and do not stop
        ' the sequence: the Principal update and the inventory mode writes.
        Try
            LblEstado.Text = "Guardando..."
            LblEstado.ForeColor = Color.Gray
            ' DoEvents lets "Guardando..." paint before the synchronous work below, which can
            ' include image downloads in GuardarApariencia.
            Application.DoEvents()

            GuardarDatosEmpresa()
            GuardarApariencia()
            GuardarImpresion()
            GuardarModulos()
            GuardarAgente()
            GuardarRutas()
            GuardarAvanzado()
            ' This reads API_MODE after GuardarAvanzado has just updated it. Switching from
            ' Development to Production therefore skips the development save. Switching the other
            ' way finds TabDesarrollo Nothing, because that tab was not built.
            If Variables_Generales.API_MODE = "Development" AndAlso TabDesarrollo IsNot Nothing Then
                GuardarDesarrollo()
            End If

            LblEstado.Text = "Configuración guardada correctamente."
            LblEstado.ForeColor = Color.Green
            AgregarLog("Configuración guardada.")
            MessageBox.Show("Configuración guardada correctamente." & vbCrLf & vbCrLf &
                            "Algunos cambios (ruta de datos, entorno) se aplican completamente después de reiniciar.",
                            "Guardado Exitoso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' DialogResult is set before Close, so a caller using ShowDialog receives OK.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            LblEstado.Text = "Error al guardar: " & ex.Message
            LblEstado.ForeColor = Color.Red
            AgregarLog($"ERROR guardar: {ex.Message}")
            MessageBox.Show("Error al guardar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the five company globals first, so the rest of the program sees the new values even
    ''' if the database write below fails. The main window title is then set to the fixed text
    ''' "Callavia".
    ''' </summary>
    Private Sub GuardarDatosEmpresa()
        ' Actualizar variables globales
        Variables_Generales.Nombre_Empresa = TxtNombreEmpresa.Text.Trim()
        Variables_Generales.Nit_Empresa = TxtNit.Text.Trim()
        Variables_Generales.Telefono = TxtTelefono.Text.Trim()
        Variables_Generales.Ciudad_Empresa = TxtCiudad.Text.Trim()
        Variables_Generales.Direccion_Empresa = TxtDireccion.Text.Trim()

        ' Actualizar título de la ventana principal
        Ventana_Principal.Text = "Callavia"

        ' Actualizar tabla Principal por índice de columna
        Try
            ' Obtener nombres por posición
            Dim columnas As New List(Of String)
            ' The schema query is restricted to table Principal. The DataTable.Select call, with
            ' an empty filter, sorts the rows by ORDINAL_POSITION, so columnas lists the column
            ' names in table order.
            For Each row As DataRow In Variables_Generales.Conexion_Datos.GetSchema("Columns", New String() {Nothing, Nothing, "Principal", Nothing}).Select("", "ORDINAL_POSITION ASC")
                columnas.Add(row("COLUMN_NAME").ToString())
            Next

            ' Positions 4 to 8 exist only when the table has at least nine columns. With fewer,
            ' nothing is written and no message is shown.
            If columnas.Count > 8 Then
                ' Índices 4-8 son: [4]=NOM, [5]=NIT, [6]=TEL, [7]=CIU, [8]=DIR
                Dim nomCol As String = columnas(4)
                Dim nitCol As String = columnas(5)
                Dim telCol As String = columnas(6)
                Dim ciuCol As String = columnas(7)
                Dim dirCol As String = columnas(8)

                ' Values are embedded in the SQL text with single quotes doubled, so Tienda
                ' l'Esquina is written as Tienda l''Esquina; column names are wrapped in brackets.
                ' Having no WHERE clause, the UPDATE applies to every row of Principal. The
                ' statement is handed over through the shared Variables_Generales.Instruccion, so
                ' it is set immediately before Fun_Ejecutar_Consulta is called.
                Variables_Generales.Instruccion = "UPDATE Principal SET [" & nomCol & "] = '" & Variables_Generales.Nombre_Empresa.Replace("'", "''") & "', [" & nitCol & "] = '" & Variables_Generales.Nit_Empresa.Replace("'", "''") & "', [" & telCol & "] = '" & Variables_Generales.Telefono.Replace("'", "''") & "', [" & ciuCol & "] = '" & Variables_Generales.Ciudad_Empresa.Replace("'", "''") & "', [" & dirCol & "] = '" & Variables_Generales.Direccion_Empresa.Replace("'", "''") & "'"
                Fun_Ejecutar_Consulta("Datos")
                AgregarLog($"Empresa guardada: {nomCol}={Variables_Generales.Nombre_Empresa}")
            End If
        Catch ex As Exception
            AgregarLog($"Error guardando empresa: {ex.Message}")
            MessageBox.Show("Error guardando datos de empresa: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Guardar email y representante en ConfigurationService
        ConfigurationService.Instance.SetConfigValue("Email_Empresa", TxtEmail.Text.Trim(), "String", "Email del negocio")
        ' Both ConfigurationService writes sit outside the Try above. An error here escapes to
        ' BtnGuardar_Click, which stops the remaining save steps.
        ConfigurationService.Instance.SetConfigValue("Representante_Empresa", TxtRepresentante.Text.Trim(), "String", "Representante legal / propietario")
    End Sub

    ''' <summary>
    ''' Returns without saving when nothing is selected. Otherwise the mode goes to the global
    ''' first, then to the Configuracion table, then to ConfigurationService, and a failure in
    ''' either store is ignored on its own.
    ''' </summary>
    Private Sub GuardarModulos()
        If CmbModoInventario Is Nothing OrElse CmbModoInventario.SelectedItem Is Nothing Then Return
        Dim nuevoModo As String = CmbModoInventario.SelectedItem.ToString()
        Dim modoAnterior As String = Variables_Generales.Modo_Inventario

        ' Actualizar variable global
        Variables_Generales.Modo_Inventario = nuevoModo

        ' Persistir en tabla Configuracion
        Try
            ' With no WHERE clause, every row of Configuracion receives the new mode.
            Variables_Generales.Instruccion = $"UPDATE Configuracion SET Modo_Inventario = '{nuevoModo.Replace("'", "''")}'"
            Fun_Ejecutar_Consulta("Configuracion")
        Catch
            ' Si la tabla no tiene esa columna, se usa ConfigurationService
        End Try

        ' También via ConfigurationService como respaldo
        Try
            ConfigurationService.Instance.SetConfigValue("Modo_Inventario", nuevoModo, "String", "Modo de inventario del negocio")
        Catch
        End Try

        ' Si cambió el modo, actualizar el menú Alquiler y pedir reinicio
        If nuevoModo <> modoAnterior Then
            ' Under Option Compare Text, a change only in casing does not count as a change. A
            ' Nothing previous mode compares as an empty string, so if Modo_Inventario was
            ' Nothing, any selected mode counts as changed.
            Try
                ' The main window's menu is refreshed right after the global changes. Any error
                ' there is ignored, and the restart message is still shown.
                Ventana_Principal.ConfigurarMenuAlquiler()
            Catch
            End Try
            MessageBox.Show($"Modo de inventario cambiado a '{nuevoModo}'.{vbCrLf}Reinicia la aplicación para aplicar todos los cambios.", "Módulos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Anything other than the letter radio button being checked is stored as "POS"; these are the
    ''' same two strings CargarDatos checks.
    ''' </summary>
    Private Sub GuardarImpresion()
        Dim formato = If(RdbFormatoCarta.Checked, "Carta", "POS")
        Variables_Generales.Formato_Impresion = formato
        ConfigurationService.Instance.SetConfigValue("Formato_Impresion", formato, "String", "Formato de impresion de facturas: POS o Carta")
        LblImpresionInfo.Text = $"Formato guardado: {formato}"
    End Sub

    ''' <summary>
    ''' Stores the logo and background texts as typed, even when empty. Each is applied to the main
    ''' window only when an image is actually obtained, so an empty or failing value leaves the
    ''' current image there. Non-local values use the synchronous DescargarImagen, so saving waits
    ''' for those downloads.
    ''' </summary>
    Private Sub GuardarApariencia()
        ' Logo
        Dim logoUrl = TxtLogoUrl.Text.Trim()
        ConfigurationService.Instance.SetConfigValue("Logo_URL", logoUrl, "String", "URL del logo (Dropbox, web o ruta local)")

        ' Aplicar logo inmediatamente al form principal
        If Not String.IsNullOrWhiteSpace(logoUrl) Then
            Dim img As Image = Nothing

            ' Intentar primero con ruta local directa
            If IO.File.Exists(logoUrl) Then
                Try
                    img = Image.FromFile(logoUrl)
                Catch
                End Try
            Else
                ' Si no es un archivo local, intentar descargar
                img = ImageDownloadService.DescargarImagen(logoUrl)
            End If

            ' Aplicar imagen si se obtuvo
            If img IsNot Nothing Then
                Ventana_Principal.Logo.Image = img
            End If
        End If

        ' Fondo
        Dim fondoUrl = TxtFondoUrl.Text.Trim()
        ConfigurationService.Instance.SetConfigValue("Fondo_URL", fondoUrl, "String", "URL de imagen de fondo")

        ' Aplicar fondo inmediatamente si hay URL válida
        If Not String.IsNullOrWhiteSpace(fondoUrl) Then
            Dim imgFondo As Image = Nothing

            ' Intentar primero con ruta local (para archivos locales)
            If IO.File.Exists(fondoUrl) Then
                Try
                    imgFondo = Image.FromFile(fondoUrl)
                Catch
                End Try
            Else
                ' Si no es local, intentar descargar
                imgFondo = ImageDownloadService.DescargarImagen(fondoUrl)
            End If

            ' Aplicar fondo solo si se obtuvo imagen válida
            If imgFondo IsNot Nothing Then
                Ventana_Principal.BackgroundImage = imgFondo
            End If
        End If

        ' Tema de color
        If CmbTemaColor.SelectedItem IsNot Nothing Then
            ' The selected display name is mapped back to its enum value by scanning the enum. The
            ' first match is saved to the database, then applied, and Exit For stops the loop.
            ' With no selection, the theme is left unchanged.
            Dim nombreTema = CmbTemaColor.SelectedItem.ToString()
            For Each t As CallaviaTema In [Enum].GetValues(GetType(CallaviaTema))
                If CallaviaStyleManager.Instance.ObtenerNombreTema(t) = nombreTema Then
                    CallaviaStyleManager.Instance.SaveThemeToDatabase(t)
                    CallaviaStyleManager.Instance.AplicarTema(t)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Booleans are written as "True"/"False", which CargarDatos reads back through ToLower. All
    ''' values come from the controls as they are now, including the token typed in the masked box.
    ''' </summary>
    Private Sub GuardarAgente()
        ConfigurationService.Instance.SetConfigValue("FuncionesWebHabilitadas", If(ChkFuncionesWeb.Checked, "True", "False"), "Boolean", "Funciones web habilitadas")
        ConfigurationService.Instance.SetConfigValue("NotificacionesHabilitadas", If(ChkNotificaciones.Checked, "True", "False"), "Boolean", "Notificaciones habilitadas")
        ConfigurationService.Instance.SetConfigValue("WebhookListenerActivo", If(ChkWebhookActivo.Checked, "True", "False"), "Boolean", "Webhook listener activo")
        ConfigurationService.Instance.SetConfigValue("Webhook_Url", TxtWebhookUrl.Text.Trim(), "String", "URL del webhook")
        ConfigurationService.Instance.SetConfigValue("Webhook_Token", TxtWebhookToken.Text.Trim(), "String", "Token de autenticación del webhook")
        ' The NumericUpDown keeps the value in 5..300 in steps the user picks; CInt turns its
        ' Decimal into a whole number before it is stored as text.
        ConfigurationService.Instance.SetConfigValue("Polling_Interval", CInt(NudPollingInterval.Value).ToString(), "Integer", "Intervalo de polling en segundos")
        AgregarLog("Agente/webhook guardado.")
    End Sub

    ''' <summary>
    ''' An empty box writes nothing, so clearing the text does not remove a Ruta_Datos_Custom
    ''' already stored. CargarDatos would show the old path again the next time the form opens.
    ''' </summary>
    Private Sub GuardarRutas()
        Dim rutaCustom = TxtRutaDatos.Text.Trim()
        If Not String.IsNullOrWhiteSpace(rutaCustom) Then
            ConfigurationService.Instance.SetConfigValue("Ruta_Datos_Custom", rutaCustom, "String", "Ruta personalizada (requiere reinicio)")
        End If
    End Sub

    ''' <summary>
    ''' API_MODE is changed in the global right away, before BtnGuardar_Click checks it to decide
    ''' whether to save the development tab. With no selection, the mode falls back to "Production".
    ''' </summary>
    Private Sub GuardarAvanzado()
        Dim entorno = If(CmbEntorno.SelectedItem IsNot Nothing, CmbEntorno.SelectedItem.ToString(), "Production")
        Variables_Generales.API_MODE = entorno
        ConfigurationService.Instance.SetConfigValue("API_MODE", entorno, "String", "Entorno API")
        ConfigurationService.Instance.SetConfigValue("API_Url_Produccion", TxtApiUrlProduccion.Text.Trim(), "String", "URL API producción")
        ConfigurationService.Instance.SetConfigValue("API_Url_Desarrollo", TxtApiUrlDesarrollo.Text.Trim(), "String", "URL API desarrollo")
        ConfigurationService.Instance.SetConfigValue("Modo_Debug", If(ChkModoDebug.Checked, "True", "False"), "Boolean", "Modo debug")
        AgregarLog($"Avanzado guardado: Entorno={entorno}")
    End Sub

    ' ─── TAB DESARROLLO (solo visible en Development) ────────────────────────────

    Private Sub CrearTabDesarrollo()
        ' Outside Development this returns before creating anything, leaving TabDesarrollo and all
        ' Dev controls Nothing. CargarDatos, BtnGuardar_Click and ActualizarStatusBDDev check
        ' TabDesarrollo or LblDevDbStatus before using them.
        If Variables_Generales.API_MODE <> "Development" Then Return

        TabDesarrollo = New TabPage("⚙ Desarrollo")
        TabDesarrollo.BackColor = Color.FromArgb(250, 248, 240)
        ' AutoScroll is needed because the four groups stack far below the 480-pixel tab control,
        ' and the database group can only be reached by scrolling.
        TabDesarrollo.AutoScroll = True
        TabDesarrollo.Padding = New Padding(12)

        Dim y = 12

        ' Badge
        Dim lblBadge As New Label()
        lblBadge.Text = $"  ENTORNO: {Variables_Generales.API_MODE}  "
        lblBadge.AutoSize = True
        lblBadge.Font = New Font("Segoe UI", 9.5, FontStyle.Bold)
        lblBadge.ForeColor = Color.White
        lblBadge.BackColor = Color.FromArgb(211, 84, 0)
        lblBadge.Location = New Point(12, y)
        lblBadge.Padding = New Padding(4, 2, 4, 2)
        TabDesarrollo.Controls.Add(lblBadge)
        ' Groups start at y = 48, below the badge. Each following group is placed at the previous
        ' group's final height plus a 10-pixel gap.
        y += 36

        ' ─── Módulo del negocio ───
        Dim grpModulo As New GroupBox()
        grpModulo.Text = "Módulo del Negocio"
        grpModulo.Font = New Font("Segoe UI", 9.5, FontStyle.Bold)
        grpModulo.Location = New Point(12, y)
        grpModulo.Size = New Size(680, 240)
        grpModulo.BackColor = Color.White
        Dim mY = 20

        DevAgregarLabel(grpModulo, "Modo del programa:", 12, mY + 3, 210)
        CmbModoPrograma = New ComboBox()
        CmbModoPrograma.Location = New Point(228, mY)
        CmbModoPrograma.Size = New Size(280, 28)
        CmbModoPrograma.DropDownStyle = ComboBoxStyle.DropDownList
        CmbModoPrograma.Font = New Font("Segoe UI", 9.5)
        CmbModoPrograma.Items.AddRange({"Restaurante", "Almacén", "Droguería", "Tienda", "Discoteca", "Empresa", "Joyería"})
        grpModulo.Controls.Add(CmbModoPrograma)
        mY += 36

        ChkDevPreciosMultiples = DevAgregarChk("Precios múltiples", mY, grpModulo)
        mY += 28
        DevAgregarLabel(grpModulo, "Cantidad de precios (1-3):", 34, mY + 3, 200)
        NudDevCantidadPrecios = New NumericUpDown()
        NudDevCantidadPrecios.Location = New Point(238, mY)
        NudDevCantidadPrecios.Size = New Size(70, 26)
        NudDevCantidadPrecios.Minimum = 1 : NudDevCantidadPrecios.Maximum = 3
        NudDevCantidadPrecios.Font = New Font("Segoe UI", 9.5)
        grpModulo.Controls.Add(NudDevCantidadPrecios)
        mY += 30

        ChkDevCotizaciones = DevAgregarChk("Cotizaciones", mY, grpModulo)
        mY += 28
        ChkDevImportacionPDFs = DevAgregarChk("Importación PDFs", mY, grpModulo)
        mY += 28
        ChkDevAsignacionInsumos = DevAgregarChk("Asignación automática de insumos", mY, grpModulo)
        mY += 28
        ChkDevFormulariosEmpresa = DevAgregarChk("Formularios Empresa", mY, grpModulo)

        ' The height is recomputed from the last row: mY ends at 198, giving 240, the same as the
        ' initial size. Adding a row therefore grows the group automatically. The next group
        ' starts at 48 + 240 + 10 = 298.
        grpModulo.Height = mY + 42
        TabDesarrollo.Controls.Add(grpModulo)
        y += grpModulo.Height + 10

        ' ─── Ventas y Operación ───
        Dim grpVenta As New GroupBox()
        grpVenta.Text = "Ventas y Operación"
        grpVenta.Font = New Font("Segoe UI", 9.5, FontStyle.Bold)
        grpVenta.Location = New Point(12, y)
        ' Unlike the first group, this height stays fixed at 130, so any extra rows must fit
        ' within it or the size must be changed by hand.
        grpVenta.Size = New Size(680, 130)
        grpVenta.BackColor = Color.White
        mY = 22

        DevAgregarLabel(grpVenta, "Modo de venta:", 12, mY + 3, 210)
        CmbDevModoVenta = New ComboBox()
        CmbDevModoVenta.Location = New Point(228, mY)
        CmbDevModoVenta.Size = New Size(280, 28)
        CmbDevModoVenta.DropDownStyle = ComboBoxStyle.DropDownList
        CmbDevModoVenta.Font = New Font("Segoe UI", 9.5)
        CmbDevModoVenta.Items.AddRange({"Domicilio/Mesa/Llevar", "Solo Mostrador", "Solo Domicilio", "Mesa/Llevar"})
        grpVenta.Controls.Add(CmbDevModoVenta)
        mY += 36

        DevAgregarLabel(grpVenta, "Cantidad de mesas:", 12, mY + 3, 210)
        NudDevCantidadMesas = New NumericUpDown()
        NudDevCantidadMesas.Location = New Point(228, mY)
        NudDevCantidadMesas.Size = New Size(80, 26)
        ' Mesas and the print-line limit share one row. CargarDesarrollo clamps stored values into
        ' 1..100 and 1..99 before assigning them, since out-of-range values would throw.
        NudDevCantidadMesas.Minimum = 1 : NudDevCantidadMesas.Maximum = 100
        NudDevCantidadMesas.Font = New Font("Segoe UI", 9.5)
        grpVenta.Controls.Add(NudDevCantidadMesas)

        DevAgregarLabel(grpVenta, "Límite líneas impresión:", 328, mY + 3, 170)
        NudDevLimiteImpresion = New NumericUpDown()
        NudDevLimiteImpresion.Location = New Point(508, mY)
        NudDevLimiteImpresion.Size = New Size(70, 26)
        NudDevLimiteImpresion.Minimum = 1 : NudDevLimiteImpresion.Maximum = 99
        NudDevLimiteImpresion.Font = New Font("Segoe UI", 9.5)
        grpVenta.Controls.Add(NudDevLimiteImpresion)

        TabDesarrollo.Controls.Add(grpVenta)
        y += grpVenta.Height + 10

        ' ─── Seguridad y Clientes ───
        Dim grpSeg As New GroupBox()
        grpSeg.Text = "Seguridad y Clientes"
        grpSeg.Font = New Font("Segoe UI", 9.5, FontStyle.Bold)
        ' This group starts at 298 + 130 + 10 = 438.
        grpSeg.Location = New Point(12, y)
        grpSeg.Size = New Size(680, 130)
        grpSeg.BackColor = Color.White
        mY = 22

        ChkDevClientesCallavia = DevAgregarChk("Tabla Clientes Callavia", mY, grpSeg)
        mY += 36

        DevAgregarLabel(grpSeg, "Tipo de identificación:", 12, mY + 3, 210)
        CmbDevTipoIdentificacion = New ComboBox()
        CmbDevTipoIdentificacion.Location = New Point(228, mY)
        CmbDevTipoIdentificacion.Size = New Size(280, 28)
        CmbDevTipoIdentificacion.DropDownStyle = ComboBoxStyle.DropDownList
        CmbDevTipoIdentificacion.Font = New Font("Segoe UI", 9.5)
        CmbDevTipoIdentificacion.Items.AddRange({"Telefono", "Cedula/NIT", "Codigo interno"})
        grpSeg.Controls.Add(CmbDevTipoIdentificacion)
        mY += 36

        DevAgregarLabel(grpSeg, "Modo de seguridad:", 12, mY + 3, 210)
        CmbDevSeguridad = New ComboBox()
        CmbDevSeguridad.Location = New Point(228, mY)
        CmbDevSeguridad.Size = New Size(280, 28)
        CmbDevSeguridad.DropDownStyle = ComboBoxStyle.DropDownList
        CmbDevSeguridad.Font = New Font("Segoe UI", 9.5)
        CmbDevSeguridad.Items.AddRange({"Nombre de PC (actual)", "Cifrado local", "BD centralizada", "CallaviaAPI"})
        grpSeg.Controls.Add(CmbDevSeguridad)

        TabDesarrollo.Controls.Add(grpSeg)
        y += grpSeg.Height + 10

        ' ─── Base de Datos V1.5 ───
        Dim grpDB As New GroupBox()
        grpDB.Text = "Base de Datos V1.5"
        grpDB.Font = New Font("Segoe UI", 9.5, FontStyle.Bold)
        ' This group starts at 438 + 130 + 10 = 568, below the tab control's visible height, which
        ' is why the page needs to scroll.
        grpDB.Location = New Point(12, y)
        grpDB.Size = New Size(680, 160)
        grpDB.BackColor = Color.White
        mY = 22

        ChkDevUseSQLite = DevAgregarChk("Usar SQLite para formularios V1.5 (experimental)", mY, grpDB)
        mY += 34

        LblDevDbStatus = New Label()
        LblDevDbStatus.Location = New Point(16, mY)
        LblDevDbStatus.Size = New Size(640, 36)
        LblDevDbStatus.Font = New Font("Segoe UI", 8.5)
        LblDevDbStatus.AutoSize = False
        grpDB.Controls.Add(LblDevDbStatus)
        mY += 42

        BtnDevMigrar = CrearBoton("Migrar Access → SQLite", New Point(16, mY), New Size(210, 32), Color.FromArgb(41, 128, 185), False)
        grpDB.Controls.Add(BtnDevMigrar)

        BtnDevSyncPostgres = CrearBoton("Sync SQLite → PostgreSQL", New Point(236, mY), New Size(220, 32), Color.FromArgb(39, 174, 96), False)
        grpDB.Controls.Add(BtnDevSyncPostgres)

        Dim btnAbrirCarpeta As New Button()
        btnAbrirCarpeta.Text = "Abrir carpeta BD"
        btnAbrirCarpeta.Size = New Size(140, 32)
        btnAbrirCarpeta.Location = New Point(466, mY)
        btnAbrirCarpeta.FlatStyle = FlatStyle.Flat
        btnAbrirCarpeta.FlatAppearance.BorderColor = Color.FromArgb(150, 150, 150)
        btnAbrirCarpeta.Font = New Font("Segoe UI", 9)
        ' The handler reads Variables_Generales.Ruta at click time, so it follows later changes to
        ' that global. Explorer is opened only when the folder exists.
        AddHandler btnAbrirCarpeta.Click, Sub(s, ev)
                                              Try
                                                  If Not String.IsNullOrEmpty(Variables_Generales.Ruta) AndAlso IO.Directory.Exists(Variables_Generales.Ruta) Then
                                                      Process.Start("explorer.exe", Variables_Generales.Ruta)
                                                  Else
                                                      MessageBox.Show("Ruta no encontrada: " & Variables_Generales.Ruta, "Info", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                  End If
                                              Catch ex As Exception
                                                  MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                              End Try
                                          End Sub
        grpDB.Controls.Add(btnAbrirCarpeta)
        mY += 40

        LblDevSyncStatus = New Label()
        LblDevSyncStatus.Location = New Point(16, mY)
        LblDevSyncStatus.Size = New Size(640, 20)
        LblDevSyncStatus.Font = New Font("Segoe UI", 8.5, FontStyle.Italic)
        LblDevSyncStatus.ForeColor = Color.Gray
        LblDevSyncStatus.Text = "Sincronización pendiente."
        grpDB.Controls.Add(LblDevSyncStatus)

        TabDesarrollo.Controls.Add(grpDB)
        ' The page is added to TabMain only after all its groups are filled. It appears last
        ' because CrearUI calls this method last.
        TabMain.TabPages.Add(TabDesarrollo)

        ' This runs during construction, before CargarDesarrollo has applied the stored
        ' V15_UseSQLite flag, so the first status reflects whatever the factory held then.
        ' CargarDesarrollo refreshes it on Load.
        ActualizarStatusBDDev()
    End Sub

    ''' <summary>
    ''' Check boxes are placed at x = 16 inside the container and are 500 wide; the caller supplies
    ''' only y and keeps the returned control in its field.
    ''' </summary>
    Private Function DevAgregarChk(texto As String, y As Integer, container As Control) As CheckBox
        Dim chk As New CheckBox()
        chk.Text = texto
        chk.Location = New Point(16, y)
        chk.Size = New Size(500, 26)
        chk.Font = New Font("Segoe UI", 9.5)
        container.Controls.Add(chk)
        Return chk
    End Function

    Private Sub DevAgregarLabel(container As Control, texto As String, x As Integer, y As Integer, w As Integer)
        Dim lbl As New Label()
        lbl.Text = texto
        lbl.Location = New Point(x, y)
        lbl.Size = New Size(w, 22)
        lbl.Font = New Font("Segoe UI", 9.5)
        container.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' Fills the Dev controls from ConfigurationService. It also copies Modo_Programa into the
    ''' global and V15_UseSQLite into V15DataServiceFactory, so these take effect as soon as the
    ''' form loads. The empty Catch means a failure silently leaves the remaining controls at their
    ''' defaults.
    ''' </summary>
    Private Sub CargarDesarrollo()
        Try
            ' Módulo del negocio
            Dim modoPrg As String = ConfigurationService.Instance.GetConfigValue("Modo_Programa", "Restaurante")
            Variables_Generales.Modo_Programa = modoPrg
            If CmbModoPrograma.Items.Contains(modoPrg) Then
                CmbModoPrograma.SelectedItem = modoPrg
            Else
                CmbModoPrograma.SelectedIndex = 0
            End If

            ChkDevPreciosMultiples.Checked = ConfigurationService.Instance.GetConfigValue("Mod_PreciosMultiples", "False").ToLower() = "true"
            ChkDevCotizaciones.Checked = ConfigurationService.Instance.GetConfigValue("Mod_Cotizaciones", "False").ToLower() = "true"
            ChkDevImportacionPDFs.Checked = ConfigurationService.Instance.GetConfigValue("Mod_ImportacionPDFs", "False").ToLower() = "true"
            ChkDevAsignacionInsumos.Checked = ConfigurationService.Instance.GetConfigValue("Mod_AsignacionInsumos", "False").ToLower() = "true"
            ChkDevFormulariosEmpresa.Checked = ConfigurationService.Instance.GetConfigValue("Mod_FormulariosEmpresa", "False").ToLower() = "true"

            ' When the stored text is not a number, TryParse sets cantPrecios to 0 and Math.Max
            ' raises it to 1. Valid values are clamped to 1..3, so "5" becomes 3.
            Dim cantPrecios = 1 : Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_CantidadPrecios", "1"), cantPrecios)
            NudDevCantidadPrecios.Value = Math.Max(1, Math.Min(3, cantPrecios))

            Dim modoVenta As String = ConfigurationService.Instance.GetConfigValue("Mod_ModoVenta", "Domicilio/Mesa/Llevar")
            If CmbDevModoVenta.Items.Contains(modoVenta) Then
                CmbDevModoVenta.SelectedItem = modoVenta
            Else
                CmbDevModoVenta.SelectedIndex = 0
            End If

            ' Same pattern with a default of 21: a non-numeric value gives 0 and ends as 1, not
            ' 21, while "150" becomes 100. The print limit below is clamped to 1..99 the same way.
            Dim cantMesas = 21 : Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_CantidadMesas", "21"), cantMesas)
            NudDevCantidadMesas.Value = Math.Max(1, Math.Min(100, cantMesas))

            Dim limiteImp = 21 : Integer.TryParse(ConfigurationService.Instance.GetConfigValue("Mod_LimiteImpresion", "21"), limiteImp)
            NudDevLimiteImpresion.Value = Math.Max(1, Math.Min(99, limiteImp))

            ChkDevClientesCallavia.Checked = ConfigurationService.Instance.GetConfigValue("Mod_ClientesCallavia", "False").ToLower() = "true"

            Dim tipoId As String = ConfigurationService.Instance.GetConfigValue("Mod_TipoIdentificacion", "Telefono")
            If CmbDevTipoIdentificacion.Items.Contains(tipoId) Then
                CmbDevTipoIdentificacion.SelectedItem = tipoId
            Else
                CmbDevTipoIdentificacion.SelectedIndex = 0
            End If

            Dim seg As String = ConfigurationService.Instance.GetConfigValue("Mod_Seguridad", "Nombre de PC (actual)")
            If CmbDevSeguridad.Items.Contains(seg) Then
                CmbDevSeguridad.SelectedItem = seg
            Else
                CmbDevSeguridad.SelectedIndex = 0
            End If

            ' The flag is pushed into the factory on load, not only on save, so it is active for
            ' the rest of the session once this form opens in Development.
            Dim useSQLite = ConfigurationService.Instance.GetConfigValue("V15_UseSQLite", "False").ToLower() = "true"
            V15DataServiceFactory.UseSQLite = useSQLite
            ChkDevUseSQLite.Checked = useSQLite

            ActualizarStatusBDDev()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes every Dev setting, using the same fallbacks CargarDesarrollo uses when a combo has no
    ''' selection.
    ''' </summary>
    Private Sub GuardarDesarrollo()
        Dim modoPrg = If(CmbModoPrograma.SelectedItem IsNot Nothing, CmbModoPrograma.SelectedItem.ToString(), "Restaurante")
        Variables_Generales.Modo_Programa = modoPrg
        ConfigurationService.Instance.SetConfigValue("Modo_Programa", modoPrg, "String", "Modo del programa")

        ConfigurationService.Instance.SetConfigValue("Mod_PreciosMultiples", If(ChkDevPreciosMultiples.Checked, "True", "False"), "Boolean", "Precios múltiples")
        ConfigurationService.Instance.SetConfigValue("Mod_CantidadPrecios", CInt(NudDevCantidadPrecios.Value).ToString(), "Integer", "Cantidad de precios (1-3)")
        ConfigurationService.Instance.SetConfigValue("Mod_Cotizaciones", If(ChkDevCotizaciones.Checked, "True", "False"), "Boolean", "Cotizaciones")
        ConfigurationService.Instance.SetConfigValue("Mod_ImportacionPDFs", If(ChkDevImportacionPDFs.Checked, "True", "False"), "Boolean", "Importación PDFs")
        ConfigurationService.Instance.SetConfigValue("Mod_AsignacionInsumos", If(ChkDevAsignacionInsumos.Checked, "True", "False"), "Boolean", "Asignación insumos")
        ConfigurationService.Instance.SetConfigValue("Mod_FormulariosEmpresa", If(ChkDevFormulariosEmpresa.Checked, "True", "False"), "Boolean", "Formularios Empresa")

        ConfigurationService.Instance.SetConfigValue("Mod_ModoVenta", If(CmbDevModoVenta.SelectedItem IsNot Nothing, CmbDevModoVenta.SelectedItem.ToString(), "Domicilio/Mesa/Llevar"), "String", "Modo de venta")
        ConfigurationService.Instance.SetConfigValue("Mod_CantidadMesas", CInt(NudDevCantidadMesas.Value).ToString(), "Integer", "Cantidad de mesas")
        ConfigurationService.Instance.SetConfigValue("Mod_LimiteImpresion", CInt(NudDevLimiteImpresion.Value).ToString(), "Integer", "Límite de impresión")

        ConfigurationService.Instance.SetConfigValue("Mod_ClientesCallavia", If(ChkDevClientesCallavia.Checked, "True", "False"), "Boolean", "Tabla Clientes Callavia")
        ConfigurationService.Instance.SetConfigValue("Mod_TipoIdentificacion", If(CmbDevTipoIdentificacion.SelectedItem IsNot Nothing, CmbDevTipoIdentificacion.SelectedItem.ToString(), "Telefono"), "String", "Tipo de identificación")
        ConfigurationService.Instance.SetConfigValue("Mod_Seguridad", If(CmbDevSeguridad.SelectedItem IsNot Nothing, CmbDevSeguridad.SelectedItem.ToString(), "Nombre de PC (actual)"), "String", "Modo de seguridad")

        Dim useSQLite = ChkDevUseSQLite.Checked
        ConfigurationService.Instance.SetConfigValue("V15_UseSQLite", If(useSQLite, "True", "False"), "Boolean", "Usar SQLite V1.5")
        V15DataServiceFactory.UseSQLite = useSQLite
        ' Reset is called after the factory flag changes and before ActualizarStatusBDDev asks
        ' GetService for the status, so the status is read from the reset factory.
        V15DataServiceFactory.Reset()
        ActualizarStatusBDDev()
    End Sub

    ''' <summary>
    ''' Reports the factory's engine and availability, plus whether callavia.db exists in Ruta. The
    ''' early exit makes it do nothing outside Development, where the label was never created. The
    ''' Catch turns any service error into gray status text.
    ''' </summary>
    Private Sub ActualizarStatusBDDev()
        Try
            If LblDevDbStatus Is Nothing Then Exit Sub
            Dim svc = V15DataServiceFactory.GetService()
            Dim dbPath As String = ""
            If Not String.IsNullOrEmpty(Variables_Generales.Ruta) Then
                ' Trailing separators are trimmed so Combine adds exactly one: "C:\Data\" becomes
                ' "C:\Data\callavia.db".
                dbPath = IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")
            End If
            Dim dbExists As String = If(Not String.IsNullOrEmpty(dbPath) AndAlso IO.File.Exists(dbPath), "existe", "no creado aún")
            ' Example output: "Motor: … | Disponible: True | BD: callavia.db — existe". With an
            ' empty Ruta, the BD part reads "(ruta vacía)".
            LblDevDbStatus.Text = $"Motor: {svc.DatabaseType}  |  Disponible: {svc.IsAvailable}  |  BD: {If(String.IsNullOrEmpty(dbPath), "(ruta vacía)", IO.Path.GetFileName(dbPath) & " — " & dbExists)}"
            LblDevDbStatus.ForeColor = If(svc.IsAvailable, Color.FromArgb(39, 174, 96), Color.FromArgb(231, 76, 60))
        Catch ex As Exception
            If LblDevDbStatus IsNot Nothing Then
                LblDevDbStatus.Text = $"Estado BD: {ex.Message}"
                LblDevDbStatus.ForeColor = Color.Gray
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Closes without saving. Globals that CargarDatos already set on load, such as
    ''' Formato_Impresion, keep those values.
    ''' </summary>
    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ' ─── WEBHOOK PROBAR ───────────────────────────────────────────────────────

    Private Async Sub BtnProbarWebhook_Click(sender As Object, e As EventArgs) Handles BtnProbarWebhook.Click
        ' Sends a GET to the typed URL, not the saved one. When a token is typed, it is added as a
        ' Bearer Authorization header. Any HTTP response counts as reaching the server: 2xx shows
        ' green and other codes orange. Each result, including errors, goes to the top of the
        ' notifications list.
        Dim url = TxtWebhookUrl.Text.Trim()
        If String.IsNullOrWhiteSpace(url) Then
            LblWebhookStatus.Text = "Ingresa una URL primero."
            LblWebhookStatus.ForeColor = Color.Orange
            Return
        End If

        Try
            LblWebhookStatus.Text = "Probando..."
            LblWebhookStatus.ForeColor = Color.Gray
            BtnProbarWebhook.Enabled = False

            ' A new HttpClient is created for each click and disposed by Using. Its 10-second
            ' timeout surfaces as an exception, handled by the Catch below.
            Using client As New Net.Http.HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)
                Dim token = TxtWebhookToken.Text.Trim()
                If Not String.IsNullOrWhiteSpace(token) Then
                    client.DefaultRequestHeaders.Add("Authorization", "Bearer " & token)
                End If
                Dim response = Await client.GetAsync(url)
                ' Showing both the number and the enum name gives, for example, "Respuesta: 404
                ' NotFound".
                LblWebhookStatus.Text = $"Respuesta: {CInt(response.StatusCode)} {response.StatusCode}"
                LblWebhookStatus.ForeColor = If(response.IsSuccessStatusCode, Color.Green, Color.Orange)
                LstNotificaciones.Items.Insert(0, $"[{DateTime.Now:HH:mm:ss}] Ping → {CInt(response.StatusCode)} {response.StatusCode}")
            End Using
        Catch ex As Exception
            LblWebhookStatus.Text = "Error: " & ex.Message
            LblWebhookStatus.ForeColor = Color.Red
            LstNotificaciones.Items.Insert(0, $"[{DateTime.Now:HH:mm:ss}] Error → {ex.Message}")
        Finally
            BtnProbarWebhook.Enabled = True
        End Try
    End Sub

    ' ─── API PROBAR ───────────────────────────────────────────────────────────

    Private Async Sub BtnProbarApi_Click(sender As Object, e As EventArgs) Handles BtnProbarApi.Click
        ' The URL follows the environment currently selected in the combo, which may differ from
        ' the saved API_MODE.
        Dim url = If(CmbEntorno.SelectedItem IsNot Nothing AndAlso CmbEntorno.SelectedItem.ToString() = "Development", TxtApiUrlDesarrollo.Text.Trim(), TxtApiUrlProduccion.Text.Trim())
        If String.IsNullOrWhiteSpace(url) Then
            LblApiStatus.Text = "URL vacía."
            LblApiStatus.ForeColor = Color.Orange
            Return
        End If
        Try
            LblApiStatus.Text = "Conectando..."
            LblApiStatus.ForeColor = Color.Gray
            BtnProbarApi.Enabled = False
            ' The stopwatch covers the whole GetAsync call, which by default reads the full
            ' response body, so the time includes downloading the body.
            Dim sw = System.Diagnostics.Stopwatch.StartNew()
            Using client As New Net.Http.HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)
                Dim response = Await client.GetAsync(url)
                sw.Stop()
                ' For example "200 OK — 153ms".
                LblApiStatus.Text = $"{CInt(response.StatusCode)} {response.StatusCode} — {sw.ElapsedMilliseconds}ms"
                LblApiStatus.ForeColor = If(response.IsSuccessStatusCode, Color.Green, Color.Orange)
                AgregarLog($"API {url} → {CInt(response.StatusCode)} ({sw.ElapsedMilliseconds}ms)")
            End Using
        Catch ex As Exception
            LblApiStatus.Text = "Error: " & ex.Message
            LblApiStatus.ForeColor = Color.Red
            AgregarLog($"API Error: {ex.Message}")
        Finally
            BtnProbarApi.Enabled = True
        End Try
    End Sub

    ' ─── MIGRACIÓN ACCESS → SQLite ────────────────────────────────────────────

    Private Async Sub BtnDevMigrar_Click(sender As Object, e As EventArgs) Handles BtnDevMigrar.Click
        ' Checks that SQLite can be initialized, asks for confirmation with source and target,
        ' then awaits the migration. Every early Return is inside the Try, so Finally still
        ' restores the button's text and enabled state.
        Try
            BtnDevMigrar.Enabled = False
            BtnDevMigrar.Text = "Migrando..."
            Dim sqliteSvc As New SQLiteV15DataService()
            If Not sqliteSvc.IsAvailable Then
                Dim msg = "No se pudo inicializar SQLite."
                If Not String.IsNullOrEmpty(sqliteSvc.LastError) Then msg &= vbCrLf & sqliteSvc.LastError
                MessageBox.Show(msg, "Error SQLite", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            ' The source is Datos.accdb in the active Ruta; Registros.accdb and Config.accdb are
            ' not part of this migration.
            Dim accessPath = Variables_Generales.Ruta & "Datos.accdb"
            ' The file path is recovered by removing the "Data Source=" and ";Version=3;" text. It
            ' only comes out clean when the connection string has exactly that shape: "Data
            ' Source=C:\Data\callavia.db;Version=3;" gives "C:\Data\callavia.db".
            Dim sqlitePath = sqliteSvc.ConnectionString.Replace("Data Source=", "").Replace(";Version=3;", "")
            Dim resp = MessageBox.Show($"Origen: {accessPath}" & vbCrLf & $"Destino: {sqlitePath}" & vbCrLf & vbCrLf & "¿Continuar con la migración?", "Migrar Access → SQLite", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' Declining the confirmation returns before any migration service is created.
            If resp <> DialogResult.Yes Then Return
            Dim migrationSvc As New AccessToSQLiteMigrationService()
            Dim success = Await migrationSvc.MigrateDatabase(accessPath, sqlitePath)
            If success Then
                MessageBox.Show("Migración completada." & vbCrLf & sqlitePath, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("La migración falló. Revisa la consola.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            ' The factory is reset and the status refreshed after the migration whether it
            ' succeeded or not.
            V15DataServiceFactory.Reset()
            ActualizarStatusBDDev()
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnDevMigrar.Enabled = True
            BtnDevMigrar.Text = "Migrar Access → SQLite"
        End Try
    End Sub

    ' ─── SYNC SQLITE → POSTGRESQL ────────────────────────────────────────────

    Private Async Sub BtnDevSyncPostgres_Click(sender As Object, e As EventArgs) Handles BtnDevSyncPostgres.Click
        ' Requires the factory's UseSQLite flag, which is set only by CargarDesarrollo and
        ' GuardarDesarrollo, so ticking the box without saving is not enough. The API URL, token
        ' and business id come from saved configuration, not from the text boxes. The token used
        ' is the stored webhook token.
        Try
            If Not V15DataServiceFactory.UseSQLite Then
                MessageBox.Show("Activa 'Usar SQLite para V1.5' y guarda la configuración primero.", "Requisito", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim apiUrl = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", ConfigurationService.Instance.GetConfigValue("API_URL_Production", ""))
            Dim token = ConfigurationService.Instance.GetConfigValue("Webhook_Token", "")
            ' The business id comes from the stored Business_Id. If that is absent, the global is
            ' used, and "default" when the global is empty. The If(businessId, "default") in the
            ' sync call covers a Nothing result.
            Dim businessId = ConfigurationService.Instance.GetConfigValue("Business_Id", If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "default", Variables_Generales.Business_Id))
            If String.IsNullOrEmpty(apiUrl) Then
                MessageBox.Show("Configura la URL de la API en la pestaña Avanzado primero.", "API no configurada", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' The confirmation shows the API address and business that will be used, so the user
            ' can cancel before any data is sent.
            Dim resp = MessageBox.Show("Se enviarán datos SQLite → PostgreSQL via CallaviaAPI." & vbCrLf &
                                       $"API: {apiUrl}" & vbCrLf & $"Negocio: {businessId}" & vbCrLf & vbCrLf & "¿Continuar?",
                                       "Confirmar sincronización", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If resp <> DialogResult.Yes Then Return
            BtnDevSyncPostgres.Enabled = False
            BtnDevSyncPostgres.Text = "Sincronizando..."
            LblDevSyncStatus.Text = "Conectando..."
            LblDevSyncStatus.ForeColor = Color.FromArgb(41, 128, 185)
            Dim syncService As New SQLiteToPostgresSyncService()
            Dim success = Await syncService.SyncToPostgres(apiUrl, token, If(businessId, "default"))
            If success Then
                ' The counts come from the service after the awaited call. The time of day is
                ' appended so repeated syncs can be told apart.
                LblDevSyncStatus.Text = $"OK: {syncService.SyncedTables} tablas, {syncService.TotalRows} filas ({DateTime.Now:HH:mm:ss})"
                LblDevSyncStatus.ForeColor = Color.FromArgb(39, 174, 96)
            Else
                LblDevSyncStatus.Text = $"Error: {syncService.LastError}"
                LblDevSyncStatus.ForeColor = Color.FromArgb(231, 76, 60)
                MessageBox.Show("Error: " & syncService.LastError, "Error Sync", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            LblDevSyncStatus.Text = $"Error: {ex.Message}"
            LblDevSyncStatus.ForeColor = Color.FromArgb(231, 76, 60)
            MessageBox.Show("Error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnDevSyncPostgres.Enabled = True
            BtnDevSyncPostgres.Text = "Sync SQLite → PostgreSQL"
        End Try
    End Sub

End Class
