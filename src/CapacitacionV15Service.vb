Option Compare Text
Option Strict On
Option Explicit On

Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json

''' <summary>
''' Servicio de la pestaña Capacitacion (Estudia): temas, preguntas y progreso.
'''
'''   - capacitacion_temas / capacitacion_preguntas -> SOLO LECTURA.
'''   - capacitacion_progreso -> tabla PROPIA del progreso del colaborador.
'''
''' Los INSERT van en try/catch y se degradan con gracia: si algo falla, el try
''' lo atrapa y dejamos de grabar, sin tumbar la app.
''' </summary>
Public NotInheritable Class CapacitacionV15Service

    Public Const APROBACION_PCT As Integer = 75

    Public Shared Function ModoNegocioLocal() As String
        Try
            ' Null mode is treated as ''. Any code other than AM or TD, including empty, falls
            ' back to "comidas". The result is compared with capacitacion_temas.applies_to.
            Select Case (If(Modo_Instalador, "")).Trim().ToUpperInvariant()
                Case "AM" : Return "almacen"
                Case "TD" : Return "tienda"
                Case Else : Return "comidas"
            End Select
        Catch
            Return "comidas"
        End Try
    End Function

    ''' <summary>
    ''' Only shared members exist, so instances are never created.
    ''' </summary>
    Private Sub New()
    End Sub

    Public NotInheritable Class Colaborador
        Public Property Documento As String
        Public Property Nombre As String
        Public Overrides Function ToString() As String
            Return $"{Nombre}  ·  {Documento}"
        End Function
    End Class

    Public NotInheritable Class TemaItem
        Public Property Code As String
        Public Property Nombre As String
        Public Property Categoria As String
        Public Property ResumenMaterial As String
        Public Property PrereqCode As String
        Public Property Orden As Integer
        Public Property QuestionCount As Integer
        Public Property Correctas As Integer   ' del colaborador (ese doc)

        ''' <summary>% de avance = correctas / preguntas, tope 100.</summary>
        Public ReadOnly Property AvancePct As Integer
            Get
                If QuestionCount <= 0 Then Return 0
                ' Floor, so 2 of 3 gives 66, not 67. The cap matters because correctas counts
                ' questions matched by code or category, which can exceed the stored
                ' question_count.
                Return CInt(Math.Min(100.0, Math.Floor(Correctas * 100.0 / QuestionCount)))
            End Get
        End Property

        ''' <summary>El tema previo (prerrequisito) no esta aprobado.</summary>
        Public Property Bloqueado As Boolean
    End Class

    Public NotInheritable Class PreguntaItem
        Public Property Code As String
        Public Property Texto As String
        Public Property Opciones As List(Of String)
        Public Property Correcta As Integer   ' indice 0-based
        Public Property Explicacion As String
    End Class

    ''' <summary>
    ''' Colaboradores (usuarios activos con documento). SELECT simple, TOLERANTE
    ''' a faltantes: si la columna no existe en la instalacion, cae sin romper.
    ''' </summary>
    Public Shared Function ListarColaboradores() As List(Of Colaborador)
        Dim res As New List(Of Colaborador)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand(
                    "SELECT documento, COALESCE(NULLIF(nombre_completo,''), nombre) AS nombre " &
                    "FROM usuarios WHERE activo IN (1, 'Si') AND documento IS NOT NULL AND documento <> '' " &
                    "ORDER BY nombre", cn)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            res.Add(New Colaborador With {
                                .Documento = Convert.ToString(dr("documento")),
                                .Nombre = Convert.ToString(dr("nombre"))})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, such as a missing column or no database, returns an empty or partly
            ' filled list instead of throwing.
            Debug.WriteLine("[Capacitacion] ListarColaboradores: " & ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Temas (filtrados por modo del local) con el AVANCE del colaborador: cuenta
    ''' las preguntas que ESE colaborador ya acerto. Lee capacitacion_temas y
    ''' capacitacion_preguntas (solo lectura) y capacitacion_progreso (la nuestra).
    ''' Si este bloque es lo unico que falla, la pestaña queda vacia — NO rompe nada.
    ''' </summary>
    Public Shared Function ListarTemasConAvance(colaboradorDoc As String) As List(Of TemaItem)
        Dim res As New List(Of TemaItem)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                ' COUNT(DISTINCT) counts each question once, however many times it was answered
                ' correctly. Wrong answers are stored but never counted here.
                Using cmd As New SQLiteCommand(
                    "SELECT t.code, t.nombre, t.categoria, t.resumen_material, t.prereq_code, t.orden, t.question_count, " &
                    "  (SELECT COUNT(DISTINCT p.question_code) FROM capacitacion_progreso p " &
                    "   JOIN capacitacion_preguntas q ON q.code = p.question_code " &
                    "   WHERE p.colaborador_doc = @doc AND p.es_correcta = 1 " &
                    "     AND (q.categoria = t.code OR q.categoria = t.categoria)) AS correctas " &
                    "FROM capacitacion_temas t " &
                    "WHERE t.activo = 1 AND (COALESCE(t.applies_to,'all') = 'all' OR t.applies_to = @modo) " &
                    "ORDER BY t.orden, t.nombre", cn)
                    cmd.Parameters.AddWithValue("@modo", ModoNegocioLocal())
                    ' A null document becomes '', which matches no progress, so every Correctas is
                    ' 0.
                    cmd.Parameters.AddWithValue("@doc", If(colaboradorDoc, ""))
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            res.Add(New TemaItem With {
                                .Code = Convert.ToString(dr("code")),
                                .Nombre = Convert.ToString(dr("nombre")),
                                .Categoria = If(IsDBNull(dr("categoria")), "", Convert.ToString(dr("categoria"))),
                                .ResumenMaterial = If(IsDBNull(dr("resumen_material")), "", Convert.ToString(dr("resumen_material"))),
                                .PrereqCode = If(IsDBNull(dr("prereq_code")), Nothing, Convert.ToString(dr("prereq_code"))),
                                .Orden = If(IsDBNull(dr("orden")), 99, Convert.ToInt32(dr("orden"))),
                                .QuestionCount = If(IsDBNull(dr("question_count")), 0, Convert.ToInt32(dr("question_count"))),
                                .Correctas = Convert.ToInt32(dr("correctas"))})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' On failure the partial list still goes through the prerequisite pass below.
            Debug.WriteLine("[Capacitacion] ListarTemasConAvance: " & ex.Message)
        End Try

        ' Prerrequisito: aprobar el tema previo (100%) para habilitar este.
        Dim porCode = res.ToDictionary(Function(t) t.Code, Function(t) t)
        For Each t In res
            ' A prerequisite missing from the list, because it is inactive or filtered out by
            ' mode, leaves the topic unlocked.
            If Not String.IsNullOrEmpty(t.PrereqCode) AndAlso porCode.ContainsKey(t.PrereqCode) Then
                ' Unlocking needs 100%, not APROBACION_PCT. For example, 3 of 4 correct gives 75,
                ' so the topic stays locked.
                t.Bloqueado = (porCode(t.PrereqCode).AvancePct < 100)
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Preguntas de un tema (o subcategoria). Matchea q.categoria = code o
    ''' q.categoria = categoria porque el data real es ambiguo. Filtro en SQLite
    ''' y orden aleatorio (cada intento distinto).
    ''' </summary>
    Public Shared Function PreguntasDeTema(temaCode As String, categoria As String) As List(Of PreguntaItem)
        Dim res As New List(Of PreguntaItem)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand(
                    "SELECT code, texto, opciones, correcta, explicacion FROM capacitacion_preguntas " &
                    "WHERE activo = 1 AND (categoria = @code OR categoria = @cat) " &
                    "ORDER BY RANDOM()", cn)
                    cmd.Parameters.AddWithValue("@code", If(temaCode, ""))
                    cmd.Parameters.AddWithValue("@cat", If(categoria, ""))
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            Dim opciones As New List(Of String)
                            Try
                                ' If opciones can't be parsed as a JSON array of strings, the list
                                ' stays empty and the question is skipped. Elements read before an
                                ' error are discarded as well.
                                Using doc = JsonDocument.Parse(Convert.ToString(dr("opciones")))
                                    For Each el In doc.RootElement.EnumerateArray()
                                        opciones.Add(el.GetString())
                                    Next
                                End Using
                            Catch
                                opciones.Clear()
                            End Try
                            ' Questions with no options are dropped, so the list can be shorter
                            ' than question_count.
                            If opciones.Count > 0 Then
                                res.Add(New PreguntaItem With {
                                    .Code = Convert.ToString(dr("code")),
                                    .Texto = Convert.ToString(dr("texto")),
                                    .Opciones = opciones,
                                    .Correcta = Convert.ToInt32(dr("correcta")),
                                    .Explicacion = If(IsDBNull(dr("explicacion")), "", Convert.ToString(dr("explicacion")))})
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Debug.WriteLine("[Capacitacion] PreguntasDeTema: " & ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Registra una respuesta del colaborador (acierto o no) como evidencia en la
    ''' tabla PROPIA capacitacion_progreso.
    ''' sync_estado='pendiente': queda asi hasta que DrenarProgresoPendienteAsync la envie.
    ''' </summary>
    Public Shared Function RegistrarRespuesta(colaborador As Colaborador, questionCode As String, esCorrecta As Boolean) As Boolean
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand(
                    "INSERT INTO capacitacion_progreso " &
                    "(colaborador_doc, colaborador_nombre, question_code, es_correcta, contexto, sync_estado) " &
                    "VALUES (@doc, @nom, @q, @ok, 'capacitacion-desktop', 'pendiente')", cn)
                    ' A null colaborador throws here, is caught, and the call returns False.
                    cmd.Parameters.AddWithValue("@doc", colaborador.Documento)
                    cmd.Parameters.AddWithValue("@nom", If(colaborador.Nombre, ""))
                    cmd.Parameters.AddWithValue("@q", questionCode)
                    cmd.Parameters.AddWithValue("@ok", If(esCorrecta, 1, 0))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            Debug.WriteLine("[Capacitacion] RegistrarRespuesta: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Marca una fila como enviada. Best-effort.</summary>
    Private Shared Sub MarcarEnviado(idProgreso As Long)
        Try
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand(
                    "UPDATE capacitacion_progreso SET sync_estado='enviado', enviado_at=datetime('now','localtime') WHERE id=@id", cn)
                    cmd.Parameters.AddWithValue("@id", idProgreso)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Debug.WriteLine("[Capacitacion] MarcarEnviado: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Envia al servidor las respuestas de capacitacion_progreso que estan
    ''' 'pendiente' y SI se pueden mandar (su pregunta trae panel_id — las demas
    ''' se omiten y se quedan 'pendiente'). Es best-effort: cualquier falla se
    ''' atrapa y se reintenta despues; al primer envio rechazado se detiene.
    ''' Marca 'enviado' lo exitoso y devuelve cuantas se enviaron.
    ''' </summary>
    Public Shared Async Function DrenarProgresoPendienteAsync() As Task(Of Integer)
        Dim enviados As Integer = 0
        Try
            Dim apiBase As String = CallaviaApiAuthHelper.GetApiBaseUrl()
            Dim businessId As String = CallaviaApiAuthHelper.GetBusinessId()
            ' With no base URL nothing is sent and every row stays 'pendiente'.
            If String.IsNullOrWhiteSpace(apiBase) Then Return 0

            ' Item1 = progress id, Item2 = colaborador document, Item3 = panel_id, Item4 =
            ' correct.
            Dim pendientes As New List(Of Tuple(Of Long, String, String, Boolean))
            Using cn As New SQLiteConnection(ConnString())
                cn.Open()
                Using cmd As New SQLiteCommand(
                    "SELECT p.id, p.colaborador_doc, q.panel_id, p.es_correcta " &
                    "FROM capacitacion_progreso p " &
                    "JOIN capacitacion_preguntas q ON q.code = p.question_code " &
                    "WHERE p.sync_estado = 'pendiente' AND q.panel_id IS NOT NULL AND q.panel_id <> '' " &
                    "ORDER BY p.id LIMIT 100", cn)
                    Using dr = cmd.ExecuteReader()
                        While dr.Read()
                            pendientes.Add(Tuple.Create(Convert.ToInt64(dr("id")),
                                                        Convert.ToString(dr("colaborador_doc")),
                                                        Convert.ToString(dr("panel_id")),
                                                        Convert.ToInt32(dr("es_correcta")) = 1))
                        End While
                    End Using
                End Using
            End Using

            If pendientes.Count = 0 Then Return 0

            Using client As HttpClient = Await CallaviaApiAuthHelper.CreateAuthorizedClientAsync(20)
                If client Is Nothing Then Return 0
                Dim url As String = CallaviaApiAuthHelper.BuildUrl(apiBase, "/api/v1/learning/progress")
                For Each pt In pendientes
                    Dim payload As String = JsonSerializer.Serialize(New With {
                        .userId = pt.Item2,
                        .businessId = If(String.IsNullOrWhiteSpace(businessId), Nothing, businessId),
                        .questionId = pt.Item3,
                        .isCorrect = pt.Item4,
                        .context = "capacitacion-desktop"
                    })
                    Dim resp = Await client.PostAsync(url, New StringContent(payload, Encoding.UTF8, "application/json"))
                    ' Stops at the first rejected post. That row and the later ones stay
                    ' 'pendiente', and the next call retries them oldest first.
                    If Not resp.IsSuccessStatusCode Then Exit For
                    ' If marking fails, the row stays 'pendiente' and is posted again on the next
                    ' drain.
                    MarcarEnviado(pt.Item1)
                    enviados += 1
                Next
            End Using
        Catch ex As Exception
            Debug.WriteLine("[Capacitacion] DrenarProgreso: " & ex.Message)
        End Try
        Return enviados
    End Function

    Private Shared Function ConnString() As String
        Dim sv = TryCast(V15DataServiceFactory.GetService(), SQLiteV15DataService)
        If sv IsNot Nothing Then Return sv.ConnectionString
        ' Every caller wraps this in Try, so a missing SQLite service becomes an empty result,
        ' False, or 0 instead of an exception.
        Throw New InvalidOperationException("La base local SQLite no esta disponible (V15DataServiceFactory).")
    End Function

End Class
