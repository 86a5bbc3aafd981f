Option Compare Text

Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports System.Printing
Imports Microsoft.Office.Interop
Imports FireSharp.Config
Imports FireSharp.Response
Imports FireSharp.Interfaces
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized ' DPI 144

    ''' <summary>
    ''' An empty or blank value means no session; the load logic tests it with IsNullOrWhiteSpace.
    ''' </summary>
    Public SessionId_Actual As String = ""

    ' 🎯 URLs de API centralizadas (Web)
    Private ApiUrl As String = ""
    Private AuthToken As String = ""

    ' 🎯 URLs de API centralizadas (Móvil)
    Private ApiAuthUrl As String = ""
    Private _lastApiMode As String = ""  ' Para detectar cambio de modo API

    Private WithEvents GenerarLista As New Button()
    Private WithEvents BtnBorrarSesionDev As New Button()
    Private WithEvents BtnDescargarDesdePanel As New Button()

    Public Sub New()
        InitializeComponent()
        ' Configurar DPI para 144% manteniendo funcionalidad
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, True)
    End Sub

    Private Sub Frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.BackColor = Color_Fondo
        Fun_Alto_Filas(Inventario)
        Fun_Alto_Filas(Verificaciones_Inventario)

        ' 🎯 Verificar y actualizar estado de conexión desde MongoDB
        ' Este formulario depende del estado online/offline para funcionalidades web
        InternetConnectionService.Instance.VerificarYActualizarEstado()

        ' 🎯 Obtener URLs centralizadas de API desde LocalConfigurationService
        Try
            Dim baseUrl = LocalConfigurationService.Instance.GetApiUrl()
            ApiUrl = $"{baseUrl.TrimEnd("/"c)}/api/inventario"
            ApiAuthUrl = $"{baseUrl.TrimEnd("/"c)}/api/auth"  ' Para login móvil
            ' The mode in effect when the URLs were built is recorded on both the success and the
            ' fallback path.
            _lastApiMode = Variables_Generales.API_MODE
        Catch ex As Exception
            ' Fallback por defecto según API_MODE
            If Variables_Generales.API_MODE = "Development" Then
                ApiUrl = "http://localhost:5258/api/inventario"
                ApiAuthUrl = "http://localhost:5258/api/auth"
            Else
                ApiUrl = "https://api.backend-servicio.example/api/inventario"
                ApiAuthUrl = "https://api.backend-servicio.example/api/auth"
            End If
            _lastApiMode = Variables_Generales.API_MODE
        End Try

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Verificar.ForeColor = Color_Label
        Verificar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Cargar.ForeColor = Color_Label
        Cargar.BackColor = Color_Form
        Cargar_Ajustes.ForeColor = Color_Label
        Cargar_Ajustes.BackColor = Color_Form
        Imprimir.ForeColor = Color_Label
        Imprimir.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label

        ' 🎯 Inicializar controles de paginación DPI-aware
        InicializarControlesPaginacion()

        ' 🎯 Calcular total de items ANTES de cargar la página
        _totalItems = GetTotalItemsConFiltro()


        ' 🎯 Cargar con el nuevo sistema de paginación (producto de DB)
        LoadPageInventario(0)

        ' Llenar segundo grid (compatibilidad)
        LlenarGrid_Detalle()

        Verificacion_Boton()


        Variables_Generales.Restriccion = "Verificacion-Inventario"
        Restricciones.Restriccion_Version()

        GenerarLista.Text = "Crear Sesión Inventario Web"
        GenerarLista.Size = New Size(200, 43)
        GenerarLista.Location = New Point(530, 811)
        GenerarLista.FlatStyle = FlatStyle.Flat
        GenerarLista.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        GenerarLista.ForeColor = Color_Label
        GenerarLista.BackColor = Color_Form
        ' Enabled and Text are still updated below while the button is hidden, so showing it needs
        ' only this line changed.
        GenerarLista.Visible = False ' Ocultar botón temporalmente

        ' 🎯 VERSIÓN APK: Verificar sesión guardada primero, luego volver a cargar sesión
        ' Verificar primero sesión local
        Dim sessionData = CargarSessionId()
        If sessionData.ContainsKey("SessionId") Then
            SessionId_Actual = sessionData("SessionId")

            ' 🎯 VERSIÓN APK: Verificar que la sesión siga siendo válida en el servidor
            ' 🎯 NuevaVersion: Verificar modo online/offline antes de llamar al backend
            If PuedeUsarFuncionesOnline() Then
                Try
                    ' Consultar estado real de la sesión en el servidor
                    Dim estadoActual = VerificarEstadoSesion(SessionId_Actual)

                    ' Any non-empty state counts as a live session; the state value itself is not
                    ' checked.
                    If Not String.IsNullOrEmpty(estadoActual) Then
                        ' Sesión válida en servidor - permitir descarga
                        BtnDescargarInventarioWeb.Enabled = True
                        GenerarLista.Enabled = False
                        GenerarLista.Text = "✅ Sesión Activa"
                        GenerarLista.BackColor = Color.LightGreen

                        ' Habilitar botón borrar en modo desarrollo cuando hay sesión
                        If Variables_Generales.API_MODE = "Development" Then
                            BtnBorrarSesionDev.Enabled = True
                        End If
                    Else
                        ' Sesión no válida en servidor - limpiar
                        SessionId_Actual = ""
                        LimpiarSessionId()
                    End If
                Catch ex As Exception
                    ' En caso de error, asumir que la sesión ya no es válida
                    SessionId_Actual = ""
                    LimpiarSessionId()
                End Try
            Else
                ' Modo offline: No podemos verificar con el servidor, limpiar la sesión guardada
                SessionId_Actual = ""
                ' When offline, the saved id is discarded rather than kept. Every path that cannot
                ' confirm the session clears it both in memory and in storage, so the search below
                ' can pick another one.
                LimpiarSessionId()
            End If
        End If

        ' Si no hay sesión válida guardada, buscar sesiones disponibles desde la API (solo si está online)
        If String.IsNullOrWhiteSpace(SessionId_Actual) Then
            If PuedeUsarFuncionesOnline() Then
                Try
                    Dim businessId = ""
                    ' With Option Compare Text, "Principal" matches in any letter case. For
                    ' example, an empty Business_Id with company name "Mi Tienda Central" gives
                    ' "mi_tienda_central". The businessId is used only when saving the session id
                    ' below.
                    If String.IsNullOrEmpty(Variables_Generales.Business_Id) OrElse Variables_Generales.Business_Id = "Principal" Then
                        businessId = Variables_Generales.Nombre_Empresa.Replace(" ", "_").ToLower()
                    Else
                        businessId = Variables_Generales.Business_Id
                    End If

                    ' Obtener sesiones disponibles desde la API
                    Dim sesiones = ObtenerSesionesDisponibles()

                    If sesiones IsNot Nothing AndAlso sesiones.Count > 0 Then
                        ' Filtrar sesiones no descargadas
                        Dim sesionesDisponibles As New List(Of Dictionary(Of String, Object))
                        For Each sesion In sesiones
                            Dim descargado As Boolean = False
                            ' A missing or unparseable "descargado" stays False, so that session
                            ' counts as not downloaded. A Nothing value makes ToString throw, and
                            ' the outer Catch then drops the whole search.
                            If sesion.ContainsKey("descargado") Then
                                Boolean.TryParse(sesion("descargado").ToString(), descargado)
                            End If

                            Dim estado As String = ""
                            If sesion.ContainsKey("estado") Then
                                estado = sesion("estado").ToString()
                            End If

                            ' Solo incluir sesiones no descargadas
                            If Not descargado Then
                                sesionesDisponibles.Add(sesion)
                            End If
                        Next

                        ' Si hay sesiones disponibles, tomar la más reciente
                        If sesionesDisponibles.Count > 0 Then
                            Dim sesionMasReciente As Dictionary(Of String, Object) = Nothing
                            ' The scan starts at MinValue and uses a strict >, so the first of two
                            ' equal dates wins. A session with a missing or unparseable
                            ' fechaCreacion is never picked. If no date parses, no session is
                            ' taken at all.
                            Dim fechaMasReciente As DateTime = DateTime.MinValue

                            For Each sesion In sesionesDisponibles
                                Dim fechaCreacionStr As String = ""
                                If sesion.ContainsKey("fechaCreacion") Then
                                    fechaCreacionStr = sesion("fechaCreacion").ToString()
                                End If

                                Dim fechaCreacion As DateTime
                                ' TryParse reads the text with the current culture's date format.
                                If DateTime.TryParse(fechaCreacionStr, fechaCreacion) Then
                                    If fechaCreacion > fechaMasReciente Then
                                        fechaMasReciente = fechaCreacion
                                        sesionMasReciente = sesion
                                    End If
                                End If
                            Next

                            ' Usar la más reciente
                            If sesionMasReciente IsNot Nothing AndAlso sesionMasReciente.ContainsKey("sesionId") Then
                                SessionId_Actual = sesionMasReciente("sesionId").ToString()
                                ' Saving the id here means the next load validates it against the
                                ' server instead of searching again.
                                GuardarSessionId(SessionId_Actual, businessId)

                                ' CAMBIO: Habilitar descarga automáticamente, NO marcar como descargado
                                ' El usuario debe poder descargar y la tabla web debe poder modificarse
                                BtnDescargarInventarioWeb.Enabled = True

                                ' Habilitar botón borrar en modo desarrollo cuando hay sesión
                                If Variables_Generales.API_MODE = "Development" Then
                                    BtnBorrarSesionDev.Enabled = True
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Si falla la búsqueda de sesiones, continuar sin sesión
                End Try
            End If ' Fin verificación modo online para búsqueda de sesiones
        End If

        ' Verificar sesión DESPUÉS de volver a cargarla
        If Not String.IsNullOrWhiteSpace(SessionId_Actual) Then
            ' Ya hay sesión cargada
            GenerarLista.Enabled = False
            GenerarLista.Text = "✅ Sesión Activa"
            GenerarLista.BackColor = Color.LightGreen

            ' Habilitar botón borrar en modo desarrollo cuando hay sesión
            If Variables_Generales.API_MODE = "Development" Then
                BtnBorrarSesionDev.Enabled = True
            End If
        Else
            GenerarLista.Enabled = True
            BtnBorrarSesionDev.Enabled = False
        End If

        ' Agregar botón Crear Sesión Web al formulario
        Me.Controls.Add(GenerarLista)

        ' Configurar botón de descarga web
        BtnDescargarInventarioWeb.ForeColor = Color_Label
        BtnDescargarInventarioWeb.BackColor = Color_Form
        ' The Enabled value set above is kept while the button is hidden.
        BtnDescargarInventarioWeb.Visible = False


        'Configurar botón borrar sesión (DESARROLLO)
        BtnBorrarSesionDev.Text = "🗑️ Borrar Sesión (Dev)"
        BtnBorrarSesionDev.Size = New Size(180, 43)
        BtnBorrarSesionDev.Location = New Point(750, 811)
        BtnBorrarSesionDev.FlatStyle = FlatStyle.Flat
        BtnBorrarSesionDev.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Bold)
        BtnBorrarSesionDev.ForeColor = Color.White
        BtnBorrarSesionDev.BackColor = Color.DarkRed
        ' This resets the Enabled state set earlier for a restored or found session. The block
        ' after FuncionesWebHabilitadas decides the final state, so that block must stay after
        ' this line.
        BtnBorrarSesionDev.Enabled = False  ' Deshabilitado por defecto (solo en Development)
        ' Solo visible en modo desarrollo
        If Variables_Generales.API_MODE = "Development" Then
            ' The block after FuncionesWebHabilitadas can still hide the button in Development.
            BtnBorrarSesionDev.Visible = True
        Else
            BtnBorrarSesionDev.Visible = False
        End If
        Me.Controls.Add(BtnBorrarSesionDev)

        ' Configurar botón descargar desde panel (vertical)
        BtnDescargarDesdePanel.Text = "Descargar conteo del panel"
        ' The width is 1.5 times Confirmar's, rounded by CInt to the nearest even number on a tie.
        ' For example, a width of 121 gives 181.5, which becomes 182. The button sits 15 px to the
        ' right of Confirmar, on the same row.
        BtnDescargarDesdePanel.Size = New Size(CInt(Confirmar.Size.Width * 1.5), Confirmar.Size.Height)
        BtnDescargarDesdePanel.Location = New Point(Confirmar.Location.X + Confirmar.Size.Width + 15, Confirmar.Location.Y)
        BtnDescargarDesdePanel.FlatStyle = FlatStyle.Flat
        BtnDescargarDesdePanel.Font = Confirmar.Font
        BtnDescargarDesdePanel.ForeColor = Color_Label
        BtnDescargarDesdePanel.BackColor = Color_Form
        BtnDescargarDesdePanel.Anchor = Confirmar.Anchor  ' Mantener anclaje para posición fija
        Me.Controls.Add(BtnDescargarDesdePanel)
        ' The button is added at run time after the designer controls, so it is brought forward to
        ' stay above any that overlap it.
        BtnDescargarDesdePanel.BringToFront()  ' Asegurar que esté visible y al frente

        ' Ajustar habilitación según restricciones (FuncionesWebHabilitadas centraliza la lógica)
        If Not FuncionesWebHabilitadas() Then
            BtnBorrarSesionDev.Visible = False
        ElseIf Not String.IsNullOrWhiteSpace(SessionId_Actual) Then
            ' Habilitar botón borrar en modo desarrollo cuando hay sesión
            If Variables_Generales.API_MODE = "Development" Then
                BtnBorrarSesionDev.Enabled = True
            End If
        Else
            BtnBorrarSesionDev.Enabled = False
        End If

        ' 🎯 Suscribirse al evento Activated para controlar visibilidad de botones
        AddHandler Activated, AddressOf FrmVerificacion_Inventario_Activated


        ' 🎯 Configurar filtro por grupo con datos de la base
        ConfigurarFiltroGrupo()

        ' 🎯 Inicializar controles de filtrado DPI-aware
        InicializarControlesFiltro()

        ' 🎯 Aplicar filtros por defecto al inicio (esto activará todos los controles)
        AplicarFiltrosPorDefecto()
    End Sub

    ''' <summary>
    ''' Aplica los filtros por defecto cuando el formulario está recién abierto
    ''' </summary>
    Private Sub AplicarFiltrosPorDefecto()
        ' If any step throws, the remaining resets and the page load are skipped with no message.
        Try
            ' Resetear controles de filtrado
            If Cmb_MetodoFiltro IsNot Nothing Then
                Cmb_MetodoFiltro.SelectedIndex = 0  ' "Total"
            End If
            If Cmb_GrupoFiltro IsNot Nothing Then
                Cmb_GrupoFiltro.SelectedIndex = 0  ' "Todos"
            End If
            If Cmb_CantidadFiltro IsNot Nothing Then
                ' Seleccionar el índice de 50 (que es la posición 1 en la lista)
                For i As Integer = 0 To Cmb_CantidadFiltro.Items.Count - 1
                    If CInt(Cmb_CantidadFiltro.Items(i)) = DEFAULT_PAGE_SIZE Then
                        Cmb_CantidadFiltro.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If
            If Txt_Filtro IsNot Nothing Then
                Txt_Filtro.Text = ""  ' Limpiar filtro de texto
            End If

            ' Resetear variables de paginación
            _pageSize = DEFAULT_PAGE_SIZE
            _pageIndex = 0
            ' The count is taken again because the filters were just reset.
            _totalItems = GetTotalItemsConFiltro()
            ' Converting to Double avoids integer division. For example, 101 items at 50 per page
            ' gives 3 pages. Zero items still gives 1 page, so page 0 stays valid.
            _totalPages = If(_totalItems > 0, CInt(Math.Ceiling(CDbl(_totalItems) / CDbl(_pageSize))), 1)

            ' Cargar la primera página con filtros
            LoadPageInventario(0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa los controles de filtrado de forma dinámica (sin diseñador)
    ''' Compatible con DPI 144%
    ''' DISEÑO: 3 columnas lado a lado
    ''' </summary>
    Private Sub InicializarControlesFiltro()
        Try
            ' Asegurar que el GroupBox2 del diseñador sea visible
            If GroupBox2 IsNot Nothing Then
                GroupBox2.Visible = True
            End If

            Dim startX As Integer = If(GroupBox2 IsNot Nothing, GroupBox2.Location.X, 0)
            Dim startY As Integer = If(GroupBox2 IsNot Nothing, GroupBox2.Location.Y, 0)
            Dim groupWidth As Integer = If(GroupBox2 IsNot Nothing, GroupBox2.Width, 0)

            ' 🎯 DISEÑO: 3 columnas, cada una con label arriba y combo abajo
            ' Columna 1: Método
            ' Columna 2: Grupo  
            ' Columna 3: Cantidad

            Dim offsetX As Integer = 9         ' Margen izquierdo
            ' This gives labels at y=80 and combos at y=108. The columns start at x=9, 169 and
            ' 329, each 150 wide, so the right edge is at 479.
            Dim labelY As Integer = 80          ' Posición vertical del Label (más abajo)
            Dim comboY As Integer = labelY + 28 ' Combo debajo del Label
            Dim colWidth As Integer = 150       ' Ancho de cada columna (más compacto)
            Dim colHeight As Integer = 30       ' Altura del ComboBox
            Dim colGap As Integer = 10          ' Espacio entre columnas

            ' ========== COLUMNA 1: MÉTODO ==========
            If Lbl_MetodoFiltro Is Nothing Then
                Lbl_MetodoFiltro = New Label()
                Lbl_MetodoFiltro.Name = "Lbl_MetodoFiltro"
                Lbl_MetodoFiltro.Text = "Método:"
                Lbl_MetodoFiltro.Size = New Size(colWidth, 25)
                Lbl_MetodoFiltro.Location = New Point(offsetX, labelY)
                Lbl_MetodoFiltro.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
                Lbl_MetodoFiltro.ForeColor = Color_Label
                Lbl_MetodoFiltro.BackColor = Color_Form
                GroupBox2.Controls.Add(Lbl_MetodoFiltro)
            End If

            If Cmb_MetodoFiltro Is Nothing Then
                Cmb_MetodoFiltro = New ComboBox()
                Cmb_MetodoFiltro.Name = "Cmb_MetodoFiltro"
                Cmb_MetodoFiltro.Size = New Size(colWidth, colHeight)
                Cmb_MetodoFiltro.Location = New Point(offsetX, comboY)
                Cmb_MetodoFiltro.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
                Cmb_MetodoFiltro.DropDownStyle = ComboBoxStyle.DropDownList
                ' The order matters, because index 0 ("Total") is the default selected in
                ' AplicarFiltrosPorDefecto.
                Cmb_MetodoFiltro.Items.AddRange(New Object() {"Total", "Parcial"})
                Cmb_MetodoFiltro.SelectedIndex = 0
                GroupBox2.Controls.Add(Cmb_MetodoFiltro)
            End If

            ' ========== COLUMNA 2: GRUPO ==========
            offsetX += colWidth + colGap

            If Lbl_GrupoFiltro Is Nothing Then
                Lbl_GrupoFiltro = New Label()
                Lbl_GrupoFiltro.Name = "Lbl_GrupoFiltro"
                Lbl_GrupoFiltro.Text = "Grupo:"
                Lbl_GrupoFiltro.Size = New Size(colWidth, 25)
                Lbl_GrupoFiltro.Location = New Point(offsetX, labelY)
                Lbl_GrupoFiltro.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
                Lbl_GrupoFiltro.ForeColor = Color_Label
                Lbl_GrupoFiltro.BackColor = Color_Form
                GroupBox2.Controls.Add(Lbl_GrupoFiltro)
            End If

            If Cmb_GrupoFiltro Is Nothing Then
                Cmb_GrupoFiltro = New ComboBox()
                Cmb_GrupoFiltro.Name = "Cmb_GrupoFiltro"
                Cmb_GrupoFiltro.Size = New Size(colWidth, colHeight)
                Cmb_GrupoFiltro.Location = New Point(offsetX, comboY)
                Cmb_GrupoFiltro.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
                Cmb_GrupoFiltro.DropDownStyle = ComboBoxStyle.DropDownList

                ' 🎯 Cargar grupos dinámicamente desde la BD + "Todos" al inicio
                Cmb_GrupoFiltro.Items.Add("Todos")
                Dim gruposBD = CargarGruposDesdeBD()
                For Each grupo In gruposBD
                    If Not Cmb_GrupoFiltro.Items.Contains(grupo) Then
                        Cmb_GrupoFiltro.Items.Add(grupo)
                    End If
                Next

                Cmb_GrupoFiltro.SelectedIndex = 0
                GroupBox2.Controls.Add(Cmb_GrupoFiltro)
            End If

            ' ========== COLUMNA 3: CANTIDAD ==========
            offsetX += colWidth + colGap

            If Lbl_CantidadFiltro Is Nothing Then
                Lbl_CantidadFiltro = New Label()
                Lbl_CantidadFiltro.Name = "Lbl_CantidadFiltro"
                Lbl_CantidadFiltro.Text = "Cantidad:"
                Lbl_CantidadFiltro.Size = New Size(colWidth, 25)
                Lbl_CantidadFiltro.Location = New Point(offsetX, labelY)
                Lbl_CantidadFiltro.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
                Lbl_CantidadFiltro.ForeColor = Color_Label
                Lbl_CantidadFiltro.BackColor = Color_Form
                GroupBox2.Controls.Add(Lbl_CantidadFiltro)
            End If

            If Cmb_CantidadFiltro Is Nothing Then
                Cmb_CantidadFiltro = New ComboBox()
                Cmb_CantidadFiltro.Name = "Cmb_CantidadFiltro"
                Cmb_CantidadFiltro.Size = New Size(colWidth, colHeight)
                Cmb_CantidadFiltro.Location = New Point(offsetX, comboY)
                Cmb_CantidadFiltro.Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
                Cmb_CantidadFiltro.DropDownStyle = ComboBoxStyle.DropDownList
                ' The items are Integers, which the CInt in AplicarFiltrosPorDefecto relies on.
                Cmb_CantidadFiltro.Items.AddRange(New Object() {25, 50, 100, 200})
                ' If _pageSize is not one of these values, nothing is selected.
                Cmb_CantidadFiltro.SelectedItem = _pageSize  ' Usar el valor actual (50 por defecto)
                GroupBox2.Controls.Add(Cmb_CantidadFiltro)
            End If

        Catch ex As Exception
        End Try
    End Sub

End Class
