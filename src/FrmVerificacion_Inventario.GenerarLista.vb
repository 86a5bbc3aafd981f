Option Compare Text

Imports System.Drawing
Imports System.Net.Http
Imports System.Text.Json
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Callavia.User

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

    ' Variable para almacenar el ID de la sesion actual para el enlace web

    ' Controles de filtro

    Private Sub GenerarLista_Click(sender As Object, e As EventArgs) Handles GenerarLista.Click
        Try
            ' Verificar que hay un usuario activo
            If String.IsNullOrWhiteSpace(Variables_Generales.Usuario) Then
                MsgBox("No hay un usuario activo. Por favor inicie sesión nuevamente.", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton1, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Verificar si hay datos sin guardar antes de cambiar de modo
            If HayDatosSinGuardar() Then
                ' If the user keeps the unsaved data, nothing has changed yet: mode and columns
                ' are untouched.
                If Not ConfirmarPérdidaDatos() Then
                    Exit Sub ' El usuario decidió no perder los datos
                End If
            End If

            ' Cambiar a modo de ingreso
            EntrarModoIngreso()

            ' Limpiar columnas del inventario
            Inventario.Columns.Clear()

            ' Verificar si ya existe una sesión completada en las últimas 24 horas
            If PuedeUsarFuncionesOnline() Then
                ' Any error while looking for recent sessions is swallowed, and normal list
                ' creation continues.
                Try
                    Dim sesiones = ObtenerSesionesDisponibles()
                    If sesiones IsNot Nothing AndAlso sesiones.Count > 0 Then
                        ' Filtrar sesiones completadas recientes (últimas 24 horas)
                        Dim sesionesRecientes As New List(Of Dictionary(Of String, Object))
                        For Each sesionDisponible In sesiones
                            ' Entries missing either key are ignored rather than treated as
                            ' errors.
                            If sesionDisponible.ContainsKey("estado") AndAlso sesionDisponible.ContainsKey("fechaCreacion") Then
                                If sesionDisponible("estado").ToString() = "Completado" Then
                                    Dim fecha As DateTime
                                    If DateTime.TryParse(sesionDisponible("fechaCreacion").ToString(), fecha) Then
                                        ' The date is parsed with the current culture and compared
                                        ' to local time. A session created exactly 24 hours ago
                                        ' still counts.
                                        Dim horasDesdeCreacion = (DateTime.Now - fecha).TotalHours
                                        If horasDesdeCreacion <= 24 Then
                                            sesionesRecientes.Add(sesionDisponible)
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' Si hay sesiones recientes completadas, preguntar al usuario
                        If sesionesRecientes.Count > 0 Then
                            Dim resultado = MsgBox($"Hay {sesionesRecientes.Count} sesión(es) de inventario completada(s) recientemente." & vbCrLf & vbCrLf &
                                                   "¿Deseas descargar la más reciente ahora?" & vbCrLf &
                                                   "O puedes hacer clic en 'Descargar Inventario Web' para ver todas las sesiones disponibles.",
                                                   MsgBoxStyle.YesNo + MsgBoxStyle.Question,
                                                   Variables_Generales.Nombre_Empresa)

                            If resultado = MsgBoxResult.Yes Then
                                ' Buscar la sesión más reciente
                                Dim sesionMasReciente As Dictionary(Of String, Object) = Nothing
                                ' Starting from MinValue lets the first parsable date win. An
                                ' entry that fails to parse here is skipped, even though it passed
                                ' the same parse above.
                                Dim fechaMasReciente As DateTime = DateTime.MinValue
                                For Each sesionReciente In sesionesRecientes
                                    Dim fecha As DateTime
                                    If DateTime.TryParse(sesionReciente("fechaCreacion").ToString(), fecha) Then
                                        If fecha > fechaMasReciente Then
                                            fechaMasReciente = fecha
                                            sesionMasReciente = sesionReciente
                                        End If
                                    End If
                                Next

                                If sesionMasReciente IsNot Nothing AndAlso sesionMasReciente.ContainsKey("sesionId") Then
                                    SessionId_Actual = sesionMasReciente("sesionId").ToString()
                                    ' The download button must be enabled before the handler is
                                    ' invoked below.
                                    BtnDescargarInventarioWeb.Enabled = True

                                    ' Habilitar botón de borrar sesión en modo desarrollo
                                    If Variables_Generales.API_MODE = "Development" Then
                                        BtnBorrarSesionDev.Enabled = True
                                    End If

                                    ' Llamar directamente al botón de descarga
                                    BtnDescargarInventarioWeb_Click(BtnDescargarInventarioWeb, EventArgs.Empty)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Si falla, continuar con el flujo normal
                End Try
            End If

            ' Cargar insumos aplicando filtros
            CargarInsumosConFiltro()

            ' Añadir las columnas adicionales
            Inventario.Columns.Add("Verificacion", "Verificacion")
            Inventario.Columns.Add("Dif-Entrada", "Dif-Entrada")
            Inventario.Columns.Add("Dif-Daño", "Dif-Daño")

            ' Ocultar la columna Inventario en modo verificación
            If Inventario.Columns.Contains("Inventario") Then
                Inventario.Columns("Inventario").Visible = False
            End If

            ' Configurar columnas del grid (visibilidad y orden)
            ConfigurarColumnasGrid()

            ' Verificar que se cargaron insumos
            If Inventario.Rows.Count = 0 Then
                MsgBox("No hay insumos para inventariar", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton1, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Crear sesión de inventario web
            Dim Sesion As New Dictionary(Of String, Object)
            Dim businessId As String = ""
            Dim negocioId As String = ""

            ' Obtener business_id
            If String.IsNullOrEmpty(Variables_Generales.Business_Id) OrElse Variables_Generales.Business_Id = "Principal" Then
                ' Para versión SQLite, usar el nombre de la empresa en lugar de Principal
                negocioId = Variables_Generales.Nombre_Empresa.Replace(" ", "_").ToLower()
                businessId = negocioId
            Else
                ' Para versión Firebase, usar el business_id real
                businessId = Variables_Generales.Business_Id
                ' negocioId is always derived from the company name; only businessId differs
                ' between the two branches.
                negocioId = Variables_Generales.Nombre_Empresa.Replace(" ", "_").ToLower()
            End If


            ' Crear formulario personalizado
            Dim tipoInventario As String = "Total"
            Dim grupoInventario As String = "General"

            Dim frmConfig As New Form()
            frmConfig.Text = "Configurar Sesión de Inventario"
            frmConfig.Size = New Size(400, 200)
            frmConfig.StartPosition = FormStartPosition.CenterParent
            frmConfig.FormBorderStyle = FormBorderStyle.FixedDialog
            frmConfig.MaximizeBox = False
            frmConfig.MinimizeBox = False

            ' Label y ComboBox para Tipo de Inventario
            Dim lblTipo As New Label()
            lblTipo.Text = "Tipo de Inventario:"
            lblTipo.Location = New Point(20, 20)
            lblTipo.Size = New Size(150, 20)

            Dim cmbTipo As New ComboBox()
            cmbTipo.Items.AddRange({"Total", "Parcial"})
            cmbTipo.SelectedIndex = 0
            cmbTipo.Location = New Point(180, 18)
            cmbTipo.Size = New Size(180, 25)

            ' Label y ComboBox para Grupo
            Dim lblGrupo As New Label()
            lblGrupo.Text = "Grupo:"
            lblGrupo.Location = New Point(20, 60)
            lblGrupo.Size = New Size(150, 20)

            Dim cmbGrupo As New ComboBox()
            ' Cargar grupos desde la base de datos
            Dim gruposDisponibles As List(Of String) = CargarGruposDesdeBD()
            cmbGrupo.Items.AddRange(gruposDisponibles.ToArray())
            ' If CargarGruposDesdeBD returns an empty list, index 0 throws, and the outer Catch
            ' shows the error message.
            cmbGrupo.SelectedIndex = 0
            cmbGrupo.Location = New Point(180, 58)
            cmbGrupo.Size = New Size(180, 25)

            ' Botones
            Dim btnAceptar As New Button()
            btnAceptar.Text = "Aceptar"
            btnAceptar.DialogResult = DialogResult.OK
            btnAceptar.Location = New Point(200, 110)
            btnAceptar.Size = New Size(80, 30)

            Dim btnCancelar As New Button()
            btnCancelar.Text = "Cancelar"
            btnCancelar.DialogResult = DialogResult.Cancel
            btnCancelar.Location = New Point(290, 110)
            btnCancelar.Size = New Size(80, 30)

            ' Agregar controles al formulario
            frmConfig.Controls.AddRange({lblTipo, cmbTipo, lblGrupo, cmbGrupo, btnAceptar, btnCancelar})
            frmConfig.AcceptButton = btnAceptar
            frmConfig.CancelButton = btnCancelar

            ' Mostrar formulario y obtener resultado
            If frmConfig.ShowDialog() = DialogResult.OK Then
                tipoInventario = cmbTipo.SelectedItem.ToString()
                grupoInventario = cmbGrupo.SelectedItem.ToString()
                frmConfig.Dispose()

                ' Mostrar resumen antes de crear la sesión
                Dim resumen = ObtenerResumenInsumosPorGrupo(grupoInventario)
                Dim mensajeResumen = "📋 Resumen de Sesión de Inventario" & vbCrLf & vbCrLf &
                                    $"Tipo: {tipoInventario}" & vbCrLf &
                                    $"Grupo: {grupoInventario}" & vbCrLf &
                                    $"Total de Insumos: {resumen("totalInsumos")}" & vbCrLf &
                                    $"Insumos con Inventario > 0: {resumen("conInventario")}" & vbCrLf &
                                    $"Insumos con Inventario = 0: {resumen("sinInventario")}" & vbCrLf & vbCrLf &
                                    "¿Deseas continuar con la creación de la sesión?"

                If MsgBox(mensajeResumen, MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.Yes Then
                    ' Continuar con el flujo normal
                Else
                    ' Restaurar el botón y salir
                    RestaurarEstadoBotonGenerarLista()
                    Exit Sub
                End If
            Else
                ' Usuario canceló, restaurar el botón y salir
                frmConfig.Dispose()
                RestaurarEstadoBotonGenerarLista()
                Exit Sub
            End If

            ' Verificar si hay sesiones duplicadas antes de crear una nueva
            Try
                Using client As New HttpClient()
                    client.Timeout = TimeSpan.FromSeconds(10)
                    ' The check uses the same businessId, tipo and grupo that are later stored in
                    ' the session. The server compares on these values.
                    Dim urlVerificar = $"{ApiUrl.TrimEnd("/"c)}/verificar-duplicado?businessId={Uri.EscapeDataString(businessId)}&tipo={Uri.EscapeDataString(tipoInventario)}&grupo={Uri.EscapeDataString(grupoInventario)}"
                    ' .Result blocks the UI thread until the answer arrives or the 10-second
                    ' timeout elapses. If it times out or fails, the Catch below lets creation
                    ' continue without the duplicate check.
                    Dim response = client.GetAsync(urlVerificar).Result

                    If response.IsSuccessStatusCode Then
                        Dim jsonContent = response.Content.ReadAsStringAsync().Result
                        Dim resultadoDuplicado = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(jsonContent)

                        ' Convert.ToBoolean accepts either a JSON boolean or the strings "true"
                        ' and "false".
                        If resultadoDuplicado IsNot Nothing AndAlso resultadoDuplicado.ContainsKey("existeDuplicado") AndAlso Convert.ToBoolean(resultadoDuplicado("existeDuplicado")) Then
                            ' Ya existe una sesión duplicada
                            Dim sesionExistenteId As String = ""

                            If resultadoDuplicado.ContainsKey("sesion") Then
                                ' Newtonsoft turns nested JSON objects inside a Dictionary(Of
                                ' String, Object) into JObject, which is why this cast is made.
                                Dim sesionDuplicada As JObject = resultadoDuplicado("sesion")
                                If sesionDuplicada("sesionId") IsNot Nothing Then
                                    sesionExistenteId = sesionDuplicada("sesionId").ToString()
                                End If
                            End If

                            Dim resultado = MsgBox("Ya existe una sesión pendiente o en proceso con el mismo Tipo y Grupo para hoy." & vbCrLf & vbCrLf &
                                                 "¿Qué deseas hacer?" & vbCrLf &
                                                 "• Sí: Usar la sesión existente" & vbCrLf &
                                                 "• No: Borrar la sesión existente y crear una nueva" & vbCrLf &
                                                 "• Cancelar: No hacer nada",
                                                 MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question,
                                                 Variables_Generales.Nombre_Empresa)

                            ' If the answer is Yes or No but the server returned no sesionId,
                            ' nothing is reused or deleted, and creation continues below.
                            If resultado = MsgBoxResult.Cancel Then
                                ' Restaurar el botón y salir si cancela
                                RestaurarEstadoBotonGenerarLista()
                                Exit Sub
                            ElseIf resultado = MsgBoxResult.Yes Then
                                ' Usar la sesión existente
                                If Not String.IsNullOrEmpty(sesionExistenteId) Then
                                    SessionId_Actual = sesionExistenteId
                                    BtnDescargarInventarioWeb.Enabled = True

                                    ' Habilitar botón de borrar sesión en modo desarrollo
                                    If Variables_Generales.API_MODE = "Development" Then
                                        BtnBorrarSesionDev.Enabled = True
                                    End If
                                    MsgBox("Se utilizará la sesión existente. Puedes descargar los resultados cuando esté lista.",
                                           MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                                    ' Restaurar el botón antes de salir
                                    RestaurarEstadoBotonGenerarLista()
                                    ' No continuar con el proceso de creación, ya que usamos la sesión existente
                                    Exit Sub
                                End If
                            ElseIf resultado = MsgBoxResult.No Then
                                ' Borrar la sesión existente antes de continuar
                                If Not String.IsNullOrEmpty(sesionExistenteId) Then
                                    ' Confirmar eliminación
                                    If MsgBox("¿Estás seguro de que deseas borrar la sesión existente?" & vbCrLf &
                                             $"Sesión ID: {sesionExistenteId}" & vbCrLf & vbCrLf &
                                             "Esta acción no se puede deshacer.",
                                             MsgBoxStyle.YesNo + MsgBoxStyle.Critical,
                                             Variables_Generales.Nombre_Empresa) = MsgBoxResult.Yes Then

                                        ' The old session is deleted before the new one is
                                        ' created. If deletion fails, no new session is created.
                                        If EliminarSesionInventarioWeb(sesionExistenteId) Then
                                            MsgBox("Sesión eliminada exitosamente. Continuando con la creación de una nueva sesión...",
                                                   MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                                        Else
                                            MsgBox("No se pudo eliminar la sesión existente. Por favor, inténtalo nuevamente.",
                                                   MsgBoxStyle.Exclamation, Variables_Generales.Nombre_Empresa)
                                            ' Restaurar el botón y salir si no se pudo eliminar
                                            RestaurarEstadoBotonGenerarLista()
                                            Exit Sub
                                        End If
                                    Else
                                        ' Restaurar el botón y salir si cancela el borrado
                                        RestaurarEstadoBotonGenerarLista()
                                        Exit Sub
                                    End If
                                End If
                            End If
                            ' Si se borró la sesión o no había sesión existente, continúa con la creación
                        End If
                    End If
                End Using
            Catch ex As Exception
                ' Si no se puede verificar duplicado, continúa con la creación
            End Try


            ' Configurar sesión
            Sesion.Add("businessId", businessId)
            Sesion.Add("negocioId", negocioId)
            Sesion.Add("tipo", tipoInventario)
            Sesion.Add("grupo", grupoInventario)
            Sesion.Add("usuario", Variables_Generales.Usuario.Trim())
            Sesion.Add("estado", "Pendiente")
            Sesion.Add("observaciones", "Inventario iniciado desde " + Variables_Generales.Nombre_Empresa)

            ' Construir filtros para la consulta
            Dim filtros As New List(Of String)()
            ' The text filter comes from the form's Txt_Filtro; the group and the method are the
            ' tipo and grupo chosen in the dialog, as shown in the confirmed summary.
            If Txt_Filtro IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Txt_Filtro.Text.Trim()) Then
                ' Single quotes are doubled so the text stays inside the SQL string literal.
                filtros.Add($"Insumo LIKE '%{Txt_Filtro.Text.Trim().Replace("'", "''")}%'")
            End If

            If Not String.IsNullOrEmpty(grupoInventario) Then
                Dim grupoFiltro As String = grupoInventario
                If grupoFiltro <> "Todos" Then
                    filtros.Add($"Grupo = '{grupoFiltro.Replace("'", "''")}'")
                End If
            End If

            ' Aplicar filtro de método de inventario en la sesión
            If Not String.IsNullOrEmpty(tipoInventario) Then
                Dim metodoFiltro As String = tipoInventario
                If metodoFiltro = "Parcial" Then
                    ' The "Parcial" method only sends supplies with stock above zero.
                    filtros.Add("Inventario > 0")
                End If
            End If

            Dim whereClause As String = ""
            If filtros.Count > 0 Then
                whereClause = "WHERE " & String.Join(" AND ", filtros)
            End If

            ' Obtener el total de insumos que coinciden con los filtros
            Variables_Generales.Instruccion = "SELECT COUNT(*) As Total FROM Insumos " & whereClause
            Dim dtTotal = Funciones.Fun_Cargar_Datos_Multiples("Datos")
            Dim totalInsumos As Integer = 0
            If dtTotal IsNot Nothing AndAlso dtTotal.Rows.Count > 0 Then
                ' This count sets the page count for the loop below and is sent as insumosTotales.
                ' It is read before the rows are fetched, so the two can differ if the table
                ' changes in between.
                totalInsumos = CInt(dtTotal.Rows(0)("Total"))
            End If

            ' Si no hay insumos después de aplicar filtros, mostrar error y no crear la sesión
            If totalInsumos = 0 Then
                MsgBox("No hay insumos que coincidan con los filtros aplicados para crear la sesión.", MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1, Variables_Generales.Nombre_Empresa)
                ' Restaurar el botón inmediatamente
                RestaurarEstadoBotonGenerarLista()
                Exit Sub
            End If

            ' Agregar insumosTotales a la sesión
            Sesion.Add("insumosTotales", totalInsumos)
            Sesion.Add("filtrosAplicados", New Dictionary(Of String, Object) From {
                {"texto", If(Txt_Filtro IsNot Nothing, Txt_Filtro.Text.Trim(), "")},
                {"grupo", grupoInventario},
                {"tipo", tipoInventario}
            })

            ' Obtener los insumos para la sesión
            Dim insumosDetalle As New List(Of Dictionary(Of String, Object))
            Dim insumosConNegativos As New List(Of String)

            ' Obtener los insumos por páginas
            Dim maxRegistros As Integer = 100 ' Registros por página
            ' "/" is floating division in VB, so the last partial page is kept. For example, 250
            ' supplies / 100 = 2.5, which rounds up to 3 pages at offsets 0, 100 and 200. A total
            ' of 0 never gets here, because that case exits above.
            Dim totalPaginas As Integer = Math.Ceiling(totalInsumos / maxRegistros)

            For paginaActual As Integer = 0 To totalPaginas - 1
                Dim offset As Integer = paginaActual * maxRegistros

                ' Construir consulta paginada
                Dim consultaPagina As String = ""
                ' The first page needs no exclusion. Each later page drops the IDs of the first
                ' offset rows in the same order, then takes the next maxRegistros.
                If offset = 0 Then
                    ' Primera página: usar TOP simple
                    If String.IsNullOrEmpty(whereClause) Then
                        consultaPagina = $"SELECT TOP {maxRegistros} Insumo, Inventario, Grupo FROM Insumos ORDER BY Insumo ASC"
                    Else
                        consultaPagina = $"SELECT TOP {maxRegistros} Insumo, Inventario, Grupo FROM Insumos {whereClause} ORDER BY Insumo ASC"
                    End If
                Else
                    ' Páginas siguientes: usar NOT IN para simular OFFSET
                    If String.IsNullOrEmpty(whereClause) Then
                        consultaPagina = $"SELECT TOP {maxRegistros} Insumo, Inventario, Grupo FROM Insumos " &
                                        $"WHERE ID NOT IN (SELECT TOP {offset} ID FROM Insumos ORDER BY Insumo ASC) " &
                                        $"ORDER BY Insumo ASC"
                    Else
                        consultaPagina = $"SELECT TOP {maxRegistros} Insumo, Inventario, Grupo FROM Insumos " &
                                        $"{whereClause} AND ID NOT IN (SELECT TOP {offset} ID FROM Insumos {whereClause} ORDER BY Insumo ASC) " &
                                        $"ORDER BY Insumo ASC"
                    End If
                End If

                Variables_Generales.Instruccion = consultaPagina
                Dim dtPagina = Funciones.Fun_Cargar_Datos_Multiples("Datos")

                If dtPagina IsNot Nothing AndAlso dtPagina.Rows.Count > 0 Then
                    For Each rowDB As DataRow In dtPagina.Rows
                        ' Verificar que Insumo no es Nothing e Inventario no es nulo
                        If rowDB("Insumo") IsNot Nothing AndAlso Not IsDBNull(rowDB("Inventario")) Then
                            ' Asegurar que el inventario se convierta a Integer correctamente
                            Dim inventarioInsumo As Integer = CInt(rowDB("Inventario"))
                            Dim nombreInsumo As String = rowDB("Insumo").ToString().Trim()

                            ' Validar inventario negativo antes de añadir a la sesión
                            If inventarioInsumo < 0 Then
                                ' This entry is only used for the warning below. For example, a
                                ' stock of -3 is listed as "(-3 → 0)" and sent as 0.
                                insumosConNegativos.Add($"{nombreInsumo} ({inventarioInsumo} → 0)")
                                inventarioInsumo = 0 ' Establecer inventario en 0
                            End If

                            ' A row with an empty Grupo takes the group chosen in the dialog.
                            Dim grupoInsumo As String = grupoInventario
                            If rowDB("Grupo") IsNot Nothing AndAlso Not String.IsNullOrEmpty(rowDB("Grupo").ToString()) Then
                                grupoInsumo = rowDB("Grupo").ToString()
                            End If

                            Dim insumoDetalle As New Dictionary(Of String, Object)
                            insumoDetalle.Add("insumo", nombreInsumo)
                            insumoDetalle.Add("inventarioSistema", inventarioInsumo)
                            insumoDetalle.Add("grupo", grupoInsumo)

                            insumosDetalle.Add(insumoDetalle)
                        End If
                    Next
                End If
            Next

            ' Mostrar advertencia si hay insumos con inventario negativo que fueron ajustados
            If insumosConNegativos.Count > 0 Then
                Dim mensajeNegativos As String = "⚠️ Se detectaron insumos con inventario negativo que fueron ajustados a 0 (temporal):" & vbCrLf & vbCrLf
                For Each negativo In insumosConNegativos
                    mensajeNegativos &= "• " & negativo & vbCrLf
                Next
                mensajeNegativos &= vbCrLf & "Nota: En una futura actualización se implementará la lógica de valor absoluto." & vbCrLf & vbCrLf &
                                   "¿Deseas continuar con la creación de la sesión?"

                ' Answering No here aborts before any network call, so no session is created.
                If MsgBox(mensajeNegativos, MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.No Then
                    ' Restaurar el botón y salir
                    RestaurarEstadoBotonGenerarLista()
                    Exit Sub
                End If
            End If

            ' Verificar que tenemos insumos para inventariar
            If insumosDetalle.Count = 0 Then
                ' This is reached when every fetched row was skipped by the null check.
                MsgBox("No hay insumos válidos para inventariar", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton1, Variables_Generales.Nombre_Empresa)
                RestaurarEstadoBotonGenerarLista()
                Exit Sub
            End If

            ' Indexer assignment adds the "insumos" key, which does not exist yet.
            Sesion("insumos") = insumosDetalle

            ' Mostrar indicador de carga
            GenerarLista.Text = "Enviando..."
            GenerarLista.BackColor = Color.Orange
            GenerarLista.Enabled = False
            ' DoEvents repaints the button before the blocking session creation call.
            Application.DoEvents()

            ' Crear la sesión de inventario web
            Dim resultadoSesion = CrearSesionInventarioWeb(Sesion)

            ' Verificar que la sesión se creó
            If resultadoSesion IsNot Nothing Then
                ' Guardar el SessionId para usar en la descarga
                SessionId_Actual = resultadoSesion("sesionId").ToString()

                ' Construir URL pública
                Dim urlPublica = ConstruirUrlFrontend(SessionId_Actual)


                ' Mostrar feedback de éxito en el botón
                GenerarLista.Text = "✅ Sesión Creada"
                GenerarLista.BackColor = Color.LightGreen
                GenerarLista.Enabled = False
                Application.DoEvents()
                MsgBox("✅ Sesión de Inventario Web Creada Exitosamente" & vbCrLf & vbCrLf &
                       "Se ha creado una sesión de inventario con " & insumosDetalle.Count & " insumo(s) para conteo." & vbCrLf & vbCrLf &
                       "📝 Próximos pasos:" & vbCrLf &
                       "1. Realiza el conteo de inventario desde cualquier dispositivo" & vbCrLf &
                       "2. Una vez completado, usa el botón 'Descargar Inventario Web' para obtener los resultados" & vbCrLf & vbCrLf &
                       "💡 Tip: Puedes realizar el conteo desde tu teléfono, tablet o computadora",
                       MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)

                ' Preguntar si desea abrir la página de conteo web
                If Variables_Generales.API_MODE = "Development" Then
                    ' Modo desarrollo - mostrar información detallada
                    If MsgBox($"🔗 Enlace de la sesión de inventario:" & vbCrLf & vbCrLf & urlPublica & vbCrLf & vbCrLf & "¿Deseas abrir la página de conteo ahora?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.Yes Then
                        Try
                            Process.Start(urlPublica)
                        Catch ex As Exception
                            MsgBox("No se pudo abrir el navegador automáticamente." & vbCrLf & vbCrLf &
                                   "Por favor, copia el enlace mostrado y ábrelo manualmente en tu navegador.",
                                   MsgBoxStyle.Exclamation, Variables_Generales.Nombre_Empresa)
                        End Try
                    End If
                Else
                    ' Producción - mensaje simple y directo
                    If MsgBox("¿Deseas abrir la página de conteo ahora?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.Yes Then
                        Try
                            Process.Start(urlPublica)
                        Catch ex As Exception
                            MsgBox("No se pudo abrir el navegador automáticamente. Por favor, contacta al administrador para obtener el enlace.",
                                   MsgBoxStyle.Exclamation, Variables_Generales.Nombre_Empresa)
                        End Try
                    End If
                End If

                ' Local verification and confirmation stay disabled once a web session exists.
                ' Results are expected to come back through the download button.
                Verificar.Enabled = False
                Confirmar.Enabled = False
                ' Habilitar los botones de descarga de inventario web
                BtnDescargarInventarioWeb.Enabled = True

                ' Habilitar botón de borrar sesión en modo desarrollo
                If Variables_Generales.API_MODE = "Development" Then
                    BtnBorrarSesionDev.Enabled = True
                End If
            Else
                ' Mostrar feedback de error
                GenerarLista.Text = "❌ Error - Reintentar"
                GenerarLista.BackColor = Color.LightCoral
                ' The button is re-enabled so the user can retry the whole flow.
                GenerarLista.Enabled = True
                Application.DoEvents()

                MsgBox("Error al crear la sesión de inventario web", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton1, Variables_Generales.Nombre_Empresa)
            End If
        Catch ex As Exception
            ' Mostrar feedback de error
            GenerarLista.Text = "❌ Error - Reintentar"
            GenerarLista.BackColor = Color.LightCoral
            GenerarLista.Enabled = True
            Application.DoEvents()

            MsgBox("Error al generar lista de insumos: " & ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton1, Variables_Generales.Nombre_Empresa)
        End Try
    End Sub
    ' Método para restaurar el estado del botón Generar Lista
    Private Sub RestaurarEstadoBotonGenerarLista()
        ' This returns the button to its idle text and color for every early exit after the
        ' dialog.
        GenerarLista.Text = "Crear Sesión Inventario Web"
        GenerarLista.BackColor = Variables_Generales.Color_Form
        GenerarLista.Enabled = True

        ' Deshabilitar botón de borrar sesión cuando se sale sin crear una sesión
        If Variables_Generales.API_MODE = "Development" Then
            ' The dev delete button is only reset in Development mode, the only mode where it gets
            ' enabled.
            BtnBorrarSesionDev.Enabled = False
            BtnBorrarSesionDev.Text = "🗑️ Borrar Sesión (Dev)"
            BtnBorrarSesionDev.BackColor = Color.DarkRed
        End If
    End Sub

    ' Función auxiliar para obtener estadísticas de insumos por grupo
    Private Function ObtenerResumenInsumosPorGrupo(grupo As String) As Dictionary(Of String, Integer)
        Dim resumen As New Dictionary(Of String, Integer)
        resumen.Add("totalInsumos", 0)
        resumen.Add("conInventario", 0)
        resumen.Add("sinInventario", 0)

        Try
            Dim whereClause As String
            If String.IsNullOrEmpty(grupo) OrElse grupo = "Todos" Then
                ' The two SUMs skip negative and null stock, so ConInventario plus SinInventario
                ' can fall short of Total. For example, 10 rows with 7 above zero, 2 at zero and 1
                ' negative give 7 + 2 = 9. This summary filters only by the dialog's group, not by
                ' the text box or method filter, so its Total can differ from the count sent with
                ' the session.
                whereClause = "SELECT COUNT(*) as Total, SUM(IIF(Inventario > 0, 1, 0)) as ConInventario, SUM(IIF(Inventario = 0, 1, 0)) as SinInventario FROM Insumos"
            Else
                whereClause = "SELECT COUNT(*) as Total, SUM(IIF(Inventario > 0, 1, 0)) as ConInventario, SUM(IIF(Inventario = 0, 1, 0)) as SinInventario FROM Insumos WHERE Grupo = '" & grupo.Replace("'", "''") & "'"
            End If

            Variables_Generales.Instruccion = whereClause
            Dim dt As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' SUM over zero matching rows yields NULL, hence the DBNull checks.
                resumen("totalInsumos") = If(IsDBNull(dt.Rows(0)("Total")), 0, CInt(dt.Rows(0)("Total")))
                resumen("conInventario") = If(IsDBNull(dt.Rows(0)("ConInventario")), 0, CInt(dt.Rows(0)("ConInventario")))
                resumen("sinInventario") = If(IsDBNull(dt.Rows(0)("SinInventario")), 0, CInt(dt.Rows(0)("SinInventario")))
            End If

        Catch ex As Exception
            ' En caso de error, devolver resumen vacío
        End Try

        ' On any error all three counts stay at 0, and the summary still shows.
        Return resumen
    End Function

    Private Function FuncionesWebHabilitadas() As Boolean
        Try
            Dim valor = ConfigurationService.Instance.GetConfigValue("FuncionesWebHabilitadas", String.Empty)
            If Not String.IsNullOrEmpty(valor) Then
                ' Only the text "true", in any casing, enables web functions. Any other non-empty
                ' value disables them without recomputing.
                Return valor.ToLower() = "true"
            End If

            ' Para versión SQLite (Business_Id vacío), funciones web siempre deshabilitadas
            If String.IsNullOrEmpty(Variables_Generales.Business_Id) Then
                Return False
            End If

            ' Business_Id "principal" in any casing counts as single-tenant and disables web
            ' functions.
            Dim esMultiTenant = Not Variables_Generales.Business_Id.Equals("principal", StringComparison.OrdinalIgnoreCase)
            ' The computed answer is saved, so later calls return the stored value at the first
            ' check above. A later change of Business_Id is not picked up while that value exists.
            ConfigurationService.Instance.SetConfigValue("FuncionesWebHabilitadas", If(esMultiTenant, "True", "False"), "Boolean", "Indica si el tenant tiene funciones web habilitadas")
            Return esMultiTenant
        Catch ex As Exception
            ' Para versión SQLite (Business_Id vacío), funciones web siempre deshabilitadas
            If String.IsNullOrEmpty(Variables_Generales.Business_Id) Then
                Return False
            End If
            ' If reading or saving the setting fails, the same Business_Id rule applies, but
            ' nothing is persisted.
            Return Not Variables_Generales.Business_Id.Equals("principal", StringComparison.OrdinalIgnoreCase)
        End Try
    End Function

    ' Indica si se puede usar funciones online (web + conexión)
    Private Function PuedeUsarFuncionesOnline() As Boolean
        ' AndAlso skips the connection check when web functions are disabled. In that case the
        ' configuration lookup is the only work done.
        Return FuncionesWebHabilitadas() AndAlso Variables_Generales.HayConexionInternet
    End Function
End Class
