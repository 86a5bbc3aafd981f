Option Compare Text

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

#Region "Cabecera y Atributos"

    ' === Variables para comboboxes pequeños de filtros ===

    ' === Label para mostrar cantidad de insumos ===

    ' === Paginación ===

#End Region

#Region "Filtros - Sistema completo con grupos y subgrupos"

    ''' <summary>
    ''' Controls are created only once; later calls just reload the group list.
    ''' </summary>
    Private Sub ConfigurarFiltroGrupo()
        ' === Filtro por Grupo de Insumos ===
        If Cmb_FiltroGrupo Is Nothing Then
            ' Crear ComboBox simple
            Cmb_FiltroGrupo = New ComboBox()
            Cmb_FiltroGrupo.Name = "Cmb_FiltroGrupo"
            Cmb_FiltroGrupo.Font = New Font("Microsoft Sans Serif", 12)
            Cmb_FiltroGrupo.Location = New Point(20, 100)
            Cmb_FiltroGrupo.Size = New Size(200, 35)
            ' DropDownList limits the selection to loaded items, so the query only ever filters by
            ' a listed group.
            Cmb_FiltroGrupo.DropDownStyle = ComboBoxStyle.DropDownList ' Solo selección, no escritura

            ' Agregar evento
            AddHandler Cmb_FiltroGrupo.SelectedIndexChanged, AddressOf Cmb_FiltroGrupo_SelectedIndexChanged

            Me.Controls.Add(Cmb_FiltroGrupo)
        End If

        ' === Lbl_FiltroGrupo ===
        If Lbl_FiltroGrupo Is Nothing Then
            Lbl_FiltroGrupo = New Label()
            Lbl_FiltroGrupo.Name = "Lbl_FiltroGrupo"
            Lbl_FiltroGrupo.Text = "Filtrar por Grupo:"
            Lbl_FiltroGrupo.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
            Lbl_FiltroGrupo.Location = New Point(20, 70)
            Lbl_FiltroGrupo.Size = New Size(200, 25)
            Lbl_FiltroGrupo.BackColor = Color_Form
            Lbl_FiltroGrupo.ForeColor = Color_Label

            Me.Controls.Add(Lbl_FiltroGrupo)
        End If

        ' === Lbl_CantidadInsumos ===
        If Lbl_CantidadInsumos Is Nothing Then
            Lbl_CantidadInsumos = New Label()
            Lbl_CantidadInsumos.Name = "Lbl_CantidadInsumos"
            Lbl_CantidadInsumos.Text = "Insumos mostrados: 0"
            Lbl_CantidadInsumos.Font = New Font("Microsoft Sans Serif", 10)
            ' Placed beside the combo box, which sits under its label at y 70.
            Lbl_CantidadInsumos.Location = New Point(240, 105)
            Lbl_CantidadInsumos.Size = New Size(250, 25)
            Lbl_CantidadInsumos.BackColor = Color_Form
            Lbl_CantidadInsumos.ForeColor = Color_Label

            Me.Controls.Add(Lbl_CantidadInsumos)
        End If

        ' Cargar grupos del combobox
        CargarGruposParaFiltro()
    End Sub

    Private Sub CargarGruposParaFiltro()
        Try
            If Cmb_FiltroGrupo Is Nothing Then Exit Sub

            Cmb_FiltroGrupo.Items.Clear()
            Cmb_FiltroGrupo.Items.Add("Todos")

            ' Cargar grupos desde la base de datos
            Dim gruposDesdeBD = CargarGruposDesdeBD()

            ' Agregar grupos desde BD
            For Each grupo In gruposDesdeBD
                If Not Cmb_FiltroGrupo.Items.Contains(grupo) Then
                    Cmb_FiltroGrupo.Items.Add(grupo)
                End If
            Next

            ' Seleccionar "Todos" por defecto
            Cmb_FiltroGrupo.SelectedIndex = 0

        Catch ex As Exception
            ' En caso de error, agregar valores por defecto
            If Cmb_FiltroGrupo IsNot Nothing Then
                ' Clearing first discards any groups added before the failure, so the fallback
                ' list never mixes with a partial load.
                Cmb_FiltroGrupo.Items.Clear()
                Cmb_FiltroGrupo.Items.Add("Todos")
                Cmb_FiltroGrupo.Items.AddRange({"General", "Bebidas", "Cocina", "Empaques", "Limpieza", "Otros"})
                ' Setting the index raises SelectedIndexChanged, so the grid reloads from page 0
                ' even on the fallback path.
                Cmb_FiltroGrupo.SelectedIndex = 0
            End If
        End Try
    End Sub

    Private Sub CargarInsumosConFiltro()
        Try
            ' Obtener grupo seleccionado del filtro
            Dim grupoSeleccionado As String = ""

            If Cmb_FiltroGrupo IsNot Nothing AndAlso Cmb_FiltroGrupo.SelectedItem IsNot Nothing Then
                grupoSeleccionado = Cmb_FiltroGrupo.SelectedItem.ToString()
            End If

            ' Construir consulta SQL con filtro
            If String.IsNullOrEmpty(grupoSeleccionado) OrElse grupoSeleccionado = "Todos" Then
                ' Sin filtro, mostrar todos
                Instruccion = "SELECT Insumo, Inventario FROM Insumos ORDER BY Insumo ASC"
            Else
                ' Filtrar por grupo
                Instruccion = "SELECT Insumo, Inventario FROM Insumos WHERE Grupo = '" & grupoSeleccionado.Replace("'", "''") & "' ORDER BY Insumo ASC"
            End If

            Inventario.DataSource = Fun_Cargar_Datos_Multiples("Datos")

            ' Actualizar contador si existe el label
            If Lbl_CantidadInsumos IsNot Nothing Then
                Lbl_CantidadInsumos.Text = $"Insumos mostrados: {Inventario.Rows.Count}"
            End If

        Catch ex As Exception
            MessageBox.Show("No se pudo aplicar el filtro por grupo: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' En caso de error, cargar todos los insumos y mostrar "Todos" en el filtro
            If Cmb_FiltroGrupo IsNot Nothing AndAlso Cmb_FiltroGrupo.Items.Count > 0 Then
                RemoveHandler Cmb_FiltroGrupo.SelectedIndexChanged, AddressOf Cmb_FiltroGrupo_SelectedIndexChanged
                Cmb_FiltroGrupo.SelectedIndex = 0
                AddHandler Cmb_FiltroGrupo.SelectedIndexChanged, AddressOf Cmb_FiltroGrupo_SelectedIndexChanged
            End If
            Instruccion = "SELECT Insumo, Inventario FROM Insumos ORDER BY Insumo ASC"
            Inventario.DataSource = Fun_Cargar_Datos_Multiples("Datos")
            If Lbl_CantidadInsumos IsNot Nothing Then
                Lbl_CantidadInsumos.Text = $"Insumos mostrados: {Inventario.Rows.Count}"
            End If
        End Try
    End Sub

    Private Sub Cmb_FiltroGrupo_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' SOLUCIÓN DPI-SAFE: Al cambiar filtro resetea siempre a página 0
        ' Cambio el filtro, recargo desde el inicio
        _pageIndex = 0
        ' The total is recomputed before loading so page 0 is paged against the new filter's
        ' count.
        _totalItems = GetTotalItemsConFiltro()
        LoadPageInventario(0)
    End Sub

    Private Sub Cmb_CategoriaInventario_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' SOLUCIÓN DPI-SAFE: Al cambiar filtro resetea a página 0
        Try
            ' Cambio el filtro, recargo desde el inicio
            _pageIndex = 0
            _totalItems = GetTotalItemsConFiltro()
            ' Errors here are ignored, so on failure the grid keeps whatever it showed before.
            LoadPageInventario(0)
        Catch ex As Exception
            ' En caso de error, no hacer nada
        End Try
    End Sub


#End Region

End Class
