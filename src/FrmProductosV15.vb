' Windows Forms screen that lists products in a paged grid and edits one product at a time in a
' tabbed detail panel. The Basico tab holds the name, up to three prices, a direct-inventory
' switch, quantity, cost and an image. The Configuracion tab holds section, a category checklist
' and a group. Selecting a grid row fills the controls from that row's cells, the image folder and
' the producto_categorias table. SaveItem writes SQL that differs between SQLite and other
' databases, then stores the image and, on SQLite only, the section, group and categories. Option
' Compare Text makes every string comparison here case-insensitive, so "si", "SI" and "Si" all
' count as "Si".
Option Compare Text

Imports System.IO
Imports System.Globalization
Imports Callavia.Services

''' <summary>
''' Plugs into the base listing form through overrides: title and item name, the detail controls,
''' grid column setup, paging queries, and the load, save and delete logic.
''' </summary>
Public Class FrmProductosV15
    Inherits FrmBaseListadoVisual

    ' =========================
    ' == CONFIGURACIÓN DEL FORM
    ' =========================
    ' Control de preview de imagen del producto.
    Private pbProducto As PictureBox
    ''' <summary>
    ''' Image folder built from Variables_Generales.Ruta, or from the application base directory
    ''' when Ruta is Nothing. For example, a Ruta of "D:\Datos\" gives
    ''' "D:\Datos\Imagenes\Productos". Each product's image is stored here as its ID plus the
    ''' original extension.
    ''' </summary>
    Private ReadOnly _imgFolder As String = Path.Combine((If(Variables_Generales.Ruta, AppDomain.CurrentDomain.BaseDirectory)).TrimEnd("\"c), "Imagenes", "Productos")

    ' Define la interfaz basica del formulario: titulo, nombre del item y pestañas.
    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Productos V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "producto"
    End Function

    ''' <summary>
    ''' Returning True asks the base form for a tabbed detail area, which the CrearTablaEnPestaña
    ''' calls in ConfigurarCamposDetalle use to build the Basico and Configuracion tabs.
    ''' </summary>
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    ' =========================================================================
    ' == CONTROLES ESPECÍFICOS
    ' =========================================================================
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' PESTAÑA: BASICO

        _tblBasico = CrearTablaEnPestaña("Basico") ' En Basico, tercera columna para la imagen
        ' The 196-pixel absolute column is the image column: 180 pixels of picture box plus its
        ' 8-pixel left and right margins.
        _tblBasico.ColumnCount = 3
        _tblBasico.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 196))
        ' Call order sets the row order. AplicarPreciosCondicionales hides rows 2 and 3 by index
        ' for Precio 2 and Precio 3, so these fields must stay in this order.
        Txt_Producto = AgregarCampoTextoEnTabla(_tblBasico, "Producto:")
        Txt_Precio = AgregarCampoTextoEnTabla(_tblBasico, "Precio:")
        Txt_Precio2 = AgregarCampoTextoEnTabla(_tblBasico, "Precio 2:")
        Txt_Precio3 = AgregarCampoTextoEnTabla(_tblBasico, "Precio 3:")
        Cmb_Inventario = AgregarCampoComboEnTabla(_tblBasico, "Inventario:")
        Txt_Cantidad = AgregarCampoTextoEnTabla(_tblBasico, "Cantidad:")
        Txt_Costo = AgregarCampoTextoEnTabla(_tblBasico, "Costo:")
        ' Mostrar imagen del producto agregada
        ColocarImagenColumnaDerechaBasico()
        ' "No" sits at index 0 and becomes the default. The rest of the form tests
        ' Cmb_Inventario.Text against "Si" instead of reading the index.
        Cmb_Inventario.Items.AddRange({"No", "Si"})
        Cmb_Inventario.SelectedIndex = 0
        ' Evento para deshabilitar cantidad y costo si inventario = No
        AddHandler Cmb_Inventario.SelectedIndexChanged, AddressOf OnInventarioChanged
        ' Restricts the price, quantity and cost boxes to numeric input.
        AgregarValidacionNumerica(Txt_Precio, Txt_Precio2, Txt_Precio3, Txt_Cantidad, Txt_Costo)
        ' Enter → siguiente campo / última posición → Guardar
        For Each ctrl As TextBox In New TextBox() {Txt_Producto, Txt_Precio, Txt_Precio2, Txt_Precio3,
                                                   Txt_Cantidad, Txt_Costo}
            ' Every basic text box shares one Enter handler, which moves focus forward or, from
            ' Costo, to the save button.
            AddHandler ctrl.KeyDown, AddressOf Control_KeyDown_EnterToNext
        Next
        ' The inventory combo joins the same Enter chain so the user can move through the form
        ' without the mouse.
        AddHandler Cmb_Inventario.KeyDown, AddressOf Control_KeyDown_EnterToNext
        ' Runs after all price rows exist, because it hides rows by index.
        AplicarPreciosCondicionales()
        ' PESTAÑA: CONFIGURACION (Categorías)
        _tblConfig = CrearTablaEnPestaña("Configuracion")
        ' Config rows are added in order: Seccion is row 0, Categorias row 1, Grupo row 2.
        ' OnInventarioChanged and the next lines hide row 2 by that index.
        _cmbSeccion = AgregarCampoComboEnTabla(_tblConfig, "Seccion:")
        ' DropDown style lets the user type into the box. Only a selected CategoriaItem is ever
        ' saved, in GuardarCanonV12.
        _cmbSeccion.DropDownStyle = ComboBoxStyle.DropDown
        AgregarCheckedListEnTabla(_tblConfig, "Categorias:", _lstCategorias)
        ' The group only applies to direct-inventory products. It is hidden and cleared whenever
        ' Inventario is "No".
        _cmbGrupo = AgregarCampoComboEnTabla(_tblConfig, "Grupo:")
        _cmbGrupo.DropDownStyle = ComboBoxStyle.DropDown
        ' Ocultar grupo por defecto si inventario = No
        OcultarFilaEnTabla(_tblConfig, 2, Cmb_Inventario.Text <> "Si")
        ' Cargar combos canónicos
        CargarCombosCanonLocal()
        ' Errors while creating the folder are ignored. GuardarImagenProducto tries to create the
        ' folder again before copying an image.
        If Not Directory.Exists(_imgFolder) Then
            Try
                Directory.CreateDirectory(_imgFolder)
            Catch
            End Try
        End If
    End Sub

    ' =========================================================================
    ' == NAVEGACIÓN CON ENTER
    ' =========================================================================
    Private Sub Control_KeyDown_EnterToNext(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Only Enter is handled. SuppressKeyPress stops the key from reaching the control, so the
        ' text box does not process it.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Costo is treated as the last field, so Enter there moves focus to the save button
            ' instead of moving on.
            If sender Is Txt_Costo Then
                BtnGuardar.Focus()
            Else
                ' Arguments: forward, tab stops only, nested controls included, wrap at the end.
                ' Hidden price rows are skipped because their controls are not visible.
                Me.SelectNextControl(CType(sender, Control), True, True, True, True)
            End If
        End If
    End Sub

    ' =========================================================================
    ' == GESTIÓN DE GRILLA (GRID)
    ' =========================================================================
    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Ocultar columnas técnicas
        If ListaItems.Columns.Contains("ID") Then ListaItems.Columns("ID").Visible = False
        ' Hidden columns stay in the grid so CargarDatosDesdeFila and DeleteItem can read them.
        ' The Contains checks let this run against either query's column set, since seccion_id and
        ' grupo_id only appear in the SQLite query.
        If ListaItems.Columns.Contains("Precio") Then ListaItems.Columns("Precio").Visible = False
        If ListaItems.Columns.Contains("Precio_2") Then ListaItems.Columns("Precio_2").Visible = False
        If ListaItems.Columns.Contains("Precio_3") Then ListaItems.Columns("Precio_3").Visible = False
        If ListaItems.Columns.Contains("Inventario") Then ListaItems.Columns("Inventario").Visible = False
        If ListaItems.Columns.Contains("Inventario_Directo") Then ListaItems.Columns("Inventario_Directo").Visible = False
        If ListaItems.Columns.Contains("Costo") Then ListaItems.Columns("Costo").Visible = False
        If ListaItems.Columns.Contains("Codigo") Then ListaItems.Columns("Codigo").Visible = False
        If ListaItems.Columns.Contains("seccion_id") Then ListaItems.Columns("seccion_id").Visible = False
        If ListaItems.Columns.Contains("grupo_id") Then ListaItems.Columns("grupo_id").Visible = False

        ' Configurar columna Producto
        If ListaItems.Columns.Contains("Producto") Then
            ' Producto is the only column left visible. It fills the grid width and cannot be
            ' edited in place.
            ListaItems.Columns("Producto").ReadOnly = True
            ListaItems.Columns("Producto").HeaderText = "Producto"
            ListaItems.Columns("Producto").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
    End Sub

    ''' <summary>
    ''' Copies a grid row into the detail controls. It then loads the image by ID, selects section
    ''' and group, and reloads the ticked categories. LoadItemDetails calls it after finding the row
    ''' by ID.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(ByVal row As DataGridViewRow)
        If row Is Nothing Then Return
        ' A null cell gives an empty name and a "0" price.
        Txt_Producto.Text = If(row.Cells("Producto").Value?.ToString(), "")
        ' Cargar Precio
        Txt_Precio.Text = If(row.Cells("Precio").Value?.ToString(), "0")
        If ListaItems.Columns.Contains("Precio_2") Then
            Txt_Precio2.Text = If(row.Cells("Precio_2").Value?.ToString(), "0")
        End If
        If ListaItems.Columns.Contains("Precio_3") Then
            Txt_Precio3.Text = If(row.Cells("Precio_3").Value?.ToString(), "0")
        End If
        ' A DBNull cell is not Nothing, so its ToString gives an empty string, not the "False"
        ' default. That empty value then reads as "No".
        Dim rawInv = If(row.Cells("Inventario_Directo").Value?.ToString(), "False").Trim()
        ' Accepts the textual forms a boolean column can come back as. SQLite's 1 and a -1 true
        ' both map to "Si", while "0", "False" and empty map to "No". Option Compare Text also
        ' lets "true" match.
        Dim esSi As Boolean =
            rawInv = "True" OrElse rawInv = "Verdadero" OrElse rawInv = "1" OrElse rawInv = "-1"
        Cmb_Inventario.Text = If(esSi, "Si", "No")
        If ListaItems.Columns.Contains("Inventario") Then
            Txt_Cantidad.Text = If(row.Cells("Inventario").Value?.ToString(), "0")
        End If
        If ListaItems.Columns.Contains("Costo") Then
            Txt_Costo.Text = If(row.Cells("Costo").Value?.ToString(), "0")
        End If
        ' Setting Cmb_Inventario.Text can raise OnInventarioChanged. These lines set the enabled
        ' state directly from the final value, whatever the event did.
        Dim inventarioActivo = (Cmb_Inventario.Text = "Si")
        Txt_Cantidad.Enabled = inventarioActivo
        Txt_Costo.Enabled = inventarioActivo
        ' Peso formatting is added only in view mode. EnterEditMode strips it again so the boxes
        ' hold plain numbers while editing.
        If _mode = UiMode.View Then
            AplicarFormatoPesos(Txt_Precio, Txt_Precio2, Txt_Precio3, Txt_Costo)
        End If
        ' The image is loaded only when the ID parses. CargarImagenProducto also clears the Tag,
        ' which drops any image picked but not yet saved.
        Dim itemIdObj = row.Cells("ID").Value
        Dim miItemId As Integer = 0
        If itemIdObj IsNot Nothing AndAlso Integer.TryParse(itemIdObj.ToString(), miItemId) Then
            CargarImagenProducto(miItemId)
        End If
        ' Cargar canón (sección y grupo)
        Dim miSeccionId As Integer? = Nothing
        Dim miGrupoId As Integer? = Nothing
        ' seccion_id and grupo_id exist only in the SQLite grid query. A missing column, DBNull,
        ' unparsable text or a value of 0 or less leaves the id Nothing, and the combo is cleared.
        If ListaItems.Columns.Contains("seccion_id") Then
            Dim val = row.Cells("seccion_id").Value
            If val IsNot Nothing AndAlso Not IsDBNull(val) Then
                Dim sid As Integer = 0
                If Integer.TryParse(val.ToString(), sid) AndAlso sid > 0 Then miSeccionId = sid
            End If
        End If
        If ListaItems.Columns.Contains("grupo_id") Then
            Dim val = row.Cells("grupo_id").Value
            If val IsNot Nothing AndAlso Not IsDBNull(val) Then
                Dim gid As Integer = 0
                If Integer.TryParse(val.ToString(), gid) AndAlso gid > 0 Then miGrupoId = gid
            End If
        End If
        ' Selects by CategoriaItem.Id, not by list position. An id missing from the cached list
        ' also clears the combo.
        SelectCanonComboIdNullable(_cmbSeccion, miSeccionId)
        SelectCanonComboIdNullable(_cmbGrupo, miGrupoId)
        ' Categorías múltiples: cargar desde la base
        _categoriasIdsActuales.Clear()
        ' The id list was cleared just above, so a product with no links, or a non-SQLite
        ' database, shows no ticks instead of the previous product's.
        If miItemId > 0 Then
            CargarCategoriasAsignadasDelProducto(miItemId)
        End If
        ' Rebuilds the checklist from the cached categories with the current ids ticked.
        RefrescarCheckedListCategorias()
    End Sub

    ''' <summary>
    ''' Returns an error message, an empty string when everything is valid, or the literal "SKIP"
    ''' after the user declines the loss warning. In every non-empty case focus is moved to the
    ''' field concerned.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(Txt_Producto.Text) Then
            Txt_Producto.Focus()
            Return "Ingrese el nombre del producto"
        End If
        ' Only Precio is required. Precio 2 and Precio 3 fall back to Precio in SaveItem.
        If String.IsNullOrWhiteSpace(Txt_Precio.Text) Then
            Txt_Precio.Focus()
            Return "Ingrese el precio del producto"
        End If
        ' The cost-versus-price check only applies to direct-inventory products, since otherwise
        ' Costo is forced to "0".
        If Cmb_Inventario.Text = "Si" Then
            Dim precio As Decimal = 0
            Dim costo As Decimal = 0
            ' A failed parse leaves the value at 0. Parsing uses the current culture after the
            ' peso formatting is removed.
            Decimal.TryParse(LimpiarFormatoPesos(Txt_Precio.Text), precio)
            Decimal.TryParse(LimpiarFormatoPesos(Txt_Costo.Text), costo)
            ' Example: precio 5000 and costo 6000 trigger the warning, while a precio of 0 never
            ' does. The amounts are shown with N0, so with no decimals.
            If costo > precio AndAlso precio > 0 Then
                Dim result = MessageBox.Show(
                    $"El costo (${costo:N0}) es mayor que el precio (${precio:N0})." & vbCrLf &
                    "Esto genera perdida. ¿Desea continuar?",
                    "Alerta de Costo",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Warning
                )
                ' Answering No returns "SKIP" and puts focus on Costo. Answering Yes goes on to
                ' return an empty string.
                If result = DialogResult.No Then
                    Txt_Costo.Focus()
                    Return "SKIP"
                End If
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resets the detail panel. Moving the combo from "Si" to index 0 raises OnInventarioChanged,
    ''' which writes "0" into Cantidad and Costo and hides the group row. The next lines then set
    ''' both boxes to "".
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        Txt_Producto.Text = ""
        Txt_Precio.Text = ""
        Txt_Precio2.Text = ""
        Txt_Precio3.Text = ""
        If Cmb_Inventario.Items.Count > 0 Then
            Cmb_Inventario.SelectedIndex = 0
        End If
        Txt_Cantidad.Text = ""
        Txt_Costo.Text = ""
        ' Limpia la imagen del producto
        If pbProducto IsNot Nothing Then
            ' Clearing the Tag drops any picked image path, so the next save copies nothing.
            pbProducto.Image = Nothing
            pbProducto.Tag = Nothing
        End If
        ' -1 means no section or group selected. GuardarCanonV12 saves that as NULL.
        If _cmbSeccion IsNot Nothing Then _cmbSeccion.SelectedIndex = -1
        If _cmbGrupo IsNot Nothing Then _cmbGrupo.SelectedIndex = -1
        ' Emptying the id list before the refresh leaves every category unticked.
        _categoriasIdsActuales.Clear()
        RefrescarCheckedListCategorias()
    End Sub

    ''' <summary>
    ''' Text boxes switch ReadOnly, so their text stays selectable and readable. Combos and the
    ''' checklist switch Enabled. The Enabled state of Cantidad and Costo is driven separately by
    ''' the inventory choice.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(ByVal habilitado As Boolean)
        Txt_Producto.ReadOnly = Not habilitado
        Txt_Precio.ReadOnly = Not habilitado
        Txt_Precio2.ReadOnly = Not habilitado
        Txt_Precio3.ReadOnly = Not habilitado
        Cmb_Inventario.Enabled = habilitado
        Txt_Cantidad.ReadOnly = Not habilitado
        Txt_Costo.ReadOnly = Not habilitado
        If _cmbSeccion IsNot Nothing Then _cmbSeccion.Enabled = habilitado
        If _lstCategorias IsNot Nothing Then _lstCategorias.Enabled = habilitado
        If _cmbGrupo IsNot Nothing Then _cmbGrupo.Enabled = habilitado
    End Sub

    ''' <summary>
    ''' Creates the fixed 180×180 image preview and places it in the third column of the Basico
    ''' table, to the right of the fields.
    ''' </summary>
    Private Sub ColocarImagenColumnaDerechaBasico()
        ' Does nothing when the Basico table has not been built yet.
        If _tblBasico Is Nothing Then Exit Sub
        ' ---- 1. Crear PictureBox
        pbProducto = New PictureBox() With {
            .Size = New Size(180, 180),
            .MinimumSize = New Size(180, 180),
            .MaximumSize = New Size(180, 180),
            .BackColor = Color.FromArgb(245, 245, 245),
            .BorderStyle = BorderStyle.FixedSingle,
            .SizeMode = PictureBoxSizeMode.Zoom,
            .Cursor = Cursors.Hand,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right,
            .Margin = New Padding(8, 6, 8, 6)
        }
        ' Eventos de clic
        AddHandler pbProducto.Click, AddressOf OnPictureBoxClick
        ' Both click and double-click open the file picker.
        AddHandler pbProducto.DoubleClick, AddressOf OnPictureBoxClick
        ' ---- 2. Insertar en la 3ª columna, abarcando todas las filas
        Dim totalRows As Integer = Math.Max(1, _tblBasico.RowCount)
        ' Column 2, row 0: the third column, starting at the first field row.
        _tblBasico.Controls.Add(pbProducto, 2, 0)
        ' Spans the rows that exist now, with a minimum of 1. Rows added to the table later are
        ' not covered.
        _tblBasico.SetRowSpan(pbProducto, totalRows)
    End Sub

    ''' <summary>
    ''' Lets the user pick a new image in edit or create mode. The file is only shown here; it is
    ''' copied into the image folder later, by GuardarImagenProducto, during SaveItem.
    ''' </summary>
    Private Sub OnPictureBoxClick(sender As Object, e As EventArgs)
        If pbProducto Is Nothing Then Return
        ' In view mode clicks are ignored, so the image cannot change without entering an edit
        ' mode.
        If _mode = UiMode.View Then Exit Sub
        Using dlg As New OpenFileDialog()
            dlg.Title = "Seleccionar imagen del producto"
            dlg.Filter = "Imagenes|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos|*.*"
            If dlg.ShowDialog() = DialogResult.OK Then
                Try
                    ' Image.FromFile keeps the source file open until the image is disposed.
                    Dim img As Image = Image.FromFile(dlg.FileName)
                    Dim imgAnterior As Image = pbProducto.Image
                    pbProducto.Image = img
                    ' The previous image is disposed only after the new one is shown, so the box
                    ' never shows a disposed image.
                    If imgAnterior IsNot Nothing Then imgAnterior.Dispose()
                    ' The Tag holds the chosen path. It marks a pending image for
                    ' GuardarImagenProducto, and it is cleared when the image is saved, reloaded
                    ' or the detail panel is reset.
                    pbProducto.Tag = dlg.FileName
                Catch ex As Exception
                    MessageBox.Show("No se pudo cargar la imagen: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Copies the pending image into the folder as the product ID plus its original extension. It
    ''' then removes that ID's files with other image extensions and reloads the preview. Any error
    ''' is swallowed.
    ''' </summary>
    Private Sub GuardarImagenProducto(productId As Integer)
        ' Verifica que PictureBox no esté vacío y tenga ruta
        If pbProducto Is Nothing OrElse pbProducto.Tag Is Nothing Then Return
        Dim sourcePath = pbProducto.Tag.ToString()
        If String.IsNullOrEmpty(sourcePath) OrElse Not File.Exists(sourcePath) Then Return
        Try
            ' Crear carpeta si no existe
            If Not Directory.Exists(_imgFolder) Then Directory.CreateDirectory(_imgFolder)
            ' Example: product 42 and source "foto.PNG" give "42.PNG" in the image folder.
            Dim ext As String = Path.GetExtension(sourcePath)
            Dim nuevoPath As String = Path.Combine(_imgFolder, $"{productId}{ext}")
            ' Liberar imagen si está en uso
            If pbProducto.Image IsNot Nothing Then
                pbProducto.Image.Dispose()
                pbProducto.Image = Nothing
            End If
            ' Overwrites any existing file with the same name.
            File.Copy(sourcePath, nuevoPath, True)
            ' Leaves one image per product. With "42.PNG" just written, the ignore-case comparison
            ' keeps it as "42.png" but deletes "42.jpg", "42.jpeg", "42.bmp" and "42.gif" if they
            ' exist.
            For Each otraExt As String In {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
                Dim otroPath As String = Path.Combine(_imgFolder, $"{productId}{otraExt}")
                If Not String.Equals(otroPath, nuevoPath, StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(otroPath) Then
                    File.Delete(otroPath)
                End If
            Next
            ' The Tag is cleared before reloading. CargarImagenProducto also clears it, so a
            ' second save does not copy again.
            pbProducto.Tag = Nothing ' limpiar tag para no repetir
            CargarImagenProducto(productId)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the stored image for a product by trying each extension in a fixed order. The first
    ''' file found wins, so with both 42.jpg and 42.png present, 42.jpg is shown.
    ''' </summary>
    Private Sub CargarImagenProducto(productId As Integer)
        If pbProducto Is Nothing Then Return
        ' The preview and the pending path are reset first, so a product with no image file shows
        ' an empty box.
        pbProducto.Image = Nothing
        pbProducto.Tag = Nothing
        Try
            Dim exts() As String = {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
            For Each ext As String In exts
                Dim ruta As String = Path.Combine(_imgFolder, $"{productId}{ext}")
                If File.Exists(ruta) Then
                    ' The image is copied into a new Bitmap before the stream closes. The file is
                    ' not held open afterwards, and GuardarImagenProducto can overwrite or delete
                    ' it.
                    Using fs As New FileStream(ruta, FileMode.Open, FileAccess.Read)
                        Using tmp As Image = Image.FromStream(fs)
                            pbProducto.Image = New Bitmap(tmp)
                        End Using
                    End Using
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ' =========================================================================
    ' == MODOS
    ' =========================================================================
    Protected Overrides Sub EnterEditMode()
        ' Removes peso formatting from all four money fields so they can be edited as plain
        ' numbers.
        MyBase.EnterEditMode()
        QuitarFormatoPesos(Txt_Precio, Txt_Precio2, Txt_Precio3, Txt_Costo)
    End Sub

    Protected Overrides Sub EnterCreateMode()
        MyBase.EnterCreateMode()
        ' Precio 2 and 3 stay blank, so SaveItem gives them the value of Precio.
        QuitarFormatoPesos(Txt_Precio, Txt_Costo)
        ' Focus goes to the name, the first required field.
        Txt_Producto.Focus()
    End Sub

    ''' <summary>
    ''' Startup order: the base layout is built before the first page is loaded, then the form
    ''' switches to view mode and is shown.
    ''' </summary>
    Private Sub FrmProductosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        MostrarFormularioBase()
    End Sub

    ''' <summary>
    ''' Returns how many price fields to show, always between 1 and 3.
    ''' </summary>
    Private Function ObtenerCantidadPrecios() As Integer
        Try
            ' Primero verificar si el módulo está habilitado
            Dim modPreciosActivo = ConfigurationService.Instance.GetConfigValue("Mod_PreciosMultiples", "False")
            ' A module value other than "True" skips this block and falls through to the table
            ' lookup below, just as an error would.
            If String.Equals(modPreciosActivo, "True", StringComparison.OrdinalIgnoreCase) Then
                Dim cantidadStr = ConfigurationService.Instance.GetConfigValue("Mod_CantidadPrecios", "1")
                Dim cantidad As Integer = 1
                Integer.TryParse(cantidadStr, cantidad)
                ' Clamped to 1–3. For example, "5" gives 3 and "0" gives 1. An unparsable value
                ' sets cantidad to 0 through TryParse, which is clamped to 1.
                Return Math.Max(1, Math.Min(3, cantidad))
            End If
        Catch
        End Try
        ' Fallback al método antiguo
        Try
            ' Reads Cantidad_Precios from the first configuration row. Only "2" and "3" are
            ' recognised; anything else ends at the default of 1.
            If Variables_Generales.Tabla_Configuracion IsNot Nothing AndAlso Variables_Generales.Tabla_Configuracion.Rows.Count > 0 Then
                If Variables_Generales.Tabla_Configuracion.Columns.Contains("Cantidad_Precios") Then
                    Dim cant = Variables_Generales.Tabla_Configuracion.Rows(0)("Cantidad_Precios").ToString()
                    If cant = "2" Then
                        Return 2
                    ElseIf cant = "3" Then
                        Return 3
                    End If
                End If
            End If
        Catch
        End Try
        Return 1 ' default
    End Function

    ''' <summary>
    ''' Example: with 2 prices, row 2 (Precio 2) is shown and row 3 (Precio 3) is hidden. With 1
    ''' price, both are hidden.
    ''' </summary>
    Private Sub AplicarPreciosCondicionales()
        Dim cantidadPrecios = ObtenerCantidadPrecios()
        OcultarFilaEnTabla(_tblBasico, 2, cantidadPrecios < 2)
        OcultarFilaEnTabla(_tblBasico, 3, cantidadPrecios < 3)
    End Sub

    ' Habilita/deshabilita Cantidad y Costo si Inventario = No y controla el grupo en las categorías
    Private Sub OnInventarioChanged(sender As Object, e As EventArgs)
        ' Quantity and cost only apply when the product itself is stocked ("Si").
        Dim activo As Boolean = (Cmb_Inventario.Text = "Si")
        Txt_Cantidad.Enabled = activo
        Txt_Costo.Enabled = activo
        If Not activo Then
            ' Turning inventory off resets quantity and cost to "0", matching the Costo = '0' that
            ' SaveItem writes for such products.
            Txt_Cantidad.Text = "0"
            Txt_Costo.Text = "0"
        End If
        ' The handler can run before the config tab exists, so it stops here until the tab is
        ' built.
        If _tblConfig Is Nothing OrElse _cmbGrupo Is Nothing Then Return
        ' Row 2 of the config table is the group row. Its visibility follows the inventory choice.
        OcultarFilaEnTabla(_tblConfig, 2, Not activo)
        If Not activo Then
            ' Clearing the group means GuardarCanonV12 saves NULL for grupo_id.
            _cmbGrupo.SelectedIndex = -1
        End If
    End Sub

    ' =========================================================================
    ' == OPERACIONES CRUD
    ' =========================================================================
    Protected Overrides Function GetTotalItems() As Integer
        ' Counts the products that match the current search filter. LoadPage uses the count for
        ' paging, and 0 is returned on any error.
        Try
            Dim sql As String = "SELECT COUNT(*) FROM Productos"
            If Not String.IsNullOrWhiteSpace(_searchFilter) Then
                ' Quotes are doubled for the SQL literal, for example d'oro becomes d''oro. The
                ' LIKE pattern and the WHERE clause match the one in LoadPage.
                sql &= " WHERE Producto LIKE '%" & _searchFilter.Replace("'", "''") & "%'"
            End If
            Dim result = DataService.ExecuteScalar(sql)
            If result IsNot Nothing Then Return CInt(result)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Refreshes the total count, clamps the requested page, and fills the grid with that page of
    ''' products ordered by name.
    ''' </summary>
    Protected Overrides Sub LoadPage(ByVal page As Integer)
        Try
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            ' The lower bound is applied first and the upper bound last, so the upper bound wins
            ' when the two disagree.
            If page < 1 Then page = 1
            If page > _totalPages Then page = _totalPages
            _pageIndex = page
            Dim whereClause As String = ""
            If Not String.IsNullOrWhiteSpace(_searchFilter) Then
                whereClause = " WHERE Producto LIKE '%" & _searchFilter.Replace("'", "''") & "%'"
            End If
            Dim columns As String = "ID, Producto, Precio, Precio_2, Precio_3, Inventario_Directo, Inventario, Costo, Codigo"
            ' seccion_id and grupo_id are only selected on SQLite. That is why the grid code
            ' checks Contains before reading them. SQLite names a plain column as declared (id,
            ' precio_2...), so the aliases give the grid the names its code looks up.
            If TryEsSQLite() Then columns = "id AS ID, Producto, precio AS Precio, precio_2 AS Precio_2, precio_3 AS Precio_3, inventario_directo AS Inventario_Directo, inventario AS Inventario, costo AS Costo, codigo AS Codigo, seccion_id, grupo_id"
            Dim pageSql As String = BuildPagedQuery(columns, "Productos", whereClause, "Producto", _pageIndex, _pageSize)
            ' Column setup runs inside the same refill, so technical columns are hidden as soon as
            ' the grid is refilled.
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, pageSql)
                                        ConfigurarColumnasGrid()
                                    End Sub)
            ActualizarPaginacion()
        Catch ex As Exception
            ' On failure the grid is refilled with every product, unfiltered and unpaged, and the
            ' paging display is not updated.
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, $"page={page}")
            Dim columns As String = "ID, Producto, Precio, Precio_2, Precio_3, Inventario_Directo, Inventario, Costo, Codigo"
            If TryEsSQLite() Then columns = "id AS ID, Producto, precio AS Precio, precio_2 AS Precio_2, precio_3 AS Precio_3, inventario_directo AS Inventario_Directo, inventario AS Inventario, costo AS Costo, codigo AS Codigo, seccion_id, grupo_id"
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, $"SELECT {columns} FROM Productos ORDER BY Producto")
                                        ConfigurarColumnasGrid()
                                    End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the database type name without regard to case. It returns False if reading
    ''' DataService.DatabaseType throws.
    ''' </summary>
    Private Function TryEsSQLite() As Boolean
        Try
            Return String.Equals(DataService.DatabaseType, "SQLite", StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Searches only the rows loaded in the grid. An ID not on the current page leaves the detail
    ''' panel unchanged.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(ByVal itemId As Integer)
        Try
            For Each row As DataGridViewRow In ListaItems.Rows
                If row.Cells("ID") IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing Then
                    Dim id As Integer
                    If Integer.TryParse(row.Cells("ID").Value.ToString(), id) AndAlso id = itemId Then
                        CargarDatosDesdeFila(row)
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadItemDetails", ex, $"itemId={itemId}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cleaned price text as it is once it parses as an invariant-culture number, not a
    ''' reformatted decimal. Otherwise it returns the fallback, or "0" when the fallback is blank.
    ''' Example: a blank Precio 2 with fallback "1500" gives "1500".
    ''' </summary>
    Private Shared Function PrecioSeguro(ByVal textoPrecio As String, ByVal fallback As String) As String
        Dim limVal As String = If(String.IsNullOrWhiteSpace(textoPrecio), "", LimpiarFormatoPesos(textoPrecio))
        Dim d As Decimal
        If Decimal.TryParse(limVal, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then
            Return limVal
        End If
        Return If(String.IsNullOrWhiteSpace(fallback), "0", fallback)
    End Function

    ''' <summary>
    ''' Inserts or updates the product according to _mode. It then saves the image and, on SQLite,
    ''' the section, group and categories. The return value is the product ID, or -1 when the save
    ''' fails.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Try
            ' The name is proper-cased, for example "pan de QUESO" becomes "Pan De Queso", and
            ' written back to the box so the user sees what was saved.
            Dim nombreProducto As String = StrConv(Txt_Producto.Text, VbStrConv.ProperCase).Trim()
            Txt_Producto.Text = nombreProducto
            Dim precio As String = PrecioSeguro(Txt_Precio.Text, "0")
            ' Blank or unparsable Precio 2 and Precio 3 take the value of Precio.
            Dim precio2 As String = PrecioSeguro(Txt_Precio2.Text, precio)
            Dim precio3 As String = PrecioSeguro(Txt_Precio3.Text, precio)
            Dim invDirecto As Boolean = (Cmb_Inventario.Text = "Si")
            ' Quantity is only trimmed and quote-doubled, not parsed as a number.
            Dim inventario As String = If(String.IsNullOrWhiteSpace(Txt_Cantidad.Text), "0", Txt_Cantidad.Text.Trim().Replace("'", "''"))
            Dim costo As String = If(String.IsNullOrWhiteSpace(Txt_Costo.Text), "0", LimpiarFormatoPesos(Txt_Costo.Text).Replace("'", "''"))
            Dim editingItemId As Integer = -1
            ' SQLite gets "1"/"0". Other databases get Boolean.ToString(), "True" or "False".
            ' Under Option Compare Text this comparison ignores case, like TryEsSQLite.
            Dim invDirValue As String = If(DataService.DatabaseType = "SQLite",
                                          If(invDirecto, "1", "0"),
                                          invDirecto.ToString())
            If _mode = UiMode.Create Then
                Dim insert As String = "INSERT INTO Productos (Producto, Precio, Precio_2, Precio_3, Inventario_Directo"
                ' Inventario and Costo are only written for direct-inventory products. Otherwise
                ' those columns get whatever the table assigns.
                If invDirecto Then
                    insert &= ", Inventario, Costo"
                End If
                insert &= ") VALUES ('" & nombreProducto.Replace("'", "''") & "','" & precio & "','" & precio2 & "','" & precio3 & "'," & invDirValue
                If invDirecto Then
                    insert &= ",'" & inventario & "','" & costo & "'"
                End If
                insert &= ")"
                DataService.ExecuteNonQuery(insert)
                ' Obtener ID del nuevo producto
                Try
                    ' The highest ID is taken as the ID of the row just inserted. It is later used
                    ' as the image file name and for the canon save.
                    Dim newId = DataService.ExecuteScalar("SELECT MAX(ID) FROM Productos")
                    If newId IsNot Nothing AndAlso Not IsDBNull(newId) Then
                        editingItemId = CInt(newId)
                    End If
                Catch
                End Try
                ' A direct-inventory product also becomes an insumo with the same name, with
                ' today's date and the same quantity and cost. It is then linked to itself with
                ' quantity 1.
                If invDirecto Then
                    Dim fechaHoy As String = Format(DateTime.Now, "dd/MM/yyyy")
                    Dim insertInsumo As String = "INSERT INTO Insumos (Insumo, Fecha_Ingreso, Inventario_Directo, Inventario, Costo) VALUES ('" &
                        nombreProducto.Replace("'", "''") & "','" & fechaHoy & "'," & invDirValue & ",'" & inventario & "','" & costo & "')"
                    DataService.ExecuteNonQuery(insertInsumo)
                    Dim insertAsignado As String = "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('" &
                        nombreProducto.Replace("'", "''") & "','" & nombreProducto.Replace("'", "''") & "', 1 ,'" & costo & "','" & costo & "')"
                    ' On SQLite the assignment is a recetas row between the two new IDs.
                    If TryEsSQLite() Then insertAsignado = "INSERT INTO recetas (producto_id, insumo_id, cantidad) SELECT (SELECT MAX(id) FROM productos), (SELECT MAX(id) FROM insumos), 1"
                    DataService.ExecuteNonQuery(insertAsignado)
                End If
            ElseIf _mode = UiMode.Edit Then
                ' Editing needs a current grid row; its ID identifies the product being updated.
                If Not ValidateCurrentRow(ListaItems) Then Return -1
                Dim row = ListaItems.CurrentRow
                If row.Cells("ID") Is Nothing OrElse row.Cells("ID").Value Is Nothing Then Return -1
                editingItemId = CInt(row.Cells("ID").Value)
                ' The old name is read from the grid before the update, so it can still be matched
                ' in the tables that refer to products by name.
                Dim nombreOriginal As String = If(row.Cells("Producto").Value?.ToString(), String.Empty)
                Dim update As String = "UPDATE Productos SET Producto = '" & nombreProducto.Replace("'", "''") & "', Precio = '" & precio & "', Precio_2 = '" & precio2 & "', Precio_3 = '" & precio3 & "', Inventario_Directo = " & invDirValue
                If invDirecto Then
                    update &= ", Inventario = '" & inventario & "', Costo = '" & costo & "'"
                Else
                    ' A product without direct inventory has its Costo reset to 0, while
                    ' Inventario is left untouched.
                    update &= ", Costo = '0'"
                End If
                update &= " WHERE ID = " & editingItemId
                DataService.ExecuteNonQuery(update)
                ' With Option Compare Text, a change that only alters letter case, such as "pan"
                ' to "Pan", is not seen as a rename and is not carried over.
                If nombreProducto <> nombreOriginal AndAlso Not String.IsNullOrEmpty(nombreOriginal) AndAlso Not TryEsSQLite() Then
                    ' Insumos_Asignados and Mesa refer to products by name, not ID. A rename is
                    ' carried over by matching the old name (SQLite recetas refer to the ID).
                    DataService.ExecuteNonQuery("UPDATE Insumos_Asignados SET Producto = '" &
                        nombreProducto.Replace("'", "''") & "' WHERE Producto = '" & nombreOriginal.Replace("'", "''") & "'")
                    DataService.ExecuteNonQuery("UPDATE Mesa SET Producto = '" &
                        nombreProducto.Replace("'", "''") & "' WHERE Producto = '" & nombreOriginal.Replace("'", "''") & "'")
                    ' Insumos rows for the product exist only for direct-inventory products, so
                    ' only then are they renamed along with it.
                    If invDirecto Then
                        DataService.ExecuteNonQuery("UPDATE Insumos SET Insumo = '" &
                            nombreProducto.Replace("'", "''") & "' WHERE Insumo = '" & nombreOriginal.Replace("'", "''") & "'")
                        DataService.ExecuteNonQuery("UPDATE Insumos_Asignados SET Insumo = '" &
                            nombreProducto.Replace("'", "''") & "' WHERE Insumo = '" & nombreOriginal.Replace("'", "''") & "'")
                    End If
                End If
            End If
            ' Guardar imagen si corresponde
            If editingItemId > 0 Then GuardarImagenProducto(editingItemId)
            ' Guardar canón (antes s_v12) en Productos y en producto_categorias cuando sea SQLite
            If editingItemId > 0 AndAlso TryEsSQLite() Then
                ' Runs only with a known ID on SQLite, where the seccion_id, grupo_id and
                ' producto_categorias data is read and written.
                GuardarCanonV12(editingItemId)
            End If

            ' In create mode this is -1 when the new ID could not be read, which also skips the
            ' image and canon saves.
            Return editingItemId
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Removes a product and the rows tied to it. Name and inventory flag are read from the grid
    ''' before the DELETE, because the name-based deletions below need them.
    ''' </summary>
    Protected Overrides Sub DeleteItem(ByVal itemId As Integer)
        Dim nombreProducto As String = String.Empty
        Dim invDirectoStr As String = "False"
        For Each row As DataGridViewRow In ListaItems.Rows
            Dim id As Integer
            If row.Cells("ID") IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing AndAlso
               Integer.TryParse(row.Cells("ID").Value.ToString(), id) AndAlso id = itemId Then
                nombreProducto = If(row.Cells("Producto").Value?.ToString(), "")
                invDirectoStr = If(row.Cells("Inventario_Directo").Value?.ToString(), "False")
                Exit For
            End If
        Next
        ' The product row is deleted even when it was not found among the grid rows, in which case
        ' the name stays empty and the name-based deletions are skipped.
        DataService.ExecuteNonQuery("DELETE FROM Productos WHERE ID = " & itemId)
        If Not String.IsNullOrEmpty(nombreProducto) Then
            If Not TryEsSQLite() Then
                ' Eliminar insumo asignado (componente) del producto
                DataService.ExecuteNonQuery("DELETE FROM Insumos_Asignados WHERE Producto = '" & nombreProducto.Replace("'", "''") & "'")
                ' Eliminar la linea del producto en la mesa, porque no debe mostrarse sin info del producto
                DataService.ExecuteNonQuery("DELETE FROM Mesa WHERE Producto = '" & nombreProducto.Replace("'", "''") & "'")
            End If
            ' Same truthy forms as CargarDatosDesdeFila. A DBNull flag reads as an empty string
            ' and removes no insumo.
            If invDirectoStr = "True" OrElse invDirectoStr = "Verdadero" OrElse invDirectoStr = "1" OrElse invDirectoStr = "-1" Then
                DataService.ExecuteNonQuery("DELETE FROM Insumos WHERE Insumo = '" & nombreProducto.Replace("'", "''") & "'")
            End If
        End If

        ' SQLite cleanup: category links by ID, then every recetas row whose product or insumo no
        ' longer exists, not only this product's. Errors are ignored.
        If TryEsSQLite() Then
            Try
                DataService.ExecuteNonQuery($"DELETE FROM producto_categorias WHERE producto_id = {itemId}")
                ' Recetas left without their product (or its direct insumo).
                DataService.ExecuteNonQuery("DELETE FROM recetas WHERE producto_id NOT IN (SELECT id FROM productos) OR insumo_id NOT IN (SELECT id FROM insumos)")
            Catch
            End Try
        End If
    End Sub


    ' Agrega un bloque checklist de Categorías multiple en una tabla
    Private Sub AgregarCheckedListEnTabla(ByVal tbl As TableLayoutPanel, ByVal labelText As String, ByRef chk As CheckedListBox)
        ' Etiqueta con formato visual consistente
        Dim lbl As New Label() With {
            .Text = labelText,
            .Dock = DockStyle.Fill,
            .Tag = "Titulo Control",        ' Formato uniforme
            .TextAlign = ContentAlignment.TopLeft,
            .Margin = New Padding(4, 8, 4, 0), ' Espacio superior para "pegar" visualmente al chk
            .Font = New Font("Segoe UI", 12, FontStyle.Regular)
        }
        ' The new CheckedListBox is returned through the ByRef parameter, which is how
        ' _lstCategorias gets its instance.
        chk = New CheckedListBox() With {
            .Dock = DockStyle.Fill,         ' Llena el cell vertical y horizontalmente
            .CheckOnClick = True,
            .Margin = New Padding(4, 6, 4, 6),
            .Font = New Font("Segoe UI", 11),
            .IntegralHeight = False,
            .BorderStyle = BorderStyle.FixedSingle
        }
        ' Appends one row at the end of the table: the label in column 0 and the list in column 1,
        ' with a fixed height of 180.
        Dim rowIndex As Integer = tbl.RowCount
        tbl.RowCount += 1
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 180)) ' Alto visible de la lista
        tbl.Controls.Add(lbl, 0, rowIndex)
        tbl.Controls.Add(chk, 1, rowIndex)
    End Sub

    ''' <summary>
    ''' Hides a row by setting its height to 0 and hiding its controls. Showing it again restores a
    ''' height of 180 when the first control found in that row is a CheckedListBox, and 50
    ''' otherwise, whatever its height was before.
    ''' </summary>
    Private Sub OcultarFilaEnTabla(ByVal tbl As TableLayoutPanel, ByVal rowIndex As Integer, ByVal ocultar As Boolean)
        ' Out-of-range indexes and a missing table are ignored, so calls made before the rows
        ' exist do nothing.
        If tbl Is Nothing OrElse rowIndex < 0 OrElse rowIndex >= tbl.RowStyles.Count Then Return
        Dim altoNormal As Single = 50
        ' Detectar si la fila contiene un CheckedListBox y ajustar altura
        Dim ctrlInFila As Control = Nothing
        For Each c As Control In tbl.Controls
            If tbl.GetRow(c) = rowIndex Then
                ctrlInFila = c
                Exit For
            End If
        Next
        If TypeOf ctrlInFila Is CheckedListBox Then
            altoNormal = 180
        End If
        tbl.RowStyles(rowIndex).Height = If(ocultar, 0, altoNormal)
        For Each ctrl As Control In tbl.Controls
            If tbl.GetRow(ctrl) = rowIndex Then
                ctrl.Visible = Not ocultar
            End If
        Next
    End Sub

    ' ======================================================================
    ' region Canon v12: Combos canonicos (unificado: antes s_v12)
    ' ======================================================================

    ' Carga las secciones, categorías y grupos y los aplica a la UI
    Private Sub CargarCombosCanonLocal()
        ' Loads section, category and group lists by role and binds them to the UI. On any error
        ' the combos and checklist keep their previous contents.
        Try
            Dim secs = CategoriasLocalRepository.ListarPorRol(CategoriaRol.Seccion)
            Dim cats = CategoriasLocalRepository.ListarPorRol(CategoriaRol.Categoria)
            Dim grps = CategoriasLocalRepository.ListarPorRol(CategoriaRol.Grupo)
            AplicarCombosCanonEnUI(secs, cats, grps)
        Catch ex As Exception
        End Try
    End Sub

    ' Guarda las listas en cache y enlaza los combos sin selección
    Private Sub AplicarCombosCanonEnUI(secs As List(Of CategoriaItem), cats As List(Of CategoriaItem), grps As List(Of CategoriaItem))
        ' The caches hold the full lists. RefrescarCheckedListCategorias rebuilds the checklist
        ' from _categoriasCache.
        _seccionesCache = secs
        _categoriasCache = cats
        _gruposCache = grps
        If _cmbSeccion IsNot Nothing Then
            ' DataSource is cleared before the member names change and then set again. Binding to
            ' ToList gives each combo its own copy of the list.
            _cmbSeccion.DataSource = Nothing
            _cmbSeccion.DisplayMember = "Nombre"
            _cmbSeccion.ValueMember = "Id"
            _cmbSeccion.DataSource = secs.ToList()
            ' No section or group is preselected after binding.
            _cmbSeccion.SelectedIndex = -1
        End If
        If _cmbGrupo IsNot Nothing Then
            _cmbGrupo.DataSource = Nothing
            _cmbGrupo.DisplayMember = "Nombre"
            _cmbGrupo.ValueMember = "Id"
            _cmbGrupo.DataSource = grps.ToList()
            _cmbGrupo.SelectedIndex = -1
        End If
        ' Refrescar checklista según _categoriasCache y los ids seleccionados
        RefrescarCheckedListCategorias()
    End Sub

    ''' <summary>
    ''' Lists filled by AplicarCombosCanonEnUI. They stay empty if loading fails.
    ''' </summary>
    Private _seccionesCache As New List(Of CategoriaItem)
    Private _categoriasCache As New List(Of CategoriaItem)
    Private _gruposCache As New List(Of CategoriaItem)
    ''' <summary>
    ''' Category ids ticked for the current product, loaded from the database. Ticks the user
    ''' changes in the checklist are not written back here; GuardarCanonV12 reads the checklist
    ''' directly.
    ''' </summary>
    Private _categoriasIdsActuales As New List(Of Integer)

    ' Vuelve a cargar el checklist con los items cacheados y marca los ids actuales
    Private Sub RefrescarCheckedListCategorias()
        ' Clearing and re-adding items resets every tick to what _categoriasIdsActuales says.
        If _lstCategorias Is Nothing Then Return
        _lstCategorias.Items.Clear()
        For Each item As CategoriaItem In _categoriasCache
            Dim marcado As Boolean = _categoriasIdsActuales.Contains(item.Id)
            _lstCategorias.Items.Add(item, marcado)
        Next
    End Sub

    ' Busca el id dado en el combobox y hace Select si lo hallo
    Private Sub SelectCanonComboIdNullable(cmb As ComboBox, id As Integer?)
        ' Nothing, an id not found in the items (for example 7 when only 3 and 5 are listed), or
        ' items that are not CategoriaItem all leave the combo with no selection.
        If cmb Is Nothing Then Return
        If Not id.HasValue Then
            cmb.SelectedIndex = -1
            Return
        End If
        For i As Integer = 0 To cmb.Items.Count - 1
            Dim it = TryCast(cmb.Items(i), CategoriaItem)
            If it IsNot Nothing AndAlso it.Id = id.Value Then
                cmb.SelectedIndex = i
                Exit Sub
            End If
        Next
        cmb.SelectedIndex = -1
    End Sub

    ' Carga las categorias asignadas desde producto_categorias (SQLite)
    Private Sub CargarCategoriasAsignadasDelProducto(productoId As Integer)
        ' Only SQLite has producto_categorias. GROUP_CONCAT returns one comma-separated string,
        ' for example "3,8,12", which becomes the ids 3, 8 and 12; it returns NULL when the
        ' product has no links. Ids are added to the list, not put in place of it, so the caller
        ' clears it first.
        If TryEsSQLite() Then
            Try
                Dim sql As String = $"SELECT GROUP_CONCAT(categoria_id) FROM producto_categorias WHERE producto_id = {productoId}"
                Dim resultados = DataService.ExecuteScalar(sql)
                If resultados Is Nothing OrElse IsDBNull(resultados) Then Return
                Dim idsStr As String = resultados.ToString().Trim()
                If String.IsNullOrEmpty(idsStr) Then Return
                For Each tok In idsStr.Split(","c)
                    Dim idCat As Integer = 0
                    If Integer.TryParse(tok.Trim(), idCat) AndAlso idCat > 0 Then
                        _categoriasIdsActuales.Add(idCat)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    ' Guarda el canon v12 en la tabla de productos y en producto_categorias
    Private Sub GuardarCanonV12(productoId As Integer)
        ' Writes section and group into Productos, then replaces the product's category links with
        ' the ones ticked now. Any error is swallowed.
        Try
            ' 1. Canon: sección y grupo (si inventario está activo)
            Dim sSeccion As String = "NULL"
            Dim sGrupo As String = "NULL"
            Dim itemSec = TryCast(_cmbSeccion?.SelectedItem, CategoriaItem)
            If itemSec IsNot Nothing Then
                Dim secId As Integer = itemSec.Id
                sSeccion = secId.ToString()
            End If
            ' The group is saved only for direct-inventory products; otherwise grupo_id becomes
            ' NULL.
            If Cmb_Inventario.Text = "Si" Then
                Dim itemGrp = TryCast(_cmbGrupo?.SelectedItem, CategoriaItem)
                If itemGrp IsNot Nothing Then
                    Dim grpIdInt As Integer = itemGrp.Id
                    sGrupo = grpIdInt.ToString()
                End If
            End If
            ' UPDATE canon en Productos
            DataService.ExecuteNonQuery(
                $"UPDATE Productos SET seccion_id = {sSeccion}, grupo_id = {sGrupo} WHERE ID = {productoId}"
            )
            ' 2. Categorías: multiselección (borrar y reinsertar links)
            DataService.ExecuteNonQuery($"DELETE FROM producto_categorias WHERE producto_id = {productoId}")
            ' Links are deleted and reinserted. Example: ticked categories 3 and 8 produce exactly
            ' two rows, (id, 3) and (id, 8), whatever was linked before.
            If _lstCategorias IsNot Nothing Then
                For i As Integer = 0 To _lstCategorias.Items.Count - 1
                    If _lstCategorias.GetItemChecked(i) Then
                        Dim it = TryCast(_lstCategorias.Items(i), CategoriaItem)
                        If it IsNot Nothing Then
                            ' Siempre insertar idCat como Integer
                            Dim catIdInt As Integer = it.Id
                            DataService.ExecuteNonQuery(
                                $"INSERT INTO producto_categorias (producto_id, categoria_id) VALUES ({productoId}, {catIdInt})"
                            )
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub

End Class
