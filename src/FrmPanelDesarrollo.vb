' Builds a development dashboard that scores how far each application form has adopted a set of
' shared, weighted modules. The constructor fills two in-memory catalogues, modules (weights plus
' the forms each is applied to) and forms (category, date, description), then fills a categorized
' ListBox and summary labels. Selecting a row parses the form name back out of its display text
' and refreshes the detail labels, and the Analyze button shows a breakdown in a message box.
' Every percentage is recomputed on demand from the modules' AplicadoEn lists, so form names must
' match across both catalogues and the list. Option Compare Text makes the = and Select Case name
' comparisons case-insensitive, but List.Contains stays case-sensitive.
Option Compare Text

Public Class FrmPanelDesarrollo

    ''' <summary>
    ''' Describes one module. Peso is its weight in the score, and AplicadoEn, the names of forms
    ''' using it, is what CalcularPorcentajeOptimizacion reads. Because this is a structure holding
    ''' a List reference, copies of a value share the same list object.
    ''' </summary>
    Public Structure InformacionModulo
        Public Nombre As String
        Public AplicadoEn As List(Of String) ' Formularios donde está aplicado
        Public Disponible As Boolean
        Public Descripcion As String
        Public Peso As Integer ' Peso en el cálculo de optimización (%)
    End Structure

    ''' <summary>
    ''' Describes one listed form. ModulosAplicados feeds only the applied count and the breakdown
    ''' listing; the percentage comes from the modules' AplicadoEn lists, so both must be updated
    ''' together when a module is applied to a form.
    ''' </summary>
    Public Structure InformacionFormulario
        Public Nombre As String
        Public Categoria As String
        Public ModulosAplicados As List(Of String)
        Public PorcentajeOptimizacion As Integer
        Public UltimaActualizacion As Date
        Public Descripcion As String
    End Structure

    ' === VARIABLES PRIVADAS ===
    Private modulosDisponibles As New List(Of InformacionModulo)
    ''' <summary>
    ''' Both catalogues are filled by the constructor and then only read. Lookups use
    ''' FirstOrDefault, which on a list of structures yields a default value whose Nombre is Nothing
    ''' rather than Nothing itself, hence the Nombre Is Nothing checks throughout.
    ''' </summary>
    Private formulariosInfo As New List(Of InformacionFormulario)

    ' === CONSTRUCTOR ===
    Public Sub New()
        InitializeComponent()

        ' Inicializar información de módulos del sistema
        InicializarModulos()
        ' Both catalogues must be filled before CargarDatosBasicos, which computes every
        ' percentage from them; InitializeComponent must run first because that step writes to the
        ' designer's labels and ListBox.
        InicializarFormularios()

        ' Cargar datos básicos
        CargarDatosBasicos()
    End Sub

    ' === INICIALIZACIÓN DE DATOS ===

    ' Definir todos los módulos disponibles en el sistema
    Private Sub InicializarModulos()
        Try
            ' Clearing first lets a repeated call rebuild the twelve modules instead of appending
            ' duplicates.
            modulosDisponibles.Clear()

            ' Módulos YA CREADOS
            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "DpiConfiguration",
                .AplicadoEn = New List(Of String) From {"Créditos", "Insumos"},
                .Disponible = True,
                .Descripcion = "Configuración automática de DPI para formularios",
                .Peso = 10
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioColores",
                .AplicadoEn = New List(Of String) From {"Créditos", "Insumos"},
                .Disponible = True,
                .Descripcion = "Gestión centralizada de esquemas de colores",
                .Peso = 8
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioComboBoxes",
                .AplicadoEn = New List(Of String) From {"Créditos", "Insumos"},
                .Disponible = True,
                .Descripcion = "Configuración estándar de controles ComboBox",
                .Peso = 8
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioDataGridView",
                .AplicadoEn = New List(Of String) From {"Créditos", "Insumos"},
                .Disponible = True,
                .Descripcion = "Configuración inteligente de DataGridViews",
                .Peso = 12
            })

            ' Módulos de Estadísticas Financieras
            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "CalculosSumatorias",
                .AplicadoEn = New List(Of String) From {"Créditos"},
                .Disponible = True,
                .Descripcion = "Optimización de consultas SQL y cálculos",
                .Peso = 15
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FuncionesPerformance",
                .AplicadoEn = New List(Of String) From {"Créditos"},
                .Disponible = True,
                .Descripcion = "Monitoreo y estadísticas de rendimiento",
                .Peso = 10
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FuncionesImpresion",
                .AplicadoEn = New List(Of String) From {"Créditos"},
                .Disponible = True,
                .Descripcion = "Sistema de impresión profesional y adaptable",
                .Peso = 12
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FuncionesUI",
                .AplicadoEn = New List(Of String) From {"Créditos"},
                .Disponible = True,
                .Descripcion = "Gestión unificada de interfaz de usuario",
                .Peso = 10
            })

            ' Módulos PENDIENTES (Futuras fases)
            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioValidaciones",
                .AplicadoEn = New List(Of String),
                .Disponible = True,
                .Descripcion = "Sistema de validaciones centralizado",
                .Peso = 8
            })

            ' These last four modules have empty AplicadoEn lists, yet their weights (8 + 10 + 12
            ' + 8 = 38) still count in the 123-point total of all twelve, so no form can exceed
            ' 69% (85 of 123) until one of them is applied somewhere.
            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioReportes",
                .AplicadoEn = New List(Of String),
                .Disponible = True,
                .Descripcion = "Generación automática de reportes",
                .Peso = 10
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioSeguridad",
                .AplicadoEn = New List(Of String),
                .Disponible = True,
                .Descripcion = "Gestión de permisos y seguridad",
                .Peso = 12
            })

            modulosDisponibles.Add(New InformacionModulo With {
                .Nombre = "FormularioAuditoria",
                .AplicadoEn = New List(Of String),
                .Disponible = True,
                .Descripcion = "Registro de actividades y auditoría",
                .Peso = 8
            })

        Catch ex As Exception
            ' A failure partway leaves the list partly filled; the form still opens and scores use
            ' whatever modules were added.
            MessageBox.Show($"Error inicializando módulos: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Definir información de formularios del proyecto
    Private Sub InicializarFormularios()
        Try
            ' Form names here must match character for character those in CargarFormularios and in
            ' each module's AplicadoEn, because the score uses the case-sensitive List.Contains.
            formulariosInfo.Clear()

            ' FORMULARIOS ACTUALIZADOS con información real
            formulariosInfo.Add(New InformacionFormulario With {
                .Nombre = "Créditos",
                .Categoria = "Financiero",
                .ModulosAplicados = New List(Of String) From {"DpiConfiguration", "FormularioColores", "FormularioComboBoxes", "FormularioDataGridView", "CalculosSumatorias", "FuncionesPerformance", "FuncionesImpresion", "FuncionesUI"},
                .PorcentajeOptimizacion = 0,
                .UltimaActualizacion = Date.Now.AddDays(-2),
                .Descripcion = "Formulario de gestión de créditos completamente optimizado"
            })

            ' Like Créditos above, this hand-written entry stores category text without the emoji
            ' prefix that CategorizarFormulario adds to the pending entries, and that text is what
            ' lblCategoria shows.
            formulariosInfo.Add(New InformacionFormulario With {
                .Nombre = "Insumos",
                .Categoria = "Inventario",
                .ModulosAplicados = New List(Of String) From {"DpiConfiguration", "FormularioColores", "FormularioComboBoxes", "FormularioDataGridView"},
                .PorcentajeOptimizacion = 0,
                .UltimaActualizacion = Date.Now,
                .Descripcion = "Formulario de insumos con optimización básica aplicada"
            })

            ' Formularios pendientes de revisar
            Dim formulariosPendientes As String() = {
                "Ventas", "Ingresos", "Egresos", "Arqueo", "Productos", "Inventario",
                "Movimientos", "Clientes", "Usuarios", "Configuración", "Login", "Ayuda",
                "Notificaciones"
            }

            For Each formulario In formulariosPendientes
                ' Each pending form gets an empty module list, a date 30 days before construction
                ' time and a category from CategorizarFormulario, e.g. "Ventas" becomes "💰
                ' Financiero".
                Dim categoria As String = CategorizarFormulario(formulario)

                formulariosInfo.Add(New InformacionFormulario With {
                    .Nombre = formulario,
                    .Categoria = categoria,
                    .ModulosAplicados = New List(Of String),
                    .PorcentajeOptimizacion = 0,
                    .UltimaActualizacion = Date.Now.AddDays(-30), ' No optimizado
                    .Descripcion = "Formulario pendiente de optimización"
                })
            Next

        Catch ex As Exception
            MessageBox.Show($"Error inicializando formularios: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' === EVENTO: SELECCIÓN DE FORMULARIO EN LISTBOX ===
    Private Sub lstFormularios_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFormularios.SelectedIndexChanged
        ' Any exception is discarded, so a malformed row never raises a dialog while the user
        ' moves through the list.
        Try
            If Me.lstFormularios.SelectedItem IsNot Nothing Then
                Dim itemSeleccionado As String = Me.lstFormularios.SelectedItem.ToString()

                ' Extraer nombre del formulario (quitar emojis, números y espacios)
                Dim nombreFormulario As String = ExtraerNombreFormulario(itemSeleccionado)

                ' Category headers and blank separator rows parse to an empty name, so the right
                ' panel keeps showing the previously selected form.
                If Not String.IsNullOrEmpty(nombreFormulario) Then
                    ' Actualizar panel derecho cuando seleccionen un formulario
                    ActualizarPanelDerecho(nombreFormulario)
                End If
            End If
        Catch ex As Exception
            ' Silenciar errores en selección automática
        End Try
    End Sub

    ' === ACTUALIZAR PANEL DERECHO CON INFO DEL FORMULARIO ===
    Private Sub ActualizarPanelDerecho(ByVal nombreFormulario As String)
        Try
            ' Buscar información del formulario
            Dim infoFormulario = formulariosInfo.FirstOrDefault(Function(f) f.Nombre = nombreFormulario)

            ' A name that matches no catalogue entry resets the panel to its empty state.
            If infoFormulario.Nombre Is Nothing Then
                ' Formulario no encontrado, limpiar panel
                LimpiarPanelDerecho()
                Return
            End If

            ' CALCULAR porcentaje REAL
            Dim porcentajeCalculado As Integer = CalcularPorcentajeOptimizacion(nombreFormulario)

            ' Contar módulos aplicados
            Dim modulosAplicados As Integer = infoFormulario.ModulosAplicados.Count
            ' The two counts come from different sources: the applied count from the form's own
            ' ModulosAplicados, the pending count from the modules' AplicadoEn lists. For Créditos
            ' they give 8 and 4.
            Dim modulosPorAplicar As Integer = modulosDisponibles.Where(Function(m) Not m.AplicadoEn.Contains(nombreFormulario)).Count()

            ' Actualizar controles del panel derecho
            lblFormularioSeleccionado.Text = $"📁 Formulario: {nombreFormulario}"
            lblEstadoFormulario.Text = $"📊 Estado: {ObtenerEstadoTexto(porcentajeCalculado)}"
            ' The /12 denominator is a literal matching the twelve modules now in
            ' modulosDisponibles; it does not follow that list's Count.
            lblModulosAplicados.Text = $"✅ Módulos aplicados: {modulosAplicados}/12"
            lblModulosDisponibles.Text = $"⏳ Módulos disponibles: {modulosPorAplicar}"
            ' For Créditos this renders "🟡 [███████░░░] 69%".
            lblProgreso.Text = $"📈 Progreso: {GenerarBarraProgreso(porcentajeCalculado)} {porcentajeCalculado}%"
            ' In a custom date format "/" is replaced by the current culture's date separator.
            lblUltimaActualizacion.Text = $"📅 Última actualización: {infoFormulario.UltimaActualizacion:dd/MM/yyyy}"
            lblCategoria.Text = $"🔧 Categoría: {infoFormulario.Categoria}"
            lblDescripcion.Text = $"📝 Descripción: {infoFormulario.Descripcion}"

            ' Actualizar métricas del proyecto
            ActualizarMetricasProyecto()

        Catch ex As Exception
            ' Any failure resets the panel rather than leaving labels half updated.
            LimpiarPanelDerecho()
        End Try
    End Sub

    ' Obtener texto del estado basado en porcentaje
    Private Function ObtenerEstadoTexto(ByVal porcentaje As Integer) As String
        ' CalcularPorcentajeOptimizacion returns 0 to 100 while all weights are non-negative, so
        ' DESCONOCIDO appears only for values outside that range. These bands are repeated in
        ' GenerarBarraProgreso and ObtenerEstadoFormulario and must stay in step.
        Select Case porcentaje
            Case 80 To 100
                Return "🟢 OPTIMIZADO"
            Case 50 To 79
                Return "🟡 EN PROCESO"
            Case 1 To 49
                Return "🟠 INICIANDO"
            Case 0
                Return "🔴 PENDIENTE"
            Case Else
                Return "⚪ DESCONOCIDO"
        End Select
    End Function

    ' Generar barra de progreso visual
    Private Function GenerarBarraProgreso(ByVal porcentaje As Integer) As String
        Dim totalBloques As Integer = 10
        ' The / operator gives a Double, and CInt rounds half to even: 69 gives 6.9 → 7 full
        ' blocks, 31 gives 3, 25 gives 2.5 → 2, 35 gives 3.5 → 4.
        Dim bloquesLlenos As Integer = CInt(porcentaje / 10)
        ' For inputs 0 to 100 the bar is always ten characters; a For loop whose upper bound is
        ' below 1 simply does not run.
        Dim bloquesVacios As Integer = totalBloques - bloquesLlenos

        Dim barra As String = ""

        ' Bloques llenos
        For i = 1 To bloquesLlenos
            barra += "█"
        Next

        ' Bloques vacíos
        For i = 1 To bloquesVacios
            barra += "░"
        Next

        ' Determinar icono basado en porcentaje
        Dim icono As String = ""
        ' Same bands and icons as ObtenerEstadoTexto.
        Select Case porcentaje
            Case 80 To 100
                icono = "🟢"
            Case 50 To 79
                icono = "🟡"
            Case 1 To 49
                icono = "🟠"
            Case 0
                icono = "🔴"
            Case Else
                icono = "⚪"
        End Select

        Return $"{icono} [{barra}]"
    End Function

    ' Actualizar métricas generales del proyecto
    Private Sub ActualizarMetricasProyecto()
        Try
            ' With current data this is (69 + 31 + 13 × 0) / 15 = 6.67, shown as 7%.
            Dim optimizacionPromedio As Integer = CalcularPorcentajeOptimizacionGeneral()
            ' Counts forms whose computed score is above zero; only Créditos and Insumos qualify
            ' now, giving 2/15. Each form's score is recomputed here, so the cost grows with forms
            ' times modules.
            Dim formulariosOptimizados As Integer = formulariosInfo.Where(Function(f) CalcularPorcentajeOptimizacion(f.Nombre) > 0).Count()
            Dim formulariosTotal As Integer = formulariosInfo.Count
            Dim modulosTotal As Integer = modulosDisponibles.Count

            lblOptimizacionPromedio.Text = $"🎯 Optimización promedio: {optimizacionPromedio}%"
            lblFormulariosOptimizados.Text = $"📁 Formularios optimizados: {formulariosOptimizados}/{formulariosTotal}"
            lblModulosTotales.Text = $"🔧 Módulos disponibles: {modulosTotal}"
            ' This figure is fixed text, not computed from the catalogues.
            lblMejoraPerformance.Text = "⚡ Mejora de performance: 85%"

        Catch ex As Exception
            ' Silenciar errores
        End Try
    End Sub

    ' Limpiar panel derecho
    Private Sub LimpiarPanelDerecho()
        lblFormularioSeleccionado.Text = "📁 Formulario: Ninguno seleccionado"
        lblEstadoFormulario.Text = "📊 Estado: Sin datos"
        lblModulosAplicados.Text = "✅ Módulos aplicados: 0/12"
        ' These placeholders are fixed text; the /12 and the 4 are not derived from either
        ' catalogue.
        lblModulosDisponibles.Text = "⏳ Módulos disponibles: 4"
        lblProgreso.Text = "📈 Progreso: [░░░░░░░░░░] 0%"
        lblUltimaActualizacion.Text = "📅 Última actualización: N/A"
        lblCategoria.Text = "🔧 Categoría: N/A"
        lblDescripcion.Text = "📝 Descripción: Selecciona un formulario para ver información detallada"
    End Sub

    ' === CALCULAR % DE OPTIMIZACIÓN ===
    Private Function CalcularPorcentajeOptimizacion(ByVal nombreFormulario As String) As Integer
        Try
            ' Buscar información del formulario
            Dim infoFormulario = formulariosInfo.FirstOrDefault(Function(f) f.Nombre = nombreFormulario)

            ' The name lookup uses =, so under Option Compare Text "créditos" still finds
            ' "Créditos" here.
            If infoFormulario.Nombre Is Nothing Then
                Return 0 ' Formulario no encontrado
            End If

            ' Calcular puntos posibles
            Dim puntosTotales As Integer = 0
            Dim puntosObtenidos As Integer = 0

            ' Sumar todos los pesos posibles
            For Each modulo In modulosDisponibles
                ' Every module's weight counts toward the total regardless of Disponible or
                ' whether any form uses it; the twelve weights sum to 123.
                puntosTotales += modulo.Peso

                ' Si el módulo está aplicado en este formulario
                If modulo.AplicadoEn.Contains(nombreFormulario) Then
                    ' AplicadoEn.Contains uses the list's default case-sensitive comparison,
                    ' unaffected by Option Compare Text, so "créditos" passes the lookup above yet
                    ' scores 0 here.
                    puntosObtenidos += modulo.Peso
                End If
            Next

            ' Calcular porcentaje REAL
            If puntosTotales > 0 Then
                ' Créditos: 85 of 123 points → 69.1 → 69. Insumos: 10 + 8 + 8 + 12 = 38 → 30.9 →
                ' 31. A form in no AplicadoEn list scores 0.
                Return CInt((puntosObtenidos / puntosTotales) * 100)
            Else
                ' Reached only with no modules or all weights zero; dividing by a zero total as a
                ' Double would give NaN, which CInt cannot convert.
                Return 0
            End If

        Catch ex As Exception
            ' Errors score as 0, which the status bands show as PENDIENTE.
            Return 0
        End Try
    End Function

    ' === OBTENER DESGLOSE DE OPTIMIZACIÓN ===
    Private Function ObtenerDesgloseOptimizacion(ByVal nombreFormulario As String) As String
        Try
            Dim desglose As New List(Of String)

            ' Buscar información del formulario
            Dim infoFormulario = formulariosInfo.FirstOrDefault(Function(f) f.Nombre = nombreFormulario)

            ' This text becomes the whole breakdown, and AnalizarFormulario then adds no detail
            ' lines.
            If infoFormulario.Nombre Is Nothing Then
                Return "Formulario no encontrado"
            End If

            desglose.Add($"📊 CÁLCULO DE OPTIMIZACIÓN - {nombreFormulario}")
            desglose.Add("")

            ' Módulos aplicados
            desglose.Add("✅ MÓDULOS APLICADOS:")
            ' The applied section lists the form's own ModulosAplicados; names not present in
            ' modulosDisponibles are skipped silently.
            For Each modAplicado In infoFormulario.ModulosAplicados
                Dim moduloInfo = modulosDisponibles.FirstOrDefault(Function(m) m.Nombre = modAplicado)
                If moduloInfo.Nombre IsNot Nothing Then
                    ' The +N figures are raw weights, not shares of the total: Créditos lists +85
                    ' in all yet scores 69, since the score divides by 123.
                    desglose.Add($"  • {moduloInfo.Nombre} (+{moduloInfo.Peso}%)")
                End If
            Next

            desglose.Add("")
            desglose.Add("⏳ MÓDULOS DISPONIBLES:")
            For Each modulo In modulosDisponibles
                ' The pending section is driven by AplicadoEn instead, so it disagrees with the
                ' applied section if the two catalogues drift apart.
                If Not modulo.AplicadoEn.Contains(nombreFormulario) Then
                    desglose.Add($"  • {modulo.Nombre} (+{modulo.Peso}%) - {modulo.Descripcion}")
                End If
            Next

            desglose.Add("")
            ' The final score is recomputed here instead of passed in.
            desglose.Add($"🎯 SCORE FINAL: {CalcularPorcentajeOptimizacion(nombreFormulario)}%")

            ' vbNewLine joins the lines so the message box shows one entry per row, empty entries
            ' giving blank lines.
            Return String.Join(vbNewLine, desglose)

        Catch ex As Exception
            Return $"Error calculando desglose: {ex.Message}"
        End Try
    End Function

    ' === CARGAR DATOS BÁSICOS ===
    Private Sub CargarDatosBasicos()
        ' These steps only read the catalogues, so they must follow both Inicializar calls; the
        ' order among them affects only which labels are written first.
        Try
            ' 1. Cargar formularios del proyecto con datos reales
            CargarFormularios()

            ' 2. Mostrar información de módulos
            MostrarInformacionModulos()

            ' 3. Limpiar panel derecho inicial
            LimpiarPanelDerecho()

            ' 4. Actualizar métricas del proyecto
            ActualizarMetricasProyecto()

        Catch ex As Exception
            MessageBox.Show($"Error cargando datos: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Cargar y mostrar formularios categorizados con sus estados
    Private Sub CargarFormularios()
        Try
            ' This list fixes the display order inside each category group (Insumos comes last
            ' under Inventario) and must use the same names as formulariosInfo, or the rows show
            ' 0% and selection clears the panel.
            Dim formularios As New List(Of String)

            ' Agregar todos los formularios conocidos
            formularios.Add("Créditos")
            formularios.Add("Ventas")
            formularios.Add("Ingresos")
            formularios.Add("Egresos")
            formularios.Add("Arqueo")
            formularios.Add("Productos")
            formularios.Add("Inventario")
            formularios.Add("Movimientos")
            formularios.Add("Insumos")
            formularios.Add("Clientes")
            formularios.Add("Usuarios")
            formularios.Add("Configuración")
            formularios.Add("Login")
            formularios.Add("Ayuda")
            formularios.Add("Notificaciones")

            ' Mostrar formularios CATEGORIZADOS
            MostrarFormulariosCategorizados(formularios)

            ' Actualizar contador de formularios
            lblFormularios.Text = $"📁 Formularios del Proyecto: {formularios.Count}"

        Catch ex As Exception
            Me.lstFormularios.Items.Add($"Error cargando formularios: {ex.Message}")
        End Try
    End Sub

    ' Categorizar formularios por función para mejor organización
    Private Function CategorizarFormulario(ByVal nombreFormulario As String) As String
        ' The returned labels are compared literally in MostrarFormulariosCategorizados; changing
        ' one here without changing it there moves those forms into the Otros group.
        Select Case nombreFormulario
            Case "Créditos", "Ventas", "Ingresos", "Egresos", "Arqueo"
                Return "💰 Financiero"

            Case "Productos", "Inventario", "Movimientos", "Insumos"
                Return "📦 Inventario"

            Case "Clientes", "Usuarios", "Configuración", "Login", "Ayuda", "Notificaciones"
                Return "👥 Gestión"

            Case Else
                Return "🔧 Otros"
        End Select
    End Function

    ' Obtener estado y porcentaje de optimización de cada formulario
    Private Function ObtenerEstadoFormulario(ByVal nombreFormulario As String) As String
        Try
            ' Calcular porcentaje en lugar de usar valor fijo
            Dim porcentajeCalculado As Integer = CalcularPorcentajeOptimizacion(nombreFormulario)

            ' Every branch puts "(" right after the name, which ExtraerNombreFormulario uses to
            ' cut the name back out; e.g. "🔴 Ventas (0% pendiente)".
            Select Case porcentajeCalculado
                Case 80 To 100
                    Return $"🟢 {nombreFormulario} ({porcentajeCalculado}% optimizado)"
                Case 50 To 79
                    Return $"🟡 {nombreFormulario} ({porcentajeCalculado}% en proceso)"
                Case 1 To 49
                    Return $"🟠 {nombreFormulario} ({porcentajeCalculado}% iniciando)"
                Case 0
                    Return $"🔴 {nombreFormulario} (0% pendiente)"
                Case Else
                    Return $"⚪ {nombreFormulario} ({porcentajeCalculado}% desconocido)"
            End Select

        Catch ex As Exception
            ' The error text also keeps "(" after the name, so the row stays selectable.
            Return $"⚪ {nombreFormulario} (Error calculando)"
        End Try
    End Function

    ' Mostrar formularios organizados por categorías con estados visuales
    Private Sub MostrarFormulariosCategorizados(ByVal formularios As List(Of String))
        Try
            ' Clearing the items also drops any current selection.
            lstFormularios.Items.Clear()

            ' Organizar por categorías para mejor visualización
            Dim financieros As New List(Of String)
            Dim inventario As New List(Of String)
            Dim gestion As New List(Of String)
            Dim otros As New List(Of String)

            ' Categorizar formularios
            For Each formulario In formularios
                Dim categoria = CategorizarFormulario(formulario)
                ' Buckets match the exact label strings, emoji included, returned by
                ' CategorizarFormulario.
                Select Case categoria
                    Case "💰 Financiero"
                        financieros.Add(formulario)
                    Case "📦 Inventario"
                        inventario.Add(formulario)
                    Case "👥 Gestión"
                        gestion.Add(formulario)
                    Case Else
                        otros.Add(formulario)
                End Select
            Next

            ' Mostrar por categorías con dos espacios de indentación
            If financieros.Count > 0 Then
                ' Headers contain single spaces only, so ExtraerNombreFormulario treats them as
                ' categories. Current data gives 5 financial, 4 inventory and 6 management forms;
                ' Otros is empty and its header is skipped.
                lstFormularios.Items.Add($"💰 FINANCIERO ({financieros.Count} formularios)")
                For Each form In financieros
                    ' The two leading spaces mark a selectable form row.
                    lstFormularios.Items.Add("  " & ObtenerEstadoFormulario(form))
                Next
                ' Blank rows separate groups; none follows the last group.
                lstFormularios.Items.Add("")
            End If

            If inventario.Count > 0 Then
                lstFormularios.Items.Add($"📦 INVENTARIO ({inventario.Count} formularios)")
                For Each form In inventario
                    lstFormularios.Items.Add("  " & ObtenerEstadoFormulario(form))
                Next
                lstFormularios.Items.Add("")
            End If

            If gestion.Count > 0 Then
                lstFormularios.Items.Add($"👥 GESTIÓN ({gestion.Count} formularios)")
                For Each form In gestion
                    lstFormularios.Items.Add("  " & ObtenerEstadoFormulario(form))
                Next
                lstFormularios.Items.Add("")
            End If

            If otros.Count > 0 Then
                lstFormularios.Items.Add($"🔧 OTROS ({otros.Count} formularios)")
                For Each form In otros
                    lstFormularios.Items.Add("  " & ObtenerEstadoFormulario(form))
                Next
            End If

        Catch ex As Exception
            lstFormularios.Items.Add($"Error categorizando formularios: {ex.Message}")
        End Try
    End Sub

    ' Mostrar estado general de módulos creados y progreso de optimización
    Private Sub MostrarInformacionModulos()
        Try
            Dim totalModulos = Me.modulosDisponibles.Count
            ' Counts modules applied to at least one form: 8 of the 12 now.
            Dim modulosAplicados = Me.modulosDisponibles.Where(Function(m) m.AplicadoEn.Count > 0).Count()

            lblModulos.Text = $"📋 Módulos Creados: {totalModulos} (Aplicados: {modulosAplicados})"

            ' Calcular estado general del sistema
            Dim porcentajeGeneral = CalcularPorcentajeOptimizacionGeneral()
            ' The same average that ActualizarMetricasProyecto shows, 7% with current data.
            lblEstado.Text = $"⚡ Estado de Optimización: {porcentajeGeneral}%"

        Catch ex As Exception
            lblModulos.Text = "📋 Módulos Creados: Error"
            lblEstado.Text = "⚡ Estado de Optimización: Error"
        End Try
    End Sub

    ' Calcular porcentaje general de optimización (promedio de todos los formularios)
    Private Function CalcularPorcentajeOptimizacionGeneral() As Integer
        Try
            Dim totalFormularios As Integer = formulariosInfo.Count

            ' Guards the average against dividing by zero.
            If totalFormularios = 0 Then
                Return 0 ' Sin formularios, 0% optimización
            End If

            ' Calcular promedio de optimización de todos los formularios
            Dim sumaPorcentajes As Integer = 0

            For Each formulario In formulariosInfo
                ' CALCULAR porcentaje REAL de cada formulario
                Dim porcentajeCalculado As Integer = CalcularPorcentajeOptimizacion(formulario.Nombre)
                sumaPorcentajes += porcentajeCalculado
            Next

            ' E.g. 100 / 15 = 6.67 → 7; the sum can be large only with many forms, each capped at
            ' 100.
            Return CInt(sumaPorcentajes / totalFormularios)

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ' === EVENTO BTNANALIZAR ===
    Private Sub btnAnalizar_Click(sender As Object, e As EventArgs) Handles btnAnalizar.Click
        Try
            ' Verificar que hay un formulario seleccionado
            If lstFormularios.SelectedItem IsNot Nothing Then
                Dim itemSeleccionado As String = lstFormularios.SelectedItem.ToString()

                ' Extraer nombre del formulario (quitar emojis, números y espacios)
                Dim nombreFormulario As String = ExtraerNombreFormulario(itemSeleccionado)

                ' Solo proceder si NO está seleccionada una categoría
                If Not String.IsNullOrEmpty(nombreFormulario) Then
                    ' Only rows carrying the two-space prefix reach the analysis.
                    AnalizarFormulario(nombreFormulario)
                Else
                    ' Reached for category headers and blank separator rows.
                    MessageBox.Show("Por favor selecciona un formulario específico (no una categoría).", "Selección Requerida", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("Por favor selecciona un formulario de la lista.", "Selección Requerida", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show($"Error analizando formulario: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' === FUNCIONES AUXILIARES ===

    ' Extraer el nombre real del formulario del texto mostrado en el ListBox
    Private Function ExtraerNombreFormulario(ByVal itemSeleccionado As String) As String
        Try
            ' Los formularios individuales tienen indentación (2 espacios al inicio)
            If itemSeleccionado.Contains("  ") Then
                Dim nombreLimpio As String = itemSeleccionado.Trim()

                ' Quitar emojis de estado si existen
                If nombreLimpio.StartsWith("✅") OrElse nombreLimpio.StartsWith("⏳") OrElse nombreLimpio.StartsWith("❓") OrElse
                   nombreLimpio.StartsWith("🟢") OrElse nombreLimpio.StartsWith("🟡") OrElse nombreLimpio.StartsWith("🟠") OrElse
                   nombreLimpio.StartsWith("🔴") OrElse nombreLimpio.StartsWith("⚪") Then
                    ' Emojis outside the Basic Multilingual Plane, such as 🟢, take two UTF-16
                    ' chars, so Substring(2) removes exactly the emoji and Trim drops the space;
                    ' for one-char symbols it removes the symbol and the space together.
                    nombreLimpio = nombreLimpio.Substring(2).Trim() ' Quitar emoji + espacio
                End If

                ' Quitar porcentaje entre paréntesis si existe
                If nombreLimpio.Contains("(") Then
                    ' Cutting at the first "(" drops the percentage text: "  🟡 Créditos (69% en
                    ' proceso)" becomes "Créditos". A form name containing "(" would be truncated.
                    nombreLimpio = nombreLimpio.Substring(0, nombreLimpio.IndexOf("(")).Trim()
                End If

                Return nombreLimpio
            Else
                ' Es una categoría, no un formulario individual
                Return ""
            End If
        Catch ex As Exception
            ' Any parsing failure is treated like a category row.
            Return ""
        End Try
    End Function

    ' === ANÁLISIS INTELIGENTE ===
    Private Sub AnalizarFormulario(ByVal nombreFormulario As String)
        Try
            ' Calcular puntuación REAL de optimización
            Dim puntuacionReal As Integer = CalcularPorcentajeOptimizacion(nombreFormulario)

            ' Obtener desglose de cálculo
            Dim desgloseCalculo As String = ObtenerDesgloseOptimizacion(nombreFormulario)

            ' Generar análisis usando cálculo REAL
            Dim analisis As String = $"🔍 ANÁLISIS DETALLADO - {nombreFormulario}" & vbNewLine & vbNewLine

            ' Agregar desglose de cálculo
            analisis += desgloseCalculo & vbNewLine & vbNewLine

            ' Información adicional del formulario
            Dim infoFormulario = formulariosInfo.FirstOrDefault(Function(f) f.Nombre = nombreFormulario)
            ' Detail lines are added only when the form exists in the catalogue.
            If infoFormulario.Nombre IsNot Nothing Then
                analisis += $"📅 Última actualización: {infoFormulario.UltimaActualizacion:dd/MM/yyyy}" & vbNewLine
                analisis += $"🔧 Categoría: {infoFormulario.Categoria}" & vbNewLine
                analisis += $"📝 Descripción: {infoFormulario.Descripcion}"
            End If

            ' Mostrar análisis en ventana modal
            MessageBox.Show(analisis, $"Análisis - {nombreFormulario}", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Errors are shown in a dialog, unlike list selection, which stays silent.
            MessageBox.Show($"Error en análisis: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' === CERRAR FORMULARIO ===
    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        ' Closes the dashboard; nothing is saved, since both catalogues live only in memory.
        Me.Close()
    End Sub

End Class
