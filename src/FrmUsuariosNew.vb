Option Compare Text

Imports Callavia.Services
Imports System.ComponentModel

''' <summary>
''' Formulario moderno para gestión de usuarios
''' Migrado a Clean Architecture siguiendo patrones EstadosResultadosNew
''' Integrado con DependencyContainer y Repository Pattern
''' </summary>
Public Class FrmUsuariosNew
            Inherits DpiFormBaseOptimized

    Private Class PermissionInfo
        Public Property Id As String
        Public Property Category As String
        Public Property Name As String
        Public Property Description As String
    End Class

    ' Servicios inyectados via DependencyContainer
    Private _userService As Object ' IUserService - temporal hasta implementar servicios específicos
    Private _userRepository As IUserRepository
    Private _logger As Object ' ILogger - temporal hasta implementar interface
    Private _currentUser As User
    Private _isEditMode As Boolean = False
    Private _users As New List(Of User)
    Private _permissionsEditMode As Boolean = False
    Private _originalPermissions As List(Of String) = Nothing

#Region "Constructor y Dispose"

    Public Sub New()
        InitializeComponent()

        ' Configurar DPI automático
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)

        ' Aplicar estilos modernos
        EnableThemeStyles(Nothing)

        ' Inicializar servicios Clean Architecture
        InitializeCleanArchitecture()
    End Sub

#End Region

#Region "Theme Support"

    Protected Overrides Function GetThemeButtons() As Dictionary(Of Button, ButtonThemeType)
        Dim buttons As New Dictionary(Of Button, ButtonThemeType)

        ' Botones principales - Azul
        If btnSave IsNot Nothing Then buttons(btnSave) = ButtonThemeType.Primary
        If btnAdd IsNot Nothing Then buttons(btnAdd) = ButtonThemeType.Primary
        If btnEdit IsNot Nothing Then buttons(btnEdit) = ButtonThemeType.Primary
        If btnRefresh IsNot Nothing Then buttons(btnRefresh) = ButtonThemeType.Primary

        ' Botón cancelar - Gris
        If btnCancel IsNot Nothing Then buttons(btnCancel) = ButtonThemeType.Secondary

        ' Botón eliminar - Rojo
        If btnDelete IsNot Nothing Then buttons(btnDelete) = ButtonThemeType.Danger

        Return buttons
    End Function

    Protected Overrides Function GetThemeTitles() As List(Of Label)
        Dim titles As New List(Of Label)
        FindThemeTitlesRecursive(Me.Controls, titles)
        Return titles
    End Function

    Private Sub FindThemeTitlesRecursive(controls As Control.ControlCollection, resultado As List(Of Label))
        For Each ctrl As Control In controls
            If TypeOf ctrl Is Label Then
                Dim lbl As Label = CType(ctrl, Label)
                ' Criterio 1: Tag = "Titulo Control"
                If lbl.Tag IsNot Nothing AndAlso lbl.Tag.ToString() = "Titulo Control" Then
                    resultado.Add(lbl)
                    ' Criterio 2: Texto en bold y tamaño >= 12
                ElseIf lbl.Font IsNot Nothing AndAlso lbl.Font.Bold AndAlso lbl.Font.Size >= 12 Then
                    resultado.Add(lbl)
                End If
            End If

            ' Búsqueda recursiva en controles hijos
            If ctrl.HasChildren Then
                FindThemeTitlesRecursive(ctrl.Controls, resultado)
            End If
        Next
    End Sub


    ' MÉTODO TEMPORAL: Para debug de colores de tema
    Public Sub ActualizarColoresTema()
        ' Refrescar estilos usando método base optimizado
        Me.RefreshThemeStyles()

        Console.WriteLine("⚠️ ActualizarColoresTema: Estilos de DataGridView desactivados temporalmente")
    End Sub


    ''' <summary>
    ''' NUEVO: Aplicar estilos explícitamente para garantizar consistencia
    ''' </summary>
    Private Sub ApplyDataGridViewStylesExplicit()
        Try
            Console.WriteLine("⚠️ ApplyDataGridViewStylesExplicit: Estilos desactivados temporalmente para debugging")
        Catch ex As Exception
            Console.WriteLine($"Error aplicando estilos explícitos al DataGridView: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' NUEVO: Verificar y corregir periódicamente que los estilos se estén aplicando correctamente
    ''' </summary>
    Private Sub VerifyAndCorrectDataGridViewStyles()
        Try
            Console.WriteLine("⚠️ VerifyAndCorrectDataGridViewStyles: Estilos desactivados temporalmente para debugging")

        Catch ex As Exception
            Console.WriteLine($"Error en VerifyAndCorrectDataGridViewStyles: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' NUEVO: Evento Shown que aplicará estilos después de que el formulario esté completamente visible
    ''' </summary>
    Private Sub FrmUsuariosNew_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            Console.WriteLine("⚠️ FrmUsuariosNew_Shown: Estilos de DataGridView desactivados temporalmente")
        Catch ex As Exception
            Console.WriteLine($"Error en FrmUsuariosNew_Shown: {ex.Message}")
        End Try
    End Sub
#End Region

#Region "Initialization"

    Private Sub InitializeCleanArchitecture()
        Try
            Console.WriteLine("FrmUsuariosNew.InitializeCleanArchitecture: Inicializando Clean Architecture")

            ' Asegurar que los servicios de autenticación estén configurados
            DependencyContainer.ConfigureAuthenticationServices()
            Console.WriteLine("FrmUsuariosNew.InitializeCleanArchitecture: Servicios de autenticación configurados")

            ' Obtener dependencias del contenedor
            If DependencyContainer.Instance.IsRegistered(Of IUserRepository)() Then
                _userRepository = DependencyContainer.Instance.Resolve(Of IUserRepository)()
                Console.WriteLine($"FrmUsuariosNew.InitializeCleanArchitecture: UserRepository obtenido - {(_userRepository IsNot Nothing)}")
            Else
                Console.WriteLine("FrmUsuariosNew.InitializeCleanArchitecture: UserRepository no registrado")
                MessageBox.Show("Error: UserRepository no está registrado en el contenedor de dependencias", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Console.WriteLine("FrmUsuariosNew.InitializeCleanArchitecture: Clean Architecture inicializado")
        Catch ex As Exception
            Console.WriteLine($"FrmUsuariosNew.InitializeCleanArchitecture: Error - {ex.Message}")
            Console.WriteLine($"FrmUsuariosNew.InitializeCleanArchitecture: StackTrace - {ex.StackTrace}")
            MessageBox.Show($"Error inicializando Clean Architecture: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ApplyStyles()
        Try
            Me.BackColor = Color.White

            ' Los estilos ya se aplican automáticamente desde el Designer
            Console.WriteLine("Estilos aplicados correctamente")
        Catch ex As Exception
            Console.WriteLine($"Error aplicando estilos: {ex.Message}")
        End Try
    End Sub

    Private Sub SetupControls()
        Try
            ' Configurar ComboBox de roles
            cmbRole.Items.Clear()
            cmbRole.Items.AddRange(New Object() {"Administrador", "Empleado", "Propietario"})
            cmbRole.SelectedIndex = 1 ' Empleado por defecto

            ' Configurar DataGridView
            dgvUsers.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvUsers.MultiSelect = False
            dgvUsers.ReadOnly = True
            dgvUsers.AllowUserToAddRows = False
            dgvUsers.AllowUserToDeleteRows = False

            ' Configurar DataGridView de permisos
            SetupPermissionsDataGrid()

            Console.WriteLine("Controles configurados correctamente")
        Catch ex As Exception
            Console.WriteLine($"Error configurando controles: {ex.Message}")
        End Try
    End Sub

    Private Sub SetupPermissionsDataGrid()
        Try
            ' Configurar propiedades del DataGridView
            dgvPermissions.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvPermissions.MultiSelect = False
            dgvPermissions.ReadOnly = False ' Permitir edición para los checkboxes
            dgvPermissions.AllowUserToAddRows = False
            dgvPermissions.AllowUserToDeleteRows = False
            dgvPermissions.AllowUserToResizeRows = False

            ' Configurar columnas para que no sean editables excepto checkboxes
            colCategory.ReadOnly = True
            colPermission.ReadOnly = True
            colDescription.ReadOnly = True
            colAccess.ReadOnly = False


            ' Cargar datos de permisos
            LoadPermissionsData()

            Console.WriteLine("DataGridView de permisos configurado correctamente")
        Catch ex As Exception
            Console.WriteLine($"Error configurando DataGridView de permisos: {ex.Message}")
        End Try
    End Sub

    Private Sub LoadPermissionsData()
        Try
            ' Limpiar datos existentes
            dgvPermissions.Rows.Clear()

            ' Definir permisos con sus categorías y descripciones
            Dim permissions As New List(Of PermissionInfo) From {
                New PermissionInfo With {.Id = "MOD_PRODUCTOS", .Category = "INVENTARIO", .Name = "Modificar Productos", .Description = "Permite crear, editar y eliminar productos"},
                New PermissionInfo With {.Id = "MOD_DAÑOS", .Category = "INVENTARIO", .Name = "Modificar Daños", .Description = "Permite registrar y gestionar daños de productos"},
                New PermissionInfo With {.Id = "AJUST_INVENTARIO", .Category = "INVENTARIO", .Name = "Ajustes de Inventario", .Description = "Permite realizar ajustes de inventario"},
                New PermissionInfo With {.Id = "EGR_INVENTARIADOS", .Category = "INVENTARIO", .Name = "Egresos Inventariados", .Description = "Permite gestionar egresos inventariados"},
                New PermissionInfo With {.Id = "MOD_FACTURAS", .Category = "VENTAS", .Name = "Modificar Facturas", .Description = "Permite crear, editar y anular facturas"},
                New PermissionInfo With {.Id = "HIST_FACTURAS", .Category = "VENTAS", .Name = "Historial de Facturas", .Description = "Permite ver el historial de facturas"},
                New PermissionInfo With {.Id = "AJUST_VENTAS", .Category = "VENTAS", .Name = "Ajustes de Ventas", .Description = "Permite realizar ajustes en ventas"},
                New PermissionInfo With {.Id = "MOD_ARQUEOS", .Category = "ARQUEO", .Name = "Modificar Arqueos", .Description = "Permite crear y modificar arqueos de caja"},
                New PermissionInfo With {.Id = "HIST_ARQUEO", .Category = "ARQUEO", .Name = "Historial de Arqueo", .Description = "Permite ver el historial de arqueos"},
                New PermissionInfo With {.Id = "VIS_ARQUEO", .Category = "ARQUEO", .Name = "Visualizar Arqueo", .Description = "Permite visualizar información de arqueo"},
                New PermissionInfo With {.Id = "AJUST_ARQUEO", .Category = "ARQUEO", .Name = "Ajustes de Arqueo", .Description = "Permite realizar ajustes en arqueos"},
                New PermissionInfo With {.Id = "MOD_EGRESOS", .Category = "FINANCIERO", .Name = "Modificar Egresos", .Description = "Permite crear, editar y eliminar egresos"},
                New PermissionInfo With {.Id = "HIST_EGRESOS", .Category = "FINANCIERO", .Name = "Historial de Egresos", .Description = "Permite ver el historial de egresos"},
                New PermissionInfo With {.Id = "VIS_TOTALES", .Category = "FINANCIERO", .Name = "Visualizar Totales", .Description = "Permite visualizar totales financieros"},
                New PermissionInfo With {.Id = "VIS_COSTOS", .Category = "FINANCIERO", .Name = "Visualizar Costos", .Description = "Permite visualizar costos y márgenes"},
                New PermissionInfo With {.Id = "MOD_REFRIGERIOS", .Category = "ESPECIALES", .Name = "Modificar Refrigerios", .Description = "Permite gestionar refrigerios"},
                New PermissionInfo With {.Id = "MOD_ASIGNACIONES", .Category = "ESPECIALES", .Name = "Modificar Asignaciones", .Description = "Permite gestionar asignaciones"}
            }

            ' Agrupar permisos por categoría y llenar el DataGridView
            Dim groupedPermissions = permissions.GroupBy(Function(p) p.Category).OrderBy(Function(g) g.Key)

            For Each categoryGroup In groupedPermissions
                For Each permission In categoryGroup.OrderBy(Function(p) p.Name)
                    Dim rowIndex = dgvPermissions.Rows.Add()
                    Dim row = dgvPermissions.Rows(rowIndex)

                    ' Agregar icono a la categoría
                    row.Cells("colCategory").Value = GetCategoryIcon(permission.Category) & permission.Category
                    row.Cells("colPermission").Value = permission.Name
                    row.Cells("colDescription").Value = permission.Description
                    row.Cells("colAccess").Value = False
                    row.Tag = permission.Id ' Guardar el ID del permiso en el Tag

                    ' Aplicar color azul oscuro específico a la fila de categoría usando nuevo sistema de temas
                    Dim iconFormat As String = GetCategoryIcon(permission.Category)
                    ' Usar colores azul oscuro consistentes para la categoría (alternando para contraste)
                    Dim darkColors = GetConsistentDarkBlueColors()
                    Dim categoryBackColor As Color = If(rowIndex Mod 2 = 0, darkColors.color1, darkColors.color2)
                    Dim categoryForeColor As Color = Color.FromArgb(0, 120, 215)

                    row.Cells("colCategory").Style.BackColor = categoryBackColor
                    row.Cells("colCategory").Style.ForeColor = Color.White
                    row.Cells("colCategory").Style.SelectionBackColor = categoryForeColor
                    row.Cells("colCategory").Style.SelectionForeColor = Color.White
                    row.Cells("colCategory").Style.Font = New Font("Segoe UI", 9, FontStyle.Bold)

                    ' Aplicar color blanco a la columna descripción
                    row.Cells("colDescription").Style.ForeColor = Color.White
                    row.Cells("colDescription").Style.SelectionForeColor = Color.White
                Next
            Next


            ' Configurar el DataGridView
            dgvPermissions.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvPermissions.MultiSelect = False
            dgvPermissions.ReadOnly = False
            dgvPermissions.AllowUserToAddRows = False
            dgvPermissions.AllowUserToDeleteRows = False
            dgvPermissions.AllowUserToResizeRows = False

            ' Configurar columnas
            colCategory.ReadOnly = True ' No editable
            colPermission.ReadOnly = True
            colDescription.ReadOnly = True
            colAccess.ReadOnly = False ' Solo esta columna será editable


            Console.WriteLine($"Permisos cargados: {dgvPermissions.Rows.Count} permisos disponibles")

            ' NUEVO: Los estilos se aplicarán automáticamente por el sistema unificado
            Console.WriteLine("Estilos de permisos aplicados después de cargar datos")

        Catch ex As Exception
            Console.WriteLine($"Error cargando permisos: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
        End Try
    End Sub

    Private Function GetConsistentDarkBlueColors() As (color1 As Color, color2 As Color)
        ' Alternar entre dos tonos azul oscuro muy oscuros para contraste
        Dim color1 As Color = Color.FromArgb(25, 25, 80)    ' Azul muy oscuro
        Dim color2 As Color = Color.FromArgb(40, 40, 120)   ' Azul oscuro
        Return (color1, color2)
    End Function

    Private Function GetCategoryBlueColor(category As String) As Color
        ' NOTA: Esta función se mantiene por compatibilidad pero se usa poco
        ' Los colores principales se manejan por GetConsistentDarkBlueColors
        Select Case category.ToUpper()
            Case "ARQUEO"
                Return Color.FromArgb(25, 25, 112)   ' Azul muy oscuro para arqueo
            Case "CONFIGURACIÓN"
                Return Color.FromArgb(0, 100, 200)   ' Azul medio para configuración
            Case "ESPECIALES"
                Return Color.FromArgb(135, 206, 235)  ' Azul claro para especiales
            Case "FINANCIERO"
                Return Color.FromArgb(0, 0, 139)     ' Azul oscuro (DarkBlue) para financiero
            Case "INVENTARIO"
                Return Color.FromArgb(173, 216, 230) ' Azul claro para inventario
            Case "USUARIOS"
                Return Color.FromArgb(70, 130, 180)  ' Azul acero para usuarios
            Case "REPORTES"
                Return Color.FromArgb(175, 238, 238) ' Azul muy claro para reportes
            Case Else
                Return Color.FromArgb(0, 123, 255)   ' Azul estándar para categorías no definidas
        End Select
    End Function

    Private Function GetCategoryIcon(category As String) As String
        ' Asignar icono basado en la categoría
        Select Case category.ToUpper()
            Case "ARQUEO"
                Return "💰 " ' Icono de dinero
            Case "CONFIGURACIÓN"
                Return "⚙️ " ' Icono de engranaje
            Case "ESPECIALES"
                Return "⭐ " ' Icono de estrella
            Case "FINANCIERO"
                Return "📊 " ' Icono de gráfico
            Case "INVENTARIO"
                Return "📦 " ' Icono de caja
            Case "USUARIOS"
                Return "👥 " ' Icono de personas
            Case "REPORTES"
                Return "📋 " ' Icono de documento
            Case Else
                Return "📄 " ' Icono por defecto
        End Select
    End Function

    Private Function GetSelectedPermissions() As List(Of String)
        Try
            Dim selectedPermissions As New List(Of String)

            For Each row As DataGridViewRow In dgvPermissions.Rows
                If row.Cells("colAccess").Value = True Then
                    Dim permissionId As String = row.Tag?.ToString()
                    ' Agregar el ID del permiso (no extraer de la descripción)
                    If Not String.IsNullOrEmpty(permissionId) Then
                        selectedPermissions.Add(permissionId)
                    End If
                End If
            Next

            Return selectedPermissions
        Catch ex As Exception
            Console.WriteLine($"Error obteniendo permisos seleccionados: {ex.Message}")
            Return New List(Of String)()
        End Try
    End Function

    Private Sub SetSelectedPermissions(permissions As List(Of String))
        Try
            Console.WriteLine("=== ESTABLECIENDO PERMISOS ===")
            Console.WriteLine($"Permisos recibidos: {If(permissions?.Count, 0)}")
            Console.WriteLine($"Modo edición permisos: {_permissionsEditMode}")

            ' Mostrar todos los permisos recibidos
            If permissions IsNot Nothing Then
                Console.WriteLine("Lista de permisos:")
                For Each permission In permissions
                    Console.WriteLine($"  - {permission}")
                Next
            End If

            ' NUEVO: Guardar permisos originales en modo edición
            If _originalPermissions Is Nothing Then
                _originalPermissions = If(permissions, New List(Of String))
                Console.WriteLine("Permisos originales guardados")
            End If

            ' Desmarcar todos primero
            For Each row As DataGridViewRow In dgvPermissions.Rows
                row.Cells("colAccess").Value = False
                ' Establecer el estado de lectura según el modo de edición
                row.Cells("colAccess").ReadOnly = Not _permissionsEditMode
            Next

            ' Marcar los permisos seleccionados - VERSIÓN CORREGIDA
            If permissions IsNot Nothing Then
                Dim checkedCount As Integer = 0
                Console.WriteLine("=== PERMISOS DISPONIBLES EN DATAGRIDVIEW ===")
                For Each row As DataGridViewRow In dgvPermissions.Rows
                    Dim permissionId As String = row.Tag?.ToString()
                    Dim permissionName As String = row.Cells("colPermission").Value?.ToString()
                    Console.WriteLine($"  - {permissionName} (ID: {permissionId})")
                Next
                Console.WriteLine("=== FIN PERMISOS DISPONIBLES ===")

                For Each row As DataGridViewRow In dgvPermissions.Rows
                    Dim permissionId As String = row.Tag?.ToString()
                    Dim permissionName As String = row.Cells("colPermission").Value?.ToString()

                    Console.WriteLine($"Comparando: '{permissionId}' con lista de permisos del usuario")

                    ' Verificar si el ID del permiso está en la lista de permisos del usuario
                    If Not String.IsNullOrEmpty(permissionId) AndAlso permissions.Contains(permissionId) Then
                        row.Cells("colAccess").Value = True
                        checkedCount += 1
                        Console.WriteLine($"  ✅ Marcado: {permissionName} (ID: {permissionId})")
                    Else
                        Console.WriteLine($"  ❌ No marcado: {permissionName} (ID: {permissionId})")
                    End If
                Next
                Console.WriteLine($"Total permisos marcados: {checkedCount}")
            End If

            Console.WriteLine($"Establecidos {If(permissions?.Count, 0)} permisos seleccionados")
            Console.WriteLine("=== FIN ESTABLECIENDO PERMISOS ===")
        Catch ex As Exception
            Console.WriteLine($"Error estableciendo permisos: {ex.Message}")
        End Try
    End Sub

    Private Function MapDatabasePermissionsToSystemPermissions(databasePermissions As List(Of String)) As List(Of String)
        Try
            Console.WriteLine("=== MAPEANDO PERMISOS DE BD A SISTEMA ===")
            Console.WriteLine($"Permisos de BD recibidos: {String.Join(", ", databasePermissions)}")

            Dim systemPermissions As New List(Of String)

            For Each permission In databasePermissions
                Console.WriteLine($"Procesando permiso de BD: '{permission}'")

                Select Case permission.ToLower().Trim()
                    ' Permisos básicos
                    Case "todos"
                        systemPermissions.AddRange({
                            "MOD_PRODUCTOS", "MOD_DAÑOS", "MOD_FACTURAS", "MOD_EGRESOS",
                            "HIST_FACTURAS", "HIST_EGRESOS", "HIST_ARQUEO",
                            "AJUST_INVENTARIO", "AJUST_VENTAS", "AJUST_ARQUEO",
                            "MOD_ARQUEOS", "VIS_TOTALES", "VIS_COSTOS", "VIS_ARQUEO",
                            "EGR_INVENTARIADOS", "MOD_REFRIGERIOS", "MOD_ASIGNACIONES"
                        })

                    ' Permisos agrupados del sistema - TODOS LOS POSIBLES VALORES
                    Case "ventas"
                        systemPermissions.AddRange({"MOD_FACTURAS", "HIST_FACTURAS", "VIS_ARQUEO"})
                    Case "inventario"
                        systemPermissions.AddRange({"MOD_PRODUCTOS", "MOD_DAÑOS", "AJUST_INVENTARIO", "EGR_INVENTARIADOS"})
                    Case "arqueo"
                        systemPermissions.AddRange({"MOD_ARQUEOS", "VIS_TOTALES", "VIS_COSTOS", "VIS_ARQUEO", "HIST_ARQUEO"})
                    Case "configuracion"
                        systemPermissions.AddRange({"AJUST_INVENTARIO", "AJUST_VENTAS", "AJUST_ARQUEO"})
                    Case "especiales"
                        systemPermissions.AddRange({"MOD_REFRIGERIOS", "MOD_ASIGNACIONES", "EGR_INVENTARIADOS"})

                    ' MAPEO INVERSO - Si ya está en formato sistema
                    Case Else
                        ' Si el permiso ya está en formato sistema, mantenerlo
                        If permission.StartsWith("MOD_") OrElse permission.StartsWith("HIST_") _
                           OrElse permission.StartsWith("AJUST_") OrElse permission.StartsWith("VIS_") _
                           OrElse permission.StartsWith("EGR_") Then
                            systemPermissions.Add(permission)
                        End If
                End Select
            Next

            ' Eliminar duplicados
            systemPermissions = systemPermissions.Distinct().ToList()

            Console.WriteLine($"=== RESULTADO MAPEO ===")
            Console.WriteLine($"Permisos BD: {String.Join(", ", databasePermissions)}")
            Console.WriteLine($"Permisos Sistema: {String.Join(", ", systemPermissions)}")
            Console.WriteLine($"Total permisos mapeados: {systemPermissions.Count}")

            Return systemPermissions

        Catch ex As Exception
            Console.WriteLine($"Error mapeando permisos: {ex.Message}")
            Return databasePermissions
        End Try
    End Function

    Private Sub SetPermissionsEditMode(enabled As Boolean)
        Try
            _permissionsEditMode = enabled

            Console.WriteLine($"=== CAMBIANDO MODO EDICIÓN PERMISOS: {enabled} ===")

            ' Habilitar/deshabilitar la edición de todos los checkboxes
            For Each row As DataGridViewRow In dgvPermissions.Rows
                row.Cells("colAccess").ReadOnly = Not enabled
            Next

            If enabled Then
                Console.WriteLine("✅ Permisos habilitados para edición")
                UpdateStatus("Modo edición activado - Puede modificar permisos", Color.Orange)
            Else
                Console.WriteLine("🔒 Permisos bloqueados para edición")
                UpdateStatus("Modo visualización - Presione 'Editar' para modificar", Color.Blue)
            End If

        Catch ex As Exception
            Console.WriteLine($"Error cambiando modo edición permisos: {ex.Message}")
        End Try
    End Sub

    Private Function GetCurrentSelectedPermissions() As List(Of String)
        Try
            Console.WriteLine("=== OBTENIENDO PERMISOS ACTUALES DEL DATAGRIDVIEW ===")
            Dim currentPermissions As New List(Of String)

            Console.WriteLine($"Total filas en dgvPermissions: {dgvPermissions.Rows.Count}")

            For Each row As DataGridViewRow In dgvPermissions.Rows
                Dim isChecked As Boolean = Convert.ToBoolean(row.Cells("colAccess").Value)
                Dim permissionId As String = row.Tag?.ToString()
                Dim permissionName As String = row.Cells("colPermission").Value?.ToString()

                Console.WriteLine($"Fila: {permissionName} (ID: {permissionId}) - Marcado: {isChecked}")

                If isChecked Then
                    If Not String.IsNullOrEmpty(permissionId) Then
                        currentPermissions.Add(permissionId)
                        Console.WriteLine($"  ✅ Agregado: {permissionId}")
                    Else
                        Console.WriteLine($"  ❌ ID vacío para: {permissionName}")
                    End If
                End If
            Next

            Console.WriteLine($"=== RESULTADO: {currentPermissions.Count} permisos seleccionados ===")
            Console.WriteLine($"Permisos actualmente seleccionados: {String.Join(", ", currentPermissions)}")
            Return currentPermissions
        Catch ex As Exception
            Console.WriteLine($"Error obteniendo permisos seleccionados: {ex.Message}")
            Return New List(Of String)()
        End Try
    End Function

    Private Sub RestoreOriginalPermissions()
        Try
            If _originalPermissions IsNot Nothing Then
                Console.WriteLine("Restaurando permisos originales...")
                Dim permisosRestaurar = MapDatabasePermissionsToSystemPermissions(_originalPermissions)
                SetSelectedPermissions(permisosRestaurar)
                Console.WriteLine("✅ Permisos originales restaurados")
            End If
        Catch ex As Exception
            Console.WriteLine($"Error restaurando permisos originales: {ex.Message}")
        End Try
    End Sub

    Private Function ConvertSystemPermissionsToDatabaseFormat(systemPermissions As List(Of String)) As List(Of String)
        Try
            Console.WriteLine("=== CONVIRTIENDO PERMISOS A FORMATO BD ===")
            Console.WriteLine($"Permisos del sistema recibidos: {String.Join(", ", systemPermissions)}")

            Dim databasePermissions As New List(Of String)

            ' Análisis detallado de permisos recibidos
            Dim hasProductos = systemPermissions.Any(Function(p) p.StartsWith("MOD_PRODUCTOS") OrElse p.StartsWith("MOD_DAÑOS") OrElse p.StartsWith("AJUST_INVENTARIO") OrElse p.StartsWith("EGR_INVENTARIADOS"))
            Dim hasVentas = systemPermissions.Any(Function(p) p.StartsWith("MOD_FACTURAS") OrElse p.StartsWith("HIST_FACTURAS") OrElse p.StartsWith("VIS_ARQUEO"))
            Dim hasArqueo = systemPermissions.Any(Function(p) p.StartsWith("MOD_ARQUEOS") OrElse p.StartsWith("VIS_TOTALES") OrElse p.StartsWith("VIS_COSTOS") OrElse p.StartsWith("HIST_ARQUEO"))
            Dim hasConfiguracion = systemPermissions.Any(Function(p) p.StartsWith("AJUST_"))
            Dim hasEspeciales = systemPermissions.Any(Function(p) p.StartsWith("MOD_REFRIGERIOS") OrElse p.StartsWith("MOD_ASIGNACIONES"))

            Console.WriteLine($"Análisis de categorías:")
            Console.WriteLine($"  - Productos: {hasProductos}")
            Console.WriteLine($"  - Ventas: {hasVentas}")
            Console.WriteLine($"  - Arqueo: {hasArqueo}")
            Console.WriteLine($"  - Configuración: {hasConfiguracion}")
            Console.WriteLine($"  - Especiales: {hasEspeciales}")
            Console.WriteLine($"  - Total permisos: {systemPermissions.Count}")

            ' Agrupar permisos para la base de datos (métodos antiguos)
            If systemPermissions.Count >= 15 Then ' Si tiene muchos permisos
                databasePermissions.Add("todos")
                Console.WriteLine("✅ Agregado: todos (tiene muchos permisos)")
            Else
                ' Estrategia específica: agregar todas las categorías que tengan permisos
                If hasVentas Then
                    databasePermissions.Add("ventas")
                    Console.WriteLine("✅ Agregado: ventas")
                End If

                If hasProductos Then
                    databasePermissions.Add("inventario")
                    Console.WriteLine("✅ Agregado: inventario")
                End If

                If hasArqueo Then
                    databasePermissions.Add("arqueo")
                    Console.WriteLine("✅ Agregado: arqueo")
                End If

                If hasConfiguracion Then
                    databasePermissions.Add("configuracion")
                    Console.WriteLine("✅ Agregado: configuracion")
                End If

                If hasEspeciales Then
                    databasePermissions.Add("especiales")
                    Console.WriteLine("✅ Agregado: especiales")
                End If
            End If

            ' Si no se pudo agrupar, mantener permisos específicos
            If databasePermissions.Count = 0 Then
                databasePermissions.AddRange(systemPermissions)
                Console.WriteLine("⚠️ No se pudo agrupar, manteniendo permisos específicos")
            End If

            Console.WriteLine($"=== RESULTADO CONVERSIÓN ===")
            Console.WriteLine($"Permisos BD: {String.Join(", ", databasePermissions)}")

            Return databasePermissions
        Catch ex As Exception
            Console.WriteLine($"Error convirtiendo permisos: {ex.Message}")
            Return systemPermissions
        End Try
    End Function

    Private Sub UpdateUsersGrid()
        Try
            ' Guardar la selección actual
            Dim selectedUsername As String = Nothing
            If dgvUsers.SelectedRows.Count > 0 Then
                selectedUsername = dgvUsers.SelectedRows(0).Cells("colUsername").Value?.ToString()
            End If

            ' Limpiar datos existentes
            dgvUsers.DataSource = Nothing
            dgvUsers.Rows.Clear()

            For Each user In _users
                Dim rowIndex As Integer = dgvUsers.Rows.Add()
                dgvUsers.Rows(rowIndex).Cells("colId").Value = user.Id
                dgvUsers.Rows(rowIndex).Cells("colUsername").Value = user.Username
                dgvUsers.Rows(rowIndex).Cells("colRole").Value = user.Role
                dgvUsers.Rows(rowIndex).Cells("colActive").Value = user.IsActive
                dgvUsers.Rows(rowIndex).Cells("colCreatedAt").Value = user.CreatedAt.ToString("dd/MM/yyyy HH:mm")
                dgvUsers.Rows(rowIndex).Cells("colLastAccess").Value = If(user.LastLoginAt.HasValue, user.LastLoginAt.Value.ToString("dd/MM/yyyy HH:mm"), "Nunca")
            Next

            ' Restaurar la selección si existía
            If Not String.IsNullOrEmpty(selectedUsername) Then
                For Each row As DataGridViewRow In dgvUsers.Rows
                    If row.Cells("colUsername").Value?.ToString() = selectedUsername Then
                        row.Selected = True
                        Console.WriteLine($"Selección restaurada: {selectedUsername}")
                        Exit For
                    End If
                Next
            End If

            Console.WriteLine($"Grid actualizado con {_users.Count} usuarios")

            Console.WriteLine("⚠️ UpdateUsersGrid: Estilos de DataGridView desactivados temporalmente")

        Catch ex As Exception
            Console.WriteLine($"Error actualizando grid: {ex.Message}")
        End Try
    End Sub

    Private Sub SetFormMode(isEditMode As Boolean)
        _isEditMode = isEditMode

        If isEditMode Then
            ' Modo edición - Mantener título original
            grpUserForm.Text = "Editar Usuario"
            btnSave.Text = "Actualizar"

            ' NUEVO: Habilitar edición de permisos en modo edición
            SetPermissionsEditMode(True)
        Else
            ' Modo nuevo - Mantener título original
            grpUserForm.Text = "Nuevo Usuario"
            btnSave.Text = "Guardar"

            ' NUEVO: Deshabilitar edición de permisos en modo nuevo
            SetPermissionsEditMode(False)

            ClearForm()
        End If

        ' Habilitar/deshabilitar botones según modo
        btnAdd.Enabled = Not isEditMode
        btnEdit.Enabled = Not isEditMode AndAlso dgvUsers.SelectedRows.Count > 0
        btnDelete.Enabled = Not isEditMode AndAlso dgvUsers.SelectedRows.Count > 0
    End Sub

    Private Sub ClearForm()
        txtUsername.Clear()
        txtPassword.Clear()
        cmbRole.SelectedIndex = 1 ' Empleado por defecto
        txtPermissions.Clear()

        ' Limpiar permisos de dgvPermissions
        dgvPermissions.ClearSelection()
        SetSelectedPermissions(New List(Of String)())

        chkActive.Checked = True

        _currentUser = Nothing

        ' NUEVO: Resetear estado de edición de permisos al limpiar formulario
        _permissionsEditMode = False
        _originalPermissions = Nothing
        SetPermissionsEditMode(False)
    End Sub

    Private Sub UpdateStatus(message As String, color As Color)
        If Me.InvokeRequired Then
            Me.Invoke(Sub() UpdateStatus(message, color))
            Return
        End If

        lblStatus.Text = message
        lblStatus.ForeColor = color
    End Sub

#End Region

#Region "Event Handlers"


    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' Crear nuevo usuario
        SetFormMode(False)
        txtUsername.Focus()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Eliminar usuario seleccionado
        If dgvUsers.SelectedRows.Count = 0 Then
            MessageBox.Show("Seleccione un usuario para eliminar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Confirmar eliminación
        If MessageBox.Show("¿Está seguro de que desea eliminar este usuario?", "Confirmar Eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            DeleteSelectedUser()
        End If
    End Sub


    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Cancelar operación actual
        Try
            Console.WriteLine("=== CANCELANDO EDICIÓN ===")

            ' Si estamos en modo edición y se cancela, restaurar permisos originales
            If _isEditMode AndAlso _permissionsEditMode Then
                Console.WriteLine("Restaurando permisos originales...")
                RestoreOriginalPermissions()
            End If

            ' Volver al modo de solo lectura
            SetFormMode(False)

            Console.WriteLine("✅ Edición cancelada")
        Catch ex As Exception
            Console.WriteLine($"Error cancelando edición: {ex.Message}")
            SetFormMode(False)
        End Try
    End Sub

    Private Sub dgvUsers_SelectionChanged(sender As Object, e As EventArgs) Handles dgvUsers.SelectionChanged
        Try
            ' Habilitar/deshabilitar botones según selección
            Dim hasSelection = dgvUsers.SelectedRows.Count > 0
            btnEdit.Enabled = hasSelection
            btnDelete.Enabled = hasSelection

            ' DEBUG: Verificar selección actual
            If hasSelection Then
                Dim selectedRow As DataGridViewRow = dgvUsers.SelectedRows(0)
                Dim userId As String = selectedRow.Cells("colId").Value?.ToString()
                Dim username As String = selectedRow.Cells("colUsername").Value?.ToString()
                Console.WriteLine($"Usuario seleccionado: {username} (ID String: {userId})")

                ' Verificar conversión de tipos
                Dim userIdInteger As Integer
                If Integer.TryParse(userId, userIdInteger) Then
                    Console.WriteLine($"ID convertido a Integer: {userIdInteger}")
                Else
                    Console.WriteLine($"Error: No se pudo convertir ID '{userId}' a Integer")
                End If
            Else
                Console.WriteLine("Ningún usuario seleccionado")
            End If
        Catch ex As Exception
            Console.WriteLine($"Error en evento de selección: {ex.Message}")
        End Try
    End Sub

    Private Function ValidateForm() As Boolean
        Try
            ' Validar campos obligatorios
            If String.IsNullOrWhiteSpace(txtUsername.Text) Then
                MessageBox.Show("El nombre de usuario es requerido", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtUsername.Focus()
                Return False
            End If

            ' En modo edición, no validar contraseña si está vacía (mantener la actual)
            If Not _isEditMode AndAlso String.IsNullOrWhiteSpace(txtPassword.Text) Then
                MessageBox.Show("La contraseña es requerida", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPassword.Focus()
                Return False
            End If

            ' Si se ingresó contraseña, validar confirmación
            If Not _isEditMode OrElse (txtPassword.Text <> "****" AndAlso txtPassword.Text <> "") Then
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
            Console.WriteLine($"Error en validación: {ex.Message}")
            Return False
        End Try
    End Function

    Private Sub FrmUsuariosNew_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Limpiar recursos del formulario al cerrar
        Try
            Console.WriteLine("FrmUsuariosNew cerrando...")
            ' No consultar BD aquí - se hace solo en Dashboard
        Catch ex As Exception
            Console.WriteLine($"Error cerrando formulario: {ex.Message}")
        End Try
    End Sub

#End Region

#Region "Event Handlers - Designer"

    Private Sub grpUserForm_Enter(sender As Object, e As EventArgs) Handles grpUserForm.Enter
        ' Evento vacio requerido por el designer
        ' No requiere implementación
    End Sub

#End Region

#Region "Event Handlers - Implementación Faltante"

    ''' <summary>
    ''' Implementación del evento Load para registrar dependencias y cargar datos
    ''' </summary>
    Private Async Sub FrmUsuariosNew_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Console.WriteLine("=== FrmUsuariosNew_Load INICIADO ===")


            ' Aplicar estilos y configurar controles
            ApplyStyles()
            SetupControls()

            ' Cargar datos de usuarios
            Await LoadUsersAsync()

            ' Habilitar/deshabilitar controles según el modo
            SetFormMode(False) ' Modo normal

            ' FORZAR ACTUALIZACIÓN DE COLORES DEL TEMA
            RefreshThemeStyles()

            Console.WriteLine("⚠️ FrmUsuariosNew_Load: Estilos de DataGridView desactivados temporalmente")
            Console.WriteLine("=== FrmUsuariosNew_Load COMPLETADO ===")

        Catch ex As Exception
            Console.WriteLine($"Error en FrmUsuariosNew_Load: {ex.Message}")
            MessageBox.Show($"Error cargando formulario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Carga los usuarios desde el repository y actualiza la interfaz
    ''' </summary>
    Private Async Function LoadUsersAsync() As Task
        Try
            Console.WriteLine("=== CARGANDO USUARIOS ===")

            ' Verificar que el repository esté disponible
            If _userRepository Is Nothing Then
                Console.WriteLine("UserRepository no disponible")
                UpdateStatus("Error: Repositorio no disponible", Color.Red)
                Return
            End If

            ' Asegurar que la base de datos existe
            Await EnsureDatabaseExists()

            UpdateStatus("Cargando usuarios...", Color.Blue)

            ' Obtener usuarios activos
            Console.WriteLine("Obteniendo usuarios activos...")
            _users = Await _userRepository.GetActiveUsersAsync()

            ' CORRECCIÓN CRÍTICA: Los IDs deben ser generados automáticamente por la base de datos
            ' En lugar de asignar IDs incorrectos basados en el índice de la lista,
            ' respetamos los IDs que vienen de la base de datos
            Console.WriteLine("=== VERIFICACIÓN DE IDs DESPUÉS DE CORRECCIÓN ===")
            For i = 0 To _users.Count - 1
                Console.WriteLine($"Usuario {i}: {_users(i).Username} (ID: {_users(i).Id})")
                ' NO sobrescribir los IDs - esto causaría inconsistencias con la base de datos
            Next
            Console.WriteLine("=== FIN VERIFICACIÓN ===")

            ' VERIFICAR PERMISOS EN BASE DE DATOS
            Console.WriteLine("=== VERIFICACIÓN DE PERMISOS EN BASE DE DATOS ===")
            Await VerifyUserPermissionsInDatabase()
            Console.WriteLine("=== FIN VERIFICACIÓN DE PERMISOS ===")

            ' Actualizar grid
            UpdateUsersGrid()

            UpdateStatus($"{_users.Count} usuarios cargados", Color.Green)
            Console.WriteLine($"Usuarios cargados: {_users.Count}")

        Catch ex As Exception
            Console.WriteLine($"Error cargando usuarios: {ex.Message}")
            UpdateStatus($"Error cargando usuarios: {ex.Message}", Color.Red)
            MessageBox.Show($"Error cargando usuarios: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ' <summary>
    ' Verifica que los usuarios tengan permisos en la base de datos
    ' </summary>
    Private Async Function VerifyUserPermissionsInDatabase() As Task
        Try
            Dim query As String

            If _userRepository Is Nothing Then
                Console.WriteLine("UserRepository no disponible para verificación")
                Return
            End If

            query = "SELECT nombre, Permisos FROM usuarios WHERE activo = 'Si' ORDER BY nombre"

            ' Ejecutar consulta directamente usando el DatabaseConnectionService
            Try
                Dim dbService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()
                Dim result As DataTable = Await dbService.ExecuteQueryWithFallbackAsync(query, New Dictionary(Of String, Object)())

                If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                    Console.WriteLine($"Verificando permisos de {result.Rows.Count} usuarios:")

                    For Each row As DataRow In result.Rows
                        Dim nombre As String = row("nombre").ToString()
                        Dim permisos As String = If(IsDBNull(row("Permisos")), "", row("Permisos").ToString())

                        Console.WriteLine($"Usuario: {nombre}")
                        If Not String.IsNullOrEmpty(permisos) Then
                            Dim permisosList = permisos.Split(";"c)
                            Console.WriteLine($"  Permisos en BD: {permisosList.Length}")
                            For Each permiso In permisosList
                                If Not String.IsNullOrWhiteSpace(permiso) Then
                                    Console.WriteLine($"    - {permiso.Trim()}")
                                End If
                            Next
                        Else
                            Console.WriteLine("  ⚠️ SIN PERMISOS en la base de datos")
                        End If
                        Console.WriteLine()
                    Next
                Else
                    Console.WriteLine("No se encontraron usuarios en la base de datos")
                End If
            Catch ex As Exception
                Console.WriteLine($"Error verificando permisos en BD: {ex.Message}")
                Console.WriteLine($"StackTrace: {ex.StackTrace}")
            End Try

        Catch ex As Exception
            Console.WriteLine($"Error en VerifyUserPermissionsInDatabase: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
        End Try
    End Function

    ''' <summary>
    ''' Asegura que la base de datos y la tabla de usuarios existan
    ''' </summary>
    Private Async Function EnsureDatabaseExists() As Task
        Try
            ' La callavia.db de Ruta, la misma que usan V1.5 y los servicios de sincronizacion
            Dim dbPath As String = IO.Path.Combine(Variables_Generales.Ruta.TrimEnd("\"c, "/"c), "callavia.db")
            Console.WriteLine($"Verificando base de datos en: {dbPath}")

            ' Verificar si la BD existe
            If Not IO.File.Exists(dbPath) Then
                Console.WriteLine("Base de datos no encontrada, creando...")
                UpdateStatus("Creando base de datos...", Color.Orange)

                ' Crear tabla usuarios usando DatabaseConnectionService (Access por defecto)
                Try
                    ' Usar el servicio de conexión a base de datos
                    Dim dbService = DependencyContainer.Instance.Resolve(Of DatabaseConnectionService)()

                    If dbService IsNot Nothing Then
                        ' Obtener el tipo de base de datos activa
                        Dim dbType = dbService.GetActiveDatabaseType()
                        Console.WriteLine($"Tipo de base de datos detectado: {dbType}")

                        ' Definir creación de tabla según el tipo de BD
                        Dim createUsuariosTable As String
                        Dim insertDefaultUsers As String

                        If dbType = TypeDefinitions.DatabaseType.SQLite Then
                            ' Crear tabla usuarios en SQLite (legacy)
                            createUsuariosTable = "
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

                            ' Crear usuarios por defecto en SQLite
                            insertDefaultUsers = "
                        INSERT OR IGNORE INTO usuarios (nombre, contraseña, rol, Permisos, activo) VALUES
                        ('admin', 'admin123', 'Administrador', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', 1),
                        ('Pedro Lopez', 'pedro123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', 1),
                        ('Laura Diaz', 'laura123', 'Empleado', 'MOD_PRODUCTOS;VIS_ARQUEO', 1),
                        ('Sofia Torres', 'sofia123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;VIS_ARQUEO', 1),
                        ('Mario Vega', 'mario123', 'Empleado', 'MOD_PRODUCTOS;HIST_FACTURAS', 1),
                        ('Hugo Rojas', 'hugo1234', 'Empleado', 'MOD_PRODUCTOS;HIST_EGRESOS', 1),
                        ('Tomas Castro', 'tomas123', 'Empleado', 'MOD_PRODUCTOS;VIS_COSTOS', 1)"
                        Else
                            ' Crear tabla usuarios en Access (servidor)
                            createUsuariosTable = "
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

                            ' Insertar usuarios por defecto en Access (con sintaxis correcta para valores booleanos de Access)
                            insertDefaultUsers = "
                            INSERT INTO usuarios (nombre, contraseña, rol, Permisos, activo, Creado) VALUES
                            ('admin', 'admin123', 'Administrador', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', -1, NOW()),
                            ('Pedro Lopez', 'pedro123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;MOD_ARQUEOS;AJUST_INVENTARIO;VIS_TOTALES', -1, NOW()),
                            ('Laura Diaz', 'laura123', 'Empleado', 'MOD_PRODUCTOS;VIS_ARQUEO', -1, NOW()),
                            ('Sofia Torres', 'sofia123', 'Empleado', 'MOD_PRODUCTOS;MOD_FACTURAS;VIS_ARQUEO', -1, NOW()),
                            ('Mario Vega', 'mario123', 'Empleado', 'MOD_PRODUCTOS;HIST_FACTURAS', -1, NOW()),
                            ('Hugo Rojas', 'hugo1234', 'Empleado', 'MOD_PRODUCTOS;HIST_EGRESOS', -1, NOW()),
                            ('Tomas Castro', 'tomas123', 'Empleado', 'MOD_PRODUCTOS;VIS_COSTOS', -1, NOW())"
                        End If

                        If dbType = TypeDefinitions.DatabaseType.Access Then
                            ' Verificar si la tabla ya existe antes de crearla
                            Dim tableExists As Boolean = False

                            Try
                                Dim checkTableQuery = "SELECT COUNT(*) FROM usuarios"
                                Dim result = Await dbService.ExecuteQueryWithFallbackAsync(checkTableQuery, New Dictionary(Of String, Object)())
                                tableExists = True
                                Console.WriteLine("Tabla usuarios ya existe en Access")
                            Catch
                                tableExists = False
                            End Try

                            ' Solo crear tablas si no existen
                            If Not tableExists Then
                                ' Crear tabla usuarios
                                Console.WriteLine("Creando tabla usuarios en Access...")
                                Await dbService.ExecuteCommandWithFallbackAsync(createUsuariosTable, New Dictionary(Of String, Object)())
                                Console.WriteLine("✅ Tabla usuarios creada en Access")

                                ' Insertar usuarios por defecto solo si la tabla fue creada
                                Try
                                    Await dbService.ExecuteCommandWithFallbackAsync(insertDefaultUsers, New Dictionary(Of String, Object)())
                                    Console.WriteLine("✅ Usuarios de prueba insertados en Access")
                                Catch ex As Exception
                                    Console.WriteLine($"⚠️ Advertencia: No se pudieron insertar usuarios de prueba: {ex.Message}")
                                    ' Continuar sin error si falla la inserción
                                End Try
                            End If
                        Else
                            ' Crear la tabla (CREATE TABLE IF NOT EXISTS)
                            Await dbService.ExecuteCommandWithFallbackAsync(createUsuariosTable, New Dictionary(Of String, Object)())
                            Console.WriteLine("✅ Tabla usuarios creada en SQLite")

                            ' Insertar usuarios por defecto en SQLite
                            Await dbService.ExecuteCommandWithFallbackAsync(insertDefaultUsers, New Dictionary(Of String, Object)())
                            Console.WriteLine("✅ Usuarios de prueba insertados en SQLite")
                        End If
                    End If

                Catch ex As Exception
                    Console.WriteLine($"Error obteniendo DatabaseService: {ex.Message}")
                    Console.WriteLine($"StackTrace: {ex.StackTrace}")
                End Try
            Else
                Console.WriteLine("✅ Base de datos encontrada")
            End If

        Catch ex As Exception
            Console.WriteLine($"Error creando base de datos: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
            UpdateStatus($"Error creando base de datos: {ex.Message}", Color.Red)
        End Try
    End Function

    ''' <summary>
    ''' Implementación del evento Click para el botón Edit
    ''' </summary>
    Private Async Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        Try
            Console.WriteLine("=== INICIANDO EDICIÓN DE USUARIO ===")


            ' Verificar que hay un usuario seleccionado
            If dgvUsers.SelectedRows.Count = 0 Then
                Console.WriteLine("No hay usuario seleccionado")
                MessageBox.Show("Seleccione un usuario para editar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' SOLUCIÓN TEMPORAL: Capturar el índice de fila seleccionado ANTES de LoadSelectedUser
            ' porque la selección se puede perder en llamadas asíncronas
            Dim filaSeleccionada As Integer = dgvUsers.SelectedRows(0).Index
            Dim usernameSeleccionado As String = dgvUsers.SelectedRows(0).Cells("colUsername").Value?.ToString()
            Console.WriteLine($"Usuario seleccionado para editar: {usernameSeleccionado} (fila {filaSeleccionada})")

            Console.WriteLine("Usando datos actuales sin corrección forzada")

            ' Cargar datos del usuario seleccionado
            Console.WriteLine("Cargando datos del usuario seleccionado...")
            Await LoadSelectedUser()

            ' Verificar que el usuario se cargó correctamente
            If _currentUser IsNot Nothing Then
                Console.WriteLine($"Usuario cargado para edición: {_currentUser.Username}")
            Else
                Console.WriteLine("❌ Error: No se pudo cargar el usuario para edición")
                MessageBox.Show("Error cargando usuario para edición", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Cambiar a modo edición
            SetFormMode(True)
            Console.WriteLine("✅ Modo edición activado correctamente")


        Catch ex As Exception
            Console.WriteLine($"Error en btnEdit_Click: {ex.Message}")
            MessageBox.Show($"Error iniciando edición: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Implementación del evento Click para el botón Refresh
    ''' </summary>
    Private Async Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Await LoadUsersAsync()
    End Sub

    ''' <summary>
    ''' Implementación del evento Click para el botón Save
    ''' </summary>
    Private Async Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Await SaveUserAsync()
    End Sub

    ''' <summary>
    ''' Guarda el usuario (crear o actualizar) desde la interfaz
    ''' </summary>
    Private Async Function SaveUserAsync() As Task
        Try
            Console.WriteLine("=== GUARDANDO USUARIO ===")
            Console.WriteLine($"Modo edición: {_isEditMode}")
            Console.WriteLine($"Modo edición permisos: {_permissionsEditMode}")

            ' Validar formulario
            Console.WriteLine("Validando formulario...")
            If Not ValidateForm() Then
                Console.WriteLine("❌ Validación falló - deteniendo guardado")
                Return
            End If
            Console.WriteLine("✅ Validación exitosa")

            UpdateStatus("Guardando usuario...", Color.Blue)

            ' MANEJO ESPECIAL PARA CUANDO SOLO SE MODIFICAN PERMISOS EN EDICIÓN
            If _isEditMode AndAlso _permissionsEditMode Then
                Console.WriteLine("=== GUARDANDO PERMISOS MODIFICADOS ===")

                ' Obtener permisos seleccionados directamente del DataGridView
                Dim permisosSeleccionados = GetCurrentSelectedPermissions()
                Console.WriteLine($"Permisos seleccionados en DataGridView: {String.Join(", ", permisosSeleccionados)}")

                ' Convertir a formato de base de datos
                Dim permisosConvertidos = ConvertSystemPermissionsToDatabaseFormat(permisosSeleccionados)
                Console.WriteLine($"Permisos convertidos para BD: {String.Join(", ", permisosConvertidos)}")

                ' IMPORTANTE: Mantener todos los permisos originales del usuario, solo actualizar con los nuevos
                If _originalPermissions IsNot Nothing Then
                    Console.WriteLine($"Permisos originales: {String.Join(", ", _originalPermissions)}")
                End If

                ' Actualizar el usuario actual con los nuevos permisos (columnas Si/No que lee el inicio de sesión)
                ' Como es admin, puede modificar todos los permisos
                Await FrmUsuarios.SavePermissionsAsync(_currentUser.Username, permisosSeleccionados)
                _currentUser.Role = _currentUser.Role ' Mantener el rol actual
                _currentUser.IsActive = _currentUser.IsActive ' Mantener estado actual

                Console.WriteLine($"✅ Usuario actualizado con nuevos permisos: {String.Join(", ", permisosConvertidos)}")
            Else
                ' Código normal para cambios de datos básicos
                Console.WriteLine("No se modificaron permisos o no estamos en modo edición")
            End If

            If _isEditMode Then
                ' Actualizar usuario existente
                Console.WriteLine("🔄 Ejecutando UpdateUserAsync...")
                Await UpdateUserAsync()
                Console.WriteLine("✅ UpdateUserAsync completado")
            Else
                ' Crear nuevo usuario
                Console.WriteLine("🔄 Ejecutando CreateUserAsync...")
                Await CreateUserAsync()
                Console.WriteLine("✅ CreateUserAsync completado")
            End If

            ' OPTION 1 (CORRECCION): Recargar usuarios desde la base de datos
            Console.WriteLine("🔄 Recargando usuarios desde la base de datos...")
            Await LoadUsersAsync()
            Console.WriteLine("✅ Usuarios recargados desde la base de datos")

            ' Restaurar selección del usuario actual si existe
            If _currentUser IsNot Nothing Then
                Dim currentUsername = _currentUser.Username
                Console.WriteLine($"Restaurando selección para usuario: {currentUsername}")

                For i = 0 To dgvUsers.Rows.Count - 1
                    If dgvUsers.Rows(i).Cells("colUsername").Value?.ToString() = currentUsername Then
                        dgvUsers.Rows(i).Selected = True
                        dgvUsers.FirstDisplayedScrollingRowIndex = i
                        Console.WriteLine($"✅ Selección restaurada: {currentUsername}")
                        Exit For
                    End If
                Next
            End If

            ' Salir del modo edición
            _isEditMode = False
            SetPermissionsEditMode(False) ' NUEVO: Resetear modo edición de permisos
            grpUserForm.Text = "Información del Usuario"
            btnSave.Text = "Guardar"

            ' Habilitar botones de acción
            btnAdd.Enabled = True
            btnEdit.Enabled = True
            btnDelete.Enabled = True

            UpdateStatus("Usuario guardado correctamente", Color.Green)
            Console.WriteLine("✅ GUARDADO COMPLETADO EXITOSAMENTE")

            ' Mostrar confirmación
            MessageBox.Show("Usuario guardado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Console.WriteLine($"Error guardando usuario: {ex.Message}")
            UpdateStatus($"Error guardando usuario: {ex.Message}", Color.Red)
            MessageBox.Show($"Error guardando usuario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Crea un nuevo usuario
    ''' </summary>
    Private Async Function CreateUserAsync() As Task
        Try
            Console.WriteLine("Creando nuevo usuario...")

            Dim username As String = txtUsername.Text.Trim()
            Dim role As String = cmbRole.SelectedItem.ToString()
            Dim isActive = chkActive.Checked

            ' Obtener permisos seleccionados
            Dim selectedPermissions = GetSelectedPermissions()

            ' Crear usuario con la contraseña validada en el formulario
            Dim newUser As New User(username, "Usuario", role) With {
                .PasswordHash = PasswordHasher.HashPassword(txtPassword.Text),
                .IsActive = isActive,
                .CreatedAt = DateTime.Now
            }

            ' Guardar usuario
            Await _userRepository.CreateAsync(newUser)

            Console.WriteLine($"Usuario creado: {newUser.Username}")

        Catch ex As Exception
            Console.WriteLine($"Error creando usuario: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un usuario existente
    ''' </summary>
    Private Async Function UpdateUserAsync() As Task
        Try
            Console.WriteLine($"=== ACTUALIZANDO USUARIO: {_currentUser.Username} ===")

            ' Aplicar cambios al usuario existente
            _currentUser.Role = cmbRole.SelectedItem.ToString()
            _currentUser.IsActive = chkActive.Checked
            If txtPassword.Text <> "****" AndAlso txtPassword.Text <> "" Then _currentUser.PasswordHash = PasswordHasher.HashPassword(txtPassword.Text)

            ' Usuario administrador autenticado - no requiere validación de contraseña
            Console.WriteLine("Usuario administrador autenticado - No se requiere validación de contraseña")

            ' Actualizar usuario (con el hash de la contraseña si se escribió una nueva)
            Console.WriteLine("Guardando cambios en la base de datos...")
            Dim resultado As Boolean = Await _userRepository.UpdateAsync(_currentUser)

            If Not resultado Then
                Throw New Exception("No se pudieron actualizar los datos del usuario")
            End If

            Await FrmUsuarios.SaveUsernameAsync(_currentUser, txtUsername.Text.Trim())

            Console.WriteLine($"✅ Usuario actualizado correctamente: {_currentUser.Username}")

        Catch ex As Exception
            Console.WriteLine($"❌ Error actualizando usuario: {ex.Message}")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Implementación del evento CellClick para el dgvUsers
    ''' </summary>
    Private Async Sub dgvUsers_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvUsers.CellClick
        Try
            Console.WriteLine("=== EVENTO CELL CLICK ACTIVADO ===")

            ' NO cargar usuario automáticamente si está en modo edición
            If _isEditMode Then
                Console.WriteLine("Modo edición activo - No cargar usuario automáticamente")
                Return
            End If

            If e.RowIndex >= 0 AndAlso dgvUsers.SelectedRows.Count > 0 Then
                Dim row As DataGridViewRow = dgvUsers.SelectedRows(0)
                Dim userId As String = row.Cells("colId").Value?.ToString()
                Dim username As String = row.Cells("colUsername").Value?.ToString()

                Console.WriteLine($"CellClick - Usuario seleccionado: {username} (ID: {userId})")

                ' Solo cargar automáticamente si es una carga de datos, no por clic del usuario
                If Not String.IsNullOrEmpty(userId) Then
                    Console.WriteLine($"Cargando datos del usuario automáticamente...")
                    Await LoadSelectedUser()
                End If
            End If
        Catch ex As Exception
            Console.WriteLine($"Error en dgvUsers_CellClick: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Implementación del evento DoubleClick para el dgvUsers
    ''' </summary>
    Private Async Sub dgvUsers_DoubleClick(sender As Object, e As EventArgs) Handles dgvUsers.DoubleClick
        If dgvUsers.SelectedRows.Count > 0 Then
            Await LoadSelectedUser()
            SetFormMode(True)
        End If
    End Sub

    ''' <summary>
    ''' Carga el usuario seleccionado en el DataGridView
    ''' </summary>
    Private Async Function LoadSelectedUser() As Task
        Try
            If dgvUsers.SelectedRows.Count = 0 Then
                Console.WriteLine("No hay filas seleccionadas")
                Return
            End If

            Dim selectedRow = dgvUsers.SelectedRows(0)
            Dim userIdString As String = selectedRow.Cells("colId").Value?.ToString()
            Dim selectedRowIndex As Integer = selectedRow.Index
            Console.WriteLine($"Usuario seleccionado - ID String: {userIdString}, Fila: {selectedRowIndex}")

            ' Debug detallado para identificar problemas
            Console.WriteLine($"=== INFORMACIÓN DETALLADA DE SELECCIÓN ===")
            Console.WriteLine($"Fila seleccionada: {selectedRowIndex}")
            Console.WriteLine($"Total de usuarios en lista: {_users.Count}")

            ' Verificar el orden de los usuarios en la lista
            Console.WriteLine($"=== ORDEN DE USUARIOS EN LISTA _users ===")
            For i = 0 To _users.Count - 1
                Console.WriteLine($"Lista[{i}]: {_users(i).Username}")
            Next

            ' Verificar el orden en el DataGridView
            Console.WriteLine($"=== ORDEN DE USUARIOS EN DATAGRIDVIEW ===")
            For i = 0 To dgvUsers.Rows.Count - 1
                Dim gridUsername As String = dgvUsers.Rows(i).Cells("colUsername").Value?.ToString()
                Console.WriteLine($"Grid[{i}]: {gridUsername}")
            Next

            Console.WriteLine($"=== FIN INFORMACIÓN DETALLADA ===")

            ' Cargar usuario por el ID de la fila (el orden del grid cambia al ordenarlo por una columna)
            If selectedRowIndex >= 0 AndAlso selectedRowIndex < _users.Count Then
                _currentUser = _users.FirstOrDefault(Function(u) u.Id = userIdString)
                Console.WriteLine($"Usando ID {userIdString} de la fila {selectedRowIndex} para cargar usuario: {_currentUser?.Username}")
            Else
                Console.WriteLine($"Error: Índice de fila {selectedRowIndex} fuera de rango (0-{_users.Count - 1})")
                MessageBox.Show($"Error: Índice de fila inválido: {selectedRowIndex}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            If _currentUser Is Nothing Then
                Console.WriteLine($"Error: Usuario en índice {selectedRowIndex} no encontrado")
                MessageBox.Show($"Error: Usuario en índice {selectedRowIndex} no encontrado", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Cargar datos en el formulario SIN limpiar campos
            ' Los datos ya vienen completamente del objeto _currentUser
            txtUsername.Text = _currentUser.Username
            txtPassword.Text = "****" ' Mostrar asteriscos para el estado actual

            ' Establecer rol
            cmbRole.Text = _currentUser.Role

            ' Limpiar textbox de permisos por defecto
            txtPermissions.Text = ""

            ' PRIMERO: Asignar permisos directamente del usuario (ya cargados desde la base de datos)
            Console.WriteLine("=== PERMISOS DEL USUARIO SELECCIONADO ===")
            Console.WriteLine($"Usuario: {_currentUser.Username}")

            ' Cargar permisos del usuario desde la base de datos
            Dim userPermissions As New List(Of String)

            Console.WriteLine("Cargando permisos del usuario desde base de datos...")

            Try
                ' Usar el PermissionService para cargar permisos desde la base de datos
                Dim permissionsResult = Await DependencyContainer.Instance.Resolve(Of PermissionService)().LoadUserPermissionsAsync(_currentUser.Username)

                If permissionsResult IsNot Nothing AndAlso permissionsResult.Rows.Count > 0 Then
                    Dim permissionsRow = permissionsResult.Rows(0)

                    ' Extraer permisos desde el resultado del servicio
                    Dim databasePermissions As String() = {"Modificar_Productos", "Modificar_Daños", "Modificar_Facturas", "Modificar_Egresos",
                                                           "Historial_Facturas", "Historial_Egresos", "Historial_Arqueo", "Ajustes_Inventario",
                                                           "Ajustes_Ventas", "Ajustes_Arqueo", "Modificar_Arqueos", "Visualizar_Totales",
                                                           "Visualizar_Costos", "Egresos_Inventariados", "Visualizar_Arqueo", "Modificar_Refrigerios",
                                                           "Modificar_Asignaciones"}

                    ' MAPEO DIRECTO: Convertir nombres de BD a códigos del sistema
                    Dim permisosMap As New Dictionary(Of String, String) From {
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

                    ' Convertir permisos al formato del sistema
                    For Each permiso In databasePermissions
                        If permissionsResult.Columns.Contains(permiso) Then
                            Dim value As String = permissionsRow(permiso).ToString()
                            If String.Equals(value, "Si", StringComparison.OrdinalIgnoreCase) OrElse
                               String.Equals(value, "Sí", StringComparison.OrdinalIgnoreCase) OrElse
                               value = "1" OrElse
                               value = "-1" Then
                                If permisosMap.ContainsKey(permiso) Then
                                    userPermissions.Add(permisosMap(permiso))
                                    Console.WriteLine($"  ✅ Permiso encontrado: {permiso} -> {permisosMap(permiso)}")
                                End If
                            End If
                        End If
                    Next

                    ' También buscar en el campo "Permisos" como formato consolidado
                    If permissionsResult.Columns.Contains("Permisos") Then
                        Dim permisosConsolidados As String = permissionsRow("Permisos").ToString()
                        If Not String.IsNullOrEmpty(permisosConsolidados) Then
                            Dim permisosList = permisosConsolidados.Split(";"c).Where(Function(p) Not String.IsNullOrWhiteSpace(p)).ToList()
                            For Each permiso In permisosList
                                Dim permisoTrimed = permiso.Trim()
                                If Not userPermissions.Contains(permisoTrimed) Then
                                    userPermissions.Add(permisoTrimed)
                                    Console.WriteLine($"  ✅ Permiso desde campo Permisos: {permisoTrimed}")
                                End If
                            Next
                        End If
                    End If

                    Console.WriteLine($"Total permisos cargados: {userPermissions.Count}")
                Else
                    Console.WriteLine("⚠️ No se encontraron permisos para el usuario en la base de datos")
                End If
            Catch ex As Exception
                Console.WriteLine($"Error cargando permisos: {ex.Message}")
                Console.WriteLine($"StackTrace: {ex.StackTrace}")
            End Try

            ' MAPEO INVERSO: Convertir permisos de BD a permisos del sistema
            Dim permisosMapeados = MapDatabasePermissionsToSystemPermissions(userPermissions)
            Console.WriteLine($"Permisos mapeados: {String.Join(", ", permisosMapeados)}")
            Console.WriteLine("=== FIN PERMISOS DEL USUARIO ===")

            ' Cargar permisos en DataGridView - SIN MODO EDICIÓN ACTIVADO
            _permissionsEditMode = False ' Asegurar que no esté en modo edición
            _originalPermissions = permisosMapeados.ToList() ' Guardar permisos originales

            SetSelectedPermissions(permisosMapeados)

            ' Cargar estado activo
            chkActive.Checked = _currentUser.IsActive

            ' Modo solo lectura inicial
            SetPermissionsEditMode(False)

            Console.WriteLine($"Usuario cargado para edición: {_currentUser.Username} (ID: {_currentUser.Id})")

        Catch ex As Exception
            Console.WriteLine($"Error cargando usuario seleccionado: {ex.Message}")
            MessageBox.Show($"Error cargando usuario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Elimina el usuario seleccionado de forma asíncrona
    ''' </summary>
    Private Async Sub DeleteSelectedUser()
        Try
            Dim selectedUser As User
            Console.WriteLine("=== ELIMINANDO USUARIO ===")

            If dgvUsers.SelectedRows.Count = 0 Then Return

            Dim selectedRow = dgvUsers.SelectedRows(0)
            Dim userId = selectedRow.Cells("colId").Value.ToString()
            selectedUser = _users.FirstOrDefault(Function(u) u.Id = userId)

            If selectedUser Is Nothing Then Return

            UpdateStatus("Eliminando usuario...", Color.Blue)

            ' Marcar como inactivo en lugar de eliminar
            selectedUser.IsActive = False
            Await _userRepository.UpdateAsync(selectedUser)

            ' Recargar usuarios
            Await LoadUsersAsync()

            UpdateStatus("Usuario eliminado correctamente", Color.Green)

            MessageBox.Show("Usuario eliminado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Console.WriteLine($"Error eliminando usuario: {ex.Message}")
            UpdateStatus($"Error eliminando usuario: {ex.Message}", Color.Red)
            MessageBox.Show($"Error eliminando usuario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
