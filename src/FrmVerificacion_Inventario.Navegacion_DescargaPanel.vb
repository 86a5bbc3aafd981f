' Drives an inventory verification grid: paging buttons and a page-size selector move through
' pages, and a download button fetches verification count sessions from a remote panel and loads
' the chosen session's counts into the grid. Navigation and page-size changes share the zero-based
' _pageIndex, _pageSize, _totalPages and _totalItems fields, and every page change goes through
' LoadPageInventario. Downloaded counts are cached in _valoresVerificacion under lowercased,
' trimmed item names before the current page is reloaded. On activation the API endpoints are
' rebuilt and AuthToken is cleared when API_MODE has changed. Option Compare Text makes the =
' comparisons on strings such as "Development" and "default" case-insensitive.
Option Compare Text

Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Text
Imports System.Globalization
Imports System.Threading
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text.Json

Partial Public Class FrmVerificacion_Inventario
    Inherits DpiFormBaseOptimized

    '' ===== Variables de API =====

    '' ========================= NAVEGACION ENTRE PAGINAS DEL GRID =========================

    Private Sub BtnAnteriorInventario_Click(sender As Object, e As EventArgs)
        ' Every navigation button checks this guard first, so in read-only mode, or after the grid
        ' or form is disposed, clicks do nothing.
        If Not EsPaginacionValida() Then Return
        ' _pageIndex is zero-based, so on the first page this button does nothing and does not
        ' wrap around.
        If _pageIndex <= 0 Then Return
        LoadPageInventario(_pageIndex - 1)
    End Sub

    Private Sub BtnSiguienteInventario_Click(sender As Object, e As EventArgs)
        If Not EsPaginacionValida() Then Return
        ' The last valid index is _totalPages - 1. With 5 pages, index 4 stops here. With 0 pages
        ' the test is _pageIndex >= -1, which also returns.
        If _pageIndex >= _totalPages - 1 Then Return
        LoadPageInventario(_pageIndex + 1)
    End Sub

    Private Sub BtnUltimaInventario_Click(sender As Object, e As EventArgs)
        If Not EsPaginacionValida() Then Return
        ' Without this check, zero pages would request page -1.
        If _totalPages <= 0 Then Return
        LoadPageInventario(_totalPages - 1)
    End Sub

    '' ========================= FUNCIONES AUXILIARES =========================

    Private Function EsPaginacionValida() As Boolean
        ' Any exception while reading these properties counts as "not valid" rather than reaching
        ' the caller.
        Try
            If _modoSoloLectura Then Return False
            Return Inventario IsNot Nothing AndAlso
                   Not Inventario.IsDisposed AndAlso
                   Me.IsHandleCreated AndAlso
                   Not Me.IsDisposed
        Catch
            Return False
        End Try
    End Function

    Private Sub Cmb_PageSizeInventario_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            If Cmb_PageSizeInventario Is Nothing OrElse Cmb_PageSizeInventario.SelectedItem Is Nothing Then Return

            ' Casts the selected item straight to Integer, so the combo items must be numeric. A
            ' non-numeric item throws and is swallowed below.
            Dim newSize As Integer = CInt(Cmb_PageSizeInventario.SelectedItem)
            ' The absolute first row is taken with the old page size before it is overwritten. For
            ' example, page index 3 at size 25 gives row 75.
            Dim absoluteFirst As Integer = _pageIndex * _pageSize

            _pageSize = newSize
            ' Integer division keeps that row visible. Row 75 at the new size 50 gives index 1,
            ' which shows rows 50 to 99. A size of 0 falls back to page 0.
            Me._pageIndex = If(_pageSize > 0, absoluteFirst \ _pageSize, 0)

            ' The filtered total is refreshed before the page is loaded.
            _totalItems = GetTotalItemsConFiltro()
            LoadPageInventario(_pageIndex)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FrmVerificacion_Inventario_Activated(sender As Object, e As EventArgs)
        Try
            ' Runs only when API_MODE differs from the value seen at the last activation. Both
            ' called methods catch their own errors, so _lastApiMode is updated whenever this
            ' branch runs.
            If _lastApiMode <> Variables_Generales.API_MODE Then
                ActualizarConfiguracionApi()
                ActualizarVisibilidadBotones()
                _lastApiMode = Variables_Generales.API_MODE
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ActualizarConfiguracionApi()
        Try
            Dim baseUrl = LocalConfigurationService.Instance.GetApiUrl()
            ' TrimEnd prevents a double slash when the configured base URL ends in "/".
            Me.ApiUrl = $"{baseUrl.TrimEnd("/"c)}/api/inventario"
            Me.ApiAuthUrl = $"{baseUrl.TrimEnd("/"c)}/api/auth"
            ' Clearing the token forces the download button to authenticate again against the new
            ' base URL.
            Me.AuthToken = ""
        Catch ex As Exception
            ' The hard-coded endpoints are used only when reading the local configuration throws.
            If Variables_Generales.API_MODE = "Development" Then
                Me.ApiUrl = "http://localhost:5258/api/inventario"
                Me.ApiAuthUrl = "http://localhost:5258/api/auth"
            Else
                Me.ApiUrl = "https://api.inventory-service.example/api/inventario"
                Me.ApiAuthUrl = "https://api.inventory-service.example/api/auth"
            End If
            Me.AuthToken = ""
        End Try
    End Sub

    Private Sub ActualizarVisibilidadBotones()
        Try
            If Variables_Generales.API_MODE = "Development" Then
                ' The dev-session button is shown only in "Development" mode, compared
                ' case-insensitively.
                BtnBorrarSesionDev.Visible = True
            Else
                BtnBorrarSesionDev.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    '' ===== Descarga de conteos de verificacion que realizo el personal de tienda =====
    '' Trae la lista de sesiones del panel filtradas por el business_id del
    '' negocio actual, y aplica la que el admin elija sobre el grid.
    Private Async Sub BtnDescargarDesdePanel_Click(sender As Object, e As EventArgs) Handles BtnDescargarDesdePanel.Click
        ' Checked before the button is disabled, so this early exit leaves the button untouched.
        If Not FuncionesWebHabilitadas() Then
            MsgBox("Las funciones web no estan habilitadas para este negocio.", vbExclamation, Variables_Generales.Nombre_Empresa)
            Exit Sub
        End If

        ' Disabling the button blocks a second click while the request runs. The Finally block
        ' restores it on every exit, including the Exit Sub statements inside Try.
        BtnDescargarDesdePanel.Enabled = False
        BtnDescargarDesdePanel.Text = "Consultando..."
        BtnDescargarDesdePanel.BackColor = Color.Orange

        Try
            ' Resolver base URL prod
            Dim baseUrlProd As String = ""
            ' The production setting is used only if the local service throws. An empty string
            ' from the local service is not replaced and ends at the "API no configurada" check.
            Try
                baseUrlProd = LocalConfigurationService.Instance.GetApiUrl()
            Catch
                baseUrlProd = ConfigurationService.Instance.GetConfigValue("API_Url_Produccion", "")
            End Try
            If String.IsNullOrEmpty(baseUrlProd) Then
                MsgBox("API no configurada.", vbExclamation, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Business_Id del negocio actual
            Dim businessId As String = ConfigurationService.Instance.GetConfigValue("Business_Id", If(String.IsNullOrEmpty(Variables_Generales.Business_Id), "", Variables_Generales.Business_Id))
            ' A value of "default" counts as not configured, the same as an empty value.
            If String.IsNullOrEmpty(businessId) OrElse businessId = "default" Then
                MsgBox("Business ID no configurado.", vbExclamation, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Auth: si todavia no hay token, reintentamos al presionar el boton.
            If String.IsNullOrEmpty(Me.AuthToken) Then
                ' When ObtenerTokenJWT reports failure, a diagnostic message is built and no
                ' request is sent.
                If Not ObtenerTokenJWT() Then
                    Dim fpDiag As String = ""
                    Try
                        fpDiag = LicenseVerificationService.Instance.MachineFingerprint()
                    Catch
                        fpDiag = "(error calculando)"
                    End Try
                    ' Only the first 16 characters of the fingerprint are shown, followed by
                    ' "...". A shorter fingerprint is shown whole, still followed by "...".
                    Dim fpCorto As String = If(String.IsNullOrWhiteSpace(fpDiag), "(vacio)",
                                               fpDiag.Substring(0, Math.Min(16, fpDiag.Length)) & "...")
                    Dim diag As String =
                        $"Usuario: {If(String.IsNullOrWhiteSpace(Variables_Generales.Usuario), "(vacio)", Variables_Generales.Usuario)}" & vbCrLf &
                        $"Empresa: {If(String.IsNullOrWhiteSpace(Variables_Generales.Nombre_Empresa), "(vacia)", Variables_Generales.Nombre_Empresa)}" & vbCrLf &
                        $"API Auth URL: {If(String.IsNullOrEmpty(Me.ApiAuthUrl), "(sin configurar)", Me.ApiAuthUrl)}" & vbCrLf &
                        $"Fingerprint PC: {fpCorto}" & vbCrLf &
                        $"Machine Auth: {Me._lastMachineAuthDiag}" & vbCrLf &
                        $"Conexion: {If(PuedeUsarFuncionesOnline(), "OK", "sin internet o funciones web deshabilitadas")}"
                    MsgBox("No se pudo obtener token de autenticacion." & vbCrLf & vbCrLf &
                           diag & vbCrLf & vbCrLf &
                           "Revisa la configuracion y vuelve a intentar.", vbExclamation, Variables_Generales.Nombre_Empresa)
                    Exit Sub
                End If
            End If

            Dim jsonResp As String = ""
            ' The client is disposed at End Using. The 15-second timeout makes GetAsync throw, and
            ' that error reaches the outer Catch as "Error al descargar".
            Using client As New HttpClient()
            client.Timeout = TimeSpan.FromSeconds(15)
            client.DefaultRequestHeaders.Add("Authorization", $"Bearer {Me.AuthToken}")

            ' Requests a single page of at most 100 sessions for this business. businessId is
            ' placed into the query without encoding.
            Dim url As String = $"{baseUrlProd.TrimEnd("/"c)}/api/sync/verificacion_inventario?businessId={businessId}&pageSize=100"
            Dim resp = Await client.GetAsync(url)
            ' A non-success response shows only the numeric status code, for example 401, and
            ' stops.
            If Not resp.IsSuccessStatusCode Then
                MsgBox($"Error al consultar: HTTP {CInt(resp.StatusCode)}", vbExclamation, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            jsonResp = Await resp.Content.ReadAsStringAsync()
            End Using

            ' Construir la lista de sesiones disponibles para elegir
            Dim displayList As New List(Of String)
            Dim dictValues As New Dictionary(Of String, String)
            ' The response must be shaped as data.items, with each item holding a data object.
            ' GetProperty throws when a key is missing, and that lands in the outer Catch.
            Using doc = System.Text.Json.JsonDocument.Parse(jsonResp)
                Dim data = doc.RootElement.GetProperty("data")
                Dim items = data.GetProperty("items")
                For Each el In items.EnumerateArray()
                    Dim inner = el.GetProperty("data")
                    Dim fecha As String = ""
                    Dim usr As String = ""
                    Dim itemsCount As String = ""
                    Dim tmp As System.Text.Json.JsonElement = Nothing
                    ' Missing fields display as "?". GetInt32 throws if insumos_contados is
                    ' present but is not an integer number.
                    fecha = If(inner.TryGetProperty("fecha", tmp), tmp.GetString(), "?")
                    usr = If(inner.TryGetProperty("usuario", tmp), tmp.GetString(), "?")
                    itemsCount = If(inner.TryGetProperty("insumos_contados", tmp), tmp.GetInt32().ToString(), "?")
                    Dim display As String = $"{fecha} | {usr} | {itemsCount} items"
                    displayList.Add(display)
                    ' Each session is keyed by its position in the list, so sessions with
                    ' identical date, user and item count stay apart.
                    dictValues((displayList.Count - 1).ToString()) = inner.GetRawText()
                Next
            End Using

            ' An empty items array ends here, before any prompt is shown.
            If displayList.Count = 0 Then
                MsgBox("No hay sesiones de verificacion en el panel para este negocio.", vbInformation, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Pedirle al admin cual sesion descargar
            Dim msg As String = "Sesiones de verificacion disponibles:" & vbCrLf & vbCrLf &
                                String.Join(vbCrLf, displayList.Select(Function(s, i) $"{i + 1}. {s}")) &
                                vbCrLf & vbCrLf & "Ingresa el numero de la sesion a descargar:"
            ' InputBox returns an empty string on Cancel, so Cancel and a cleared box both exit
            ' silently.
            Dim input As String = InputBox(msg, "Descargar conteo del panel", "1")
            If String.IsNullOrEmpty(input) Then Exit Sub

            Dim idx As Integer
            ' The list is numbered from 1 for the user. Values outside 1 to displayList.Count are
            ' rejected.
            If Not Integer.TryParse(input, idx) OrElse idx < 1 OrElse idx > displayList.Count Then
                MsgBox("Numero invalido.", vbExclamation, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Subtracting 1 maps the user's choice back to the zero-based key stored while the
            ' list was built.
            Dim rawSelected As String = dictValues((idx - 1).ToString())

            ' Parsear y aplicar conteo al grid
            Try
                ' Errors from here on are reported as apply errors by the inner Catch, separate
                ' from download errors.
                Dim obj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JObject)(rawSelected)
                Dim itemsArr = TryCast(obj("items"), JArray)
                If itemsArr Is Nothing OrElse itemsArr.Count = 0 Then
                    MsgBox("La sesion seleccionada no contiene items de conteo.", vbExclamation, Variables_Generales.Nombre_Empresa)
                    Exit Sub
                End If

                ' Se conserva la pagina actual para recargarla con los valores descargados.
                Dim preservedPage As Integer = Me._pageIndex
                Dim matched As Integer = 0
                Dim skipped As Integer = 0
                ' Each element is cast to JObject, so a non-object element throws into the inner
                ' Catch.
                For Each it As JObject In itemsArr
                    Dim insumo = it.Value(Of String)("insumo")
                    Dim contadoToken = it("contado")
                    ' Entries with a blank name, or a missing or null "contado", are counted as
                    ' skipped and not cached.
                    If String.IsNullOrWhiteSpace(insumo) OrElse contadoToken Is Nothing OrElse contadoToken.Type = JTokenType.Null Then
                        skipped += 1
                        Continue For
                    End If

                    ' Cachear en _valoresVerificacion para que el paginador aplique los
                    ' valores al reconstruir la pagina actual.
                    Dim numCount As Decimal
                    ' JValue is formatted with the invariant culture, so 12.5 parses the same
                    ' under a comma-decimal locale. Text that is not numeric is skipped.
                    If Not Decimal.TryParse(If(TypeOf contadoToken Is JValue, DirectCast(contadoToken, JValue).ToString(CultureInfo.InvariantCulture), contadoToken.ToString()), NumberStyles.Any, CultureInfo.InvariantCulture, numCount) Then
                        skipped += 1
                        Continue For
                    End If
                    ' Math.Round on Decimal rounds halves to even, so 2.5 becomes 2 and 3.5
                    ' becomes 4. Existing cache entries are overwritten, and for a name repeated
                    ' in the session the last value wins.
                    Me._valoresVerificacion(insumo.ToLower().Trim()) = Convert.ToInt32(Math.Round(numCount))
                    matched += 1
                Next

                ' Recargar la pagina para que el grid muestre los valores descargados.
                Me.LoadPageInventario(preservedPage)

                ' The two-argument If supplies "?" when usuario or fecha is missing or null.
                Dim usrCont As String = If(obj.Value(Of String)("usuario"), "?")
                Dim fechaCont As String = If(obj.Value(Of String)("fecha"), "?")

                MsgBox("Conteo aplicado al inventario." & vbCrLf & vbCrLf &
                       $"Fecha: {fechaCont}" & vbCrLf &
                       $"Usuario: {usrCont}" & vbCrLf &
                       $"Items aplicados: {matched}" & vbCrLf &
                       $"Items ignorados (sin valor): {skipped}" & vbCrLf & vbCrLf &
                       "Verifica la columna 'Verificacion' y presiona 'Confirmar' para guardar en tu inventario local.",
                       vbInformation, Variables_Generales.Nombre_Empresa)
            Catch exApply As Exception
                ' Any failure while parsing or caching ends here. Entries cached before the
                ' failure stay in _valoresVerificacion.
                MsgBox($"Error aplicando el conteo al grid: {exApply.Message}", vbCritical, Variables_Generales.Nombre_Empresa)
            End Try
        Catch ex As Exception
            MsgBox($"Error al descargar: {ex.Message}", vbCritical, Variables_Generales.Nombre_Empresa)
        Finally
            ' Restores the button's label, color and enabled state whether the method finished,
            ' exited early or threw.
            BtnDescargarDesdePanel.Text = "Descargar conteo del panel"
            BtnDescargarDesdePanel.BackColor = Variables_Generales.Color_Form
            BtnDescargarDesdePanel.Enabled = True
        End Try
    End Sub

End Class
