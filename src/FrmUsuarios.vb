Option Compare Text

Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data

Public Class FrmUsuarios
    Inherits DpiFormBaseOptimized

    ' Servicios de Clean Architecture - Inicializar directamente como N-Capas
    Private _userRepository As IUserRepository

    ' Variables del formulario
    Private _currentUser As User
    Private _isEditMode As Boolean = False
    Private _users As New List(Of User)
    Private _filteredUsers As New List(Of User)
    Private _userCards As New Dictionary(Of User, UserCard)

    ' Variables para edición de permisos
    Private _permissionsEditMode As Boolean = False
    Private _originalPermissions As List(Of String) = Nothing

    Public Sub New()
        InitializeComponent()

        ' Configurar DPI para el formulario
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, True)

        ' Configurar estilos según el tema actual
        Me.EnableThemeStyles(Nothing)

        ' Inicializar servicios de Clean Architecture
        InitializeCleanArchitecture()
    End Sub

    ' Clase interna para manejar la información de permisos
    Private Class PermissionInfo
        Public Property Id As String
        Public Property Category As String
        Public Property Name As String
        Public Property Description As String
    End Class

    ''' <summary>
    ''' Implementación de GetThemeButtons para aplicar estilos automáticamente
    ''' </summary>
    ''' <returns>Diccionario de botones con sus respectivos tipos de tema</returns>
    Protected Overrides Function GetThemeButtons() As Dictionary(Of Button, ButtonThemeType)
        Dim buttons As New Dictionary(Of Button, ButtonThemeType)

        ' Botones del header
        If btnNewUser IsNot Nothing Then buttons(btnNewUser) = ButtonThemeType.Primary
        If btnRefresh IsNot Nothing Then buttons(btnRefresh) = ButtonThemeType.Primary
        If btnDelete IsNot Nothing Then buttons(btnDelete) = ButtonThemeType.Danger
        If btnSave IsNot Nothing Then buttons(btnSave) = ButtonThemeType.Primary
        If btnCancel IsNot Nothing Then buttons(btnCancel) = ButtonThemeType.Secondary

        ' Botón de cambiar contraseña
        If btnChangePassword IsNot Nothing Then buttons(btnChangePassword) = ButtonThemeType.Primary

        For Each kvp In buttons
        Next

        Return buttons
    End Function

    ''' <summary>
    ''' Implementación de GetThemeTitles para aplicar estilos de títulos
    ''' </summary>
    ''' <returns>Lista de controles Label que se consideran títulos</returns>
    Protected Overrides Function GetThemeTitles() As List(Of Label)
        Dim titles As New List(Of Label)

        ' Agregar título principal de la página
        If lblTitle IsNot Nothing Then titles.Add(lblTitle)

        ' Agregar título de lista de usuarios
        If lblUsersTitle IsNot Nothing Then titles.Add(lblUsersTitle)

        ' Buscar recursivamente otros títulos con Tag="Titulo Control" o con fuente grande/negrita
        FindThemeTitlesRecursive(Me.Controls, titles)

        Return titles
    End Function

    ''' <summary>
    ''' Busca recursivamente controles que deben considerarse títulos
    ''' </summary>
    Private Sub FindThemeTitlesRecursive(controls As Control.ControlCollection, resultado As List(Of Label))
        For Each ctrl As Control In controls
            ' Verificar si es una etiqueta y si tiene el tag específico
            If TypeOf ctrl Is Label Then
                Dim lbl As Label = DirectCast(ctrl, Label)

                ' Si tiene el tag "Titulo Control", incluirlo
                If lbl.Tag IsNot Nothing AndAlso lbl.Tag.ToString() = "Titulo Control" Then
                    resultado.Add(lbl)
                    ' O si tiene fuente grande y negrita (típicamente un título)
                ElseIf lbl.Font IsNot Nothing AndAlso lbl.Font.Bold AndAlso lbl.Font.Size >= 12 Then
                    resultado.Add(lbl)
                End If
            End If

            ' Búsqueda recursiva
            If ctrl.HasChildren Then
                FindThemeTitlesRecursive(ctrl.Controls, resultado)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Método público para aplicar estilos de tema actualizado
    ''' </summary>
    Public Sub ActualizarColoresTema()
        ' Aplicar estilos a los controles base
        Me.RefreshThemeStyles()

        ' Ajustar estilos específicos para las tarjetas de usuario
        UpdateUserCardsThemeStyles()
    End Sub

    ''' <summary>
    ''' Actualiza los estilos de todas las tarjetas de usuario
    ''' </summary>
    Private Sub UpdateUserCardsThemeStyles()
        Try
            For Each kvp In _userCards
                If kvp.Value IsNot Nothing Then
                    ' Ajustar el estilo de la tarjeta
                    kvp.Value.ApplyThemeStyles()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    Private Sub InitializeCleanArchitecture()
        Try
            ' Inicializar Clean Architecture
            ' Configurar servicios de autenticación (incluye UserRepository)
            DependencyContainer.ConfigureAuthenticationServices()

            ' Resolver UserRepository desde el contenedor
            If DependencyContainer.Instance.IsRegistered(Of IUserRepository)() Then
                _userRepository = DependencyContainer.Instance.Resolve(Of IUserRepository)()
            Else
                MessageBox.Show("Error: UserRepository no está registrado en el contenedor de dependencias", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            MessageBox.Show($"Error inicializando Clean Architecture: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub SetupControls()
        Try
            ' Configurar combo de roles
            If cmbRole IsNot Nothing Then
                cmbRole.Items.Clear()
                cmbRole.Items.AddRange(New Object() {"Administrador", "Empleado", "Propietario"})
                cmbRole.SelectedIndex = 1
            End If

            ' Configurar DataGridView de permisos con checkboxes
            If dgvPermissions IsNot Nothing Then
                SetupPermissionsDataGrid()
            End If

            ' Configurar búsqueda de usuarios
            If txtSearch IsNot Nothing Then
                AddHandler txtSearch.TextChanged, AddressOf TxtSearch_TextChanged
                AddHandler txtSearch.GotFocus, AddressOf TxtSearch_GotFocus
                AddHandler txtSearch.LostFocus, AddressOf TxtSearch_LostFocus
                txtSearch.ForeColor = Color.Gray
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SetupPermissionsDataGrid()
        Try
            ' Configuración para DataGridView con checkboxes
            dgvPermissions.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvPermissions.MultiSelect = False
            dgvPermissions.ReadOnly = False ' Permitir edición de checkboxes
            dgvPermissions.AllowUserToAddRows = False
            dgvPermissions.AllowUserToDeleteRows = False
            dgvPermissions.AllowUserToResizeRows = False

            ' Configurar columnas ReadOnly
            If colCategory IsNot Nothing Then colCategory.ReadOnly = True

            If colPermission IsNot Nothing Then colPermission.ReadOnly = True

            If colDescription IsNot Nothing Then colDescription.ReadOnly = True

            ' colAccess ES EDITABLE - Los checkboxes de acceso SÍ se pueden modificar
            If colAccess IsNot Nothing Then colAccess.ReadOnly = False

            ' Cargar todos los permisos disponibles
            LoadPermissionsData()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdateStatus(message As String, color As Color)
        If Me.InvokeRequired Then
            Me.Invoke(Sub() UpdateStatus(message, color))
            Return
        End If

        If lblStatus IsNot Nothing Then
            lblStatus.Text = message
            lblStatus.ForeColor = color
        End If
    End Sub
    Private Sub SetFormMode(isEditMode As Boolean)
        _isEditMode = isEditMode

        If isEditMode Then
            ' Modo edición activado
            If tcUserDetails IsNot Nothing Then tcUserDetails.Enabled = True
            SetPermissionsEditMode(True)  ' Activar modo edición de permisos
            If btnSave IsNot Nothing Then btnSave.Enabled = True
            If btnCancel IsNot Nothing Then btnCancel.Enabled = True
        Else
            ' Modo visualización normal - deshabilitar edición
            If tcUserDetails IsNot Nothing Then tcUserDetails.Enabled = False
            SetPermissionsEditMode(False)  ' Desactivar modo edición de permisos
            If btnSave IsNot Nothing Then btnSave.Enabled = False
            If btnCancel IsNot Nothing Then btnCancel.Enabled = False

            ' Limpiar formulario cuando no está en modo edición
            ClearForm()
        End If
    End Sub

    Private Sub ClearForm()
        If txtUsername IsNot Nothing Then txtUsername.Clear()
        If txtPassword IsNot Nothing Then txtPassword.Clear()
        If txtPasswordConfirm IsNot Nothing Then txtPasswordConfirm.Clear()
        If cmbRole IsNot Nothing Then cmbRole.SelectedIndex = 1 ' Seleccionar Empleado por defecto
        If chkActive IsNot Nothing Then chkActive.Checked = True

        If dgvPermissions IsNot Nothing Then dgvPermissions.ClearSelection()
        If lblUltimoAccesoValue IsNot Nothing Then lblUltimoAccesoValue.Text = ""

        SetSelectedPermissions(New List(Of String))
        _currentUser = Nothing
        _permissionsEditMode = False
        _originalPermissions = Nothing

        ' Mostrar estado vacío y ocultar tabs
        ShowEmptyState()
    End Sub

    ''' <summary>
    ''' Muestra el estado vacío (placeholder) y oculta la gestión de detalles
    ''' </summary>
    Private Sub ShowEmptyState()
        If pnlEmptyState IsNot Nothing Then pnlEmptyState.Visible = True
        If tcUserDetails IsNot Nothing Then tcUserDetails.Visible = False
    End Sub

    ''' <summary>
    ''' Muestra la información detallada y oculta el estado vacío
    ''' </summary>
    Private Sub ShowUserDetails()
        Try
            ' Ocultar estado vacío primero
            If pnlEmptyState IsNot Nothing Then
                pnlEmptyState.Visible = False
                pnlEmptyState.SendToBack() ' Enviar al fondo para asegurar que no esté en capas superiores
            End If

            ' Mostrar panel de detalles
            If tcUserDetails IsNot Nothing Then
                ' Forzar la visibilidad primero
                tcUserDetails.Visible = True
                tcUserDetails.BringToFront() ' Traer al frente para asegurarse de que esté visible

            End If

            If pnlRight IsNot Nothing Then
                For i As Integer = 0 To pnlRight.Controls.Count - 1
                    Dim ctrl As Control = pnlRight.Controls(i)
                Next
            End If

            ' Forzar redraws y actualizaciones
            If pnlRight IsNot Nothing Then
                pnlRight.Invalidate()
                pnlRight.Update()
                pnlRight.Refresh()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadPermissionCategories()
        Try
            If flpPermissionCategories Is Nothing Then
                Return
            End If

            ' Limpiar controles anteriores
            flpPermissionCategories.Controls.Clear()

            ' Categorías disponibles (excluir Configuración que no estará disponible)
            Dim categories As New List(Of String) From {
                "ARQUEO",
                "ESPECIALES",
                "FINANCIERO",
                "INVENTARIO",
                "VENTAS"
            }

            ' Crear una tarjeta para cada categoría
            For Each category In categories
                Dim card As New PermissionCategoryCard()
                card.CategoryName = category
                card.PermissionCount = dgvPermissions.Rows.Cast(Of DataGridViewRow)() _
                                        .Where(Function(r) r.Cells("colCategory").Value?.ToString().Contains(category)) _
                                        .Count()
                card.IsEnabled = False ' Por defecto todas inactivas

                ' Suscribirse al evento
                AddHandler card.CategoryToggled, AddressOf CategoryCard_Toggled

                ' Añadir al panel
                flpPermissionCategories.Controls.Add(card)
            Next

        Catch ex As Exception

        End Try
    End Sub
    Private Sub CategoryCard_Toggled(sender As Object, e As EventArgs)
        Try
            Dim card As PermissionCategoryCard = DirectCast(sender, PermissionCategoryCard)
            Dim cat As String = card.CategoryName

            ' Actualizar los checkboxes de los permisos basados en la categoría
            For Each row As DataGridViewRow In dgvPermissions.Rows
                Dim rowCategory As String = row.Cells("colCategory").Value?.ToString()
                If rowCategory IsNot Nothing AndAlso rowCategory.Contains(cat) Then
                    row.Cells("colAccess").Value = card.IsEnabled
                End If
            Next
        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub

    Private Sub LoadPermissionsData()
        Try
            If dgvPermissions Is Nothing Then Return

            dgvPermissions.Rows.Clear()

            ' Lista de permisos basada en la documentación proporcionada
            Dim allPermissions As New List(Of PermissionInfo) From { ' INVENTARIO
            New PermissionInfo With {.Id = "MOD_PRODUCTOS", .Category = "INVENTARIO", .Name = "Modificar Productos", .Description = "Permite crear, editar y eliminar productos"},
            New PermissionInfo With {.Id = "MOD_DAÑOS", .Category = "INVENTARIO", .Name = "Modificar Daños", .Description = "Permite registrar y gestionar daños de productos"},
            New PermissionInfo With {.Id = "AJUST_INVENTARIO", .Category = "INVENTARIO", .Name = "Ajustes de Inventario", .Description = "Permite realizar ajustes de inventario"},
            New PermissionInfo With {.Id = "EGR_INVENTARIADOS", .Category = "INVENTARIO", .Name = "Egresos Inventariados", .Description = "Permite gestionar egresos inventariados"}, ' VENTAS
            New PermissionInfo With {.Id = "MOD_FACTURAS", .Category = "VENTAS", .Name = "Modificar Facturas", .Description = "Permite crear, editar y anular facturas"},
            New PermissionInfo With {.Id = "HIST_FACTURAS", .Category = "VENTAS", .Name = "Historial de Facturas", .Description = "Permite ver el historial de facturas"},
            New PermissionInfo With {.Id = "AJUST_VENTAS", .Category = "VENTAS", .Name = "Ajustes de Ventas", .Description = "Permite realizar ajustes en ventas"}, ' ARQUEO
            New PermissionInfo With {.Id = "MOD_ARQUEOS", .Category = "ARQUEO", .Name = "Modificar Arqueos", .Description = "Permite crear y modificar arqueos de caja"},
            New PermissionInfo With {.Id = "HIST_ARQUEO", .Category = "ARQUEO", .Name = "Historial de Arqueo", .Description = "Permite ver el historial de arqueos"},
            New PermissionInfo With {.Id = "VIS_ARQUEO", .Category = "ARQUEO", .Name = "Visualizar Arqueo", .Description = "Permite visualizar información de arqueo"},
            New PermissionInfo With {.Id = "AJUST_ARQUEO", .Category = "ARQUEO", .Name = "Ajustes de Arqueo", .Description = "Permite realizar ajustes en arqueos"}, ' FINANCIERO
            New PermissionInfo With {.Id = "MOD_EGRESOS", .Category = "FINANCIERO", .Name = "Modificar Egresos", .Description = "Permite crear, editar y eliminar egresos"},
            New PermissionInfo With {.Id = "HIST_EGRESOS", .Category = "FINANCIERO", .Name = "Historial de Egresos", .Description = "Permite ver el historial de egresos"},
            New PermissionInfo With {.Id = "VIS_TOTALES", .Category = "FINANCIERO", .Name = "Visualizar Totales", .Description = "Permite visualizar totales financieros"},
            New PermissionInfo With {.Id = "VIS_COSTOS", .Category = "FINANCIERO", .Name = "Visualizar Costos", .Description = "Permite visualizar costos y márgenes"}, ' ESPECIALES
            New PermissionInfo With {.Id = "MOD_REFRIGERIOS", .Category = "ESPECIALES", .Name = "Modificar Refrigerios", .Description = "Permite gestionar refrigerios"},
            New PermissionInfo With {.Id = "MOD_ASIGNACIONES", .Category = "ESPECIALES", .Name = "Modificar Asignaciones", .Description = "Permite gestionar asignaciones"}
        }

            ' Agrupar por categoría para ordenarlas
            Dim groupedPermissions = allPermissions.GroupBy(Function(p) p.Category).OrderBy(Function(g) g.Key)

            ' Añadir permisos al DataGridView agrupados por categoría
            For Each categoryGroup In groupedPermissions
                For Each perm In categoryGroup.OrderBy(Function(p) p.Name)
                    Dim rowIndex As Integer = dgvPermissions.Rows.Add()
                    Dim row As DataGridViewRow = dgvPermissions.Rows(rowIndex)

                    row.Cells("colCategory").Value = GetCategoryIcon(perm.Category) & perm.Category
                    row.Cells("colPermission").Value = perm.Name
                    row.Cells("colDescription").Value = perm.Description
                    row.Cells("colAccess").Value = False ' Todos desmarcados por defecto

                    ' Guardar ID del permiso en la fila para referencia
                    row.Tag = perm.Id
                Next
            Next

            ' Actualizar las tarjetas de categorías
            LoadPermissionCategories()
        Catch ex As Exception

        End Try
    End Sub

    Private Function GetCategoryIcon(category As String) As String
        ' Retornar iconos apropiados para cada categoría
        Select Case category.ToUpper()
            Case "ARQUEO" : Return "💰 "
            Case "CONFIGURACIÓN" : Return "⚙️ "
            Case "ESPECIALES" : Return "⭐ "
            Case "FINANCIERO" : Return "📊 "
            Case "INVENTARIO" : Return "📦 "
            Case "VENTAS" : Return "🛒 "
            Case "USUARIOS" : Return "👥 "
            Case "REPORTES" : Return "📋 "
            Case Else : Return "📄 "
        End Select
    End Function


    Private Function GetSelectedPermissions() As List(Of String)
        Try
            Dim selectedPermissions As New List(Of String)

            If dgvPermissions Is Nothing Then
                Return selectedPermissions
            End If

            For Each row As DataGridViewRow In dgvPermissions.Rows
                ' Obtener el estado del checkbox
                If row.Cells("colAccess").Value = True Then
                    ' Obtener el ID del permiso
                    Dim permId As String = row.Tag?.ToString()
                    If Not String.IsNullOrEmpty(permId) Then
                        selectedPermissions.Add(permId)
                    End If
                End If
            Next

            Return selectedPermissions
        Catch ex As Exception
            Return New List(Of String)
        End Try
    End Function

    Private Sub SetSelectedPermissions(permissions As List(Of String))
        Try
            If dgvPermissions Is Nothing Then Return

            ' Guardar permisos originales la primera vez
            If _originalPermissions Is Nothing Then
                _originalPermissions = If(permissions, New List(Of String)())
            End If

            ' Actualizar los checkboxes del DataGridView
            For Each row As DataGridViewRow In dgvPermissions.Rows
                ' Primero, desmarcar todos los checkboxes
                row.Cells("colAccess").Value = False

                ' Establecer el estado de ReadOnly basado en el modo de edición
                row.Cells("colAccess").ReadOnly = Not _permissionsEditMode
            Next

            ' Marcar los permisos seleccionados si permissions no es Nothing
            If permissions IsNot Nothing Then
                For Each row As DataGridViewRow In dgvPermissions.Rows
                    Dim permId As String = row.Tag?.ToString()
                    If Not String.IsNullOrEmpty(permId) AndAlso permissions.Contains(permId) Then
                        row.Cells("colAccess").Value = True
                    End If
                Next
            End If

        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub

    Private Function GetCurrentSelectedPermissions() As List(Of String)
        ' Función que obtiene el estado actual de las selecciones incluso si están en blanco
        Try
            Dim selectedPermissions As New List(Of String)

            If dgvPermissions Is Nothing Then
                Return selectedPermissions
            End If

            For Each row As DataGridViewRow In dgvPermissions.Rows
                ' Obtener el estado del checkbox (puede ser True o False)
                If Convert.ToBoolean(row.Cells("colAccess").Value) Then
                    ' Obtener el ID del permiso
                    Dim permId As String = row.Tag?.ToString()
                    If Not String.IsNullOrEmpty(permId) Then
                        selectedPermissions.Add(permId)
                    End If
                End If
            Next

            Return selectedPermissions
        Catch ex As Exception
            Return New List(Of String)
        End Try
    End Function

    Private Sub SetPermissionsEditMode(enabled As Boolean)
        Try
            _permissionsEditMode = enabled

            If dgvPermissions IsNot Nothing Then
                ' Modificar ReadOnly de todas las celdas checkbox
                For Each row As DataGridViewRow In dgvPermissions.Rows
                    row.Cells("colAccess").ReadOnly = Not enabled
                Next
            End If

            ' Actualizar estado
            If enabled Then
                UpdateStatus("Modo edición activado - Puede modificar permisos", Color.Orange)
            Else
                UpdateStatus("Modo visualización - Presione 'Editar' para modificar", Color.Blue)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub RestoreOriginalPermissions()
        Try
            If _originalPermissions IsNot Nothing Then
                ' Mapear permisos originales de BD al formato del sistema
                Dim mappedPermissions As List(Of String) = MapDatabasePermissionsToSystemPermissions(_originalPermissions)
                SetSelectedPermissions(mappedPermissions)
            End If
        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub

    ''' <summary>
    ''' Mapea permisos de formato BD a formato sistema con categorías principales
    ''' BD: "todos", "ventas", "inventario", etc. -> Sistema: "MOD_PRODUCTOS", "MOD_FACTURAS", etc.
    ''' </summary>
    Private Function MapDatabasePermissionsToSystemPermissions(databasePermissions As List(Of String)) As List(Of String)
        Try
            Dim systemPermissions As New List(Of String)

            For Each dbPerm In databasePermissions
                Dim permLower As String = dbPerm.ToLower().Trim()

                ' Mapear categorías principales según la lógica de BD
                Select Case permLower
                    Case "todos"
                        ' Permiso completo - mapear todos los permisos del sistema
                        systemPermissions.AddRange(New String() {
                            "MOD_PRODUCTOS", "MOD_DAÑOS", "MOD_FACTURAS", "MOD_EGRESOS",
                            "HIST_FACTURAS", "HIST_EGRESOS", "HIST_ARQUEO",
                            "AJUST_INVENTARIO", "AJUST_VENTAS", "AJUST_ARQUEO",
                            "MOD_ARQUEOS", "VIS_TOTALES", "VIS_COSTOS", "VIS_ARQUEO",
                            "EGR_INVENTARIADOS", "MOD_REFRIGERIOS", "MOD_ASIGNACIONES"
                        })
                    Case "ventas"
                        ' Mapear a permisos específicos de ventas
                        systemPermissions.AddRange(New String() {
                            "MOD_FACTURAS", "HIST_FACTURAS", "VIS_ARQUEO"
                        })
                    Case "inventario"
                        ' Mapear a permisos específicos de inventario
                        systemPermissions.AddRange(New String() {
                            "MOD_PRODUCTOS", "MOD_DAÑOS", "AJUST_INVENTARIO", "EGR_INVENTARIADOS"
                        })
                    Case "arqueo"
                        ' Mapear a permisos específicos de arqueo
                        systemPermissions.AddRange(New String() {
                            "MOD_ARQUEOS", "VIS_TOTALES", "VIS_COSTOS", "VIS_ARQUEO", "HIST_ARQUEO"
                        })
                    Case "configuracion"
                        ' Mapear a permisos específicos de configuración
                        systemPermissions.AddRange(New String() {
                            "AJUST_INVENTARIO", "AJUST_VENTAS", "AJUST_ARQUEO"
                        })
                    Case "especiales"
                        ' Mapear a permisos específicos especiales
                        systemPermissions.AddRange(New String() {
                            "MOD_REFRIGERIOS", "MOD_ASIGNACIONES", "EGR_INVENTARIADOS"
                        })
                    Case Else
                        ' Si ya contiene el formato sistema, mantenerlo
                        If dbPerm.StartsWith("MOD_") OrElse dbPerm.StartsWith("HIST_") OrElse
                           dbPerm.StartsWith("AJUST_") OrElse dbPerm.StartsWith("VIS_") OrElse
                           dbPerm.StartsWith("EGR_") Then
                            systemPermissions.Add(dbPerm)
                        End If
                End Select
            Next

            ' Eliminar duplicados
            Return systemPermissions.Distinct().ToList()

        Catch ex As Exception
            Return databasePermissions
        End Try
    End Function

    ''' <summary>
    ''' Convierte permisos del formato sistema al formato de base de datos
    ''' Sistema: "MOD_PRODUCTOS", "MOD_FACTURAS", etc. -> BD: "todos", "ventas", "inventario", etc.
    ''' </summary>
    Private Function ConvertSystemPermissionsToDatabaseFormat(systemPermissions As List(Of String)) As List(Of String)
        Try
            Dim databasePermissions As New List(Of String)

            ' Verificar si tiene permisos de inventario
            Dim hasInventario As Boolean = systemPermissions.Any(Function(p) p.StartsWith("MOD_PRODUCTOS") OrElse
                                                                            p.StartsWith("MOD_DAÑOS") OrElse
                                                                            p.StartsWith("AJUST_INVENTARIO") OrElse
                                                                            p.StartsWith("EGR_INVENTARIADOS"))

            ' Verificar si tiene permisos de ventas
            Dim hasVentas As Boolean = systemPermissions.Any(Function(p) p.StartsWith("MOD_FACTURAS") OrElse
                                                                         p.StartsWith("HIST_FACTURAS") OrElse
                                                                         p.StartsWith("VIS_ARQUEO"))

            ' Verificar si tiene permisos de arqueo
            Dim hasArqueo As Boolean = systemPermissions.Any(Function(p) p.StartsWith("MOD_ARQUEOS") OrElse
                                                                         p.StartsWith("VIS_TOTALES") OrElse
                                                                         p.StartsWith("VIS_COSTOS") OrElse
                                                                         p.StartsWith("HIST_ARQUEO"))

            ' Verificar si tiene permisos de configuración (ajustes)
            Dim hasConfiguracion As Boolean = systemPermissions.Any(Function(p) p.StartsWith("AJUST_"))

            ' Verificar si tiene permisos especiales
            Dim hasEspeciales As Boolean = systemPermissions.Any(Function(p) p.StartsWith("MOD_REFRIGERIOS") OrElse
                                                                              p.StartsWith("MOD_ASIGNACIONES"))

            ' Si tiene muchos permisos, usar "todos"
            If systemPermissions.Count >= 15 Then
                databasePermissions.Add("todos")
            Else
                ' Agregar categorías específicas
                If hasVentas Then databasePermissions.Add("ventas")
                If hasInventario Then databasePermissions.Add("inventario")
                If hasArqueo Then databasePermissions.Add("arqueo")
                If hasConfiguracion Then databasePermissions.Add("configuracion")
                If hasEspeciales Then databasePermissions.Add("especiales")
            End If

            ' Si no hay categorías, devolver los permisos tal como llegaron
            If databasePermissions.Count = 0 Then
                databasePermissions.AddRange(systemPermissions)
            End If

            Return databasePermissions

        Catch ex As Exception
            Return systemPermissions
        End Try
    End Function

    Private Sub LoadUsersIntoFlowLayout()
        ' Verificar si se necesita invocar en el hilo de UI
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf LoadUsersIntoFlowLayout))
            Return
        End If

        Try
            If flpUsersList Is Nothing Then
                Return
            End If

            flpUsersList.Controls.Clear()
            _userCards.Clear()

            ' Configurar el FlowLayoutPanel para tarjetas verticales
            If flpUsersList.BackColor = Color.Transparent OrElse flpUsersList.BackColor.A = 0 Then
                flpUsersList.BackColor = Color.White ' Poner un color de fondo sólido
            End If

            Dim cardIndex As Integer = 0

            ' Crear tarjetas para cada usuario
            For Each user In _filteredUsers
                Try
                    Dim userCard As New UserCard()
                    userCard.UserName = user.Username
                    userCard.UserRole = user.Role
                    userCard.UserStatus = user.IsActive
                    userCard.IsSelected = False

                    ' Aplicar estilos de tema a la tarjeta
                    userCard.ApplyThemeStyles()

                    ' Eventos para selección de usuario
                    AddHandler userCard.UserCardClick, AddressOf UserCard_Click
                    AddHandler userCard.UserCardDoubleClick, AddressOf UserCard_DoubleClick

                    ' Añadir tarjeta a la lista
                    flpUsersList.Controls.Add(userCard)
                    _userCards(user) = userCard
                    cardIndex += 1

                    ' Asegurar visibilidad
                    userCard.Invalidate()
                    userCard.Update()
                    userCard.BringToFront()

                Catch ex As Exception

                End Try
            Next

            ' CRÍTICO: Si no hay usuarios, mostrar un mensaje
            If _filteredUsers.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(txtSearch.Text) AndAlso txtSearch.Text <> "Buscar usuarios..." Then
                Dim noResultsLabel As New Label()
                noResultsLabel.Text = "No se encontraron usuarios"
                noResultsLabel.Font = New Font("Segoe UI", 10, FontStyle.Italic)
                noResultsLabel.ForeColor = Color.Gray
                noResultsLabel.AutoSize = True
                noResultsLabel.Margin = New Padding(20)
                flpUsersList.Controls.Add(noResultsLabel)
            End If

            ' Forzar redraws y actualizaciones
            flpUsersList.Invalidate()
            flpUsersList.Update()
            flpUsersList.PerformLayout()
            flpUsersList.Refresh()

            ' Verificar visibilidad de pnlLeft
            If pnlLeft IsNot Nothing Then
                pnlLeft.Invalidate()
                pnlLeft.Update()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub VerifyAndFixControlHierarchy()
        Try
            ' Verificar el SplitContainer principal
            If splContent IsNot Nothing Then
                If splContent.Dock <> DockStyle.Fill Then
                    splContent.Dock = DockStyle.Fill
                End If

                ' Verificar que el splContent tenga sentido dentro del splMain
                If splContent.Parent IsNot splMain.Panel1 AndAlso splMain IsNot Nothing AndAlso splMain.Panel1 IsNot Nothing Then
                    splMain.Panel1.Controls.Add(splContent)
                    splContent.Dock = DockStyle.Fill
                End If

                ' Asegurarse de que el SplitContainer tenga un tamaño adecuado
                If splContent.Size.Width < 200 OrElse splContent.Size.Height < 100 Then
                    splContent.PerformLayout()
                End If
            End If

            ' Verificar panel izquierdo (lista de usuarios)
            If pnlLeft IsNot Nothing Then
                ' Asegurarse de que el panel izquierdo esté en el panel 1 del SplitContainer
                If pnlLeft.Parent Is Nothing Then
                    If splContent IsNot Nothing AndAlso splContent.Panel1 IsNot Nothing Then
                        splContent.Panel1.Controls.Add(pnlLeft)
                    End If
                ElseIf pnlLeft.Parent IsNot splContent.Panel1 Then
                    pnlLeft.Parent.Controls.Remove(pnlLeft)
                    If splContent IsNot Nothing AndAlso splContent.Panel1 IsNot Nothing Then
                        splContent.Panel1.Controls.Add(pnlLeft)
                    End If
                End If

                ' Dock del panel izquierdo
                If pnlLeft.Dock <> DockStyle.Fill Then
                    pnlLeft.Dock = DockStyle.Fill
                End If
            End If

            ' Verificar panel derecho (detalles de usuario)
            If pnlRight IsNot Nothing Then
                ' Asegurarse de que el panel derecho esté en el panel 2 del SplitContainer
                If pnlRight.Parent Is Nothing Then
                    If splContent IsNot Nothing AndAlso splContent.Panel2 IsNot Nothing Then
                        splContent.Panel2.Controls.Add(pnlRight)
                    End If
                ElseIf pnlRight.Parent IsNot splContent.Panel2 Then
                    pnlRight.Parent.Controls.Remove(pnlRight)
                    If splContent IsNot Nothing AndAlso splContent.Panel2 IsNot Nothing Then
                        splContent.Panel2.Controls.Add(pnlRight)
                    End If
                End If

                ' Dock del panel derecho
                If pnlRight.Dock <> DockStyle.Fill Then
                    pnlRight.Dock = DockStyle.Fill
                End If
            End If

            ' Forzar un redibujado completo
            If splContent IsNot Nothing Then
                splContent.PerformLayout()
                splContent.Invalidate()
                splContent.Update()
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub VerifyControlHierarchy()
        Try
            ' Verificar el splMain (SplitContainer principal)
            If splMain IsNot Nothing Then
                Dim splMainParent = splMain.Parent
                Dim splMainPanel1 = splMain.Panel1
                Dim splMainPanel2 = splMain.Panel2
            End If

            ' Verificar el splContent
            If splContent IsNot Nothing Then
                Dim splContentParent = splContent.Parent
                Dim splContentPanel1 = splContent.Panel1
                Dim splContentPanel2 = splContent.Panel2
            End If

            ' Verificar pnlLeft
            If pnlLeft IsNot Nothing AndAlso pnlLeft.Parent IsNot Nothing Then
                If splContent IsNot Nothing AndAlso splContent.Panel1 IsNot Nothing Then
                    Dim pnlLeftParent = pnlLeft.Parent
                    Dim contentPanel1 = splContent.Panel1
                End If
            End If

            ' Verificar pnlRight
            If pnlRight IsNot Nothing AndAlso pnlRight.Parent IsNot Nothing Then
                If splContent IsNot Nothing AndAlso splContent.Panel2 IsNot Nothing Then
                    Dim pnlRightParent = pnlRight.Parent
                    Dim contentPanel2 = splContent.Panel2
                End If
            End If

            ' Verificar el FlowLayoutPanel
            If flpUsersList IsNot Nothing AndAlso flpUsersList.Parent IsNot Nothing Then
                Dim flpUsersListParent = flpUsersList.Parent
                Dim leftContainer = pnlLeft
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Prueba de visualización para diagnosticar problemas de renderizado
    ''' </summary>
    Private Sub TestVisualization()
        Try
            If flpUsersList Is Nothing Then Return

            ' Crear una etiqueta de prueba bien visible
            Dim testLabel As New Label()
            testLabel.Text = "TEST VISUAL - Si ves esto, el FlowLayoutPanel funciona"
            testLabel.BackColor = Color.Yellow
            testLabel.ForeColor = Color.Black
            testLabel.AutoSize = True
            testLabel.Font = New Font("Segoe UI", 12, FontStyle.Bold)
            testLabel.Padding = New Padding(10)
            testLabel.Margin = New Padding(10)

            ' Añadir al FlowLayoutPanel
            flpUsersList.Controls.Add(testLabel)

            ' Traer al frente
            testLabel.BringToFront()

            ' Forzar actualización visual
            flpUsersList.Invalidate()
            flpUsersList.Update()
            flpUsersList.PerformLayout()
            flpUsersList.Refresh()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateUsersCount()
        ' Verificar si se necesita invocar en el hilo de UI
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf UpdateUsersCount))
            Return
        End If

        Try
            If lblUsersTitle IsNot Nothing Then
                If _filteredUsers.Count = _users.Count Then
                    lblUsersTitle.Text = $"Usuarios ({_users.Count})"
                Else
                    lblUsersTitle.Text = $"Usuarios ({_filteredUsers.Count} de {_users.Count})"
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub FilterUsers()
        Try
            If String.IsNullOrWhiteSpace(txtSearch.Text) OrElse txtSearch.Text = "Buscar usuarios..." Then
                _filteredUsers = _users.ToList()
            Else
                Dim searchTerm As String = txtSearch.Text.ToLower()
                _filteredUsers = _users.Where(Function(u)
                                                  Return u.Username.ToLower().Contains(searchTerm) OrElse
                                                         u.Role.ToLower().Contains(searchTerm)
                                              End Function).ToList()
            End If

            LoadUsersIntoFlowLayout()
            UpdateUsersCount()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SelectUserCard(user As User)
        Try
            ' Deseleccionar todas las tarjetas
            For Each kvp In _userCards
                kvp.Value.IsSelected = False
            Next

            ' Seleccionar la tarjeta del usuario
            If _userCards.ContainsKey(user) Then
                _userCards(user).IsSelected = True
            End If

            _currentUser = user

            ' Mostrar detalles del usuario y ocultar el mensaje de vacío
            ShowUserDetails()

        Catch ex As Exception
        End Try
    End Sub

#Region "Event Handlers"
    Private Sub TxtSearch_TextChanged(sender As Object, e As EventArgs)
        If txtSearch.Text <> "Buscar usuarios..." Then
            FilterUsers()
        End If
    End Sub

    Private Sub TxtSearch_GotFocus(sender As Object, e As EventArgs)
        If txtSearch.Text = "Buscar usuarios..." Then
            txtSearch.Text = ""
            txtSearch.ForeColor = Color.Black
        End If
    End Sub

    Private Sub TxtSearch_LostFocus(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(txtSearch.Text) Then
            txtSearch.Text = "Buscar usuarios..."
            txtSearch.ForeColor = Color.Gray
        End If
    End Sub

    Private Function ValidateForm() As Boolean
        Try
            If String.IsNullOrWhiteSpace(txtUsername.Text) Then
                MessageBox.Show("El nombre de usuario es requerido", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtUsername.Focus()
                Return False
            End If

            If Not _isEditMode AndAlso String.IsNullOrWhiteSpace(txtPassword.Text) Then
                MessageBox.Show("La contraseña es requerida", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPassword.Focus()
                Return False
            End If

            If Not _isEditMode Then
                If String.IsNullOrWhiteSpace(txtPasswordConfirm.Text) Then
                    MessageBox.Show("La confirmación de contraseña es requerida", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPasswordConfirm.Focus()
                    Return False
                End If

                If Not String.Equals(txtPassword.Text, txtPasswordConfirm.Text) Then
                    MessageBox.Show("Las contraseñas no coinciden", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPasswordConfirm.Focus()
                    Return False
                End If

                If txtPassword.Text.Length < 6 Then
                    MessageBox.Show("La contraseña debe tener al menos 6 caracteres", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPassword.Focus()
                    Return False
                End If
            End If

            If cmbRole.SelectedItem Is Nothing Then
                MessageBox.Show("Seleccione un rol", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cmbRole.Focus()
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    Private Async Sub FrmUsuarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' Primero verificar que los controles base estén inicializados
            Dim flpCheck = flpUsersList
            Dim pnlLeftCheck = pnlLeft
            Dim pnlRightCheck = pnlRight

            If splContent IsNot Nothing Then
                Dim splContentPanel1 = splContent.Panel1
                Dim splContentPanel2 = splContent.Panel2
            End If

            ' Verificar y corregir la jerarquía de controles
            VerifyAndFixControlHierarchy()

            ' Verificar controles y su estado
            VerifyControlHierarchy()

            ' Configurar controles
            SetupControls()

            ' Cargar usuarios de forma asíncrona
            Await LoadUsersAsync()

            ' Inicializar modo visualización (no edición) y ocultar estado de detalles
            SetFormMode(False)

            ' Aplicar estilos según el tema actual
            RefreshThemeStyles()

        Catch ex As Exception
            MessageBox.Show($"Error cargando formulario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Asegura que la base de datos y tabla usuarios existan, las crea si no existen
    ''' </summary>
    Private Async Function EnsureDatabaseExists() As Task
        Try
            ' La callavia.db de Ruta, la misma que usan V1.5 y los servicios de sincronizacion
            Dim dbPath As String = System.IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")

            ' Si la base de datos SQLite ya existe, no hacer nada
            If System.IO.File.Exists(dbPath) Then
                Return
            End If

            UpdateStatus("Creando base de datos...", Color.Orange)

            Try
                Dim dbConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
                If dbConnectionService IsNot Nothing Then
                    Dim currentDbType = dbConnectionService.GetActiveDatabaseType()
                    Dim createTablesSQL As String
                    Dim insertDataSQL As String

                    ' Ajustar SQL según el motor de base de datos
                    If currentDbType = TypeDefinitions.DatabaseType.SQLite Then
                        createTablesSQL = "
                        CREATE TABLE IF NOT EXISTS usuarios (
                            Id INTEGER PRIMARY KEY AUTOINCREMENT,
                            Nombre TEXT NOT NULL UNIQUE,
                            Contraseña TEXT NOT NULL,
                            Rol TEXT NOT NULL,
                            Permisos TEXT,
                            Activo BOOLEAN DEFAULT 1,
                            Creado DATETIME DEFAULT CURRENT_TIMESTAMP,
                            UltimoAcceso DATETIME
                        )"

                        insertDataSQL = "
                        INSERT OR IGNORE INTO usuarios (nombre, contraseña, rol, Permisos, activo) VALUES
                        ('admin', 'admin123', 'Administrador', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', 1),
                        ('Carlos Vega', 'carlos123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', 1),
                        ('Laura Pardo', 'laura123', 'Empleado', 'MOD_PRODUCTOS;VIS_ARQUEO', 1),
                        ('Sofia Ramos', 'sofia123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;VIS_ARQUEO', 1),
                        ('Andres Mejia', 'andres123', 'Empleado', 'MOD_PRODUCTOS;HIST_FACTURAS', 1),
                        ('Felipe Castro', 'felipe123', 'Empleado', 'MOD_PRODUCTOS;HIST_EGRESOS', 1),
                        ('Mario Salas', 'mario123', 'Empleado', 'MOD_PRODUCTOS;VIS_COSTOS', 1)"

                    Else
                        ' Access: usar IDENTITY(1,1) y tipos propios de Access
                        createTablesSQL = "
                            CREATE TABLE usuarios (
                                Id INT IDENTITY(1,1) PRIMARY KEY,
                                Nombre TEXT(255) WITH COMP NOT NULL,
                                Contraseña TEXT(255) WITH COMP NOT NULL,
                                Rol TEXT(50) WITH COMP NOT NULL,
                                Permisos MEMO,
                                Activo YESNO DEFAULT -1,
                                Creado DATETIME,
                                UltimoAcceso DATETIME
                            )"

                        insertDataSQL = "
                            INSERT INTO usuarios (nombre, contraseña, rol, Permisos, activo, Creado) VALUES
                            ('admin', 'admin123', 'Administrador', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', -1, NOW()),
                            ('Carlos Vega', 'carlos123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', -1, NOW()),
                            ('Laura Pardo', 'laura123', 'Empleado', 'MOD_PRODUCTOS;VIS_ARQUEO', -1, NOW()),
                            ('Sofia Ramos', 'sofia123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;VIS_ARQUEO', -1, NOW()),
                            ('Andres Mejia', 'andres123', 'Empleado', 'MOD_PRODUCTOS;HIST_FACTURAS', -1, NOW()),
                            ('Felipe Castro', 'felipe123', 'Empleado', 'MOD_PRODUCTOS;HIST_EGRESOS', -1, NOW()),
                            ('Mario Salas', 'mario123', 'Empleado', 'MOD_PRODUCTOS;VIS_COSTOS', -1, NOW())"
                    End If

                    If currentDbType = TypeDefinitions.DatabaseType.Access Then
                        ' Detectar si la tabla ya existe
                        Dim tableExists As Boolean = False
                        Try
                            Dim checkQuery = "SELECT COUNT(*) FROM usuarios"
                            ' Usar método con fallback automático para detectar tablas existentes
                            Await dbConnectionService.ExecuteQueryWithFallbackAsync(checkQuery, New Dictionary(Of String, Object))
                            tableExists = True
                        Catch
                            ' Si falla la consulta, la tabla no existe
                            tableExists = False
                        End Try

                        ' Si la tabla ya existe, no necesita creación
                        If Not tableExists Then
                            Await dbConnectionService.ExecuteCommandWithFallbackAsync(createTablesSQL, New Dictionary(Of String, Object))
                            Try
                                Await dbConnectionService.ExecuteCommandWithFallbackAsync(insertDataSQL, New Dictionary(Of String, Object))
                            Catch
                            End Try
                        End If
                    Else
                        ' SQLite: CREATE TABLE IF NOT EXISTS e INSERT OR IGNORE se pueden ejecutar siempre
                        Await dbConnectionService.ExecuteCommandWithFallbackAsync(createTablesSQL, New Dictionary(Of String, Object))
                        Await dbConnectionService.ExecuteCommandWithFallbackAsync(insertDataSQL, New Dictionary(Of String, Object))
                    End If
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception
            UpdateStatus($"Error creando base de datos: {ex.Message}", Color.Red)
        End Try
    End Function

    Private Async Function LoadUsersAsync() As Task
        Try

            If _userRepository Is Nothing Then
                UpdateStatus("Error: Repositorio no disponible", Color.Red)
                Return
            End If

            If flpUsersList Is Nothing Then
                UpdateStatus("Error: Control de lista no inicializado", Color.Red)
                Return
            End If

            ' Crear la base de datos y tabla si no existen
            Await EnsureDatabaseExists()

            UpdateStatus("Cargando usuarios...", Color.Blue)

            ' Cargar usuarios activos desde SQLite usando el método optimizado
            _users = Await _userRepository.GetActiveUsersAsync()

            _filteredUsers = _users.ToList()
            If flpUsersList IsNot Nothing Then
                LoadUsersIntoFlowLayout()
                UpdateUsersCount()
                If pnlLeft IsNot Nothing Then pnlLeft.Refresh()

                If _users.Count = 0 Then
                    UpdateStatus("No hay usuarios registrados", Color.Orange)
                Else
                    UpdateStatus($"{_users.Count} usuarios cargados", Color.Green)
                End If
            End If

        Catch ex As Exception
            UpdateStatus($"Error cargando usuarios: {ex.Message}", Color.Red)
            MessageBox.Show($"Error cargando usuarios: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


    Private Async Sub UserCard_Click(sender As Object, e As EventArgs)
        Try
            ' Obtener el usuario de la tarjeta clickeada
            Dim clickedCard = DirectCast(sender, UserCard)
            Dim selectedUser = _userCards.FirstOrDefault(Function(kvp) kvp.Value Is clickedCard).Key

            If selectedUser IsNot Nothing Then
                ' Seleccionar la tarjeta visualmente
                SelectUserCard(selectedUser)

                ' Cargar los detalles del usuario seleccionado
                Await LoadSelectedUser(selectedUser)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Async Sub UserCard_DoubleClick(sender As Object, e As EventArgs)
        Try
            ' Obtener el usuario de la tarjeta clickeada
            Dim clickedCard = DirectCast(sender, UserCard)
            Dim selectedUser = _userCards.FirstOrDefault(Function(kvp) kvp.Value Is clickedCard).Key

            If selectedUser IsNot Nothing Then
                ' Seleccionar la tarjeta visualmente
                SelectUserCard(selectedUser)

                ' Cargar los detalles del usuario seleccionado
                Await LoadSelectedUser(selectedUser)

                ' Activar modo edición con un doble click
                SetFormMode(True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Async Function LoadSelectedUser(user As User) As Task
        Try
            ' CRÍTICO: Asegurar que el panel de detalles se active correctamente
            _currentUser = user

            ' Mostrar el panel de detalles y ocultar el mensaje vacío
            If pnlEmptyState IsNot Nothing Then
                pnlEmptyState.Visible = False
            End If

            If tcUserDetails IsNot Nothing Then
                tcUserDetails.Visible = True
                tcUserDetails.BringToFront()
            End If

            If pnlRight IsNot Nothing Then
                For i As Integer = 0 To pnlRight.Controls.Count - 1
                    Dim ctrl As Control = pnlRight.Controls(i)
                Next
            End If

            ' Llamar ShowUserDetails una vez para asegurar visibilidad
            ShowUserDetails()

            ' Cargar información del usuario con chequeo de nulos
            If txtUsername IsNot Nothing Then txtUsername.Text = user.Username
            If txtPassword IsNot Nothing Then txtPassword.Text = "****"
            user.PasswordHash = Nothing ' La clave solo cambia en su pestaña: guardar o desactivar no reescribe la cargada
            If cmbRole IsNot Nothing Then cmbRole.Text = user.Role
            If chkActive IsNot Nothing Then chkActive.Checked = user.IsActive

            If lblUltimoAccesoValue IsNot Nothing Then
                If user.LastLoginAt.HasValue Then
                    lblUltimoAccesoValue.Text = user.LastLoginAt.Value.ToString("dd/MM/yyyy HH:mm")
                Else
                    lblUltimoAccesoValue.Text = "Nunca"
                End If
            End If

            ' Asegurarse de que el DataGridView de permisos esté listo para mostrar permisos
            Dim permissions As New List(Of String)

            Try

                ' Obtener permisos REALES directamente de la base de datos
                Dim permissionService = DependencyContainer.Instance.Resolve(Of PermissionService)()
                Dim userTable As DataTable = Await permissionService.LoadUserPermissionsAsync(user.Username)

                If userTable IsNot Nothing AndAlso userTable.Rows.Count > 0 Then
                    Dim userRow = userTable.Rows(0)

                    ' PASO 1: Detectar permisos individuales marcados como "Si" en columnas
                    Dim columnPermissionMapping As String() = {
                        "Modificar_Productos", "Modificar_Daños", "Modificar_Facturas", "Modificar_Egresos",
                        "Historial_Facturas", "Historial_Egresos", "Historial_Arqueo", "Ajustes_Inventario",
                        "Ajustes_Ventas", "Ajustes_Arqueo", "Modificar_Arqueos", "Visualizar_Totales",
                        "Visualizar_Costos", "Egresos_Inventariados", "Visualizar_Arqueo",
                        "Modificar_Refrigerios", "Modificar_Asignaciones"
                    }

                    ' Mapeo de nombres de columnas a códigos de permisos del sistema
                    Dim columnToSystemPermission As New Dictionary(Of String, String) From {
                        {"Modificar_Productos", "MOD_PRODUCTOS"},
                        {"Modificar_Daños", "MOD_DAÑOS"},
                        {"Modificar_Facturas", "MOD_FACTURAS"},
                        {"Modificar_Egresos", "MOD_EGRESOS"},
                        {"Historial_Facturas", "HIST_FACTURAS"},
                        {"Historial_Egresos", "HIST_EGRESOS"},
                        {"Historial_Arqueo", "HIST_ARQUEO"},
                        {"Ajustes_Inventario", "AJUST_INVENTARIO"},
                        {"Ajustes_Ventas", "AJUST_VENTAS"},
                        {"Ajustes_Arqueo", "AJUST_ARQUEO"},
                        {"Modificar_Arqueos", "MOD_ARQUEOS"},
                        {"Visualizar_Totales", "VIS_TOTALES"},
                        {"Visualizar_Costos", "VIS_COSTOS"},
                        {"Egresos_Inventariados", "EGR_INVENTARIADOS"},
                        {"Visualizar_Arqueo", "VIS_ARQUEO"},
                        {"Modificar_Refrigerios", "MOD_REFRIGERIOS"},
                        {"Modificar_Asignaciones", "MOD_ASIGNACIONES"}
                    }

                    ' Detectar permisos marcados como "Si"
                    For Each columnName In columnPermissionMapping
                        If userTable.Columns.Contains(columnName) Then
                            Dim columnValue As String = userRow(columnName).ToString()

                            ' Si el valor es "Si" o similar, añadir el permiso del sistema (con validación)
                            If String.Equals(columnValue, "Si", StringComparison.OrdinalIgnoreCase) OrElse
                               String.Equals(columnValue, "Sí", StringComparison.OrdinalIgnoreCase) OrElse
                               columnValue = "1" OrElse columnValue = "-1" Then

                                If columnToSystemPermission.ContainsKey(columnName) Then
                                    permissions.Add(columnToSystemPermission(columnName))
                                End If
                            End If
                        End If
                    Next

                    ' PASO 2: Detectar categorías principales del campo "Permisos" (como "todos", "ventas", etc.)
                    If userTable.Columns.Contains("Permisos") Then
                        Dim permisosText As String = userRow("Permisos").ToString()

                        If Not String.IsNullOrEmpty(permisosText) Then
                            Dim permisosList = permisosText.Split(";"c).Where(Function(p) Not String.IsNullOrWhiteSpace(p)).ToList()

                            For Each permiso In permisosList
                                Dim permisoTrimmed = permiso.Trim()

                                ' Evitar duplicados
                                If Not permissions.Contains(permisoTrimmed) Then
                                    permissions.Add(permisoTrimmed)
                                End If
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

            ' Mapear permisos de la base de datos al formato del sistema
            Dim mappedPermissions As List(Of String) = MapDatabasePermissionsToSystemPermissions(permissions)

            ' Establecer los permisos en el DataGridView para que aparezcan marcados los ya asignados
            ' Pero asegurarse de que no estén en modo edición - Force _permissionsEditMode to False

            _permissionsEditMode = False
            _originalPermissions = mappedPermissions.ToList()

            ' Marcar en el DataGridView los permisos mapeados
            SetSelectedPermissions(mappedPermissions)

            ' Asegurarse de que el modo edición esté desactivado para el DataGridView
            SetPermissionsEditMode(False)

            ' FORZAR recarga de permisos y categorías si están vacías
            If dgvPermissions IsNot Nothing AndAlso dgvPermissions.Rows.Count = 0 Then
                LoadPermissionsData()
            End If

            If flpPermissionCategories IsNot Nothing AndAlso flpPermissionCategories.Controls.Count = 0 Then
                LoadPermissionCategories()
            End If

            ' Forzar redibujado para mostrar los datos
            If tpInformation IsNot Nothing Then
                tpInformation.Invalidate()
                tpInformation.Update()
                tpInformation.Refresh()
            End If

            If tcUserDetails IsNot Nothing Then
                tcUserDetails.Invalidate()
                tcUserDetails.Update()
                tcUserDetails.Refresh()
            End If

            If pnlRight IsNot Nothing Then
                pnlRight.Invalidate()
                pnlRight.Update()
                pnlRight.Refresh()
            End If

        Catch ex As Exception
            MessageBox.Show($"Error cargando usuario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Async Function CreateUserAsync() As Task
        Try
            Dim username As String = txtUsername.Text.Trim()
            Dim role As String = cmbRole.SelectedItem.ToString()
            Dim isActive As Boolean = chkActive.Checked

            ' Crear nuevo usuario directamente en SQLite
            Dim newUser As New User(username, "Usuario", role) With {
                .PasswordHash = PasswordHasher.HashPassword(txtPassword.Text),
                .IsActive = isActive,
                .CreatedAt = DateTime.Now
            }

            ' Crear usuario inicial sin permisos - los permisos se gestionan después
            ' El usuario se creará primero con permisos básicos y luego se darán permisos granulares
            Await _userRepository.CreateAsync(newUser)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Async Function UpdateUserAsync() As Task
        Try
            If _currentUser Is Nothing Then Exit Function

            ' Actualizar datos del usuario en SQLite
            _currentUser.Role = cmbRole.SelectedItem.ToString()
            _currentUser.IsActive = chkActive.Checked

            Dim success = Await _userRepository.UpdateAsync(_currentUser)
            If Not success Then
                Throw New Exception("No se pudieron actualizar los datos del usuario")
            End If

            Await SaveUsernameAsync(_currentUser, txtUsername.Text.Trim())

        Catch ex As Exception
            Throw
        End Try
    End Function

    ' Columnas Si/No de Usuarios que lee el inicio de sesión (Usuario_Permisos), por código de permiso
    Private Shared ReadOnly PermissionColumns As New Dictionary(Of String, String) From {
        {"MOD_PRODUCTOS", "Modificar_Productos"}, {"MOD_DAÑOS", "Modificar_Daños"}, {"MOD_FACTURAS", "Modificar_Facturas"},
        {"MOD_EGRESOS", "Modificar_Egresos"}, {"HIST_FACTURAS", "Historial_Facturas"}, {"HIST_EGRESOS", "Historial_Egresos"},
        {"HIST_ARQUEO", "Historial_Arqueo"}, {"AJUST_INVENTARIO", "Ajustes_Inventario"}, {"AJUST_VENTAS", "Ajustes_Ventas"},
        {"AJUST_ARQUEO", "Ajustes_Arqueo"}, {"MOD_ARQUEOS", "Modificar_Arqueos"}, {"VIS_TOTALES", "Visualizar_Totales"},
        {"VIS_COSTOS", "Visualizar_Costos"}, {"EGR_INVENTARIADOS", "Egresos_Inventariados"}, {"VIS_ARQUEO", "Visualizar_Arqueo"},
        {"MOD_REFRIGERIOS", "Modificar_Refrigerios"}, {"MOD_ASIGNACIONES", "Modificar_Asignaciones"}}

    ' UpdateAsync busca la fila por el nombre cargado: un nombre editado se guarda aparte
    Friend Shared Async Function SaveUsernameAsync(user As User, nombre As String) As Task
        If String.Equals(nombre, user.Username) Then Return
        Await DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)().ExecuteCommandWithFallbackAsync("UPDATE Usuarios SET Nombre = @Nuevo WHERE Nombre = @Nombre", New Dictionary(Of String, Object) From {{"@Nuevo", nombre}, {"@Nombre", user.Username}})
        user.Username = nombre
    End Function

    Friend Shared Async Function SavePermissionsAsync(username As String, permissions As List(Of String)) As Task
        Dim parameters As New Dictionary(Of String, Object)
        For Each kvp In PermissionColumns
            parameters.Add("@p" & parameters.Count, If(permissions.Contains(kvp.Key), "Si", "No"))
        Next
        parameters.Add("@Username", username)
        Dim updateSQL As String = "UPDATE Usuarios SET " & String.Join(", ", PermissionColumns.Values.Select(Function(c, i) c & " = @p" & i)) & " WHERE Nombre = @Username"
        Await DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)().ExecuteCommandWithFallbackAsync(updateSQL, parameters)
    End Function

    Private Async Function SaveUserAsync() As Task
        Try
            If Not ValidateForm() Then Return

            UpdateStatus("Guardando usuario...", Color.Blue)

            ' Obtener los permisos actuales SOLO si hay un usuario seleccionado
            ' Si no hay usuario seleccionado, el nuevo usuario SIEMPRE inicia sin permisos
            If _isEditMode AndAlso _permissionsEditMode Then
                ' Usuario existente en modo edición - obtener permisos actuales
                Dim currentPermissions As List(Of String) = GetCurrentSelectedPermissions()
                Dim databasePermissions As List(Of String) = ConvertSystemPermissionsToDatabaseFormat(currentPermissions)
                Await SavePermissionsAsync(_currentUser.Username, currentPermissions)
            End If

            ' Verificamos si es un usuario nuevo o existente
            If _isEditMode Then
                ' ACTUALIZAR USUARIO EXISTENTE CON SQLITE
                Await UpdateUserAsync()
            Else
                ' CREAR NUEVO USUARIO CON SQLITE
                Await CreateUserAsync() ' Solo crea el usuario, no aplica permisos
                Await SavePermissionsAsync(txtUsername.Text.Trim(), New List(Of String)) ' Inicia sin permisos (todos "No")
            End If

            ' Recargar usuarios
            Await LoadUsersAsync()

            ' Salir de modo edición y regresar a modo visualización
            _isEditMode = False
            SetPermissionsEditMode(False) ' Desactivar modo edición de permisos

            UpdateStatus("Usuario guardado correctamente", Color.Green)
            MessageBox.Show("Usuario guardado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            UpdateStatus($"Error guardando usuario: {ex.Message}", Color.Red)
            MessageBox.Show($"Error guardando usuario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Async Sub DeleteSelectedUser()
        Try
            If _currentUser Is Nothing Then Exit Sub

            If MessageBox.Show("¿Está seguro de que desea eliminar este usuario?",
                              "Confirmar Eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                UpdateStatus("Eliminando usuario...", Color.Blue)

                ' Marcar como inactivo en lugar de eliminar físicamente usando SQLite
                _currentUser.IsActive = False
                Await _userRepository.UpdateAsync(_currentUser)

                Await LoadUsersAsync()
                ClearForm() ' Esto también mostrará el estado vacío
                UpdateStatus("Usuario eliminado correctamente", Color.Green)
                MessageBox.Show("Usuario eliminado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            UpdateStatus($"Error eliminando usuario: {ex.Message}", Color.Red)
            MessageBox.Show($"Error eliminando usuario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnNewUser_Click(sender As Object, e As EventArgs) Handles btnNewUser.Click
        Try
            ClearForm()
            SetFormMode(True)
            _isEditMode = False ' Creación: no hay usuario existente que actualizar
            ShowUserDetails() ' Muestra el panel de detalles en modo creación
            If txtUsername IsNot Nothing Then txtUsername.Focus()
            UpdateStatus("Modo creación - Complete los datos del nuevo usuario", Color.Blue)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            ' Si está abierto el modo edición de permisos, restaurar permisos originales
            If _isEditMode AndAlso _permissionsEditMode Then
                RestoreOriginalPermissions()
            End If

            ' Cambiar a modo visualización
            SetFormMode(False)
        Catch ex As Exception
            SetFormMode(False) ' Forzar modo visualización en caso de error
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        DeleteSelectedUser()
    End Sub

    Private Async Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            UpdateStatus("Actualizando lista de usuarios...", Color.Blue)
            Await LoadUsersAsync()
            UpdateStatus("Lista actualizada", Color.Green)
        Catch ex As Exception
            UpdateStatus($"Error actualizando lista: {ex.Message}", Color.Red)
        End Try
    End Sub

    Private Async Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Await SaveUserAsync()
    End Sub

    Private Async Sub btnChangePassword_Click(sender As Object, e As EventArgs) Handles btnChangePassword.Click
        Try
            If _currentUser Is Nothing Then
                MessageBox.Show("Seleccione un usuario primero", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            If String.IsNullOrWhiteSpace(txtPassword.Text) OrElse String.IsNullOrWhiteSpace(txtPasswordConfirm.Text) Then
                MessageBox.Show("Complete ambos campos de contraseña", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPassword.Focus()
                Return
            End If

            If Not String.Equals(txtPassword.Text, txtPasswordConfirm.Text) Then
                MessageBox.Show("Las contraseñas no coinciden", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPasswordConfirm.Focus()
                Return
            End If

            If txtPassword.Text.Length < 6 Then
                MessageBox.Show("La contraseña debe tener al menos 6 caracteres", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPassword.Focus()
                Return
            End If

            UpdateStatus("Cambiando contraseña...", Color.Blue)

            Dim success = Await ChangePasswordAsync(_currentUser.Username, txtPassword.Text)
            If success Then
                txtPassword.Clear()
                txtPasswordConfirm.Clear()
                UpdateStatus("Contraseña cambiada correctamente", Color.Green)
                MessageBox.Show("Contraseña cambiada correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                UpdateStatus("Error cambiando contraseña", Color.Red)
                MessageBox.Show("No se pudo cambiar la contraseña", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            UpdateStatus($"Error cambiando contraseña: {ex.Message}", Color.Red)
            MessageBox.Show($"Error cambiando contraseña: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Async Function ChangePasswordAsync(username As String, newPassword As String) As Task(Of Boolean)
        Try
            Dim dbConnectionService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()

            Dim updateSQL As String = "UPDATE Usuarios SET Contraseña = @Password WHERE Nombre = @Username"
            Dim parameters As New Dictionary(Of String, Object) From {
                {"@Password", PasswordHasher.HashPassword(newPassword)},
                {"@Username", username}
            }

            Dim result As Integer = Await dbConnectionService.ExecuteCommandWithFallbackAsync(updateSQL, parameters)

            Return result > 0
        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Async Sub tcUserDetails_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tcUserDetails.SelectedIndexChanged
        Try
            If tcUserDetails Is Nothing OrElse _currentUser Is Nothing Then Return

            Dim selectedTab As TabPage = tcUserDetails.SelectedTab
            If selectedTab Is Nothing Then Return

            Select Case selectedTab.Name
                Case "tpInformation"
                    ' Información del usuario
                    If agentHelpPanel IsNot Nothing Then
                        agentHelpPanel.AddChatMessage("Sistema", "En esta pestaña puedes editar la información básica del usuario: nombre, rol y estado.", Color.Blue)
                    End If

                Case "tpPermissions"
                    ' Asegurarnos de que las categorías se muestren correctamente
                    If dgvPermissions IsNot Nothing AndAlso dgvPermissions.Rows.Count = 0 Then
                        LoadPermissionsData()
                    End If

                    If flpPermissionCategories IsNot Nothing AndAlso flpPermissionCategories.Controls.Count = 0 Then
                        LoadPermissionCategories()
                    End If

                    ' Obtener permisos de la base de datos (no hay cache, siempre consulta directa)
                    If _currentUser IsNot Nothing Then
                        ' OBTENER TODOS LOS PERMISOS REALES (columnas + campo Permisos)
                        Dim permissions As New List(Of String)

                        Try
                            Dim permissionService = DependencyContainer.Instance.Resolve(Of PermissionService)()
                            Dim userTable As DataTable = Await permissionService.LoadUserPermissionsAsync(_currentUser.Username)

                            If userTable IsNot Nothing AndAlso userTable.Rows.Count > 0 Then
                                Dim userRow = userTable.Rows(0)

                                ' PASO 1: Detectar permisos individuales marcados como "Si" en columnas
                                Dim columnPermissionMapping As String() = {
                                    "Modificar_Productos", "Modificar_Daños", "Modificar_Facturas", "Modificar_Egresos",
                                    "Historial_Facturas", "Historial_Egresos", "Historial_Arqueo", "Ajustes_Inventario",
                                    "Ajustes_Ventas", "Ajustes_Arqueo", "Modificar_Arqueos", "Visualizar_Totales",
                                    "Visualizar_Costos", "Egresos_Inventariados", "Visualizar_Arqueo",
                                    "Modificar_Refrigerios", "Modificar_Asignaciones"
                                }

                                ' Mapeo de nombres de columnas a códigos de permisos del sistema
                                Dim columnToSystemPermission As New Dictionary(Of String, String) From {
                                    {"Modificar_Productos", "MOD_PRODUCTOS"},
                                    {"Modificar_Daños", "MOD_DAÑOS"},
                                    {"Modificar_Facturas", "MOD_FACTURAS"},
                                    {"Modificar_Egresos", "MOD_EGRESOS"},
                                    {"Historial_Facturas", "HIST_FACTURAS"},
                                    {"Historial_Egresos", "HIST_EGRESOS"},
                                    {"Historial_Arqueo", "HIST_ARQUEO"},
                                    {"Ajustes_Inventario", "AJUST_INVENTARIO"},
                                    {"Ajustes_Ventas", "AJUST_VENTAS"},
                                    {"Ajustes_Arqueo", "AJUST_ARQUEO"},
                                    {"Modificar_Arqueos", "MOD_ARQUEOS"},
                                    {"Visualizar_Totales", "VIS_TOTALES"},
                                    {"Visualizar_Costos", "VIS_COSTOS"},
                                    {"Egresos_Inventariados", "EGR_INVENTARIADOS"},
                                    {"Visualizar_Arqueo", "VIS_ARQUEO"},
                                    {"Modificar_Refrigerios", "MOD_REFRIGERIOS"},
                                    {"Modificar_Asignaciones", "MOD_ASIGNACIONES"}
                                }

                                ' Detectar permisos marcados como "Si"
                                For Each columnName In columnPermissionMapping
                                    If userTable.Columns.Contains(columnName) Then
                                        Dim columnValue As String = userRow(columnName).ToString()

                                        ' Si el valor es "Si" o similar, añadir el permiso del sistema (con validación)
                                        If String.Equals(columnValue, "Si", StringComparison.OrdinalIgnoreCase) OrElse
                                           String.Equals(columnValue, "Sí", StringComparison.OrdinalIgnoreCase) OrElse
                                           columnValue = "1" OrElse columnValue = "-1" Then

                                            If columnToSystemPermission.ContainsKey(columnName) Then
                                                permissions.Add(columnToSystemPermission(columnName))
                                            End If
                                        End If
                                    End If
                                Next

                                ' PASO 2: Detectar categorías principales del campo "Permisos" (como "todos", "ventas", etc.)
                                If userTable.Columns.Contains("Permisos") Then
                                    Dim permisosText As String = userRow("Permisos").ToString()

                                    If Not String.IsNullOrEmpty(permisosText) Then
                                        Dim permisosList = permisosText.Split(";"c).Where(Function(p) Not String.IsNullOrWhiteSpace(p)).ToList()

                                        For Each permiso In permisosList
                                            Dim permisoTrimmed = permiso.Trim()

                                            ' Evitar duplicados
                                            If Not permissions.Contains(permisoTrimmed) Then
                                                permissions.Add(permisoTrimmed)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                        Catch ex As Exception

                        End Try

                        ' Mapear permisos de la base de datos al formato del sistema
                        Dim mappedPermissions As List(Of String) = MapDatabasePermissionsToSystemPermissions(permissions)

                        ' Marcar en el DataGridView los permisos mapeados
                        SetSelectedPermissions(mappedPermissions)
                    End If

                    If agentHelpPanel IsNot Nothing Then
                        agentHelpPanel.AddChatMessage("Sistema", "Aquí puedes gestionar los permisos del usuario. Selecciona las categorías y permisos específicos que deseas otorgar.", Color.Blue)
                    End If

                Case "tpPassword"
                    ' Cambiar clave
                    If txtPassword IsNot Nothing Then txtPassword.Clear()
                    If txtPasswordConfirm IsNot Nothing Then txtPasswordConfirm.Clear()
                    If agentHelpPanel IsNot Nothing Then
                        agentHelpPanel.AddChatMessage("Sistema", "Usa esta pestaña para cambiar la contraseña del usuario. Asegúrate de que ambas contraseñas coincidan.", Color.Blue)
                    End If

                Case "tpBusinesses"
                    ' Negocios asignados
                    If agentHelpPanel IsNot Nothing Then
                        agentHelpPanel.AddChatMessage("Sistema", "La gestión de negocios está disponible en la versión web de la aplicación.", Color.Blue)
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
