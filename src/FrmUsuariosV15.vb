Option Compare Text

''' <summary>
''' Users maintenance form built on FrmBaseListadoVisual. The base supplies the paged grid, the
''' tabbed detail area and the modes. This class adds the user fields, the SQL against the Usuarios
''' table, and one checkbox for each permission column that exists in that table.
''' </summary>
Public Class FrmUsuariosV15
    Inherits FrmBaseListadoVisual

#Region "Campos"
    ''' <summary>
    ''' Kept as fields because AlinearEtiquetaRolConCombo returns to tblInfo after load, and
    ''' ConstruirListaPermisos clears and refills flpPerm.
    ''' </summary>
    Private tblInfo As TableLayoutPanel
    Private tblHab As TableLayoutPanel
    Private flpPerm As FlowLayoutPanel

    Private TxtNombre As TextBox
    Private TxtNombreCompleto As TextBox
    Private TxtEmail As TextBox
    Private DtpCumple As DateTimePicker
    Private TxtPwdNueva As TextBox
    Private TxtPwdConfirmar As TextBox
    Private CmbEstado As ComboBox
    Private CmbRol As ComboBox

    ''' <summary>
    ''' Maps each permission column name, spelled as the table returns it, to its checkbox. Lookups
    ''' ignore case. Only ConstruirListaPermisos fills it, and load, clear, enable and save walk it,
    ''' so a permission with no matching column is never shown or written.
    ''' </summary>
    Private ReadOnly _permChecks As New Dictionary(Of String, CheckBox)(StringComparer.OrdinalIgnoreCase)

    ' Columnas esperadas (si existen en la tabla) para generar los checks automáticamente
    Private Shared ReadOnly PERMISOS_CANONICOS() As String = {
        "Visualizar_Totales",
        "Visualizar_Costos",
        "Visualizar_Arqueo",
        "Historial_Arqueo",
        "Modificar_Arqueos",
        "Modificar_Facturas",
        "Historial_Facturas",
        "Modificar_Egresos",
        "Historial_Egresos",
        "Ajustes_Ventas",
        "Ajustes_Inventario",
        "Modificar_Productos",
        "Modificar_Asignaciones"
    }
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Overrides de FrmBaseListadoVisual"

    ''' <summary>
    ''' True makes the detail area a set of tabs, and ConfigurarCamposDetalle adds its pages to
    ''' tabDetalle.
    ''' </summary>
    Protected Overrides Function UsarDetalleConPestanas() As Boolean
        Return True
    End Function

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Usuarios V1.5"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "usuario"
    End Function

    ' Layout: Información, Contraseña, Permisos, Habilidades
    Protected Overrides Sub ConfigurarCamposDetalle()
        ' CmbRol must exist before AlinearEtiquetaRolConCombo runs at the end of this block.
        tblInfo = CrearTablaEnPestaña("Información")
        TxtNombre = AgregarCampoTextoEnTabla(tblInfo, "Usuario:")
        TxtNombreCompleto = AgregarCampoTextoEnTabla(tblInfo, "Nombre completo:")
        TxtEmail = AgregarCampoTextoEnTabla(tblInfo, "Email:")
        DtpCumple = New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
        AgregarFilaControlEnTabla(tblInfo, "Cumpleaños:", DtpCumple)
        CmbEstado = AgregarCampoComboEnTabla(tblInfo, "Estado:")
        CmbEstado.Items.AddRange(New Object() {"Activo", "Inactivo"})
        CmbRol = AgregarCampoComboEnTabla(tblInfo, "Rol:")
        ' These texts are stored as-is in the Rol column and matched exactly on load. "Basico" is
        ' the fallback in CargarDatosDesdeFila and LimpiarCamposDetalle, so renaming it affects
        ' both.
        CmbRol.Items.AddRange(New Object() {"Propietario", "Administrador", "Caja", "Basico", "Empleado"})
        AlinearEtiquetaRolConCombo()

        Dim tblPwd = CrearTablaEnPestaña("Contraseña")
        Dim lblAyuda As New Label() With {
            .Text = "Usuario nuevo: indique la misma contraseña en ambos campos. Al editar un usuario existente, deje ambos vacíos si no desea cambiarla.",
            .AutoSize = True,
            .MaximumSize = New Size(520, 0),
            .Font = New Font("Segoe UI", 10),
            .Margin = New Padding(6, 8, 6, 10)
        }
        ' The AutoSize row lets the help label grow downward as its text wraps at 520 px wide; a
        ' height of 0 in MaximumSize means no height limit.
        AgregarControlEnPestaña(tblPwd, lblAyuda, New RowStyle(SizeType.AutoSize))
        TxtPwdNueva = AgregarCampoTextoEnTabla(tblPwd, "Nueva contraseña:")
        TxtPwdNueva.UseSystemPasswordChar = True
        TxtPwdConfirmar = AgregarCampoTextoEnTabla(tblPwd, "Confirmar contraseña:")
        TxtPwdConfirmar.UseSystemPasswordChar = True

        ' Permissions use a flow panel on a plain TabPage instead of a table. With TopDown plus
        ' WrapContents, the checkboxes fill a column and then start the next one, scrolling when
        ' they overflow.
        Dim tabPerm As New TabPage("Permisos")
        flpPerm = New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .AutoScroll = True,
            .Padding = New Padding(16),
            .WrapContents = True,
            .FlowDirection = FlowDirection.TopDown
        }
        tabPerm.Controls.Add(flpPerm)
        tabDetalle.TabPages.Add(tabPerm)
        tblHab = CrearTablaEnPestaña("Habilidades")
        Dim lblHab As New Label() With {
            .Text = "Aquí se definirán habilidades y competencias por usuario (próximamente).",
            .AutoSize = False,
            .Height = 80,
            .Dock = DockStyle.Top,
            .Font = New Font("Segoe UI", 11)
        }
        AgregarControlEnPestaña(tblHab, lblHab, New RowStyle(SizeType.Absolute, 90))


        ' Must run after flpPerm is created, because it adds the checkboxes there from the table's
        ' columns.
        ConstruirListaPermisos()
    End Sub

    ' Dejar la etiqueta "Rol:" a nivel del combo (evitar que herede altura del bloque grande de cumpleaños/estado).
    Private Sub AlinearEtiquetaRolConCombo()
        ' It is called twice, here during setup and later through BeginInvoke from the Load
        ' handler, so it tolerates controls not yet being built.
        If tblInfo Is Nothing OrElse CmbRol Is Nothing Then Return
        ' A negative row means the combo has no position in the table, and nothing is moved.
        Dim r As Integer = tblInfo.GetRow(CmbRol)
        If r < 0 Then Return
        For Each ctl As Control In tblInfo.Controls
            ' Finds the label by its exact caption, case-sensitive, so changing "Rol:" in
            ' ConfigurarCamposDetalle turns this alignment into a no-op.
            If TypeOf ctl Is Label AndAlso String.Equals(DirectCast(ctl, Label).Text, "Rol:", StringComparison.Ordinal) Then
                tblInfo.SetRow(ctl, r)
                tblInfo.SetColumn(ctl, 0)
                Exit For
            End If
        Next
    End Sub

    Private Sub ConstruirListaPermisos()
        Try
            _permChecks.Clear()
            flpPerm.Controls.Clear()
            ' Only the column set matters here; TOP 1 keeps the fetch to at most one row.
            Dim dt = DataService.ExecuteQuery("SELECT TOP 1 * FROM Usuarios")
            If dt Is Nothing OrElse dt.Columns.Count = 0 Then Return
            For Each p In PERMISOS_CANONICOS
                If dt.Columns.Contains(p) Then
                    ' Takes the column's own spelling for both Tag and dictionary key, so later
                    ' SQL uses the table's name. For example, "Visualizar_Costos" shows as
                    ' "Visualizar Costos".
                    Dim colName = dt.Columns(p).ColumnName
                    Dim chk As New CheckBox() With {
                        .Text = colName.Replace("_", " "),
                        .Tag = colName,
                        .AutoSize = True,
                        .Margin = New Padding(4, 6, 24, 6)
                    }
                    flpPerm.Controls.Add(chk)
                    _permChecks(colName) = chk
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The grid shows only the login name. ID stays in the grid, hidden, because LoadItemDetails
    ''' and SaveItem read it from the cells.
    ''' </summary>
    Protected Overrides Sub ConfigurarColumnasGrid()
        If ListaItems.Columns.Contains("ID") Then ListaItems.Columns("ID").Visible = False
        If ListaItems.Columns.Contains("Contraseña") Then ListaItems.Columns("Contraseña").Visible = False
        If ListaItems.Columns.Contains("Nombre") Then
            ListaItems.Columns("Nombre").HeaderText = "Nombre"
            ListaItems.Columns("Nombre").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
        If ListaItems.Columns.Contains("Rol") Then ListaItems.Columns("Rol").Visible = False
        If ListaItems.Columns.Contains("Activo") Then ListaItems.Columns("Activo").Visible = False
    End Sub

    ''' <summary>
    ''' Takes the login from the grid row and re-queries everything else by ID. A row without a
    ''' parsable ID leaves every field unchanged.
    ''' </summary>
    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        Dim id As Integer
        If row IsNot Nothing AndAlso row.Cells("ID").Value IsNot Nothing AndAlso Integer.TryParse(row.Cells("ID").Value.ToString(), id) Then
            TxtNombre.Text = If(row.Cells("Nombre").Value?.ToString(), "").Trim()
            TxtPwdNueva.Clear()
            TxtPwdConfirmar.Clear()
            ' Reset before the query so a NULL or unparsable birthday shows today.
            DtpCumple.Value = Date.Today

            Try
                Dim dt = DataService.ExecuteQuery("SELECT * FROM Usuarios WHERE ID = " & id)
                ' If the user no longer exists, only the login and the cleared password boxes have
                ' changed at this point.
                If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
                Dim r = dt.Rows(0)
                If dt.Columns.Contains("Nombre_Completo") AndAlso r("Nombre_Completo") IsNot Nothing AndAlso Not IsDBNull(r("Nombre_Completo")) Then
                    TxtNombreCompleto.Text = r("Nombre_Completo").ToString()
                Else
                    ' A missing or NULL full name falls back to the login.
                    TxtNombreCompleto.Text = TxtNombre.Text
                End If
                If dt.Columns.Contains("Email") AndAlso r("Email") IsNot Nothing AndAlso Not IsDBNull(r("Email")) Then
                    TxtEmail.Text = r("Email").ToString()
                Else
                    TxtEmail.Text = ""
                End If
                Dim actS As String = ""
                If dt.Columns.Contains("Activo") AndAlso r("Activo") IsNot Nothing AndAlso Not IsDBNull(r("Activo")) Then actS = r("Activo").ToString().Trim()
                ' Activo is stored as text and several spellings count as active. Under Option
                ' Compare Text these = tests ignore case, so "si" also counts. Anything else,
                ' including NULL, selects Inactivo; for example "-1" selects index 0 and "No"
                ' selects index 1.
                Dim activoLegacySi As Boolean = (actS = "Si" OrElse actS = "True" OrElse actS = "Verdadero" OrElse actS = "-1" OrElse actS = "1")
                CmbEstado.SelectedIndex = If(activoLegacySi, 0, 1)
                Dim rolS As String = "Basico"
                If dt.Columns.Contains("Rol") AndAlso r("Rol") IsNot Nothing AndAlso Not IsDBNull(r("Rol")) Then rolS = r("Rol").ToString().Trim()
                ' The role must match a combo item exactly. For example, NULL or "Gerente" selects
                ' Basico at index 3. Math.Max turns an IndexOf of -1 into index 0.
                If CmbRol.Items.Contains(rolS) Then CmbRol.SelectedItem = rolS Else CmbRol.SelectedIndex = Math.Max(0, CmbRol.Items.IndexOf("Basico"))

                ' The birthday column may be spelled with or without ñ; Nothing means neither
                ' exists.
                Dim colCumple As String = NombreColumnaCumpleanos(dt)
                If colCumple IsNot Nothing AndAlso r(colCumple) IsNot Nothing AndAlso Not IsDBNull(r(colCumple)) Then
                    Dim d As Date
                    If Date.TryParse(r(colCumple).ToString(), d) Then
                        DtpCumple.Value = d
                    End If
                End If
                For Each kv In _permChecks
                    Dim c = kv.Key
                    If dt.Columns.Contains(c) Then
                        Dim v = r(c)
                        ' NULL or blank counts as "Si". Only a value equal to "No", in any case,
                        ' unchecks the box; for example "no " after Trim unchecks it, and "N"
                        ' stays checked.
                        Dim s = If(v Is Nothing OrElse IsDBNull(v) OrElse String.IsNullOrWhiteSpace(v.ToString()), "Si", v.ToString().Trim())
                        kv.Value.Checked = Not String.Equals(s, "No", StringComparison.OrdinalIgnoreCase)
                    End If
                Next
            Catch ex As Exception
                ' On any failure the form is cleared, not left half-filled with this user's data.
                If _logger IsNot Nothing Then _logger.LogError("CargarDatosDesdeFila", ex, Nothing)
                LimpiarCamposDetalle()
                MessageBox.Show("Error al cargar el usuario: " & ex.Message, "Usuarios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the first problem found, and focuses the field where it can. An empty string means
    ''' the fields passed.
    ''' </summary>
    Protected Overrides Function ValidarCamposRequeridos() As String
        If String.IsNullOrWhiteSpace(TxtNombre.Text) Then
            TxtNombre.Focus()
            Return "Ingrese el nombre de usuario (login)"
        End If
        If CmbRol.SelectedIndex < 0 OrElse String.IsNullOrWhiteSpace(CmbRol.Text) Then
            CmbRol.Focus()
            Return "Seleccione un rol"
        End If
        If _mode = UiMode.Create Then
            If String.IsNullOrWhiteSpace(TxtPwdNueva.Text) Then
                ' Switches to the password tab by its caption so the focused box is visible. The
                ' caption must match the one set in ConfigurarCamposDetalle.
                For Each tp As TabPage In tabDetalle.TabPages
                    If tp.Text = "Contraseña" Then
                        tabDetalle.SelectedTab = tp
                        Exit For
                    End If
                Next
                TxtPwdNueva.Focus()
                Return "Ingrese la contraseña en la pestaña Contraseña"
            End If
            ' Ordinal gives an exact, case-sensitive match, unlike = under Option Compare Text.
            If Not String.Equals(TxtPwdNueva.Text, TxtPwdConfirmar.Text, StringComparison.Ordinal) Then
                Return "La confirmación de contraseña no coincide"
            End If
        Else
            ' When editing, both boxes blank keeps the stored password. If either one is filled,
            ' both are required and must match; for example new "abc" with a blank confirmation is
            ' rejected.
            If Not String.IsNullOrWhiteSpace(TxtPwdNueva.Text) OrElse Not String.IsNullOrWhiteSpace(TxtPwdConfirmar.Text) Then
                If String.IsNullOrWhiteSpace(TxtPwdNueva.Text) OrElse String.IsNullOrWhiteSpace(TxtPwdConfirmar.Text) Then
                    Return "Complete nueva contraseña y confirmación, o deje ambos vacíos"
                End If
                If Not String.Equals(TxtPwdNueva.Text, TxtPwdConfirmar.Text, StringComparison.Ordinal) Then
                    Return "La confirmación de contraseña no coincide"
                End If
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' These defaults are for a new record: Activo, Basico, and every permission checked. This
    ''' agrees with the load rule that a blank permission counts as Si.
    ''' </summary>
    Protected Overrides Sub LimpiarCamposDetalle()
        TxtNombre.Clear()
        TxtNombreCompleto.Clear()
        TxtEmail.Clear()
        TxtPwdNueva.Clear()
        TxtPwdConfirmar.Clear()
        DtpCumple.Value = Date.Today
        If CmbEstado.Items.Count > 0 Then CmbEstado.SelectedIndex = 0
        If CmbRol.Items.Count > 0 Then
            ' IndexOf gives -1 when "Basico" is absent, and the next line then falls back to the
            ' first item.
            CmbRol.SelectedIndex = CmbRol.Items.IndexOf("Basico")
        End If
        If CmbRol.SelectedIndex < 0 Then CmbRol.SelectedIndex = 0
        For Each chk In _permChecks.Values
            chk.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Text boxes become ReadOnly while the other controls are disabled.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        TxtNombre.ReadOnly = Not habilitado
        TxtNombreCompleto.ReadOnly = Not habilitado
        TxtEmail.ReadOnly = Not habilitado
        DtpCumple.Enabled = habilitado
        TxtPwdNueva.ReadOnly = Not habilitado
        TxtPwdConfirmar.ReadOnly = Not habilitado
        CmbEstado.Enabled = habilitado
        CmbRol.Enabled = habilitado
        For Each chk In _permChecks.Values
            chk.Enabled = habilitado
        Next
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the text can sit inside a SQL string literal; for example O'Brien
    ''' becomes O''Brien. Null or empty gives "".
    ''' </summary>
    Private Function SqlEscape(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("'", "''")
    End Function

    Private Function NombreColumnaCumpleanos(dt As DataTable) As String
        If dt Is Nothing Then Return Nothing
        If dt.Columns.Contains("Cumpleaños") Then Return "Cumpleaños"
        If dt.Columns.Contains("Cumpleanos") Then Return "Cumpleanos"
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the schema on every save, because the birthday column's spelling varies; if neither
    ''' spelling exists it does nothing. The name is bracket-quoted with ] doubled. The date is
    ''' written as the current culture's short date text. Errors are swallowed so the rest of the
    ''' save goes on.
    ''' </summary>
    Private Sub GuardarFechaCumpleUsuario(userId As Integer)
        Try
            Dim dtCheck = DataService.ExecuteQuery("SELECT TOP 1 * FROM Usuarios")
            Dim colCumple = NombreColumnaCumpleanos(dtCheck)
            If colCumple Is Nothing Then Return
            Dim colSql = "[" & colCumple.Replace("]", "]]") & "]"
            Dim sql = "UPDATE Usuarios SET " & colSql & " = '" & SqlEscape(DtpCumple.Value.ToShortDateString()) & "' WHERE ID = " & userId
            DataService.ExecuteNonQuery(sql)
        Catch
        End Try
    End Sub

    Private Function ActivoParaSql() As String
        ' Under Option Compare Text this test ignores case; any text other than Activo is stored
        ' as "No".
        Return If(CmbEstado.Text = "Activo", "Si", "No")
    End Function

    ''' <summary>
    ''' Uses the same WHERE as LoadPage so the page count matches the rows paged. A NULL result or
    ''' an error gives 0.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            Dim whereClause As String = WhereBusquedaUsuarios()
            Dim sql = "SELECT COUNT(*) FROM Usuarios" & whereClause
            Dim result = DataService.ExecuteScalar(sql)
            If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                Return CInt(result)
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("GetTotalItems", ex, Nothing)
        End Try
        Return 0
    End Function

    Private Function WhereBusquedaUsuarios() As String
        If String.IsNullOrWhiteSpace(_searchFilter) Then Return ""
        Dim q As String = SqlEscape(_searchFilter.Trim())
        ' The leading space lets the clause follow the table name directly; for example "ana"
        ' gives " WHERE Nombre LIKE '%ana%' OR Rol LIKE '%ana%'".
        Return " WHERE Nombre LIKE '%" & q & "%' OR Rol LIKE '%" & q & "%'"
    End Function

    Protected Overrides Sub LoadPage(page As Integer)
        Try
            ' The count must come before RecalculateTotalPages and the clamping below.
            _totalItems = GetTotalItems()
            RecalculateTotalPages()
            If page < 1 Then page = 1
            ' For example, with _totalPages at 3 a request for page 5 loads page 3. With no pages,
            ' the page stays at least 1.
            If _totalPages > 0 AndAlso page > _totalPages Then page = _totalPages
            _pageIndex = page
            Dim whereClause As String = WhereBusquedaUsuarios()
            Dim selectCols As String = "ID, Nombre"
            ' Fetches only ID and Nombre, ordered by Nombre; the detail fields come from
            ' CargarDatosDesdeFila's query by ID.
            Dim sql As String = BuildPagedQuery(selectCols, "Usuarios", whereClause, "Nombre", _pageIndex, _pageSize)
            CargarPaginaSinParpadeo(Sub()
                                        DataService.FillGrid(ListaItems, sql)
                                        ' Columns are set again after every fill, since a refill
                                        ' can rebuild them.
                                        ConfigurarColumnasGrid()
                                    End Sub)
            ActualizarPaginacion()
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("LoadPage", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the rows on the current page; an ID not on this page loads nothing.
    ''' </summary>
    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        For Each r2 As DataGridViewRow In ListaItems.Rows
            Dim rowId As Integer
            If r2.Cells("ID") IsNot Nothing AndAlso r2.Cells("ID").Value IsNot Nothing AndAlso Integer.TryParse(r2.Cells("ID").Value.ToString(), rowId) AndAlso rowId = itemId Then
                CargarDatosDesdeFila(r2)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the saved user's ID, or -1 on failure. The login is stored in proper case, so "jUAN
    ''' perez" is saved as "Juan Perez".
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        Try
            Dim login As String = StrConv(TxtNombre.Text.Trim(), VbStrConv.ProperCase)
            Dim nombreCompleto As String = TxtNombreCompleto.Text.Trim()
            Dim email As String = TxtEmail.Text.Trim()
            Dim rol As String = CmbRol.Text.Trim()
            Dim activoStr As String = ActivoParaSql()
            Dim pwdNew As String = TxtPwdNueva.Text

            If _mode = UiMode.Create Then
                ' The insert writes only the core columns, with the password passed through
                ' PasswordHasher. Email and full name follow in a separate update inside its own
                ' Try, so a failure there keeps the inserted row and lets the save continue.
                Dim sqlIns = "INSERT INTO Usuarios (Nombre, Rol, Activo, Contraseña) VALUES ('" & SqlEscape(login) & "','" & SqlEscape(rol) & "','" & activoStr & "','" & SqlEscape(PasswordHasher.HashPassword(pwdNew)) & "')"
                DataService.ExecuteNonQuery(sqlIns)
                ' The new ID is taken as the highest ID with this login. If none is found, -1 is
                ' returned and the extra fields, birthday and permissions are skipped, though the
                ' row stays inserted.
                Dim seq = DataService.ExecuteScalar("SELECT MAX(ID) FROM Usuarios WHERE Nombre = '" & SqlEscape(login) & "'")
                Dim newId As Integer = If(seq IsNot Nothing AndAlso Not IsDBNull(seq), CInt(seq), -1)
                If newId > 0 Then
                    Try
                        DataService.ExecuteNonQuery("UPDATE Usuarios SET Email = '" & SqlEscape(email) & "', Nombre_Completo = '" & SqlEscape(nombreCompleto) & "' WHERE ID = " & newId)
                    Catch
                    End Try
                    GuardarFechaCumpleUsuario(newId)
                    AplicarPermisosEnDb(newId)
                    TxtPwdNueva.Clear()
                    TxtPwdConfirmar.Clear()
                End If
                Return newId
            End If

            ' In edit mode the ID comes from the grid's current row.
            If Not ValidateCurrentRow(ListaItems) Then Return -1
            Dim row As DataGridViewRow = ListaItems.CurrentRow
            If row.Cells("ID") Is Nothing OrElse row.Cells("ID").Value Is Nothing Then Return -1
            Dim eid As Integer = CInt(row.Cells("ID").Value)

            Dim sqlUpd As String = "UPDATE Usuarios SET Nombre = '" & SqlEscape(login) & "', Rol = '" & SqlEscape(rol) & "', Activo = '" & activoStr & "'"
            ' A blank new password leaves Contraseña untouched, as ValidarCamposRequeridos allows.
            If Not String.IsNullOrWhiteSpace(pwdNew) Then
                sqlUpd &= ", Contraseña = '" & SqlEscape(PasswordHasher.HashPassword(pwdNew)) & "'"
            End If
            sqlUpd &= " WHERE ID = " & eid
            DataService.ExecuteNonQuery(sqlUpd)
            Try
                DataService.ExecuteNonQuery("UPDATE Usuarios SET Email = '" & SqlEscape(email) & "', Nombre_Completo = '" & SqlEscape(nombreCompleto) & "' WHERE ID = " & eid)
            Catch
            End Try
            GuardarFechaCumpleUsuario(eid)
            AplicarPermisosEnDb(eid)
            TxtPwdNueva.Clear()
            TxtPwdConfirmar.Clear()
            Return eid
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("SaveItem", ex, Nothing)
            MessageBox.Show("Error al guardar: " & ex.Message, "Usuarios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Writes every permission column in one UPDATE, "Si" or "No" from each checkbox, with
    ''' bracket-quoted names. For example, with two checkboxes: UPDATE Usuarios SET
    ''' [Visualizar_Totales] = 'Si', [Visualizar_Costos] = 'No' WHERE ID = 7. Errors are logged but
    ''' not shown.
    ''' </summary>
    Private Sub AplicarPermisosEnDb(userId As Integer)
        If _permChecks.Count = 0 Then Return
        Try
            Dim sets As New List(Of String)
            For Each kv In _permChecks
                Dim c = kv.Key
                Dim val As String = If(kv.Value.Checked, "Si", "No")
                Dim colSql = "[" & c.Replace("]", "]]") & "]"
                sets.Add(colSql & " = '" & val & "'")
            Next
            If sets.Count = 0 Then Return
            Dim q = "UPDATE Usuarios SET " & String.Join(", ", sets) & " WHERE ID = " & userId
            DataService.ExecuteNonQuery(q)
        Catch ex As Exception
            If _logger IsNot Nothing Then _logger.LogError("AplicarPermisosEnDb", ex, Nothing)
        End Try
    End Sub

    Protected Overrides Sub DeleteItem(itemId As Integer)
        DataService.ExecuteNonQuery("DELETE FROM Usuarios WHERE ID = " & itemId)
    End Sub

    ''' <summary>
    ''' Runs base setup, loads page 1 and enters view mode. BeginInvoke queues the Rol label
    ''' alignment to run after this handler returns, and the form is then shown.
    ''' </summary>
    Private Sub FrmUsuariosV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InicializarFormularioBase()
        _pageIndex = 1
        LoadPage(1)
        EnterViewMode()
        BeginInvoke(Sub()
                        AlinearEtiquetaRolConCombo()
                    End Sub)
        MostrarFormularioBase()
    End Sub

#End Region

End Class
