Option Compare Text

''' <summary>
''' Gestión de usuarios: listado paginado con búsqueda, y alta, edición y baja de usuarios.
''' </summary>
Partial Public Class FrmUsuarios_New
    Inherits FrmBaseListado

    ' ============================================================================
    ' CONSTANTES DE CONFIGURACIÓN
    ' ============================================================================

    ''' <summary>
    ''' Controla si el header de la grilla es más oscuro (darker) o no.
    ''' </summary>
    Private Const USE_DARKER_HEADER As Boolean = True

    ''' <summary>
    ''' Controla si se muestra el botón de ayuda.
    ''' </summary>
    Private Const ENABLE_HELP_BUTTON As Boolean = True

    ' ============================================================================
    ' CAMPOS PRIVADOS
    ' ============================================================================

    ''' <summary>
    ''' Repositorio inyectado para acceso a datos de usuarios
    ''' </summary>
    Private _userRepository As IUserRepository

    ''' <summary>
    ''' Lista completa de usuarios (sin paginar)
    ''' </summary>
    Private _usuariosCompletos As New List(Of User)

    ''' <summary>
    ''' Usuario actualmente seleccionado
    ''' </summary>
    Private _currentUser As User = Nothing

    ''' <summary>
    ''' Término de búsqueda actual
    ''' </summary>
    Private _searchTerm As String = String.Empty

    ''' <summary>
    ''' Bandera para prevenir recursión infinita al aplicar el tema al DataGridView
    ''' </summary>
    Private _aplicandoTemaDataGridView As Boolean = False

    ''' <summary>
    ''' Número de la carga más reciente; solo esa actualiza el estado y la grilla
    ''' </summary>
    Private _loadVersion As Integer = 0

    ''' <summary>
    ''' Sincroniza la escritura del estado compartido desde las cargas en segundo plano
    ''' </summary>
    Private ReadOnly _loadLock As New Object()

    ''' <summary>
    ''' Usuario a seleccionar cuando termine la próxima recarga de la grilla
    ''' </summary>
    Private _usuarioPendienteSeleccion As String = Nothing

    ''' <summary>
    ''' Proveedor de ayuda contextual (opcional)
    ''' </summary>
    Private ReadOnly _helpProvider As Callavia.Infrastructure.Extensions.IHelpProvider

    ' ============================================================================
    ' CONSTRUCTOR
    ' ============================================================================

    Public Sub New()
        ' The base constructor runs before InitializeComponent, and every step after this needs
        ' the designer controls to exist, so this order must stay as it is.
        MyBase.New()
        Me.InitializeComponent()

        ' Configure form size and DPI scale
        For Each c As Control In pnlPager.Controls
            ' Every child of pnlPager loses any designer-set minimum size before the DPI
            ' configuration on the next step resizes the form.
            c.MinimumSize = Size.Empty
        Next
        ' Scaling runs once, after InitializeComponent has created the controls it resizes. Later
        ' layout, such as the footer's Cerrar position and the help button's size, is computed
        ' from the sizes it leaves.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)

        ' Inicializar HelpProvider (opcional)
        Try
            ' _helpProvider is ReadOnly, so the constructor is the only place it can be set. If
            ' creating the provider throws, it stays Nothing and SetupHelpButton later shows the
            ' help button disabled and half transparent.
            _helpProvider = New Callavia.Infrastructure.Extensions.DummyHelpProvider()
        Catch ex As Exception
            ' Si falla, el botón de ayuda quedará deshabilitado
            _logger?.LogError("FrmUsuarios_New.New", ex, "Error inicializando HelpProvider")
        End Try

        ' Note: Custom help button is managed in SetupHelpButton() method

        ' Inyectar dependencias desde DependencyContainer
        InitializeRepository()
    End Sub

    ''' <summary>
    ''' On any failure this leaves _userRepository as Nothing and reports it with a message box
    ''' instead of throwing, so the constructor always finishes. Load and LoadPage call this again
    ''' while the field is still Nothing, so a container registered later is picked up on the next
    ''' attempt.
    ''' </summary>
    Private Sub InitializeRepository()
        Try
            ' Asegurar que las dependencias estén configuradas
            If Not DependencyContainer.Instance.IsRegistered(Of IUserRepository)() Then
                ' Configuration runs only when IUserRepository is missing. Registration is then
                ' checked a second time, because ConfigureAuthenticationServices may still not
                ' register it. Repeated calls do not configure again once the type is registered.
                DependencyContainer.ConfigureAuthenticationServices()
            End If

            ' Verificar que el repositorio esté registrado
            If DependencyContainer.Instance.IsRegistered(Of IUserRepository)() Then
                _userRepository = DependencyContainer.Instance.Resolve(Of IUserRepository)()

                ' Verificar que la resolución fue exitosa
                If _userRepository Is Nothing Then
                    ' A registered type that resolves to Nothing is reported separately from a
                    ' missing registration; _userRepository stays Nothing in both cases.
                    MessageBox.Show("Error: No se pudo obtener el repositorio de usuarios",
                              "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                MessageBox.Show("Error: UserRepository no está registrado en el contenedor de dependencias",
                          "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Log detallado del error
            _logger?.LogError("InitializeRepository", ex, Nothing)
            MessageBox.Show($"Error inicializando repositorio: {ex.Message}", "Error",
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shown fires once, after the form is first displayed and laid out, so this pass uses the
    ''' title bar's final width. It adds to the pass queued by BeginInvoke in SetupHelpButton and to
    ''' the Resize handler.
    ''' </summary>
    Private Sub FrmUsuarios_New_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Ensure <?> button is properly positioned after form is shown
        SafeRun(NameOf(FrmUsuarios_New_Shown), AddressOf RepositionHelpButton)
    End Sub

    Private Sub FrmUsuarios_New_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The order matters. EnterViewMode first disables the inputs; its ClearForm only resets
        ' combos that already have items. SetupControls then fills the combos. The handlers are
        ' attached before LoadInitialData starts the first background load, so SelectionChanged is
        ' hooked by the time rows arrive. An exception from any step ends the lambda, and the
        ' steps after it do not run.
        SafeRun(NameOf(FrmUsuarios_New_Load), Sub()
                                                  ' Start in View Mode - fields begin disabled
                                                  EnterViewMode()

                                                  ' Verificar y re-inicializar repositorio si es necesario
                                                  If _userRepository Is Nothing Then
                                                      ' If the constructor could not obtain the
                                                      ' repository, this second attempt lets a container
                                                      ' configured between construction and Load be used.
                                                      InitializeRepository()
                                                  End If

                                                  ' Aplicar estilo e inicialización
                                                  AplicarTemaCallavia()
                                                  SetupControls()
                                                  SetupEvents()
                                                  LoadInitialData()
                                              End Sub)
    End Sub

    ' ============================================================================
    ' MÉTODOS DE CONFIGURACIÓN
    ' ============================================================================

    ''' <summary>
    ''' Aplica el tema visual Callavia al formulario.
    ''' </summary>
    Private Sub AplicarTemaCallavia()
        ' All styling steps share one Try, so an exception partway leaves the remaining controls
        ' with their designer look; the error is only logged.
        Try
            ' One applicator and one snapshot of the current theme are used for every control
            ' below, so they all get the same theme.
            Dim styleApplicator As New CallaviaFormStyleApplicator()
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()

            ' Aplicar fondo blanco al formulario
            Me.BackColor = Color.White

            ' Buttons View Mode
            styleApplicator.ApplyButtonTheme(BtnNuevo, ButtonThemeType.Primary, temaActual)
            ' BtnGuardar gets the Primary style once here. Its caption switches between "Editar"
            ' and "Guardar" in the mode methods, but the style is not reapplied.
            styleApplicator.ApplyButtonTheme(BtnGuardar, ButtonThemeType.Primary, temaActual)
            styleApplicator.ApplyButtonTheme(BtnCancelar, ButtonThemeType.Secondary, temaActual)
            styleApplicator.ApplyButtonTheme(BtnEliminar, ButtonThemeType.Danger, temaActual)
            styleApplicator.ApplyButtonTheme(BtnActualizar, ButtonThemeType.Primary, temaActual)
            styleApplicator.ApplyButtonTheme(Cerrar, ButtonThemeType.Secondary, temaActual)
            ' Places Cerrar 8 pixels above the bottom of pnlFooter. With a 60-pixel footer and a
            ' 36-pixel button, Top is 60 - 36 - 8 = 16. This runs after ApplyButtonTheme, so
            ' Cerrar.Height already reflects whatever that call set.
            Cerrar.Top = pnlFooter.Height - Cerrar.Height - 8

            ' ✅ Labels de título
            For Each lbl As Label In {Label1, Label2, Label3, Label4, Label5, Label6}
                ' Only labels whose Tag reads "Titulo Control" get the title theme. Under Option
                ' Compare Text this comparison ignores case, so "titulo control" also matches.
                ' Labels with no Tag are skipped before ToString is called.
                If lbl.Tag IsNot Nothing AndAlso lbl.Tag.ToString() = "Titulo Control" Then
                    styleApplicator.ApplyTitleTheme(lbl, temaActual)
                    ' A transparent background lets the white form colour set above show behind
                    ' the title text.
                    lbl.BackColor = Color.Transparent
                End If
            Next

            ' ✅ DataGridView Theme
            If dgvUsuarios IsNot Nothing AndAlso Not dgvUsuarios.IsDisposed Then
                ' CRÍTICO: Configurar EnableHeadersVisualStyles ANTES de aplicar estilos
                ' Esto evita que el tema visual del sistema sobrescriba DefaultCellStyle.SelectionBackColor
                dgvUsuarios.EnableHeadersVisualStyles = False

                ' ✅ Usar CallaviaFormStyleApplicator para consistencia completa
                styleApplicator.ApplyDataGridViewTheme(dgvUsuarios, temaActual)
                ' RowTemplate only affects rows added afterwards. Setting it before
                ' LoadInitialData fills the grid gives every loaded row a height of 40.
                ' AplicarTemaDataGridViewCompleto sets the same value again after each load.
                dgvUsuarios.RowTemplate.Height = 40
            End If

            ' Apply search button style from theme
            ApplySearchButtonStyle(temaActual)

            ' ✅ Configurar botón de ayuda
            SafeRun("InitHelpButton", AddressOf SetupHelpButton)

        Catch ex As Exception
            _logger?.LogError(NameOf(AplicarTemaCallavia), ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Configura los controles del formulario.
    ''' </summary>
    Private Sub SetupControls()
        ' Both lists are cleared before filling, so they hold exactly these entries. Other methods
        ' rely on their order: Estado 0 is Activo and 1 is Inactivo; Rol 0 is Administrador, 1 is
        ' Empleado and 2 is Propietario.
        Try
            ' Configurar combo de estado
            If CmbEstado IsNot Nothing Then
                CmbEstado.Items.Clear()
                CmbEstado.Items.Add("Activo")
                CmbEstado.Items.Add("Inactivo")
                ' Index 0 is both the default and Activo. SaveItem turns index 0 into Activo =
                ' "Si" and any other index into "No".
                CmbEstado.SelectedIndex = 0 ' activo por defecto
            End If

            ' Configurar combo de rol (Administrador, Empleado, Propietario)
            If CmbRol IsNot Nothing Then
                CmbRol.Items.Clear()
                CmbRol.Items.AddRange({"Administrador", "Empleado", "Propietario"})
                ' Index 1 is Empleado, which is also the default that ClearForm restores.
                CmbRol.SelectedIndex = 1 ' Empleado por defecto
            End If

            ' Configurar DataGridView
            If dgvUsuarios IsNot Nothing Then
                ' With FullRowSelect and MultiSelect off, at most one row is selected. The detail,
                ' edit and delete paths all read the Id from dgvUsuarios.CurrentRow. ReadOnly and
                ' no user-added or user-deleted rows mean only LoadPage changes the grid's
                ' contents.
                dgvUsuarios.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                dgvUsuarios.MultiSelect = False
                dgvUsuarios.ReadOnly = True
                dgvUsuarios.AllowUserToAddRows = False
                dgvUsuarios.AllowUserToDeleteRows = False
            End If

        Catch ex As Exception
            _logger?.LogError(NameOf(SetupControls), ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Carga los datos iniciales del formulario.
    ''' </summary>
    Private Sub LoadInitialData()
        Try
            ' This starts the first asynchronous load at page 1. The call returns as soon as the
            ' background task is started, so the grid is still empty when Load finishes.
            LoadPage(1)
        Catch ex As Exception
            _logger?.LogError(NameOf(LoadInitialData), ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Configura los eventos del formulario.
    ''' </summary>
    Private Sub SetupEvents()
        Try
            ' Navigation events
            AddHandler btnFirst.Click, AddressOf btnFirst_Click
            AddHandler btnPrev.Click, AddressOf btnPrev_Click
            AddHandler btnNext.Click, AddressOf btnNext_Click
            AddHandler btnLast.Click, AddressOf btnLast_Click

            ' CRUD events
            AddHandler BtnNuevo.Click, AddressOf BtnNuevo_Click
            AddHandler BtnGuardar.Click, AddressOf BtnGuardar_Click
            AddHandler BtnCancelar.Click, AddressOf BtnCancelar_Click
            AddHandler BtnEliminar.Click, AddressOf BtnEliminar_Click
            AddHandler BtnActualizar.Click, AddressOf BtnActualizar_Click
            AddHandler Cerrar.Click, AddressOf Cerrar_Click

            ' Search events
            AddHandler BtnBuscar.Click, AddressOf BtnBuscar_Click
            ' The search button and every text change both reload page 1. Typing a word starts one
            ' load per keystroke, and the version check in LoadPage keeps only the newest.
            AddHandler TxtBuscar.TextChanged, AddressOf TxtBuscar_TextChanged

            ' DataGridView events
            AddHandler dgvUsuarios.SelectionChanged, AddressOf dgvUsuarios_SelectionChanged

        Catch ex As Exception
            _logger?.LogError(NameOf(SetupEvents), ex, Nothing)
        End Try
    End Sub

    ' ============================================================================
    ' MÉTODOS ABSTRACTOS IMPLEMENTADOS (desde FrmBaseListado)
    ' ============================================================================

    Protected Overrides Sub LoadPage(page As Integer)
        ' All data work runs on a thread-pool task. It reads every user from the repository,
        ' filters them by _searchTerm, stores the filtered list and totals, and cuts out the
        ' requested page. It then marshals to the UI thread to refill dgvUsuarios, update the
        ' pager and select any pending user. The call returns at once, so callers cannot assume
        ' the grid or _pageIndex has changed when it returns.
        Try
            ' Page numbers below 1 are clamped here, so btnPrev on page 1 and btnLast with zero
            ' pages both load page 1. The upper bound is clamped later, once the filtered count is
            ' known.
            If page < 1 Then page = 1

            ' Verificar que el repositorio esté inicializado
            If _userRepository Is Nothing Then
                ' Intentar re-inicializar
                InitializeRepository()

                ' Si aún es null después de reinicializar, mostrar error
                If _userRepository Is Nothing Then
                    ' Without a repository no task is started, the grid keeps its previous rows
                    ' and _loadVersion is not advanced.
                    _logger?.Warn(NameOf(LoadPage), "UserRepository no está disponible después de inicializar")

                    ' The warning is shown on the UI thread, whichever thread called LoadPage.
                    If Me.InvokeRequired Then
                        Me.Invoke(Sub()
                                      MessageBox.Show("No se pudo inicializar el repositorio de usuarios. Por favor, verifique la configuración.",
                                                 "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                  End Sub)
                    Else
                        MessageBox.Show("No se pudo inicializar el repositorio de usuarios. Por favor, verifique la configuración.",
                                   "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    Exit Sub
                End If
            End If

            ' Execute asynchronously
            Dim loadVersion = Threading.Interlocked.Increment(_loadVersion)
            ' Each call takes the next value of _loadVersion (Interlocked.Increment returns the
            ' new value), and the task keeps it. Results are applied only while that value is
            ' still the latest. Example: typing "ab" starts load 1 and then load 2. If load 1
            ' finishes last, its checks see _loadVersion = 2, and it returns without touching the
            ' list, the totals or the grid.
            Task.Run(Async Function()
                         Try
                             ' Obtener todos los usuarios
                             Dim allUsers = Await _userRepository.GetAllAsync().ConfigureAwait(False)

                             ' Filtrar por búsqueda si hay término de búsqueda
                             Dim filteredUsers = allUsers
                             ' The filter reads _searchTerm while it runs, not its value when
                             ' LoadPage was called. Matching ignores case because both sides are
                             ' upper-cased. It checks Username, then FullName and Email when
                             ' present, so "ana" matches an email containing "ANA". A blank or
                             ' whitespace term keeps every user.
                             If Not String.IsNullOrWhiteSpace(_searchTerm) Then
                                 filteredUsers = filteredUsers.Where(Function(u)
                                                                         Return u.Username.ToUpper().Contains(_searchTerm.ToUpper()) OrElse
                                                                               If(String.IsNullOrEmpty(u.FullName), False, u.FullName.ToUpper().Contains(_searchTerm.ToUpper())) OrElse
                                                                               If(String.IsNullOrEmpty(u.Email), False, u.Email.ToUpper().Contains(_searchTerm.ToUpper()))
                                                                     End Function).ToList()
                             End If

                             ' Actualizar lista completa y total
                             Dim usersForCurrentPage As List(Of User) = Nothing
                             ' The lock makes the stale-load check and the writes to
                             ' _usuariosCompletos, _totalItems and _pageIndex one step, so two
                             ' finishing loads cannot mix their updates. Return here ends only the
                             ' task's lambda.
                             SyncLock _loadLock
                                 If loadVersion <> Threading.Volatile.Read(_loadVersion) Then Return
                                 _usuariosCompletos = filteredUsers
                                 _totalItems = filteredUsers.Count

                                 ' Actualizar paginación
                                 RecalculateTotalPages()

                                 ' Validar y ajustar página solicitada
                                 Dim pageToLoad = page
                                 ' The requested page is clamped to the last page only when at
                                 ' least one page exists. Example: if RecalculateTotalPages yields
                                 ' 3 pages and page 5 was asked for, page 3 loads. When
                                 ' _totalPages is 0, the requested page is kept and the slice
                                 ' below comes out empty.
                                 If pageToLoad > _totalPages AndAlso _totalPages > 0 Then
                                     pageToLoad = _totalPages
                                 End If
                                 _pageIndex = pageToLoad

                                 ' Determine the range of users for the current page
                                 Dim startIndex = (_pageIndex - 1) * _pageSize
                                 Dim endIndex = Math.Min(startIndex + _pageSize, filteredUsers.Count)
                                 ' Skip and Take cut the page out of the filtered list. With a
                                 ' page size of 10 and _pageIndex 3, startIndex is 20 and the
                                 ' slice holds items 20 to 29, or fewer on the last page. Skipping
                                 ' past the end gives an empty list, not an error. ToList inside
                                 ' the lock gives the UI code its own list.
                                 usersForCurrentPage = filteredUsers.Skip(startIndex).Take(_pageSize).ToList()
                             End SyncLock

                             ' Actualizar la grilla y la paginación en el hilo UI
                             If Me.InvokeRequired Then
                                 ' Me.Invoke blocks this task until the UI thread has run the
                                 ' delegate. The version is checked again there because a newer
                                 ' LoadPage may have started between leaving the lock and the UI
                                 ' thread running this.
                                 Me.Invoke(Sub()
                                               If loadVersion <> _loadVersion Then Exit Sub
                                               LoadDataWithSuspendLayout(Sub()
                                                                             ' The grid is rebuilt for each page: all rows are
                                                                             ' cleared and one row is added per user in the
                                                                             ' slice. Cells are found by column name, so the grid
                                                                             ' must define colId, colUsuario, colNombre,
                                                                             ' colEmail, colEstado and colRol.
                                                                             dgvUsuarios.Rows.Clear()
                                                                             For Each u As User In usersForCurrentPage
                                                                                 Try
                                                                                     ' A row is added before its cells are filled. If one
                                                                                     ' assignment throws, the row stays in the grid with
                                                                                     ' the cells filled so far, and the loop moves on to
                                                                                     ' the next user.
                                                                                     Dim rowIndex = dgvUsuarios.Rows.Add()
                                                                                     Dim row = dgvUsuarios.Rows(rowIndex)
                                                                                     row.Cells("colId").Value = u.Id
                                                                                     row.Cells("colUsuario").Value = u.Username
                                                                                     ' Display fallbacks: a missing full name shows the
                                                                                     ' username, a missing email or role shows "-", and
                                                                                     ' IsActive becomes the same "Activo"/"Inactivo" text
                                                                                     ' that CmbEstado uses.
                                                                                     row.Cells("colNombre").Value = If(String.IsNullOrEmpty(u.FullName), u.Username, u.FullName)
                                                                                     row.Cells("colEmail").Value = If(String.IsNullOrEmpty(u.Email), "-", u.Email)
                                                                                     row.Cells("colEstado").Value = If(u.IsActive, "Activo", "Inactivo")
                                                                                     row.Cells("colRol").Value = If(String.IsNullOrEmpty(u.Role), "-", u.Role)
                                                                                 Catch exFila As Exception
                                                                                     ' Ignorar filas con datos inválidos
                                                                                 End Try
                                                                             Next

                                                                             ' Aplicar el tema DESPUÉS de cargar los datos
                                                                             If dgvUsuarios.Rows.Count > 0 Then
                                                                                 ' The full grid theme is reapplied only when at
                                                                                 ' least one row was added; an empty page keeps the
                                                                                 ' previous styling.
                                                                                 AplicarTemaDataGridViewCompleto()
                                                                             End If
                                                                         End Sub, dgvUsuarios)
                                               ' The pager is refreshed from the _pageIndex and
                                               ' _totalPages just written under the lock.
                                               ' SeleccionarUsuarioPendiente runs last, after the
                                               ' rows it searches exist.
                                               UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)
                                               SeleccionarUsuarioPendiente()
                                           End Sub)
                             Else
                                 ' These are the same steps as the Invoke branch, taken when
                                 ' InvokeRequired is False; the stale check reads _loadVersion
                                 ' with Volatile.Read, as under the lock.
                                 If loadVersion <> Threading.Volatile.Read(_loadVersion) Then Return
                                 LoadDataWithSuspendLayout(Sub()
                                                               dgvUsuarios.Rows.Clear()
                                                               For Each u As User In usersForCurrentPage
                                                                   Try
                                                                       Dim rowIndex = dgvUsuarios.Rows.Add()
                                                                       Dim row = dgvUsuarios.Rows(rowIndex)
                                                                       row.Cells("colId").Value = u.Id
                                                                       row.Cells("colUsuario").Value = u.Username
                                                                       row.Cells("colNombre").Value = If(String.IsNullOrEmpty(u.FullName), u.Username, u.FullName)
                                                                       row.Cells("colEmail").Value = If(String.IsNullOrEmpty(u.Email), "-", u.Email)
                                                                       row.Cells("colEstado").Value = If(u.IsActive, "Activo", "Inactivo")
                                                                       row.Cells("colRol").Value = If(String.IsNullOrEmpty(u.Role), "-", u.Role)
                                                                   Catch exFila As Exception
                                                                       ' Ignorar filas con datos inválidos
                                                                   End Try
                                                               Next

                                                               ' Aplicar el tema DESPUÉS de cargar los datos
                                                               If dgvUsuarios.Rows.Count > 0 Then
                                                                   AplicarTemaDataGridViewCompleto()
                                                               End If
                                                           End Sub, dgvUsuarios)
                                 UpdatePaginationUI(lblPage, lblTotal, btnFirst, btnPrev, btnNext, btnLast)
                                 SeleccionarUsuarioPendiente()
                             End If
                         Catch ex As Exception
                             ' Errors are logged with the requested page number and shown on the
                             ' UI thread. If the failure happens before the lock, nothing has been
                             ' written, and the grid and totals keep their previous values.
                             If Me.InvokeRequired Then
                                 Me.Invoke(Sub()
                                               If _logger IsNot Nothing Then
                                                   _logger.LogError(NameOf(LoadPage), ex, $"page={page}")
                                               End If
                                               MessageBox.Show($"Error cargando usuarios: {ex.Message}",
                                                               "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                           End Sub)
                             Else
                                 If _logger IsNot Nothing Then
                                     _logger.LogError(NameOf(LoadPage), ex, $"page={page}")
                                 End If
                                 MessageBox.Show($"Error cargando usuarios: {ex.Message}",
                                                 "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                             End If
                         End Try
                     End Function).ContinueWith(
                      Sub(task)
                          ' The async lambda catches its own exceptions, so this continuation sees
                          ' a fault only when something escapes that Catch, such as an exception
                          ' thrown while reporting an error. It runs on the synchronization
                          ' context that was current when LoadPage was called. GetBaseException
                          ' unwraps the AggregateException to the original message.
                          If task.IsFaulted AndAlso task.Exception IsNot Nothing Then
                              If Me.InvokeRequired Then
                                  Me.Invoke(Sub()
                                                If _logger IsNot Nothing Then
                                                    _logger.LogError(NameOf(LoadPage), task.Exception, $"page={page}")
                                                End If
                                                MessageBox.Show($"Error cargando usuarios: {task.Exception.GetBaseException().Message}",
                                                                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End Sub)
                              Else
                                  If _logger IsNot Nothing Then
                                      _logger.LogError(NameOf(LoadPage), task.Exception, $"page={page}")
                                  End If
                                  MessageBox.Show($"Error cargando usuarios: {task.Exception.GetBaseException().Message}",
                                                  "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                              End If
                          End If
                      End Sub, TaskScheduler.FromCurrentSynchronizationContext())
        Catch ex As Exception
            ' Only errors raised while setting up the load land here, such as those from
            ' reinitialising the repository, starting the task or building the scheduler. Errors
            ' inside the task are handled by the Catch and the continuation above.
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(LoadPage), ex, $"page={page}")
            End If
        End Try
    End Sub

    Protected Overrides Sub LoadItemDetails(itemId As Integer)
        ' itemId is not used for the lookup. The Id always comes from the grid's current row, and
        ' itemId appears only in log text, which is why callers pass 0. The fetch runs on a worker
        ' task, and the fields are filled on the UI thread when it returns, which may be after the
        ' caller has moved on, for example after BtnGuardar has switched to Edit mode.
        Try
            ' Get current selected row
            If dgvUsuarios IsNot Nothing AndAlso ValidateCurrentRow(dgvUsuarios) Then
                Dim row = dgvUsuarios.CurrentRow
                If row.Cells("colId") IsNot Nothing AndAlso row.Cells("colId").Value IsNot Nothing Then
                    ' The Id is passed to GetByIdAsync as the text of the colId cell.
                    Dim usuarioId = row.Cells("colId").Value.ToString()

                    ' Execute asynchronously
                    Task.Run(Async Function()
                                 Try
                                     ' Usar el repositorio inyectado
                                     Dim usuario = Await _userRepository.GetByIdAsync(usuarioId).ConfigureAwait(False)

                                     ' Update UI on main thread
                                     If Me.InvokeRequired Then
                                         Me.Invoke(Sub()
                                                       ' A Nothing result leaves both the fields and
                                                       ' _currentUser untouched.
                                                       If usuario IsNot Nothing Then
                                                           ' Guardar usuario actual
                                                           _currentUser = usuario

                                                           TxtUsuario.Text = usuario.Username
                                                           TxtNombre.Text = If(String.IsNullOrEmpty(usuario.FullName), usuario.Username, usuario.FullName)
                                                           TxtEmail.Text = If(String.IsNullOrEmpty(usuario.Email), String.Empty, usuario.Email)
                                                           ' The password box is emptied whenever a user is
                                                           ' loaded. An empty box is what makes SaveItem leave
                                                           ' the stored password unchanged.
                                                           TxtPassword.Text = String.Empty ' No mostrar contraseña
                                                           ' IsActive follows the CmbEstado order set in
                                                           ' SetupControls: True selects index 0 (Activo) and
                                                           ' False selects index 1 (Inactivo).
                                                           CmbEstado.SelectedIndex = If(usuario.IsActive, 0, 1)
                                                           ' Si el rol del usuario está en la lista, seleccionarlo
                                                           If Not String.IsNullOrEmpty(usuario.Role) AndAlso CmbRol.Items.Contains(usuario.Role) Then
                                                               CmbRol.SelectedItem = usuario.Role
                                                           Else
                                                               ' Si no está o es null, seleccionar el primero
                                                               If CmbRol.Items.Count > 0 Then
                                                                   CmbRol.SelectedIndex = 0
                                                               End If
                                                           End If
                                                       End If
                                                   End Sub)
                                     Else
                                         ' This fills the fields the same way as the Invoke branch
                                         ' and is used when InvokeRequired is False.
                                         If usuario IsNot Nothing Then
                                             ' Guardar usuario actual
                                             _currentUser = usuario

                                             TxtUsuario.Text = usuario.Username
                                             TxtNombre.Text = If(String.IsNullOrEmpty(usuario.FullName), usuario.Username, usuario.FullName)
                                             TxtEmail.Text = If(String.IsNullOrEmpty(usuario.Email), String.Empty, usuario.Email)
                                             TxtPassword.Text = String.Empty ' No mostrar contraseña
                                             CmbEstado.SelectedIndex = If(usuario.IsActive, 0, 1)
                                             ' Si el rol del usuario está en la lista, seleccionarlo
                                             If Not String.IsNullOrEmpty(usuario.Role) AndAlso CmbRol.Items.Contains(usuario.Role) Then
                                                 CmbRol.SelectedItem = usuario.Role
                                             Else
                                                 ' Si no está o es null, seleccionar el primero
                                                 If CmbRol.Items.Count > 0 Then
                                                     CmbRol.SelectedIndex = 0
                                                 End If
                                             End If
                                         End If
                                     End If
                                 Catch ex As Exception
                                     ' Failures are only logged: no message is shown, and the
                                     ' fields keep their previous contents.
                                     If Me.InvokeRequired Then
                                         Me.Invoke(Sub()
                                                       If _logger IsNot Nothing Then
                                                           _logger.LogError(NameOf(LoadItemDetails), ex, $"itemId={itemId}")
                                                       End If
                                                   End Sub)
                                     ElseIf _logger IsNot Nothing Then
                                         _logger.LogError(NameOf(LoadItemDetails), ex, $"itemId={itemId}")
                                     End If
                                 End Try
                             End Function)
                End If
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(LoadItemDetails), ex, $"itemId={itemId}")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Guarda o crea un usuario según el _mode actual.
    ''' Retorna >0 si fue exitoso, -1 si hubo error.
    ''' </summary>
    Protected Overrides Function SaveItem() As Integer
        ' SaveItem writes directly to the Usuarios table over OleDb; _userRepository is only
        ' checked for presence. It runs synchronously on the calling thread. In Create mode it
        ' inserts a row; in Edit mode it updates the row whose Nombre equals the selected grid Id.
        ' Both then set Email and Nombre_Completo in a second statement. It returns 1 on success
        ' and -1 on a validation failure, a database error or any other mode. On success it
        ' replaces _currentUser with a new User built from the form.
        Try
            ' ✅ Validar campos obligatorios
            If String.IsNullOrWhiteSpace(TxtUsuario.Text) Then
                ' These checks repeat those in BtnGuardar_Click, so SaveItem rejects an empty
                ' username or full name whatever the caller. After them nombreCompleto is never
                ' empty.
                MessageBox.Show("Debe ingresar un nombre de usuario", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtUsuario.Focus()
                Return -1
            End If

            If String.IsNullOrWhiteSpace(TxtNombre.Text) Then
                MessageBox.Show("Debe ingresar un nombre completo", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtNombre.Focus()
                Return -1
            End If

            ' ✅ Verificar repositorio esté disponible
            If _userRepository Is Nothing Then
                ' A missing repository stops the save even though the writes below use their own
                ' connection.
                MessageBox.Show("Error: Repositorio no disponible", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return -1
            End If

            ' ✅ Obtener valores de los controles
            ' Para CREATE: están vacíos y editables
            ' Para EDIT: se llenan desde LoadItemDetails
            Dim usuario = TxtUsuario.Text.Trim()
            ' Username and full name are trimmed. The password is taken exactly as typed, spaces
            ' included. A whitespace-only email becomes the empty string.
            Dim nombreCompleto = TxtNombre.Text.Trim()
            Dim email = If(String.IsNullOrWhiteSpace(TxtEmail.Text), String.Empty, TxtEmail.Text.Trim())
            Dim contraseña = TxtPassword.Text
            Dim estado = CmbEstado.SelectedIndex
            ' The role falls back to "Empleado" only when nothing is selected in CmbRol.
            Dim rol = If(CmbRol.SelectedItem IsNot Nothing, CmbRol.SelectedItem.ToString(), "Empleado")

            ' Always use OleDb for direct access - it's the most reliable approach
            ' This bypasses repository implementation issues
            Dim connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Variables_Generales.Ruta & "Datos.accdb;Persist Security Info=False;"

            ' Convertir a Si/No
            Dim estadoSiNo = If(estado = 0, "Si", "No")

            ' Valores para los parámetros
            Dim usuarioEscapado = usuario
            ' These values are bound as OleDb parameters below and never joined into the SQL text.
            ' Apart from the password, they are the form values unchanged.
            Dim rolEscapado = rol
            ' A non-blank password is hashed with PasswordHasher.HashPassword before it is stored.
            ' A blank one gives "", and the statements below then leave out the Contraseña column.
            ' This line is outside the inner Try, so a hashing exception reaches the outer
            ' handler.
            Dim contraseñaEscapada = If(String.IsNullOrWhiteSpace(contraseña), "", PasswordHasher.HashPassword(contraseña))
            Dim emailEscapado = If(String.IsNullOrWhiteSpace(email), "", email)
            Dim nombreCompletoEscapado = nombreCompleto

            Try
                ' ✅ Usar ADO.NET con la conexión directa
                Using conn = New System.Data.OleDb.OleDbConnection(connectionString)
                    ' One connection serves the whole save, and Using closes it on every exit,
                    ' including the Return statements inside the block.
                    conn.Open()

                    ' CREAR nuevo usuario
                    If _mode = UiMode.Create Then
                        ' PASO 1: Crear Usuario en tabla Usuarios con parámetros ?
                        Dim insertSql As String = "INSERT INTO Usuarios (Nombre, Rol, Activo"

                        ' The column list and the placeholder list use the same condition, so they
                        ' always have the same length. Without a password the SQL is "INSERT INTO
                        ' Usuarios (Nombre, Rol, Activo) VALUES (?, ?, ?)"; with one it gains ",
                        ' Contraseña" and a fourth "?".
                        If Not String.IsNullOrWhiteSpace(contraseña) Then
                            insertSql &= ", Contraseña"
                        End If

                        insertSql &= ") VALUES (?, ?, ?"

                        If Not String.IsNullOrWhiteSpace(contraseña) Then
                            insertSql &= ", ?"
                        End If

                        insertSql &= ")"

                        ' Ejecutar INSERT con parámetros
                        Using cmd = New System.Data.OleDb.OleDbCommand(insertSql, conn)
                            ' OleDb binds "?" placeholders by position and ignores parameter
                            ' names, so these AddWithValue calls must stay in the same order as
                            ' the columns above. Activo receives the text "Si" or "No" derived
                            ' from CmbEstado.
                            cmd.Parameters.AddWithValue("?", usuarioEscapado)
                            cmd.Parameters.AddWithValue("?", rolEscapado)
                            cmd.Parameters.AddWithValue("?", estadoSiNo)

                            If Not String.IsNullOrWhiteSpace(contraseña) Then
                                cmd.Parameters.AddWithValue("?", contraseñaEscapada)
                            End If

                            ' The row count from the insert is not checked. A database error
                            ' throws and reaches the inner Catch, which returns -1.
                            cmd.ExecuteNonQuery()
                        End Using

                        ' PASO 2: Actualizar Email y Nombre_Completo
                        If Not String.IsNullOrWhiteSpace(email) OrElse Not String.IsNullOrWhiteSpace(nombreCompleto) Then
                            ' Email and Nombre_Completo are written by a separate UPDATE that
                            ' matches the row on the Nombre just inserted. Because nombreCompleto
                            ' is never empty here, the SQL is "UPDATE Usuarios SET Nombre_Completo
                            ' = ? WHERE Nombre = ?" without an email, and "UPDATE Usuarios SET
                            ' Email = ?, Nombre_Completo = ? WHERE Nombre = ?" with one. Any
                            ' failure here is swallowed, so the insert stands and SaveItem still
                            ' reports success.
                            Try
                                Dim updateUsuarioSql As String = "UPDATE Usuarios SET "
                                Dim hasFields As Boolean = False

                                If Not String.IsNullOrWhiteSpace(email) Then
                                    updateUsuarioSql &= "Email = ?"
                                    hasFields = True
                                End If

                                If Not String.IsNullOrWhiteSpace(nombreCompleto) Then
                                    If hasFields Then updateUsuarioSql &= ", "
                                    updateUsuarioSql &= "Nombre_Completo = ?"
                                    hasFields = True
                                End If

                                If hasFields Then
                                    updateUsuarioSql &= " WHERE Nombre = ?"

                                    Using cmdUpdateUsuario = New System.Data.OleDb.OleDbCommand(updateUsuarioSql, conn)
                                        Dim paramCount As Integer = 0

                                        If Not String.IsNullOrWhiteSpace(email) Then
                                            ' Parameters follow the order of the SET list built
                                            ' above, with the WHERE value last.
                                            cmdUpdateUsuario.Parameters.AddWithValue("?", emailEscapado)
                                            paramCount += 1
                                        End If

                                        If Not String.IsNullOrWhiteSpace(nombreCompleto) Then
                                            cmdUpdateUsuario.Parameters.AddWithValue("?", nombreCompletoEscapado)
                                            paramCount += 1
                                        End If

                                        ' WHERE Nombre = ?
                                        cmdUpdateUsuario.Parameters.AddWithValue("?", usuarioEscapado)

                                        cmdUpdateUsuario.ExecuteNonQuery()
                                    End Using
                                End If
                            Catch
                                ' Ignorar errores en esta actualización (la tabla puede no tener estos campos)
                                ' El usuario se guardó correctamente en tabla Usuarios
                            End Try
                        End If

                        ' Actualizar objeto _currentUser
                        _currentUser = New User() With {
                            .Username = usuario,
                            .FullName = nombreCompleto,
                            .Email = email,
                            .IsActive = (estado = 0),
                            .Role = rol
                        }

                        ' The User built just above carries the typed username, which
                        ' BtnGuardar_Click stores as the pending selection. Its Id is not set,
                        ' because none is read back from the insert.
                        Return 1 ' Retornar >0 al caso exitoso

                    ' EDITAR usuario existente
                    ElseIf _mode = UiMode.Edit Then
                        ' Ensure we have a selected row with valid Id
                        If dgvUsuarios Is Nothing OrElse dgvUsuarios.CurrentRow Is Nothing Then
                            ' Edit needs a current grid row with a non-null colId. Without one,
                            ' SaveItem returns -1 and BtnGuardar shows its update error.
                            Return -1
                        End If

                        Dim row = dgvUsuarios.CurrentRow
                        If row.Cells("colId") Is Nothing OrElse row.Cells("colId").Value Is Nothing Then
                            Return -1
                        End If

                        ' The WHERE Nombre = ? clause below is matched against this colId text.
                        Dim usuarioId = row.Cells("colId").Value.ToString()

                        ' PASO 1: Actualizar tabla Usuarios
                        Dim updateSql As String = "UPDATE Usuarios SET Nombre = ?, Rol = ?, Activo = ?"

                        ' Without a password the SQL is "UPDATE Usuarios SET Nombre = ?, Rol = ?,
                        ' Activo = ? WHERE Nombre = ?". A typed password adds ", Contraseña = ?"
                        ' before WHERE. A blank one leaves the stored value unchanged.
                        If Not String.IsNullOrWhiteSpace(contraseña) Then
                            updateSql &= ", Contraseña = ?"
                        End If

                        updateSql &= " WHERE Nombre = ?"

                        Using cmd = New System.Data.OleDb.OleDbCommand(updateSql, conn)
                            ' The bind order is Nombre, Rol, Activo, the optional password, then
                            ' the WHERE value, matching the placeholders from left to right.
                            cmd.Parameters.AddWithValue("?", usuarioEscapado)
                            cmd.Parameters.AddWithValue("?", rolEscapado)
                            cmd.Parameters.AddWithValue("?", estadoSiNo)

                            If Not String.IsNullOrWhiteSpace(contraseña) Then
                                cmd.Parameters.AddWithValue("?", contraseñaEscapada)
                            End If

                            cmd.Parameters.AddWithValue("?", usuarioId)

                            ' ExecuteNonQuery returns the number of rows changed. Zero means no
                            ' row matched the WHERE value; that is returned as -1, and the second
                            ' update is not run.
                            Dim rowsAffected = cmd.ExecuteNonQuery()

                            If rowsAffected > 0 Then
                                ' PASO 2: Actualizar Email y Nombre_Completo
                                If Not String.IsNullOrWhiteSpace(email) OrElse Not String.IsNullOrWhiteSpace(nombreCompleto) Then
                                    ' This update runs after the first one and matches on the new
                                    ' Nombre, so it still finds the row when the username was
                                    ' changed in the form. Its errors are ignored, as in Create
                                    ' mode.
                                    Try
                                        Dim updateUsuarioSql As String = "UPDATE Usuarios SET "
                                        Dim hasFields As Boolean = False

                                        If Not String.IsNullOrWhiteSpace(email) Then
                                            updateUsuarioSql &= "Email = ?"
                                            hasFields = True
                                        End If

                                        If Not String.IsNullOrWhiteSpace(nombreCompleto) Then
                                            If hasFields Then updateUsuarioSql &= ", "
                                            updateUsuarioSql &= "Nombre_Completo = ?"
                                            hasFields = True
                                        End If

                                        If hasFields Then
                                            updateUsuarioSql &= " WHERE Nombre = ?"

                                            Using cmdUpdateUsuario = New System.Data.OleDb.OleDbCommand(updateUsuarioSql, conn)
                                                If Not String.IsNullOrWhiteSpace(email) Then
                                                    cmdUpdateUsuario.Parameters.AddWithValue("?", emailEscapado)
                                                End If

                                                If Not String.IsNullOrWhiteSpace(nombreCompleto) Then
                                                    cmdUpdateUsuario.Parameters.AddWithValue("?", nombreCompletoEscapado)
                                                End If

                                                ' WHERE Nombre = ?
                                                cmdUpdateUsuario.Parameters.AddWithValue("?", usuarioEscapado)

                                                cmdUpdateUsuario.ExecuteNonQuery()
                                            End Using
                                        End If
                                    Catch
                                        ' Ignorar errores en esta actualización
                                    End Try
                                End If

                                ' Actualizar objeto _currentUser
                                _currentUser = New User() With {
                                    .Username = usuario,
                                    .FullName = nombreCompleto,
                                    .Email = email,
                                    .IsActive = (estado = 0),
                                    .Role = rol
                                }

                                Return 1 ' Retornar >0 al caso exitoso
                            Else
                                Return -1
                            End If
                        End Using
                    End If
                End Using

                ' This is reached only when _mode is neither Create nor Edit, for example View;
                ' nothing is written.
                Return -1

            Catch ex As Exception
                If _logger IsNot Nothing Then
                    _logger.LogError(NameOf(SaveItem), ex, Nothing)
                End If
                ' Database errors, from opening the connection or running either main statement,
                ' are logged and returned as -1. The caller then shows its generic message, not
                ' the exception text.
                Return -1
            End Try

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(SaveItem), ex, Nothing)
            End If
            Return -1
        End Try
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
        ' As in LoadItemDetails, itemId is used only in log text. The user deleted is the one in
        ' the grid's current row, passed to DeleteAsync as its colId text. The confirmation is
        ' asked on the calling thread before any work starts, and the delete itself runs on a
        ' worker task.
        Try
            ' Verificar repositorio está disponible
            If _userRepository Is Nothing Then
                MessageBox.Show("Error: Repositorio no disponible", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Obtener el usuario a eliminar
            If dgvUsuarios IsNot Nothing AndAlso ValidateCurrentRow(dgvUsuarios) Then
                Dim row = dgvUsuarios.CurrentRow
                If row.Cells("colId") IsNot Nothing AndAlso row.Cells("colId").Value IsNot Nothing Then
                    Dim usuarioId = row.Cells("colId").Value.ToString()

                    ' Confirmar eliminación
                    If MessageBox.Show("¿Está seguro de que desea eliminar este usuario?", "Confirmar eliminación",
                                  MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        ' Only an explicit No cancels; Yes continues with the delete.
                        Exit Sub
                    End If

                    ' Ejecutar eliminación asincrónicamente
                    Task.Run(Async Function()
                                 Try
                                     ' The Boolean from DeleteAsync decides the outcome. True
                                     ' shows success, reloads the current page and returns to View
                                     ' mode. False only shows an error and leaves the grid as it
                                     ' was.
                                     Dim resultado As Boolean = Await _userRepository.DeleteAsync(usuarioId).ConfigureAwait(False)

                                     If Me.InvokeRequired Then
                                         Me.Invoke(Sub()
                                                       If resultado Then
                                                           MessageBox.Show("Usuario eliminado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                           ' This reloads the same page number. If the deleted
                                                           ' user was the only one on the last page, LoadPage
                                                           ' clamps to the new last page.
                                                           LoadPage(_pageIndex)
                                                           ' EnterViewMode runs right after LoadPage returns,
                                                           ' before the reloaded rows arrive, and clears the
                                                           ' form.
                                                           EnterViewMode()
                                                       Else
                                                           MessageBox.Show("Error al eliminar el usuario", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                       End If
                                                   End Sub)
                                     ElseIf resultado Then
                                         MessageBox.Show("Usuario eliminado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                         LoadPage(_pageIndex)
                                         EnterViewMode()
                                     Else
                                         MessageBox.Show("Error al eliminar el usuario", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                     End If
                                 Catch ex As Exception
                                     If Me.InvokeRequired Then
                                         Me.Invoke(Sub()
                                                       If _logger IsNot Nothing Then
                                                           _logger.LogError(NameOf(DeleteItem), ex, $"itemId={itemId}")
                                                       End If
                                                       MessageBox.Show($"Error eliminando usuario: {ex.Message}",
                                                                       "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                   End Sub)
                                     Else
                                         If _logger IsNot Nothing Then
                                             _logger.LogError(NameOf(DeleteItem), ex, $"itemId={itemId}")
                                         End If
                                         MessageBox.Show($"Error eliminando usuario: {ex.Message}",
                                                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                     End If
                                 End Try
                             End Function)
                End If
            End If
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(DeleteItem), ex, $"itemId={itemId}")
            End If
        End Try
    End Sub

    Protected Overrides Function GetTotalItems() As Integer
        ' This returns the filtered count stored by the most recent completed LoadPage, not a
        ' fresh count. Until the first load completes, it returns whatever value _totalItems
        ' already holds.
        Try
            ' Retorna el _totalItems que se actualizó en LoadPage
            Return _totalItems
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(GetTotalItems), ex, Nothing)
            End If
            Return 0
        End Try
    End Function

    ' ============================================================================
    ' EVENTOS DE NAVEGACIÓN
    ' ============================================================================

    Private Sub btnFirst_Click(sender As Object, e As EventArgs)
        ' This always asks for page 1, with the current search term.
        SafeRun(NameOf(btnFirst_Click), Sub() LoadPage(1))
    End Sub

    Private Sub btnPrev_Click(sender As Object, e As EventArgs)
        ' On page 1 this asks for page 0, which LoadPage clamps back to 1.
        SafeRun(NameOf(btnPrev_Click), Sub() LoadPage(_pageIndex - 1))
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        ' On the last page this asks for _totalPages + 1, which LoadPage clamps to the last page
        ' once the count is known.
        SafeRun(NameOf(btnNext_Click), Sub() LoadPage(_pageIndex + 1))
    End Sub

    Private Sub btnLast_Click(sender As Object, e As EventArgs)
        ' This uses _totalPages from the previous load. If the count has changed since then,
        ' LoadPage clamps the number against the new total.
        SafeRun(NameOf(btnLast_Click), Sub() LoadPage(_totalPages))
    End Sub

    Private Sub BtnNuevo_Click(sender As Object, e As EventArgs)
        ' Clearing _currentUser first means a save in Create mode always builds a new User.
        ' EnterCreateMode then empties the form and disables the grid.
        SafeRun(NameOf(BtnNuevo_Click), Sub()
                                            ' Limpiar usuario actual para modo CREAR
                                            _currentUser = Nothing
                                            EnterCreateMode()
                                        End Sub)
    End Sub

    Private Sub BtnGuardar_Click(sender As Object, e As EventArgs)
        ' BtnGuardar has two roles, chosen by _mode. In View mode, captioned "Editar", it loads
        ' the selected user and switches to Edit. In Create or Edit mode, captioned "Guardar", it
        ' validates, saves, reloads and returns to View mode.
        SafeRun(NameOf(BtnGuardar_Click), Sub()
                                              ' DIFERENTE según modo
                                              If _mode = UiMode.View Then
                                                  ' MODO VISTA: Click en "Editar" → Cambiar a EDIT
                                                  If ValidateCurrentRow(dgvUsuarios) Then
                                                      Dim row = dgvUsuarios.CurrentRow
                                                      If row.Cells("colId") IsNot Nothing AndAlso row.Cells("colId").Value IsNot Nothing Then
                                                          ' usuarioId is read here, but LoadItemDetails takes
                                                          ' the Id from the current row itself.
                                                          Dim usuarioId = row.Cells("colId").Value.ToString()
                                                          ' NO llamar SaveItem todavía, solo cargar datos y cambiar a EDIT
                                                          LoadItemDetails(0)  ' Pasar 0 porque tomamos la fila seleccionada
                                                          EnterEditMode()
                                                          Exit Sub
                                                      End If
                                                  End If
                                              Else
                                                  ' MODO EDIT o CREATE: Click en "Guardar" → Validar y guardar cambios
                                                  If String.IsNullOrWhiteSpace(TxtUsuario.Text) Then
                                                      MessageBox.Show("El nombre de usuario es requerido", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                      TxtUsuario.Focus()
                                                      Exit Sub
                                                  End If

                                                  If String.IsNullOrWhiteSpace(TxtNombre.Text) Then
                                                      MessageBox.Show("El nombre completo es requerido", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                      TxtNombre.Focus()
                                                      Exit Sub
                                                  End If

                                                  ' Guardar cambios
                                                  Try
                                                      ' SaveItem runs synchronously on the UI thread,
                                                      ' including its database round-trips.
                                                      Dim resultado = SaveItem()

                                                      ' Any result of 0 or less is a failure. The message
                                                      ' depends on the mode, and the form stays in Create
                                                      ' or Edit mode so the user can correct the entry and
                                                      ' retry.
                                                      If resultado <= 0 Then
                                                          If _mode = UiMode.Create Then
                                                              MessageBox.Show("Error: No se pudo guardar el usuario. Verifique que todos los campos estén completos.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                          Else
                                                              MessageBox.Show("Error: No se pudo actualizar el usuario. Verifique que todos los campos estén completos.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                          End If
                                                          Exit Sub
                                                      End If

                                                      If _mode = UiMode.Create Then
                                                          MessageBox.Show("Usuario creado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                      ElseIf _mode = UiMode.Edit Then
                                                          MessageBox.Show("Usuario actualizado correctamente", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                      End If

                                                      ' Recargar lista
                                                      RecalculateTotalPages()
                                                      ' The reload is asynchronous. The pending name set
                                                      ' next is read by SeleccionarUsuarioPendiente when
                                                      ' the reload's UI part runs. It then selects that
                                                      ' row and loads its details again, after
                                                      ' EnterViewMode has cleared the form.
                                                      LoadPage(_pageIndex)

                                                      ' Seleccionar el usuario guardado cuando termine la recarga
                                                      If resultado > 0 AndAlso _currentUser IsNot Nothing AndAlso Not String.IsNullOrEmpty(_currentUser.Username) Then
                                                          ' The name comes from _currentUser as rebuilt by
                                                          ' SaveItem, which is the username typed in the form.
                                                          _usuarioPendienteSeleccion = _currentUser.Username
                                                      End If

                                                      EnterViewMode()
                                                  Catch ex As Exception
                                                      If _logger IsNot Nothing Then
                                                          _logger.LogError(NameOf(BtnGuardar_Click), ex, $"Mode={_mode}")
                                                      End If
                                                      ' SaveItem turns its own errors into -1, so
                                                      ' exceptions here come from other steps, such as
                                                      ' RecalculateTotalPages or EnterViewMode. The
                                                      ' message text follows the mode at the time of the
                                                      ' error.
                                                      MessageBox.Show($"{If(_mode = UiMode.Create, "Error al guardar usuario: ", "Error al actualizar usuario: ")}{ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                      If TxtUsuario IsNot Nothing Then TxtUsuario.Focus()
                                                  End Try
                                              End If
                                          End Sub)
    End Sub

    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs)
        ' Nothing is written. _currentUser is dropped, and EnterViewMode clears the fields and
        ' re-enables the grid.
        SafeRun(NameOf(BtnCancelar_Click), Sub()
                                               ' Limpiar usuario actual
                                               _currentUser = Nothing
                                               EnterViewMode()
                                           End Sub)
    End Sub

    Private Sub BtnEliminar_Click(sender As Object, e As EventArgs)
        ' These checks repeat those that DeleteItem makes itself. DeleteItem uses the 0 passed
        ' here only in log text.
        SafeRun(NameOf(BtnEliminar_Click), Sub()
                                               ' Obtener ID de la fila seleccionada del DataGridView
                                               If ValidateCurrentRow(dgvUsuarios) Then
                                                   Dim row = dgvUsuarios.CurrentRow
                                                   If row.Cells("colId") IsNot Nothing AndAlso row.Cells("colId").Value IsNot Nothing Then
                                                       DeleteItem(0)  ' Se pasa 0 porque DeleteItem() toma el ID de la fila seleccionada
                                                   End If
                                               Else
                                                   MessageBox.Show("Debe seleccionar un usuario para eliminar", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                               End If
                                           End Sub)
    End Sub


    Private Sub BtnActualizar_Click(sender As Object, e As EventArgs)
        ' This reloads the current page from the repository with the current search term.
        SafeRun(NameOf(BtnActualizar_Click), Sub() LoadPage(_pageIndex))
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs)
        ' The form closes at once, in any mode, without saving what was typed.
        Me.Close()
    End Sub

    ' ============================================================================
    ' EVENTOS DE BÚSQUEDA
    ' ============================================================================

    Private Sub BtnBuscar_Click(sender As Object, e As EventArgs)
        SafeRun(NameOf(BtnBuscar_Click), Sub()
                                             ' The term is trimmed, so leading or trailing spaces
                                             ' never affect matching. Clicking with unchanged text
                                             ' simply reloads page 1.
                                             _searchTerm = TxtBuscar.Text.Trim()
                                             LoadPage(1)
                                         End Sub)
    End Sub

    Private Sub TxtBuscar_TextChanged(sender As Object, e As EventArgs)
        SafeRun(NameOf(TxtBuscar_TextChanged), Sub()
                                                   ' Every change, including clearing the box, returns
                                                   ' to page 1. An empty term shows all users again.
                                                   _searchTerm = TxtBuscar.Text.Trim()
                                                   LoadPage(1)
                                               End Sub)
    End Sub

    ' ============================================================================
    ' EVENTOS DE CAMBIO DE SELECCIÓN (DataGridView)
    ' ============================================================================

    Private Sub dgvUsuarios_SelectionChanged(sender As Object, e As EventArgs)
        ' Details load on selection only in View mode, so moving through rows during Create or
        ' Edit cannot overwrite what is being typed.
        SafeRun(NameOf(dgvUsuarios_SelectionChanged), Sub()
                                                          ' Solo cargar datos del usuario si estás en modo VIEW
                                                          ' Durante modo EDIT o CREATE, mantén los datos cargados
                                                          If _mode = UiMode.View Then
                                                              If ValidateCurrentRow(dgvUsuarios) Then
                                                                  Dim row = dgvUsuarios.CurrentRow
                                                                  If row.Cells("colId") IsNot Nothing AndAlso row.Cells("colId").Value IsNot Nothing Then
                                                                      ' Cargar detalles del usuario
                                                                      LoadItemDetails(0)
                                                                  End If
                                                              End If
                                                          End If
                                                      End Sub)
    End Sub

    ''' <summary>
    ''' In View mode, double-clicking a Nombre cell opens that user for editing. It fetches the user
    ''' by the row's colId, fills the fields, and enters Edit mode once the fetch returns. Other
    ''' columns, header cells and any other mode are ignored.
    ''' </summary>
    Private Sub dgvUsuarios_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvUsuarios.CellDoubleClick
        ' Solo en modo View
        If _mode <> UiMode.View Then Exit Sub
        ' Header cells report index -1. The indexes are checked against the grid's current bounds
        ' before any row or column is read.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse
           e.RowIndex >= dgvUsuarios.Rows.Count OrElse
           e.ColumnIndex >= dgvUsuarios.Columns.Count Then Exit Sub

        ' Verificar que el click fue en la columna Nombre
        If dgvUsuarios.Columns(e.ColumnIndex).Name <> "colNombre" Then Exit Sub

        ' Obtener el ID de la fila y cargar detalles
        Dim row = dgvUsuarios.Rows(e.RowIndex)
        If row Is Nothing OrElse
           row.Cells("colId") Is Nothing OrElse row.Cells("colId").Value Is Nothing Then Exit Sub

        Dim usuarioId = row.Cells("colId").Value.ToString()

        ' Cargar detalles asincrónicamente
        Task.Run(Async Function()
                     Try
                         ' This uses the double-clicked row rather than CurrentRow. Any exception
                         ' from the fetch goes to the Catch below.
                         Dim usuario = Await _userRepository.GetByIdAsync(usuarioId).ConfigureAwait(False)

                         ' Cargar datos en UI (thread-safe)
                         If Me.InvokeRequired Then
                             Me.Invoke(Sub()
                                           If usuario IsNot Nothing Then
                                               ' Guardar usuario actual
                                               _currentUser = usuario

                                               ' Cargar datos en UI
                                               TxtUsuario.Text = usuario.Username
                                               ' The mapping is the same as in LoadItemDetails.
                                               ' EnterEditMode is called only after the fields are
                                               ' filled, and only when a user was found.
                                               TxtNombre.Text = If(String.IsNullOrEmpty(usuario.FullName), usuario.Username, usuario.FullName)
                                               TxtEmail.Text = If(String.IsNullOrEmpty(usuario.Email), String.Empty, usuario.Email)
                                               TxtPassword.Text = String.Empty
                                               CmbEstado.SelectedIndex = If(usuario.IsActive, 0, 1)

                                               ' Seleccionar rol
                                               If Not String.IsNullOrEmpty(usuario.Role) AndAlso CmbRol.Items.Contains(usuario.Role) Then
                                                   CmbRol.SelectedItem = usuario.Role
                                               ElseIf CmbRol.Items.Count > 0 Then
                                                   CmbRol.SelectedIndex = 0
                                               End If

                                               ' Entrar a modo edición
                                               EnterEditMode()
                                           End If
                                       End Sub)
                         ElseIf usuario IsNot Nothing Then
                             ' Ya estamos en el hilo correcto
                             _currentUser = usuario
                             ' These are the same steps as the Invoke branch, used when
                             ' InvokeRequired is False.
                             TxtUsuario.Text = usuario.Username
                             TxtNombre.Text = If(String.IsNullOrEmpty(usuario.FullName), usuario.Username, usuario.FullName)
                             TxtEmail.Text = If(String.IsNullOrEmpty(usuario.Email), String.Empty, usuario.Email)
                             TxtPassword.Text = String.Empty
                             CmbEstado.SelectedIndex = If(usuario.IsActive, 0, 1)

                             If Not String.IsNullOrEmpty(usuario.Role) AndAlso CmbRol.Items.Contains(usuario.Role) Then
                                 CmbRol.SelectedItem = usuario.Role
                             ElseIf CmbRol.Items.Count > 0 Then
                                 CmbRol.SelectedIndex = 0
                             End If

                             EnterEditMode()
                         End If
                     Catch ex As Exception
                         _logger?.LogError(NameOf(dgvUsuarios_CellDoubleClick), ex, $"usuarioId={usuarioId}")
                         ' The error is logged on the worker thread, and the message box is queued
                         ' to the UI thread with BeginInvoke, so the task does not wait for the
                         ' dialog to close.
                         Me.BeginInvoke(New Action(Sub()
                                                       MessageBox.Show($"Error cargando usuario: {ex.Message}",
                                                                       "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                   End Sub))
                     End Try
                 End Function)
    End Sub

    ' ============================================================================
    ' MÉTODOS DE UI
    ' ============================================================================

    ''' <summary>
    ''' Aplica el tema Callavia completo al DataGridView incluyendo selección
    ''' </summary>
    Private Sub AplicarTemaDataGridViewCompleto()
        ' This guards against re-entry: a call made while the flag is set only logs a warning and
        ' returns. The flag is set just before styling and cleared in Finally, so every path that
        ' sets it also resets it.
        If _aplicandoTemaDataGridView Then
            If _logger IsNot Nothing Then
                _logger.Warn(NameOf(AplicarTemaDataGridViewCompleto), "Ya se está aplicando, omitiendo llamada repetida")
            End If
            Exit Sub
        End If

        Try
            If dgvUsuarios Is Nothing OrElse dgvUsuarios.IsDisposed Then
                If _logger IsNot Nothing Then
                    _logger.Warn(NameOf(AplicarTemaDataGridViewCompleto), "dgvUsuarios no está disponible")
                End If
                Exit Sub
            End If

            _aplicandoTemaDataGridView = True

            dgvUsuarios.EnableHeadersVisualStyles = False

            ' CRÍTICO: No aplicar tema/estilos hasta que haya columnas
            If dgvUsuarios.Columns.Count = 0 Then
                ' With no columns yet, the method stops after turning off header visual styles.
                ' Finally still clears the flag, so the next call tries again.
                If _logger IsNot Nothing Then
                    _logger.Warn(NameOf(AplicarTemaDataGridViewCompleto), "No hay columnas aún, se aplicará después")
                End If
                Exit Sub
            End If

            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()

            Dim styleApplicator As New CallaviaFormStyleApplicator()
            ' The shared grid theme is applied first, and everything after it overrides parts of
            ' it: row height, selection colours and header colours. This order must be kept.
            styleApplicator.ApplyDataGridViewTheme(dgvUsuarios, tema)

            ' Rows keep a fixed height of 40 with wrapping text instead of growing to fit. Both
            ' RowTemplate settings apply to rows added after this point.
            dgvUsuarios.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            dgvUsuarios.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            dgvUsuarios.RowTemplate.Height = 40
            dgvUsuarios.RowTemplate.MinimumHeight = 40

            ' Color BOTON para la selección, con suficiente contraste
            Dim selectionBackColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            ' Texto negro o blanco según la luminancia del color de selección
            Dim selectionTextColor As Color = If((0.299 * selectionBackColor.R + 0.587 * selectionBackColor.G + 0.114 * selectionBackColor.B) / 255.0 > 0.7, Color.Black, Color.White)

            ' The text colour chosen above uses the weighted luminance 0.299*R + 0.587*G + 0.114*B
            ' divided by 255, with black above 0.7. For (255, 200, 0): 76.2 + 117.4 + 0 = 193.6,
            ' and 193.6 / 255 = 0.76, so the text is black. For (0, 120, 215): 0 + 70.4 + 24.5 =
            ' 94.9, and 94.9 / 255 = 0.37, so the text is white.
            If dgvUsuarios.DefaultCellStyle Is Nothing Then
                dgvUsuarios.DefaultCellStyle = New DataGridViewCellStyle()
            End If
            ' The grid default, every column and the alternating-row style all get the same
            ' selection colours, so a selected row looks the same in every column and on odd and
            ' even rows.
            dgvUsuarios.DefaultCellStyle.SelectionBackColor = selectionBackColor
            dgvUsuarios.DefaultCellStyle.SelectionForeColor = selectionTextColor

            ' CRÍTICO: Aplicar SelectionBackColor también a cada columna individualmente
            For Each column As DataGridViewColumn In dgvUsuarios.Columns
                If column.DefaultCellStyle Is Nothing Then
                    ' A column without its own style gets a copy of the grid default, which
                    ' already carries the selection colours set above.
                    column.DefaultCellStyle = New DataGridViewCellStyle(dgvUsuarios.DefaultCellStyle)
                Else
                    column.DefaultCellStyle.SelectionBackColor = selectionBackColor
                    column.DefaultCellStyle.SelectionForeColor = selectionTextColor
                End If
            Next

            If dgvUsuarios.AlternatingRowsDefaultCellStyle IsNot Nothing Then
                dgvUsuarios.AlternatingRowsDefaultCellStyle.SelectionBackColor = selectionBackColor
                dgvUsuarios.AlternatingRowsDefaultCellStyle.SelectionForeColor = selectionTextColor
            End If

            ' ✅ Aplicar oscurecimiento al HeaderColor (usar constante)
            ' Constante USE_DARKER_HEADER definida a nivel de clase para fácil configuración
            Dim headerColor As Color = selectionBackColor
            ' The header is darkened by multiplying each channel by (1 - factor).
            ' USE_DARKER_HEADER is True, so the factor is 0.18. A selection colour of (0, 120,
            ' 215) gives a header of (0, 98, 176), since CInt rounds 120 * 0.82 = 98.4 to 98 and
            ' 215 * 0.82 = 176.3 to 176.
            Dim factor As Single = If(USE_DARKER_HEADER, 0.18F, 0.1F)
            Dim r As Integer = Math.Max(0, CInt(headerColor.R * (1.0F - factor)))
            Dim g As Integer = Math.Max(0, CInt(headerColor.G * (1.0F - factor)))
            Dim b As Integer = Math.Max(0, CInt(headerColor.B * (1.0F - factor)))
            headerColor = Color.FromArgb(255, r, g, b)

            ' The header colours go both on the grid default and on each column's header cell. A
            ' header cell's own style takes precedence over the default, and these settings take
            ' effect because EnableHeadersVisualStyles is off.
            If dgvUsuarios.ColumnHeadersDefaultCellStyle IsNot Nothing Then
                dgvUsuarios.ColumnHeadersDefaultCellStyle.BackColor = headerColor
                dgvUsuarios.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            End If

            For Each column As DataGridViewColumn In dgvUsuarios.Columns
                If column.HeaderCell.Style Is Nothing Then
                    column.HeaderCell.Style = New DataGridViewCellStyle()
                End If
                column.HeaderCell.Style.BackColor = headerColor
                column.HeaderCell.Style.ForeColor = Color.White
            Next

            ' The applied theme and the three computed colours are stored in the grid's Tag as a
            ' dictionary keyed by name, replacing any previous Tag value.
            Dim tag As New Dictionary(Of String, Object)()
            tag("Tema") = tema
            tag("SelectionBackColor") = selectionBackColor
            tag("SelectionForeColor") = selectionTextColor
            tag("HeaderColor") = headerColor
            dgvUsuarios.Tag = tag

            ' Invalidate requests a repaint, so the new colours show at once.
            dgvUsuarios.Invalidate()

            If _logger IsNot Nothing Then
                _logger.Info(NameOf(AplicarTemaDataGridViewCompleto), $"Tema aplicado correctamente (SelectionColor={selectionBackColor}, HeaderColor={headerColor})")
            End If

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(AplicarTemaDataGridViewCompleto), ex, Nothing)
            End If
        Finally
            _aplicandoTemaDataGridView = False
        End Try
    End Sub

    ' ============================================================================
    ' MÉTODOS - BOTÓN DE AYUDA
    ' ============================================================================

    ''' <summary>
    ''' Configura el botón de ayuda con el estilo y comportamiento correctos.
    ''' </summary>
    Private Sub SetupHelpButton()
        ' This runs from AplicarTemaCallavia during Load. It styles BtnAyuda with the theme's
        ' button colour, sizes it to fit pnlTitleBar, places it in the top-right corner, and keeps
        ' it there whenever the title bar is resized.
        Try
            ' ✅ PASO 1: Validar que el botón existe
            If BtnAyuda Is Nothing OrElse BtnAyuda.IsDisposed Then
                Exit Sub
            End If

            ' ✅ PASO 2: Asegurar visibilidad explícita
            BtnAyuda.Visible = True

            ' ✅ PASO 3: Aplicar estilos del tema SIN borde
            Dim tema = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim themeColor = CallaviaStyleManager.Instance.ObtenerColor(tema, TypeDefinitions.CallaviaElementType.Boton)

            BtnAyuda.FlatStyle = FlatStyle.Flat
            BtnAyuda.FlatAppearance.BorderSize = 0
            BtnAyuda.UseVisualStyleBackColor = False
            BtnAyuda.BackColor = themeColor
            BtnAyuda.ForeColor = Color.White
            ' Hover is 20 lighter and pressed is 20 darker on each channel, clamped to 0–255. For
            ' (250, 100, 10), hover is (255, 120, 30) and pressed is (230, 80, 0).
            BtnAyuda.FlatAppearance.MouseOverBackColor = Color.FromArgb(
                Math.Min(255, themeColor.R + 20),
                Math.Min(255, themeColor.G + 20),
                Math.Min(255, themeColor.B + 20)
            )
            BtnAyuda.FlatAppearance.MouseDownBackColor = Color.FromArgb(
                Math.Max(0, themeColor.R - 20),
                Math.Max(0, themeColor.G - 20),
                Math.Max(0, themeColor.B - 20)
            )

            ' ✅ PASO 4: Configurar estado del botón basado en _helpProvider
            If _helpProvider Is Nothing Then
                ' Sin proveedor: deshabilitar y marcar como sin ayuda disponible
                BtnAyuda.Enabled = False
                ' With no provider the button stays visible but disabled, and its colour keeps its
                ' RGB with alpha 128, half opacity.
                BtnAyuda.Text = "❓"
                ' Mostrar visualmente que está desactivado
                BtnAyuda.BackColor = Color.FromArgb(128, BtnAyuda.BackColor)
            Else
                ' Con proveedor: habilitado con ayuda
                BtnAyuda.Enabled = True
                BtnAyuda.Text = "❓"
            End If

            ' ✅ PASO 5: Configurar tamaño (36x36px, sin pasar la barra de título) y reposicionar
            Dim buttonSize As Integer = Math.Min(36, pnlTitleBar.Height - 4)
            ' The size is 36 pixels or the title bar height minus 4, whichever is smaller, so a
            ' 30-pixel title bar gives 26. Minimum and maximum are set to the same value so layout
            ' cannot resize the button.
            BtnAyuda.Size = New Size(buttonSize, buttonSize)
            BtnAyuda.MinimumSize = New Size(buttonSize, buttonSize)
            BtnAyuda.MaximumSize = New Size(buttonSize, buttonSize)

            ' Reposicionar botón
            RepositionHelpButton()

            ' ✅ PASO 6: Suscribir a cambios de tamaño del panel
            If pnlTitleBar IsNot Nothing AndAlso Not pnlTitleBar.IsDisposed Then
                ' Desuscribir primero para evitar duplicados
                Try
                    ' Removing the handler before adding it keeps exactly one subscription,
                    ' however often SetupHelpButton runs.
                    RemoveHandler pnlTitleBar.Resize, AddressOf pnlTitleBar_ResizeForHelpButton
                Catch
                    ' Ignorar si no estaba suscrito
                End Try

                ' Suscribirse al evento
                AddHandler pnlTitleBar.Resize, AddressOf pnlTitleBar_ResizeForHelpButton
            End If

            ' ✅ PASO 7: Una final verificación para garantizar posición correcta después de inicialización
            Me.BeginInvoke(New Action(Sub()
                                          ' BeginInvoke queues one more repositioning after the
                                          ' messages already waiting, so the final position uses
                                          ' the widths left after layout has run.
                                          RepositionHelpButton()
                                      End Sub))

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(SetupHelpButton), ex, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reposiciona el botón de ayuda en la esquina superior derecha
    ''' </summary>
    Private Sub RepositionHelpButton()
        ' The button's current width is used as its size, so this must follow the sizing in
        ' SetupHelpButton to land in the right place.
        Try
            ' Validaciones: solo reposicionar si el botón está en el panel
            If BtnAyuda Is Nothing OrElse BtnAyuda.IsDisposed OrElse BtnAyuda.Parent Is Nothing Then
                Exit Sub
            End If

            ' Usar el tamaño que le dio SetupHelpButton
            Dim buttonSize As Integer = BtnAyuda.Width
            ' The position is x = parent width - button size - 8 and y = 2. With an 800-pixel
            ' title bar and a 36-pixel button, x = 756. A parent width of 0, before layout, leaves
            ' the location unchanged.
            Dim buttonPadding As Integer = 8

            ' Obtener ancho del panel contenedor padre
            Dim parentWidth As Integer = BtnAyuda.Parent.Width

            ' Solo reposicionar si hay espacio disponible (parentWidth > 0)
            If parentWidth > 0 Then
                ' Posicionar en esquina superior derecha del panel padre con margen superior de 2px
                BtnAyuda.Location = New Point(parentWidth - buttonSize - buttonPadding, 2)
            End If

        Catch ex As Exception
            ' Silenciosamente fallar; el usuario verá el botón mal posicionado pero no es crítico
            ' No hacer log aquí para evitar spam excesivo en cambios de tamaño
        End Try
    End Sub

    ''' <summary>
    ''' Maneja el resize del panel de título para reposicionar el botón de ayuda.
    ''' </summary>
    Private Sub pnlTitleBar_ResizeForHelpButton(sender As Object, e As EventArgs)
        ' This is a named method so that RemoveHandler in SetupHelpButton can detach the same
        ' handler it attached.
        RepositionHelpButton()
    End Sub

    ''' <summary>
    ''' Maneja el clic del botón de ayuda.
    ''' </summary>
    Private Sub BtnAyuda_Click(sender As Object, e As EventArgs) Handles BtnAyuda.Click
        ' Under Option Compare Text the API_MODE check ignores case, so "development" also shows
        ' the diagnostic message. That message gives the name and type of the form's ActiveControl
        ' at click time, or "General" and "N/A" when there is none.
        SafeRun(NameOf(BtnAyuda_Click), Sub()
                                            ' En modo desarrollo, mostrar último control interactuado
                                            ' En producción, mostrar mensaje genérico
                                            If Variables_Generales.API_MODE = "Development" Then
                                                ' Obtener el último control que tenía foco (ActiveControl)
                                                Dim lastControlName As String = "General"
                                                Dim lastControlType As String = "N/A"

                                                If Me.ActiveControl IsNot Nothing Then
                                                    lastControlName = Me.ActiveControl.Name
                                                    lastControlType = Me.ActiveControl.GetType().Name
                                                End If

                                                ' Mostrar información del último control
                                                MessageBox.Show(
                                                        "Último control interactuado:" & vbCrLf &
                                                        $"Nombre: {lastControlName}" & vbCrLf &
                                                        $"Tipo: {lastControlType}" & vbCrLf &
                                                        $"Formulario: {Me.Name}",
                                                        "Ayuda - Desarrollo",
                                                        MessageBoxButtons.OK,
                                                        MessageBoxIcon.Information
                                                )
                                            Else
                                                ' En producción, mostrar mensaje genérico
                                                MessageBox.Show(
                                                        MENSAJE_AYUDA_PRODUCCION,
                                                        "Ayuda",
                                                        MessageBoxButtons.OK,
                                                        MessageBoxIcon.Information
                                                )
                                            End If
                                        End Sub)
    End Sub

    ''' <summary>
    ''' Aplica estilo del tema al botón de búsqueda
    ''' </summary>
    Private Sub ApplySearchButtonStyle(temaActual As TypeDefinitions.CallaviaTema)
        ' This uses the theme snapshot passed in by AplicarTemaCallavia. Its hover and pressed
        ' colours come from CallaviaStyleManager, unlike BtnAyuda's, which are computed.
        Try
            ' Validaciones
            If BtnBuscar Is Nothing Then
                Exit Sub
            End If

            ' Obtener colores del tema
            Dim detalleColor = CallaviaStyleManager.Instance.ObtenerColor(temaActual, TypeDefinitions.CallaviaElementType.Boton)
            Dim detalleHover = CallaviaStyleManager.Instance.ObtenerColorHover(temaActual, TypeDefinitions.CallaviaElementType.Boton)
            Dim detallePressed = CallaviaStyleManager.Instance.ObtenerColorPressed(temaActual, TypeDefinitions.CallaviaElementType.Boton)

            ' Aplicar estilos al botón de búsqueda
            BtnBuscar.FlatStyle = FlatStyle.Flat
            BtnBuscar.FlatAppearance.BorderSize = 0
            BtnBuscar.UseVisualStyleBackColor = False
            BtnBuscar.BackColor = detalleColor
            BtnBuscar.ForeColor = Color.White
            BtnBuscar.FlatAppearance.MouseOverBackColor = detalleHover
            BtnBuscar.FlatAppearance.MouseDownBackColor = detallePressed

            ' Si el botón tiene propiedad IconColor, cambiarla a blanco
            Try
                ' IconColor is looked up by reflection, so any button type with such a property
                ' gets a white icon. Types without it are skipped, and a failing SetValue, for
                ' example on a property that is not a Color, is swallowed.
                Dim property_ As System.Reflection.PropertyInfo = BtnBuscar.GetType().GetProperty("IconColor")
                If property_ IsNot Nothing Then
                    property_.SetValue(BtnBuscar, Color.White)
                End If
            Catch
                ' Si no tiene IconColor o falló, no hacer nada
            End Try

        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError(NameOf(ApplySearchButtonStyle), ex, Nothing)
            End If
        End Try
    End Sub

    ' ============================================================================
    ' MODOS DE UI (Requeridos por contrato FrmBaseListado)
    ' ============================================================================

    Protected Overrides Sub EnterViewMode()
        ' Llamar al método base primero
        MyBase.EnterViewMode()

        ' Establecer modo
        _mode = UiMode.View

        ' ✅ Deshabilitar controles de entrada
        If TxtUsuario IsNot Nothing Then TxtUsuario.Enabled = False
        ' In View mode all six inputs are display-only; after ClearForm empties them, the selected
        ' user's data is filled in by LoadItemDetails.
        If TxtNombre IsNot Nothing Then TxtNombre.Enabled = False
        If TxtEmail IsNot Nothing Then TxtEmail.Enabled = False
        If TxtPassword IsNot Nothing Then TxtPassword.Enabled = False
        If CmbEstado IsNot Nothing Then CmbEstado.Enabled = False
        If CmbRol IsNot Nothing Then CmbRol.Enabled = False

        ' ✅ Habilitar DataGridView para navegación
        SetDataGridViewEnabled(True, dgvUsuarios)

        ' ✅ Limpiar formulario
        ClearForm()

        ' ✅ Botones: Solo "Nuevo" y "Editar" disponibles
        If BtnNuevo IsNot Nothing Then BtnNuevo.Enabled = True
        ' Editar and Eliminar are enabled only when ValidateCurrentRow reports a usable current
        ' row. BtnGuardar_Click branches on _mode, not on the caption set here.
        If BtnGuardar IsNot Nothing Then
            BtnGuardar.Enabled = ValidateCurrentRow(dgvUsuarios)  ' "Editar" solo si hay selección
            BtnGuardar.Text = "Editar"  ' Cambiar texto de botón
        End If
        If BtnCancelar IsNot Nothing Then BtnCancelar.Enabled = False
        If BtnEliminar IsNot Nothing Then BtnEliminar.Enabled = ValidateCurrentRow(dgvUsuarios)
    End Sub

    ''' <summary>
    ''' Create mode disables the grid and empties the form, with the combos reset to Activo and
    ''' Empleado, so SaveItem inserts only what is typed.
    ''' </summary>
    Protected Overrides Sub EnterCreateMode()
        ' Llamar al método base primero
        MyBase.EnterCreateMode()

        ' Establecer modo
        _mode = UiMode.Create

        ' ✅ Habilitar controles para entrada
        If TxtUsuario IsNot Nothing Then TxtUsuario.Enabled = True
        If TxtNombre IsNot Nothing Then TxtNombre.Enabled = True
        If TxtEmail IsNot Nothing Then TxtEmail.Enabled = True
        If TxtPassword IsNot Nothing Then TxtPassword.Enabled = True
        If CmbEstado IsNot Nothing Then CmbEstado.Enabled = True
        If CmbRol IsNot Nothing Then CmbRol.Enabled = True

        ' ✅ Deshabilitar DataGridView
        SetDataGridViewEnabled(False, dgvUsuarios)

        ' ✅ Limpiar formulario para entrada de nuevo usuario
        ClearForm()

        ' ✅ Botones
        If BtnNuevo IsNot Nothing Then BtnNuevo.Enabled = False
        If BtnGuardar IsNot Nothing Then
            BtnGuardar.Enabled = True
            BtnGuardar.Text = "Guardar"  ' Cambiar texto de botón
        End If
        If BtnCancelar IsNot Nothing Then BtnCancelar.Enabled = True
        If BtnEliminar IsNot Nothing Then BtnEliminar.Enabled = False

        ' ✅ Enfocar primer control
        If TxtUsuario IsNot Nothing Then TxtUsuario.Focus()
    End Sub

    ''' <summary>
    ''' This does not call ClearForm, so fields already loaded, or still being loaded by
    ''' LoadItemDetails, are kept. If either check below fails, a message is shown and _mode stays
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub EnterEditMode()
        ' Validar que hay una fila seleccionada
        If Not ValidateCurrentRow(dgvUsuarios) OrElse dgvUsuarios.CurrentRow Is Nothing Then
            MessageBox.Show("Debe seleccionar un usuario para editar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' ✅ VALIDACIÓN CRÍTICA: Verificar que CurrentRow.Index apunta a una fila VÁLIDA
        ' Es una condición de carrera: la selección puede cambiar sin disparar SelectionChanged
        Dim currentIndex = dgvUsuarios.CurrentRow.Index
        ' A CurrentRow whose index lies outside the current Rows collection is rejected before any
        ' control is enabled.
        If currentIndex < 0 OrElse currentIndex >= dgvUsuarios.Rows.Count Then
            MessageBox.Show("Error: La fila seleccionada ya no es válida. Por favor, seleccione un usuario nuevamente.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Establecer modo
        _mode = UiMode.Edit

        ' ✅ Habilitar controles para edición
        If TxtUsuario IsNot Nothing Then TxtUsuario.Enabled = True
        If TxtNombre IsNot Nothing Then TxtNombre.Enabled = True
        If TxtEmail IsNot Nothing Then TxtEmail.Enabled = True
        If TxtPassword IsNot Nothing Then TxtPassword.Enabled = True
        If CmbEstado IsNot Nothing Then CmbEstado.Enabled = True
        If CmbRol IsNot Nothing Then CmbRol.Enabled = True

        ' ✅ Deshabilitar DataGridView
        SetDataGridViewEnabled(False, dgvUsuarios)

        ' ✅ Botones
        If BtnNuevo IsNot Nothing Then BtnNuevo.Enabled = False
        If BtnGuardar IsNot Nothing Then
            BtnGuardar.Enabled = True
            BtnGuardar.Text = "Guardar"  ' Cambiar texto de botón
        End If
        If BtnCancelar IsNot Nothing Then BtnCancelar.Enabled = True
        If BtnEliminar IsNot Nothing Then BtnEliminar.Enabled = False

        ' ✅ Enfocar primer control
        If TxtUsuario IsNot Nothing Then TxtUsuario.Focus()
    End Sub

    ''' <summary>
    ''' Selecciona en la grilla el usuario pendiente tras una recarga
    ''' </summary>
    Private Sub SeleccionarUsuarioPendiente()
        ' The pending name is read and cleared before the search, so exactly one reload uses it,
        ' whether or not a row matches.
        Dim nombre = _usuarioPendienteSeleccion
        _usuarioPendienteSeleccion = Nothing
        If String.IsNullOrEmpty(nombre) Then Exit Sub

        ' Buscar el usuario en el grid por username
        For Each row As DataGridViewRow In dgvUsuarios.Rows
            ' Rows are matched by comparing the colId cell's text with the stored name; under
            ' Option Compare Text the comparison ignores case. Only the first matching row is
            ' selected.
            If row.Cells("colId") IsNot Nothing AndAlso row.Cells("colId").Value IsNot Nothing AndAlso
               row.Cells("colId").Value.ToString() = nombre Then
                ' Seleccionar esta fila
                row.Selected = True

                ' Asegurar que la celda actual está visible
                If row.Cells.Count > 0 AndAlso row.Cells(0) IsNot Nothing Then
                    Try
                        ' Setting CurrentCell makes the row current and scrolls it into view. If
                        ' it throws, the error is ignored so the details still load.
                        dgvUsuarios.CurrentCell = row.Cells(0)
                    Catch
                        ' Ignorar si hay error al cambiar CurrentCell
                    End Try
                End If

                LoadItemDetails(0)  ' Cargar el usuario
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Limpia los campos del formulario
    ''' </summary>
    Private Sub ClearForm()
        Try
            ' This resets the fields to the same defaults as SetupControls, Activo and Empleado.
            ' Combos are changed only when they have items, so a call made before SetupControls
            ' fills them leaves them empty without error.
            TxtUsuario.Clear()
            TxtNombre.Clear()
            TxtEmail.Clear()
            TxtPassword.Clear()
            If CmbEstado.Items.Count > 0 Then CmbEstado.SelectedIndex = 0
            If CmbRol.Items.Count > 0 Then CmbRol.SelectedIndex = 1
        Catch ex As Exception
            If _logger IsNot Nothing Then
                _logger.LogError("ClearForm", ex, Nothing)
            End If
        End Try
    End Sub

End Class
