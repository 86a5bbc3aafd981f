' Windows Forms screen for browsing, viewing, creating, editing and deleting rental articles in
' the Articulos_Alquiler table. It works by overriding hooks of FrmBaseListadoVisual, which drives
' the view, edit and create modes. This class supplies the detail fields, grid column setup, paged
' and filtered SQL, validation, and the save and delete statements. Selecting a row copies its
' cells into the detail controls and loads an image from a folder keyed by the article ID. A newly
' picked image is only remembered as a path in the PictureBox Tag until SaveItem has an ID to copy
' it under. Option Compare Text makes every string = and <> in this file case-insensitive, which
' affects the Activo checks and the image extension comparison.
Option Compare Text

Imports System.IO

''' <summary>
''' Formulario de Artículos de Alquiler V1.5
''' </summary>
Public Class FrmArticulosAlquilerV15
    Inherits FrmBaseListadoVisual

    ''' <summary>
    ''' Image folder, fixed once at construction: the base path is Variables_Generales.Ruta, or the
    ''' application directory when Ruta is Nothing, with trailing backslashes trimmed. For example
    ''' "C:\App\" becomes "C:\App\Imagenes\ArticulosAlquiler".
    ''' </summary>
    Private ReadOnly _imgFolder As String = Path.Combine(
        If(Variables_Generales.Ruta, AppDomain.CurrentDomain.BaseDirectory).TrimEnd("\"c),
        "Imagenes", "ArticulosAlquiler")

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Configuración del formulario"

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Artículos de alquiler V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "artículo"
    End Function

#End Region

#Region "Campos del detalle"

    ''' <summary>
    ''' Builds each detail control through the base helpers and sets both combos to their first
    ''' item. It then wires Enter-key navigation to all seven controls.
    ''' </summary>
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' Agregar campos usando el método base
        Txt_Codigo = AgregarCampoTexto("Código:")
        Txt_Nombre = AgregarCampoTexto("Nombre:")
        Txt_CantidadTotal = AgregarCampoTexto("Cantidad:")
        Txt_Disponible = AgregarCampoTexto("Disponible:")
        Txt_CostoAlquiler = AgregarCampoTexto("Costo:")

        ' Combos
        Cmb_Periodo = AgregarCampoCombo("Período:")
        ' These texts are written verbatim to the Periodo column by SaveItem and matched again by
        ' CargarDatosDesdeFila. If one is renamed, rows holding the old text fall back to the
        ' first item.
        Cmb_Periodo.Items.AddRange(New Object() {"Por día", "Por hora", "Por semana", "Por mes", "Fijo"})
        Cmb_Periodo.SelectedIndex = 0

        Cmb_Activo = AgregarCampoCombo("Activo:")
        ' Activo is stored as the text "Si" or "No", not as a boolean.
        Cmb_Activo.Items.AddRange(New Object() {"Si", "No"})
        Cmb_Activo.SelectedIndex = 0

        ' Agregar validación numérica para campos de cantidad
        AgregarValidacionNumerica(Txt_CantidadTotal, Txt_Disponible)

        ' Configurar navegación con Enter para todos los controles de texto
        For Each ctrl As TextBox In New TextBox() {Txt_Codigo, Txt_Nombre, Txt_CantidadTotal, Txt_Disponible, Txt_CostoAlquiler}
            ' One shared handler serves every field, so the navigation rule lives only in
            ' Control_KeyDown_EnterToNext.
            AddHandler ctrl.KeyDown, AddressOf Control_KeyDown_EnterToNext
        Next
        ' Para los combos también
        AddHandler Cmb_Periodo.KeyDown, AddressOf Control_KeyDown_EnterToNext
        AddHandler Cmb_Activo.KeyDown, AddressOf Control_KeyDown_EnterToNext
    End Sub

    ''' <summary>
    ''' Maneja la navegación con Enter entre controles del formulario.
    ''' En el último campo (Txt_CostoAlquiler), salta al botón Guardar.
    ''' </summary>
    Private Sub Control_KeyDown_EnterToNext(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key press keeps the Enter character from reaching the control.
            e.SuppressKeyPress = True
            If sender Is Txt_CostoAlquiler Then
                BtnGuardar.Focus()
            Else
                ' Moves forward through tab stops, including nested containers, and wraps at the
                ' end.
                SelectNextControl(DirectCast(sender, Control), True, True, True, True)
            End If
        End If
    End Sub

#End Region

#Region "Grilla"

    ''' <summary>
    ''' Each column is touched only if the current result set contains it. Of the listed columns,
    ''' only Codigo and Nombre are left visible; the other fields appear only in the detail panel.
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        If ListaItems.Columns.Contains("ID") Then
            ListaItems.Columns("ID").Visible = False
        End If
        If ListaItems.Columns.Contains("Codigo") Then
            ListaItems.Columns("Codigo").HeaderText = "Código"
            ListaItems.Columns("Codigo").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        End If
        If ListaItems.Columns.Contains("Nombre") Then
            ListaItems.Columns("Nombre").ReadOnly = True
            ListaItems.Columns("Nombre").HeaderText = "Nombre"
            ListaItems.Columns("Nombre").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
        ' Ocultar columnas detalladas
        If ListaItems.Columns.Contains("Cantidad_Total") Then
            ListaItems.Columns("Cantidad_Total").Visible = False
        End If
        If ListaItems.Columns.Contains("Disponible") Then
            ListaItems.Columns("Disponible").Visible = False
        End If
        If ListaItems.Columns.Contains("Costo_Alquiler") Then
            ListaItems.Columns("Costo_Alquiler").Visible = False
        End If
        If ListaItems.Columns.Contains("Periodo") Then
            ListaItems.Columns("Periodo").Visible = False
        End If
        If ListaItems.Columns.Contains("Activo") Then
            ListaItems.Columns("Activo").Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Copies one grid row into the detail controls. Null cells get defaults: blank text, "0" for
    ''' the numbers, "Por día" for the period and "Si" for active.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        If row Is Nothing Then Exit Sub

        Txt_Codigo.Text = If(row.Cells("Codigo").Value IsNot Nothing, row.Cells("Codigo").Value.ToString(), "")
        Txt_Nombre.Text = If(row.Cells("Nombre").Value IsNot Nothing, row.Cells("Nombre").Value.ToString(), "")
        Txt_CantidadTotal.Text = If(row.Cells("Cantidad_Total").Value IsNot Nothing, row.Cells("Cantidad_Total").Value.ToString(), "0")
        Txt_Disponible.Text = If(row.Cells("Disponible").Value IsNot Nothing, row.Cells("Disponible").Value.ToString(), "0")
        Txt_CostoAlquiler.Text = If(row.Cells("Costo_Alquiler").Value IsNot Nothing, row.Cells("Costo_Alquiler").Value.ToString(), "0")

        ' Período
        Dim periodo = If(row.Cells("Periodo").Value IsNot Nothing, row.Cells("Periodo").Value.ToString(), "Por día")
        ' An unknown or differently cased period text is not in Items, so the combo falls back to
        ' "Por día".
        If Cmb_Periodo.Items.Contains(periodo) Then
            Cmb_Periodo.SelectedItem = periodo
        Else
            Cmb_Periodo.SelectedIndex = 0
        End If

        ' Activo
        Dim activoVal = If(row.Cells("Activo").Value IsNot Nothing, row.Cells("Activo").Value.ToString(), "Si").Trim()
        ' Normalises the several ways a boolean may come back from the database. "True", "1", "-1"
        ' and "Verdadero" mean Si, and with Option Compare Text "true" matches too. "False" and
        ' "0" mean No, and any other value except "No" ends up as Si.
        If activoVal = "True" OrElse activoVal = "1" OrElse activoVal = "-1" OrElse activoVal = "Verdadero" Then activoVal = "Si"
        If activoVal = "False" OrElse activoVal = "0" Then activoVal = "No"
        If activoVal = "No" Then
            Cmb_Activo.Text = "No"
        Else
            Cmb_Activo.Text = "Si"
        End If

        ' Aplicar formato de pesos al costo de alquiler
        If _mode = UiMode.View Then
            ' The pesos format is applied only for display; EnterEditMode and EnterCreateMode
            ' strip it again so the raw number can be edited.
            AplicarFormatoPesos(Txt_CostoAlquiler)
        End If

        ' Cargar imagen
        Dim id = row.Cells("ID").Value
        Dim idVal As Integer
        ' The image is reloaded only when the ID parses as an integer. Otherwise the previous
        ' picture stays on screen.
        If id IsNot Nothing AndAlso Integer.TryParse(id.ToString(), idVal) Then
            CargarImagenArticulo(idVal)
        End If
    End Sub

#End Region

#Region "Validaciones y limpieza"

    ''' <summary>
    ''' Returns the first problem found and focuses its field; an empty string means the input is
    ''' valid. The quantities are parsed with the current culture. The cost is parsed with the
    ''' invariant culture after LimpiarFormatoPesos removes its formatting.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(Txt_Nombre.Text) Then
            Txt_Nombre.Focus()
            Return "Ingrese el nombre del artículo"
        End If

        Dim cantidadTotal As Decimal
        ' NumberStyles.Any also accepts currency symbols, thousands separators and parentheses.
        ' For example "(5)" parses as -5 and is then rejected by the negative check below.
        If Not Decimal.TryParse(Txt_CantidadTotal.Text.Trim(), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, cantidadTotal) Then
            Txt_CantidadTotal.Focus()
            Return "Cantidad total no válida"
        End If

        Dim disponible As Decimal
        If Not Decimal.TryParse(Txt_Disponible.Text.Trim(), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, disponible) Then
            Txt_Disponible.Focus()
            Return "Disponible no válido"
        End If

        Dim costoAlquiler As Decimal
        If Not Decimal.TryParse(LimpiarFormatoPesos(Txt_CostoAlquiler.Text), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, costoAlquiler) Then
            Txt_CostoAlquiler.Focus()
            Return "Costo de alquiler no válido"
        End If

        ' This check runs last and focuses no field, because it covers three values at once.
        If cantidadTotal < 0 OrElse disponible < 0 OrElse costoAlquiler < 0 Then
            Return "Los valores numéricos no pueden ser negativos"
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Resets the fields to the defaults for a new article: quantity 1, available 1, cost 0.
    ''' Disposing the image and clearing Tag also drops any pending image, so GuardarImagenArticulo
    ''' will skip it.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        Txt_Codigo.Text = ""
        Txt_Nombre.Text = ""
        Txt_CantidadTotal.Text = "1"
        Txt_Disponible.Text = "1"
        Txt_CostoAlquiler.Text = "0"
        If Cmb_Periodo.Items.Count > 0 Then Cmb_Periodo.SelectedIndex = 0
        If Cmb_Activo.Items.Count > 0 Then Cmb_Activo.SelectedIndex = 0
        If pbArticulo IsNot Nothing Then
            If pbArticulo.Image IsNot Nothing Then pbArticulo.Image.Dispose()
            pbArticulo.Image = Nothing
            pbArticulo.Tag = Nothing
        End If
    End Sub

#End Region

#Region "Estado habilitado/deshabilitado"

    ''' <summary>
    ''' Text boxes become ReadOnly rather than disabled, so their contents can still be selected and
    ''' copied in view mode; combos have no such option and are disabled.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        Txt_Codigo.ReadOnly = Not habilitado
        Txt_Nombre.ReadOnly = Not habilitado
        Txt_CantidadTotal.ReadOnly = Not habilitado
        Txt_Disponible.ReadOnly = Not habilitado
        Txt_CostoAlquiler.ReadOnly = Not habilitado
        Cmb_Periodo.Enabled = habilitado
        Cmb_Activo.Enabled = habilitado
    End Sub

#End Region

#Region "Imagen"

    Protected Overrides Function TieneImagenDetalle() As Boolean
        Return True
    End Function

    Protected Overrides Sub ConfigurarImagenDetalle()
        pbArticulo = New PictureBox() With {
            .BackColor = Color.FromArgb(245, 245, 245),
            .BorderStyle = BorderStyle.FixedSingle,
            .SizeMode = PictureBoxSizeMode.Zoom,
            .Cursor = Cursors.Hand
        }

        ' The base places the picture box in the detail layout.
        AcomodarPictureBoxImagenDetalle(pbArticulo)

        AddHandler pbArticulo.Click, AddressOf OnPictureBoxClick
        AddHandler pbArticulo.DoubleClick, AddressOf OnPictureBoxClick

        ' A failure to create the folder is ignored here; GuardarImagenArticulo tries again before
        ' copying.
        If Not Directory.Exists(_imgFolder) Then
            Try
                Directory.CreateDirectory(_imgFolder)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick an image outside view mode. Image.FromFile keeps the chosen file open
    ''' while the image lives. The old image is disposed only after the swap, so the box never shows
    ''' a disposed image. Tag keeps the source path as the marker of an unsaved image. If loading
    ''' fails, both the image and Tag stay as they were.
    ''' </summary>
    Private Sub OnPictureBoxClick(sender As Object, e As EventArgs)
        If _mode = UiMode.View Then Exit Sub

        Using ofd As New OpenFileDialog()
            ofd.Title = "Seleccionar imagen del artículo de alquiler"
            ofd.Filter = "Imagenes|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos|*.*"
            If ofd.ShowDialog() = DialogResult.OK Then
                Try
                    Dim img As Image = Image.FromFile(ofd.FileName)
                    Dim anterior As Image = pbArticulo.Image
                    pbArticulo.Image = img
                    If anterior IsNot Nothing Then anterior.Dispose()
                    pbArticulo.Tag = ofd.FileName
                    Exit Sub
                Catch ex As Exception
                    MessageBox.Show("No se pudo cargar la imagen: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Does nothing unless Tag holds the path of an existing file. The destination is named by the
    ''' ID plus the source extension. For example, ID 42 and "foto.PNG" give "42.PNG".
    ''' </summary>
    Private Sub GuardarImagenArticulo(articuloId As Integer)
        If pbArticulo.Tag Is Nothing Then Exit Sub

        Dim srcPath As String = pbArticulo.Tag.ToString()
        If String.IsNullOrEmpty(srcPath) OrElse Not File.Exists(srcPath) Then Exit Sub

        Try
            If Not Directory.Exists(_imgFolder) Then
                Directory.CreateDirectory(_imgFolder)
            End If

            Dim ext As String = Path.GetExtension(srcPath)
            Dim destPath = Path.Combine(_imgFolder, $"{articuloId}{ext}")

            ' Liberar la imagen del PictureBox para que no bloquee el archivo
            If pbArticulo.Image IsNot Nothing Then
                ' The image loaded by FromFile still holds its source file open. Disposing it
                ' first lets File.Copy read it, or overwrite it when the source already sits in
                ' the image folder.
                pbArticulo.Image.Dispose()
                pbArticulo.Image = Nothing
            End If

            File.Copy(srcPath, destPath, True)

            ' Quitar imágenes anteriores del artículo con otra extensión
            For Each otraExt In New String() {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
                ' Because of Option Compare Text this comparison ignores case. So with ext ".PNG",
                ' the file "42.png" counts as the same extension and is not deleted.
                If otraExt <> ext Then
                    Dim otraRuta = Path.Combine(_imgFolder, $"{articuloId}{otraExt}")
                    If File.Exists(otraRuta) Then File.Delete(otraRuta)
                End If
            Next

            ' Limpiar el tag para no guardar dos veces
            pbArticulo.Tag = Nothing

            ' Recargar la imagen desde el archivo copiado
            CargarImagenArticulo(articuloId)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GuardarImagenArticulo", ex, $"articuloId={articuloId}")
            MessageBox.Show("No se pudo guardar la imagen: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' After a failure, the picture is reloaded from whatever is on disk for this ID; this
            ' also clears Tag.
            CargarImagenArticulo(articuloId)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the current image and Tag first, so any unsaved selection is discarded. Extensions
    ''' are tried in a fixed order, and the first file found wins. The bytes are copied into a
    ''' MemoryStream so the file is closed afterwards. The stream is left open because
    ''' Image.FromStream needs it for the image's lifetime. Any error leaves the box empty.
    ''' </summary>
    Private Sub CargarImagenArticulo(articuloId As Integer)
        Dim anterior As Image = pbArticulo.Image
        pbArticulo.Image = Nothing
        If anterior IsNot Nothing Then anterior.Dispose()
        pbArticulo.Tag = Nothing

        Try
            Dim extensions() As String = {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
            For Each ext In extensions
                Dim fileName = Path.Combine(_imgFolder, $"{articuloId}{ext}")
                If File.Exists(fileName) Then
                    Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                        Dim ms As New MemoryStream()
                        fs.CopyTo(ms)
                        ms.Position = 0
                        pbArticulo.Image = Image.FromStream(ms)
                        Exit For
                    End Using
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Modos"

    Protected Overrides Sub EnterEditMode()
        MyBase.EnterEditMode()
        ' Removes the pesos formatting so the cost can be edited as a plain number.
        QuitarFormatoPesos(Txt_CostoAlquiler)
    End Sub

    Protected Overrides Sub EnterCreateMode()
        MyBase.EnterCreateMode()
        QuitarFormatoPesos(Txt_CostoAlquiler)
        ' The new-article flow starts at the name, since it is the only required text field.
        Txt_Nombre.Focus()
    End Sub

#End Region

#Region "Carga inicial"

    ''' <summary>
    ''' The order matters: base setup, then page 1 loaded, then view mode applied, then the form
    ''' shown.
    ''' </summary>
    Private Sub FrmArticulosAlquilerV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        MostrarFormularioBase()
    End Sub

#End Region

#Region "Datos y paginación"

    Private Function SqlEscape(s As String) As String
        ' Doubles single quotes so the text can sit inside a SQL string literal. For example
        ' O'Brien becomes O''Brien; Nothing becomes an empty string.
        Return If(s, "").Replace("'", "''")
    End Function

    Private Function WhereBusqueda() As String
        If String.IsNullOrWhiteSpace(_searchFilter) Then Return ""
        Dim q = SqlEscape(_searchFilter)
        ' Matches the search text anywhere within the name or the code; with no filter, no WHERE
        ' clause is added at all.
        Return $" WHERE (Nombre LIKE '%{q}%' OR Codigo LIKE '%{q}%')"
    End Function

    ''' <summary>
    ''' The count uses the same filter as the page query, so the page total matches the rows shown.
    ''' A null result or an error gives 0.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim sqlCount = "SELECT COUNT(*) FROM Articulos_Alquiler" & WhereBusqueda()
            Dim obj = DataService.ExecuteScalar(sqlCount)
            If obj IsNot Nothing Then Return CInt(obj)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' The total is recounted on every load, so inserts and deletes are reflected in the
            ' page count.
            _totalItems = GetTotalItems()
            RecalculateTotalPages()

            If page < 1 Then page = 1
            ' The lower bound is applied first; when _totalPages is 0, page therefore ends up 0.
            If page > _totalPages Then page = _totalPages
            _pageIndex = page

            Dim where = WhereBusqueda()
            Dim cols = "ID, Codigo, Nombre, Cantidad_Total, Disponible, Costo_Alquiler, Periodo, Activo"
            Dim sql = BuildPagedQuery(cols, "Articulos_Alquiler", where, "Nombre", _pageIndex, _pageSize)

            ' Column settings are reapplied after every fill, because the grid is refilled from a
            ' new query each time.
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, sql)
                                        ConfigurarColumnasGrid()
                                    End Sub)
            ActualizarPaginacion()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, $"page={page}")
            Try
                ' Fallback after an error: loads the whole table, unfiltered and unpaged, and
                ' leaves the paging controls as they were. Errors in this fallback are ignored.
                CargarPaginaSinParpadeo(Sub()
                                            DataService.FillGrid(ListaItems, "SELECT ID, Codigo, Nombre, Cantidad_Total, Disponible, Costo_Alquiler, Periodo, Activo FROM Articulos_Alquiler ORDER BY Nombre")
                                            ConfigurarColumnasGrid()
                                        End Sub)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Looks only through the rows of the page currently in the grid. An ID that is not on this
    ''' page loads nothing.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        Try
            For Each row As DataGridViewRow In ListaItems.Rows
                Dim rowId As Integer = 0
                If row.Cells("ID") IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing AndAlso Integer.TryParse(row.Cells("ID").Value.ToString(), rowId) AndAlso rowId = itemId Then
                    CargarDatosDesdeFila(row)
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadItemDetails", ex, $"itemId={itemId}")
        End Try
    End Sub

#End Region

#Region "Guardar y eliminar"

    Protected Overrides Function SaveItem() As Integer
        Try
            ' Trims the name and converts it to proper case, then writes it back so the user sees
            ' the stored form. For example " mesa plegable" becomes "Mesa Plegable".
            Dim nombreProper = StrConv(Txt_Nombre.Text.Trim(), VbStrConv.ProperCase)
            Txt_Nombre.Text = nombreProper

            Dim codigo = Txt_Codigo.Text.Trim()

            Dim cantidadTotal As Decimal
            ' The parse results are ignored here, so a value that fails to parse is saved as 0.
            Decimal.TryParse(Txt_CantidadTotal.Text.Trim(), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, cantidadTotal)

            Dim disponible As Decimal
            Decimal.TryParse(Txt_Disponible.Text.Trim(), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, disponible)

            Dim costoAlquiler As Decimal
            Decimal.TryParse(LimpiarFormatoPesos(Txt_CostoAlquiler.Text), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, costoAlquiler)

            Dim periodo = If(Cmb_Periodo.SelectedItem IsNot Nothing, Cmb_Periodo.SelectedItem.ToString(), "Por día")
            Dim activoVal = If(Cmb_Activo.Text = "No", "No", "Si")

            Dim codigoEsc = SqlEscape(codigo)
            Dim nombreEsc = SqlEscape(nombreProper)
            Dim periodoEsc = SqlEscape(periodo)

            Dim itemId As Integer = -1

            If _mode = UiMode.Create Then
                ' Numbers are written with the invariant culture, so the SQL always uses "." as
                ' the decimal separator whatever the user's regional settings.
                Dim sqlIns = "INSERT INTO Articulos_Alquiler (Codigo, Nombre, Cantidad_Total, Disponible, Costo_Alquiler, Periodo, Activo) " &
                             "VALUES ('" & codigoEsc & "','" & nombreEsc & "'," & cantidadTotal.ToString(Globalization.CultureInfo.InvariantCulture) & "," & disponible.ToString(Globalization.CultureInfo.InvariantCulture) & "," & costoAlquiler.ToString(Globalization.CultureInfo.InvariantCulture) & ",'" & periodoEsc & "','" & activoVal & "')"
                DataService.ExecuteNonQuery(sqlIns)
                Try
                    ' The new ID is taken as the largest ID in the table. An error here leaves
                    ' itemId at -1, so no image is saved.
                    Dim lastId = DataService.ExecuteScalar("SELECT MAX(ID) FROM Articulos_Alquiler")
                    If lastId IsNot Nothing AndAlso Not IsDBNull(lastId) Then itemId = CInt(lastId)
                Catch
                End Try
            ElseIf _mode = UiMode.Edit Then
                ' In edit mode, the ID comes from the grid's current row, not from the detail
                ' fields.
                If Not ValidateCurrentRow(ListaItems) Then Return -1
                Dim row = ListaItems.CurrentRow
                If row Is Nothing OrElse row.Cells("ID") Is Nothing OrElse row.Cells("ID").Value Is Nothing Then Return -1
                itemId = CInt(row.Cells("ID").Value)

                Dim sqlUpd = "UPDATE Articulos_Alquiler SET Codigo='" & codigoEsc & "', Nombre='" & nombreEsc & "', Cantidad_Total=" & cantidadTotal.ToString(Globalization.CultureInfo.InvariantCulture) &
                             ", Disponible=" & disponible.ToString(Globalization.CultureInfo.InvariantCulture) & ", Costo_Alquiler=" & costoAlquiler.ToString(Globalization.CultureInfo.InvariantCulture) &
                             ", Periodo='" & periodoEsc & "', Activo='" & activoVal & "' WHERE ID = " & itemId
                DataService.ExecuteNonQuery(sqlUpd)
            End If

            ' The image is copied only once a positive ID exists, because the file is named after
            ' that ID.
            If itemId > 0 Then
                GuardarImagenArticulo(itemId)
            End If

            Return itemId
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            Return -1
        End Try
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' The row is deleted first, and any error from that statement reaches the caller. The
        ' image files for every known extension are then removed, with file errors ignored.
        DataService.ExecuteNonQuery("DELETE FROM Articulos_Alquiler WHERE ID = " & itemId)
        Try
            Dim extensions() As String = {".jpg", ".jpeg", ".png", ".bmp", ".gif"}
            For Each ext In extensions
                Dim archivo = Path.Combine(_imgFolder, itemId.ToString() & ext)
                If File.Exists(archivo) Then File.Delete(archivo)
            Next
        Catch
        End Try
    End Sub

#End Region

End Class
