' Connects the inventory verification form to a web counting service: it builds the list of
' product groups from the local database, keeps the active web session id in a per-user file under
' AppData, and talks to the service over bearer-authenticated HTTP to list sessions, mark them
' downloaded and pull count results into the grid. The download handler is the main path: it
' checks that web functions are on, guards unsaved data, checks the remote session state, fetches
' and processes results, and only for completed sessions marks them downloaded and clears both
' SessionId_Actual and the session file. AuthToken, ApiUrl, SessionId_Actual and the button states
' are shared across these methods. Option Compare Text makes every = and <> string test and Select
' Case in this file case-insensitive, but not Dictionary keys or List.Contains.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Text.Json
Imports System.IO

Partial Public Class FrmVerificacion_Inventario
    Inherits Callavia.DpiFormBaseOptimized

    ' ✅ Variables para funciones web

    ' ✅ Controles para filtros

    ' ✅ Grupos predeterminados para negocios nuevos


    ''' <summary>
    ''' Carga grupos desde la BD; si no hay grupos, usa predeterminados
    ''' </summary>
    Private Function CargarGruposDesdeBD() As List(Of String)
        ' Order of the result: groups from Grupos_Productos first, in the query's sorted order,
        ' then groups from Insumos not already present, appended after them.
        Dim gruposPermitidos As New List(Of String)

        Try
            ' The query text is placed in the shared Variables_Generales.Instruccion just before
            ' each Fun_Cargar_Datos_Multiples call, so each assignment must stay directly before
            ' its call.
            Variables_Generales.Instruccion = "SELECT DISTINCT Grupo FROM Grupos_Productos WHERE Grupo <> '' AND Grupo IS NOT NULL ORDER BY Grupo"
            Dim dtGrupos As DataTable = Fun_Cargar_Datos_Multiples("Datos")

            If dtGrupos IsNot Nothing AndAlso dtGrupos.Rows.Count > 0 Then
                For Each row As DataRow In dtGrupos.Rows
                    Dim grupo As String = row("Grupo").ToString()
                    ' List.Contains uses ordinal equality, unaffected by Option Compare Text, so
                    ' "Frutas" and "frutas" are both kept as separate groups.
                    If Not String.IsNullOrEmpty(grupo) AndAlso Not gruposPermitidos.Contains(grupo) Then
                        gruposPermitidos.Add(grupo)
                    End If
                Next
            End If

            ' Agregar también los grupos usados en Insumos
            Variables_Generales.Instruccion = "SELECT DISTINCT Grupo FROM Insumos WHERE Grupo IS NOT NULL AND Grupo <> '' ORDER BY Grupo"
            Dim dtInsumos As DataTable = Fun_Cargar_Datos_Multiples("Datos")

            If dtInsumos IsNot Nothing AndAlso dtInsumos.Rows.Count > 0 Then
                For Each row As DataRow In dtInsumos.Rows
                    Dim grupo As String = row("Grupo").ToString()
                    If Not String.IsNullOrEmpty(grupo) AndAlso Not gruposPermitidos.Contains(grupo) Then
                        gruposPermitidos.Add(grupo)
                    End If
                Next
            End If

            ' Usar grupos predeterminados que incluyen "General", "Congelados", etc.
            If gruposPermitidos.Count = 0 Then
                ' With both tables empty the defaults are used; otherwise "General" is forced to
                ' the front. For example, a database holding only "Bebidas" yields ["General",
                ' "Bebidas"].
                gruposPermitidos.AddRange(GRUPOS_PREDETERMINADOS)
            ElseIf Not gruposPermitidos.Contains("General") Then
                ' Insertar "General" al principio
                gruposPermitidos.Insert(0, "General")
            End If

        Catch ex As Exception
            ' En caso de error, usar grupos predeterminados
            gruposPermitidos.AddRange(GRUPOS_PREDETERMINADOS)
        End Try

        ' Never returns Nothing. After an exception the defaults are appended to whatever groups
        ' were already collected before the failure, so the list may mix both.
        Return gruposPermitidos
    End Function

    ''' <summary>
    ''' Obtiene la ruta del archivo de sesión ID
    ''' </summary>
    Private Function ObtenerRutaArchivoSessionId() As String
        ' Guardar en la carpeta de datos de la aplicación
        Dim carpetaDatos As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CallaviaCM")
        ' Creating the folder here means every caller (save, load and clear) creates it as a side
        ' effect, and the first save on a new machine does not fail for a missing directory.
        If Not IO.Directory.Exists(carpetaDatos) Then
            IO.Directory.CreateDirectory(carpetaDatos)
        End If
        ' One fixed file per Windows user, so only one active session id is remembered at a time;
        ' GuardarSessionId, CargarSessionId and LimpiarSessionId all go through this path.
        Return IO.Path.Combine(carpetaDatos, "session_inventario.txt")
    End Function

    ''' <summary>
    ''' Overwrites the session file with one line of key=value pairs joined by "|", the format
    ''' CargarSessionId splits apart. Any failure is swallowed, so the caller cannot tell whether
    ''' the id was persisted.
    ''' </summary>
    Private Sub GuardarSessionId(sessionId As String, businessId As String)
        Try
            Dim rutaArchivo As String = ObtenerRutaArchivoSessionId()
            ' A value that itself contains "|" or "=" will not round-trip: CargarSessionId drops
            ' any piece that does not split into exactly two parts.
            Dim contenido As String = $"SessionId={sessionId}|BusinessId={businessId}|Fecha={DateTime.Now:yyyy-MM-dd HH:mm:ss}"
            IO.File.WriteAllText(rutaArchivo, contenido, Encoding.UTF8)
        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub


    ''' <summary>
    ''' Returns a dictionary keyed "SessionId", "BusinessId" and "Fecha", or an empty dictionary
    ''' when the file is missing or unreadable; never Nothing, so callers only need ContainsKey
    ''' checks.
    ''' </summary>
    Private Function CargarSessionId() As Dictionary(Of String, String)
        Try
            Dim rutaArchivo As String = ObtenerRutaArchivoSessionId()
            If Not IO.File.Exists(rutaArchivo) Then
                Return New Dictionary(Of String, String)()
            End If

            Dim contenido As String = IO.File.ReadAllText(rutaArchivo, Encoding.UTF8)
            Dim resultado As New Dictionary(Of String, String)

            Dim partes As String() = contenido.Split("|"c)
            For Each parte In partes
                ' Example: "BusinessId=mi_negocio" becomes ["BusinessId", "mi_negocio"]. The date
                ' part keeps its colons because only "=" is a separator here.
                Dim keyValue As String() = parte.Split("="c)
                If keyValue.Length = 2 Then
                    ' A repeated key overwrites the earlier value. Keys are compared
                    ' case-sensitively by the default dictionary comparer.
                    resultado(keyValue(0)) = keyValue(1)
                End If
            Next

            Return resultado
        Catch ex As Exception
            Return New Dictionary(Of String, String)()
        End Try
    End Function


    ''' <summary>
    ''' Deletes the persisted id. Every path in this file that clears SessionId_Actual also calls
    ''' this, so the file and the in-memory id stay in step.
    ''' </summary>
    Private Sub LimpiarSessionId()
        Try
            Dim rutaArchivo As String = ObtenerRutaArchivoSessionId()
            If IO.File.Exists(rutaArchivo) Then
                IO.File.Delete(rutaArchivo)
            End If
        Catch ex As Exception
            ' Error silencioso
        End Try
    End Sub


    ''' <summary>
    ''' Marca una sesión como descargada en el servidor
    ''' </summary>
    Private Function MarcarSesionComoDescargada(sesionId As String) As Boolean
        ' Returns False without any network call when web functions are off; the download handler
        ' then keeps the session active.
        If Not FuncionesWebHabilitadas() Then
            Return False
        End If

        Try
            Using httpClient As New Net.Http.HttpClient()
                ' A new HttpClient is created and disposed per call by the Using block; the
                ' 10-second timeout surfaces as an exception and lands in the Catch.
                httpClient.Timeout = TimeSpan.FromSeconds(10) ' Timeout más corto, es una operación simple

                ' A token is fetched only when AuthToken is empty; a non-empty token is reused as
                ' is. If fetching fails the method returns False before any request.
                If String.IsNullOrEmpty(AuthToken) Then
                    If Not ObtenerTokenJWT() Then
                        Return False
                    End If
                End If

                ' AuthToken is read after the possible ObtenerTokenJWT call, so the header carries
                ' whatever value that call left.
                httpClient.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", AuthToken)

                ' Construir URL para marcar sesión como descargada
                Dim url As String = $"{ApiUrl.TrimEnd("/"c)}/sesion/{sesionId}/marcar-descargada"

                ' Hacer petición POST sin body (el servidor actualiza el estado)
                Dim response As HttpResponseMessage = httpClient.PostAsync(url, Nothing).Result

                ' Only a 2xx status counts as marked; any other status returns False and the
                ' caller leaves the session active so it can be downloaded again.
                If response.IsSuccessStatusCode Then
                    Return True
                Else
                    Dim errorContent As String = response.Content.ReadAsStringAsync().Result
                    Return False
                End If
            End Using

        Catch ex As Exception
            ' Timeouts, network errors and any other exception all collapse to False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obtiene lista de sesiones disponibles para el negocio actual (no descargadas)
    ''' </summary>
    Private Function ObtenerSesionesDisponibles() As List(Of Dictionary(Of String, Object))
        ' Every failure path returns an empty list rather than Nothing, so callers can rely on
        ' Count.
        If Not FuncionesWebHabilitadas() Then
            Return New List(Of Dictionary(Of String, Object))()
        End If

        Try
            ' Here the token is ensured before the client is built; the effect is the same as in
            ' MarcarSesionComoDescargada, since the header is set afterwards.
            If String.IsNullOrEmpty(AuthToken) Then
                If Not ObtenerTokenJWT() Then
                    Return New List(Of Dictionary(Of String, Object))()
                End If
            End If

            Using httpClient As New Net.Http.HttpClient()
                httpClient.Timeout = TimeSpan.FromSeconds(30)
                httpClient.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", AuthToken)

                Dim businessId As String = ""
                ' The "Principal" test is case-insensitive under Option Compare Text. Example:
                ' Business_Id empty and Nombre_Empresa "Café Central" gives "café_central"; only
                ' spaces are replaced, other characters pass through unchanged.
                If String.IsNullOrEmpty(Variables_Generales.Business_Id) OrElse Variables_Generales.Business_Id = "Principal" Then
                    businessId = Variables_Generales.Nombre_Empresa.Replace(" ", "_").ToLower()
                Else
                    businessId = Variables_Generales.Business_Id
                End If

                ' Asks the server for at most 50 sessions of this business, restricted to ones not
                ' yet downloaded.
                Dim url As String = $"{ApiUrl.TrimEnd("/"c)}/negocio/{businessId}/sesiones?limite=50&soloDisponibles=true"

                Dim response As HttpResponseMessage = httpClient.GetAsync(url).Result

                If response.IsSuccessStatusCode Then
                    Dim jsonResponse As String = response.Content.ReadAsStringAsync().Result
                    ' Newtonsoft deserializes nested arrays into JArray values when the target
                    ' type is Object, which is why "sesiones" is cast to JArray below.
                    Dim resultado As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(jsonResponse)
                    If resultado IsNot Nothing AndAlso resultado.ContainsKey("sesiones") Then
                        ' If "sesiones" is not a JSON array the cast throws and the Catch returns
                        ' an empty list. A success response without that key also ends in an empty
                        ' list.
                        Dim sesionesArray As JArray = CType(resultado("sesiones"), JArray)
                        Dim sesiones As New List(Of Dictionary(Of String, Object))

                        For Each item As JToken In sesionesArray
                            Dim sesion As New Dictionary(Of String, Object)
                            ' Every property is flattened to text with JToken.ToString. A JSON
                            ' true becomes "True" and an ISO date string, parsed as a date by
                            ' Newtonsoft's defaults, becomes culture-formatted text; the dialog
                            ' later lower-cases and re-parses these values.
                            For Each prop As JProperty In CType(item, JObject).Properties()
                                sesion.Add(prop.Name, prop.Value.ToString())
                            Next
                            sesiones.Add(sesion)
                        Next
                        Return sesiones
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Error silencioso
        End Try

        Return New List(Of Dictionary(Of String, Object))()
    End Function


    ''' <summary>
    ''' Builds a modal grid of sessions at run time and returns the sesionId of the selected row, or
    ''' "" on cancel, with no row selected, or on any error. The Using block disposes the form and
    ''' its controls.
    ''' </summary>
    Private Function MostrarDialogoSeleccionSesion(sesiones As List(Of Dictionary(Of String, Object))) As String
        Try
            Using formSelect As New Form()
            formSelect.Text = "Seleccionar Sesión de Inventario"
            formSelect.Size = New Size(800, 500)
            formSelect.StartPosition = FormStartPosition.CenterParent
            formSelect.FormBorderStyle = FormBorderStyle.FixedDialog
            formSelect.MaximizeBox = False
            formSelect.MinimizeBox = False

            Dim dgvSesiones As New DataGridView()
            dgvSesiones.Dock = DockStyle.Fill
            ' Columns are added by hand with fixed names; those names are the keys used for Cells
            ' lookups when reading the selection.
            dgvSesiones.AutoGenerateColumns = False
            dgvSesiones.AllowUserToAddRows = False
            dgvSesiones.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgvSesiones.ReadOnly = True

            ' Columnas
            dgvSesiones.Columns.Add("sesionId", "ID Sesión")
            dgvSesiones.Columns.Add("fechaCreacion", "Fecha/Hora")
            dgvSesiones.Columns.Add("tipo", "Tipo")
            dgvSesiones.Columns.Add("grupo", "Grupo")
            dgvSesiones.Columns.Add("estado", "Estado")
            dgvSesiones.Columns.Add("progreso", "Progreso")
            dgvSesiones.Columns.Add("descargado", "Descargado")

            ' Ajustar anchos de columna
            dgvSesiones.Columns("sesionId").Width = 200
            dgvSesiones.Columns("fechaCreacion").Width = 150
            dgvSesiones.Columns("tipo").Width = 80
            dgvSesiones.Columns("grupo").Width = 100
            dgvSesiones.Columns("estado").Width = 100
            dgvSesiones.Columns("progreso").Width = 100
            dgvSesiones.Columns("descargado").Width = 80

            ' Llenar datos
            For Each sesion In sesiones
                ' Formatear fecha
                Dim fechaTexto As String = ""
                If sesion.ContainsKey("fechaCreacion") Then
                    Dim fecha As DateTime
                    ' TryParse uses the current culture; an unparseable or missing date leaves the
                    ' cell blank instead of failing the row.
                    If DateTime.TryParse(sesion("fechaCreacion").ToString(), fecha) Then
                        fechaTexto = fecha.ToString("yyyy-MM-dd HH:mm")
                    End If
                End If

                ' Calcular progreso
                Dim totalInsumos As Integer = 0
                Dim insumosContados As Integer = 0
                If sesion.ContainsKey("insumosTotales") Then
                    ' A missing or non-numeric count stays 0.
                    Integer.TryParse(sesion("insumosTotales").ToString(), totalInsumos)
                End If
                If sesion.ContainsKey("insumosContados") Then
                    Integer.TryParse(sesion("insumosContados").ToString(), insumosContados)
                End If

                Dim progresoTexto As String = $"{insumosContados}/{totalInsumos}"
                If totalInsumos > 0 Then
                    ' "/" yields a Double and CInt rounds half to even. Example: 7 of 9 gives
                    ' 77.78 and shows "7/9 (78%)"; 1 of 8 gives 12.5 and shows 12%. The
                    ' totalInsumos > 0 test avoids dividing by zero.
                    Dim porcentaje As Integer = CInt((insumosContados * 100) / totalInsumos)
                    progresoTexto = $"{progresoTexto} ({porcentaje}%)"
                End If

                ' Determinar si está descargado
                Dim descargadoTexto As String = "No"
                If sesion.ContainsKey("descargado") Then
                    ' Matches the "True" text produced by JToken.ToString once lower-cased.
                    If sesion("descargado").ToString().ToLower() = "true" Then
                        descargadoTexto = "Sí"
                    End If
                End If

                ' sesionId is read without a ContainsKey check, so a session lacking it raises
                ' KeyNotFoundException and the whole dialog returns "" through the Catch. The
                ' other columns fall back to "Total", "-" and "Pendiente".
                dgvSesiones.Rows.Add(
                    sesion("sesionId").ToString(),
                    fechaTexto,
                    If(sesion.ContainsKey("tipo"), sesion("tipo").ToString(), "Total"),
                    If(sesion.ContainsKey("grupo"), sesion("grupo").ToString(), "-"),
                    If(sesion.ContainsKey("estado"), sesion("estado").ToString(), "Pendiente"),
                    progresoTexto,
                    descargadoTexto
                )
            Next

            ' Botones
            Dim btnSeleccionar As New Button()
            btnSeleccionar.Text = "Seleccionar"
            btnSeleccionar.DialogResult = DialogResult.OK
            btnSeleccionar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            ' Fixed coordinates inside the 800x500 form; the bottom-right anchor keeps the buttons
            ' in the corner.
            btnSeleccionar.Location = New Point(620, 420)
            btnSeleccionar.Size = New Size(80, 30)

            Dim btnCancelar As New Button()
            btnCancelar.Text = "Cancelar"
            btnCancelar.DialogResult = DialogResult.Cancel
            btnCancelar.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            btnCancelar.Location = New Point(710, 420)
            btnCancelar.Size = New Size(80, 30)

            formSelect.Controls.Add(btnSeleccionar)
            formSelect.Controls.Add(btnCancelar)
            ' The grid is added last, so it sits at the back of the z-order and the docked-fill
            ' grid stays behind the two buttons instead of covering them.
            formSelect.Controls.Add(dgvSesiones)
            formSelect.AcceptButton = btnSeleccionar
            formSelect.CancelButton = btnCancelar

            ' OK comes from the button or the Enter key through AcceptButton; Escape maps to
            ' Cancel through CancelButton.
            If formSelect.ShowDialog() = DialogResult.OK AndAlso dgvSesiones.SelectedRows.Count > 0 Then
                Return dgvSesiones.SelectedRows(0).Cells("sesionId").Value.ToString()
            End If
            End Using

        Catch ex As Exception
            ' Error silencioso
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Downloads the counts of the active web session into the verification grid. The session stays
    ''' active for pending or in-process counts, and is cleared only once a completed session is
    ''' confirmed as downloaded on the server.
    ''' </summary>
    Private Sub BtnDescargarInventarioWeb_Click(sender As Object, e As EventArgs) Handles BtnDescargarInventarioWeb.Click
        If Not FuncionesWebHabilitadas() Then
            MsgBox("Las funciones web no están habilitadas para este tenant.", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
            Return
        End If

        ' Stops before touching the grid if the user declines to lose unsaved data.
        If HayDatosSinGuardar() AndAlso Not ConfirmarPérdidaDatos() Then
            Return
        End If

        ' Runs before the session checks below, so the form enters input mode even when the
        ' handler then returns early.
        EntrarModoIngreso()

        Try
            ' Validar que haya una sesión activa
            If String.IsNullOrWhiteSpace(SessionId_Actual) Then
                MsgBox("No hay una sesión de inventario activa para descargar." & vbCrLf & vbCrLf &
                       "Primero debes crear una sesión de inventario web usando el botón 'Crear Sesión Inventario Web'.",
                       MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Return
            End If

            ' Verificar estado de la sesión
            Dim estadoSesion As String = VerificarEstadoSesion(SessionId_Actual)

            ' Validar estado de la sesión
            If String.IsNullOrEmpty(estadoSesion) Then
                ' An empty state means the check itself failed, which is treated differently from
                ' a known state.
                MsgBox("No se pudo verificar el estado del conteo de inventario." & vbCrLf & vbCrLf &
                       "Por favor, verifica tu conexión a internet e intenta nuevamente.",
                       MsgBoxStyle.Exclamation, Variables_Generales.Nombre_Empresa)
                Return
            End If

            ' Validar que el estado sea apropiado para descargar
            Select Case estadoSesion.ToLower()
                ' The Select Case is already case-insensitive under Option Compare Text. Pending
                ' and in-process states ask before a partial download; both "en_proceso" and "en
                ' proceso" are accepted. Unknown states fall through to Case Else and download
                ' without asking.
                Case "pendiente"
                    ' Permitir descargar incluso si está pendiente (puede haber datos parciales)
                    If MsgBox("El conteo de inventario aún no está completo." & vbCrLf & vbCrLf &
                           "¿Deseas descargar los resultados parciales disponibles?" & vbCrLf & vbCrLf &
                           "Nota: Puedes descargar nuevamente cuando el conteo esté completo.",
                           MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.No Then
                        Return
                    End If
                Case "en_proceso", "en proceso"
                    ' Permitir descargar durante el conteo
                    If MsgBox("El conteo de inventario está en proceso." & vbCrLf & vbCrLf &
                           "¿Deseas descargar los resultados parciales disponibles?" & vbCrLf & vbCrLf &
                           "Nota: Puedes descargar nuevamente cuando el conteo esté completo.",
                           MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.No Then
                        Return
                    End If
                Case "completado"
                    ' Ya está completo, proceder con la descarga
                Case "cancelado"
                    MsgBox("El conteo de inventario fue cancelado." & vbCrLf & vbCrLf &
                           "No se pueden descargar resultados. Puedes crear una nueva sesión de inventario si lo deseas.",
                           MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                    ' Limpiar sesión cancelada
                    SessionId_Actual = ""
                    ' A cancelled session is dropped from memory and from the file, and the
                    ' download button is disabled so it cannot be retried.
                    LimpiarSessionId()
                    BtnDescargarInventarioWeb.Enabled = False
                    RestaurarEstadoBotonGenerarLista()
                    Return
                Case Else
                    ' Estado desconocido, intentar descargar de todas formas
            End Select

            ' Deshabilitar botón durante la descarga
            BtnDescargarInventarioWeb.Enabled = False
            ' From here on, every branch below sets the text back to "Descargar Inventario Web"
            ' and decides whether the button is re-enabled.
            BtnDescargarInventarioWeb.Text = "Descargando..."

            ' Obtener resultados
            Dim resultados As Dictionary(Of String, Object) = ObtenerResultadosInventarioWeb(SessionId_Actual)

            ' Nothing means no results could be fetched and leads to the warning in the Else
            ' branch.
            If resultados IsNot Nothing Then
                ' Verificar el estado de la sesión
                Dim estadoSesionResultados As String = ""
                ' The state used to decide on marking the session downloaded comes from the
                ' results payload, not from the earlier estadoSesion check.
                If resultados.ContainsKey("estado") Then
                    estadoSesionResultados = resultados("estado").ToString()
                End If

                ' Verificar si hay diferencias antes de procesar
                Dim tieneDiferencias As Boolean = False
                Dim keyDiferencias As String = Nothing
                ' Dictionary keys are case-sensitive even under Option Compare Text, so both
                ' spellings are probed. The type checks that follow do not alter resultados, which
                ' goes to processing unchanged.
                If resultados.ContainsKey("diferencias") Then
                    keyDiferencias = "diferencias"
                    tieneDiferencias = True
                ElseIf resultados.ContainsKey("Diferencias") Then
                    keyDiferencias = "Diferencias"
                    tieneDiferencias = True
                End If

                ' Verificar diferencias (sin mostrar MsgBox que interrumpe el flujo)
                If tieneDiferencias Then
                    Dim diferenciasObj As Object = resultados(keyDiferencias)
                    If TypeOf diferenciasObj Is Newtonsoft.Json.Linq.JArray Then
                        Dim diferenciasArray As Newtonsoft.Json.Linq.JArray = CType(diferenciasObj, Newtonsoft.Json.Linq.JArray)
                    ElseIf TypeOf diferenciasObj Is List(Of Dictionary(Of String, Object)) Then
                        Dim diferenciasList As List(Of Dictionary(Of String, Object)) = CType(diferenciasObj, List(Of Dictionary(Of String, Object)))
                    End If
                End If

                ' Procesar resultados
                Dim procesoExitoso As Boolean = ProcesarResultadosInventarioWeb(resultados)

                If procesoExitoso Then
                    ' Verificar que se cargaron datos en la tabla
                    If Inventario IsNot Nothing Then
                        ' A row counts as verified when its Verificacion cell holds a value that
                        ' is neither DBNull nor empty text; the grid's new-row placeholder is
                        ' skipped.
                        Dim itemsConVerificacion As Integer = 0
                        For Each row As DataGridViewRow In Inventario.Rows
                            If Not row.IsNewRow AndAlso row.Cells("Verificacion") IsNot Nothing AndAlso row.Cells("Verificacion").Value IsNot Nothing Then
                                Dim verificacionValue As Object = row.Cells("Verificacion").Value
                                If Not IsDBNull(verificacionValue) AndAlso Not String.IsNullOrEmpty(verificacionValue.ToString()) Then
                                    itemsConVerificacion += 1
                                End If
                            End If
                        Next
                    End If

                    ' Mensaje de éxito
                    Dim mensajeExito As String = "✅ Inventario descargado exitosamente" & vbCrLf & vbCrLf &
                                                  "Los resultados del conteo web se han cargado en la tabla de verificación." & vbCrLf &
                                                  "Puedes revisar las diferencias y confirmar el inventario cuando estés listo."

                    ' The success message appears before marking, so the user sees it even when
                    ' the marking call fails afterwards.
                    MsgBox(mensajeExito, MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)

                    ' Si la sesión está completada, marcarla como descargada en el servidor
                    ' para que no aparezca en futuras descargas y se pueda crear una nueva sesión
                    If estadoSesionResultados.ToLower() = "completado" OrElse
                       estadoSesionResultados.ToLower() = "completada" Then
                        ' Marcar sesión como descargada en el servidor
                        If MarcarSesionComoDescargada(SessionId_Actual) Then
                            ' Limpiar sesión activa solo si se marcó correctamente
                            SessionId_Actual = ""
                            ' The session is cleared only after the server confirms the mark; if
                            ' marking fails, the Else branch keeps the id so the download can be
                            ' repeated.
                            LimpiarSessionId()
                            BtnDescargarInventarioWeb.Enabled = False  ' Deshabilitar botón ya que no hay sesión
                            BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"

                            ' Permitir crear una nueva sesión
                            RestaurarEstadoBotonGenerarLista()
                        Else
                            ' Si no se pudo marcar como descargada, mantener la sesión pero habilitar el botón
                            BtnDescargarInventarioWeb.Enabled = True
                            ' The button stays enabled so the user can retry; the session id and
                            ' its file are left untouched.
                            BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"
                        End If
                    Else
                        ' Para sesiones pendientes o en proceso, mantener la sesión activa
                        ' pero permitir descargas futuras
                        BtnDescargarInventarioWeb.Enabled = True
                        ' Pending or in-process sessions stay active so a later download can pick
                        ' up more counts.
                        BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"
                    End If
                Else
                    ' Rehabilitar botón si hubo error al procesar
                    BtnDescargarInventarioWeb.Enabled = True
                    ' Processing failed: the session is kept and the button is re-enabled for
                    ' another attempt.
                    BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"
                End If
            Else
                ' Mensaje más claro cuando no se pueden obtener resultados
                MsgBox("No se pudieron obtener los resultados del inventario." & vbCrLf & vbCrLf &
                       "Esto puede deberse a:" & vbCrLf &
                       "• El conteo aún no está completo" & vbCrLf &
                       "• Problemas de conexión a internet" & vbCrLf &
                       "• La sesión ya fue descargada anteriormente" & vbCrLf & vbCrLf &
                       "Por favor, verifica el estado del conteo e intenta nuevamente.",
                       MsgBoxStyle.Exclamation, Variables_Generales.Nombre_Empresa)
                ' Rehabilitar botón si no se obtuvieron resultados
                BtnDescargarInventarioWeb.Enabled = True
                ' The session is kept, so the same download can be retried.
                BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"
            End If

        Catch ex As Exception
            ' Any exception, including failures inside processing, ends here; the session id is
            ' left as it was and the button is re-enabled.
            MsgBox("Ocurrió un error al descargar el inventario." & vbCrLf & vbCrLf &
                   "Por favor, verifica:" & vbCrLf &
                   "• Tu conexión a internet" & vbCrLf &
                   "• Que el conteo esté completo" & vbCrLf &
                   "• Que el servidor esté disponible" & vbCrLf & vbCrLf &
                   "Si el problema persiste, contacta al administrador del sistema.",
                   MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            ' Rehabilitar botón en caso de excepción
            BtnDescargarInventarioWeb.Enabled = True
            BtnDescargarInventarioWeb.Text = "Descargar Inventario Web"
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the active remote session and all its counts; only allowed when API_MODE equals
    ''' "Development".
    ''' </summary>
    Private Sub BtnBorrarSesionDev_Click(sender As Object, e As EventArgs) Handles BtnBorrarSesionDev.Click
        ' Solo permitir en modo Development
        If Variables_Generales.API_MODE <> "Development" Then
            ' Under Option Compare Text, "development" in any casing also passes this check.
            MsgBox("Esta función solo está disponible en modo Development.", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
            Return
        End If

        ' Validar que haya una sesión activa
        If String.IsNullOrWhiteSpace(SessionId_Actual) Then
            MsgBox("No hay una sesión activa para borrar.", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
            Return
        End If

        ' Confirmar antes de borrar
        Dim resultado As MsgBoxResult = MsgBox("⚠️ MODO DESARROLLO ⚠️" & vbCrLf & vbCrLf &
                                               "¿Estás seguro de que deseas borrar la sesión de inventario?" & vbCrLf & vbCrLf &
                                               $"Sesión ID: {SessionId_Actual}" & vbCrLf & vbCrLf &
                                               "Esta acción no se puede deshacer y eliminará:" & vbCrLf &
                                               "• La sesión de inventario" & vbCrLf &
                                               "• Todos los conteos realizados" & vbCrLf &
                                               "• Los resultados guardados" & vbCrLf & vbCrLf &
                                               "¿Deseas continuar?",
                                               MsgBoxStyle.YesNo + MsgBoxStyle.Critical,
                                               Variables_Generales.Nombre_Empresa)

        ' Any answer other than Yes leaves everything untouched.
        If resultado = MsgBoxResult.Yes Then
            Try
                ' Deshabilitar botones durante la eliminación
                BtnBorrarSesionDev.Enabled = False
                BtnBorrarSesionDev.Text = "Borrando..."
                BtnBorrarSesionDev.BackColor = Color.Orange
                ' DoEvents repaints the orange "Borrando..." state before the delete call, which
                ' runs on the UI thread.
                Application.DoEvents()

                ' Realizar eliminación física
                If EliminarSesionInventarioWeb(SessionId_Actual) Then
                    ' Limpiar sesión ID del servidor
                    SessionId_Actual = ""

                    ' Limpiar archivo de sesión ID
                    LimpiarSessionId()

                    ' Restaurar estado del botón generar lista
                    RestaurarEstadoBotonGenerarLista()

                    ' Deshabilitar botón de descarga
                    BtnDescargarInventarioWeb.Enabled = False
                    ' Local cleanup happens only after the server delete succeeds: the id, the
                    ' file, the generate-list button, then both action buttons.
                    BtnBorrarSesionDev.Enabled = False
                    BtnBorrarSesionDev.Text = "🗑️ Borrar Sesión (Dev)"
                    BtnBorrarSesionDev.BackColor = Color.DarkRed

                    ' Mensaje de éxito (solo una vez)
                    MsgBox("✅ Sesión eliminada exitosamente." & vbCrLf & vbCrLf &
                           "Puedes crear una nueva sesión de inventario cuando lo desees.",
                           MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Else
                    ' Rehabilitar botones si falló
                    BtnBorrarSesionDev.Enabled = True
                    BtnBorrarSesionDev.Text = "🗑️ Borrar Sesión (Dev)"
                    BtnBorrarSesionDev.BackColor = Color.DarkRed

                    ' On failure the session id and its file are kept, so the same session can be
                    ' deleted again.
                    MsgBox("❌ No se pudo eliminar la sesión." & vbCrLf & vbCrLf &
                           "Por favor, verifica tu conexión e intenta nuevamente.",
                           MsgBoxStyle.Exclamation, Variables_Generales.Nombre_Empresa)
                End If

            Catch ex As Exception
                ' Rehabilitar botones en caso de error
                BtnBorrarSesionDev.Enabled = True
                BtnBorrarSesionDev.Text = "🗑️ Borrar Sesión (Dev)"
                BtnBorrarSesionDev.BackColor = Color.DarkRed

                MsgBox("❌ Error al borrar la sesión: " & ex.Message, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Counts Insumos rows matching the search text, group and method filters currently on the
    ''' form; returns 0 when the query yields no rows or throws.
    ''' </summary>
    Private Function GetTotalItemsConFiltro() As Integer
        Try
            Dim Filtro As String = ""
            Dim condiciones As New List(Of String)

            ' Aplicar filtro de búsqueda solo si existe (para limitar resultados mostrados)
            If Txt_Filtro IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Txt_Filtro.Text.Trim) Then
                ' Single quotes are doubled for the SQL literal, so O'Hara becomes O''Hara. Any %
                ' or _ typed by the user still act as LIKE wildcards.
                condiciones.Add($"Insumo LIKE '%{Txt_Filtro.Text.Trim.Replace("'", "''")}%'")
            End If

            ' ✅ FILTRO POR GRUPO
            If Cmb_GrupoFiltro IsNot Nothing AndAlso
               Cmb_GrupoFiltro.SelectedItem IsNot Nothing AndAlso
               Cmb_GrupoFiltro.SelectedItem.ToString() <> "Todos" Then
                Dim grupoSeleccionado As String = Cmb_GrupoFiltro.SelectedItem.ToString()
                condiciones.Add($"Grupo = '{grupoSeleccionado.Replace("'", "''")}'")
            End If

            ' ✅ FILTRO POR MÉTODO
            ' Mantener condición de método para que el contador muestre solo los seleccionados
            If Cmb_MetodoFiltro IsNot Nothing AndAlso
               Cmb_MetodoFiltro.SelectedItem IsNot Nothing Then
                Dim metodoSeleccionado As String = Cmb_MetodoFiltro.SelectedItem.ToString()
                ' Only "Parcial" narrows the count to rows with stock; any other method counts
                ' every matching row.
                If metodoSeleccionado = "Parcial" Then
                    ' Mostrar solo items con inventario
                    condiciones.Add("Inventario > 0")
                End If
            End If

            If condiciones.Count > 0 Then
                ' Example: text "ar", group "Bebidas" and method "Parcial" give WHERE Insumo LIKE
                ' '%ar%' AND Grupo = 'Bebidas' AND Inventario > 0.
                Filtro = "WHERE " & String.Join(" AND ", condiciones)
            End If

            Variables_Generales.Instruccion = "SELECT COUNT(*) As Total FROM Insumos " & Filtro
            Dim dt As DataTable = Fun_Cargar_Datos_Multiples("Datos")

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' The count is read from the "Total" alias given in the query.
                Return CInt(dt.Rows(0)("Total"))
            Else
                Return 0
            End If

        Catch ex As Exception
            ' Errors are reported as a count of 0, the same as an empty result.
            Return 0
        End Try
    End Function


End Class
