' A Windows Forms training screen: the user picks a collaborator, sees that person's plan modules
' with their progress, reviews a module's material as flashcards and takes its quiz, with each
' answer recorded through CapacitacionV15Service. BuildLayout creates a fixed shell once: a
' header, a left column with the collaborator combo and the module list, and a right study panel.
' Each view (welcome, module menu, flashcard, question, result) empties PanelEstudio through
' LimpiarEstudio and rebuilds it. Shared fields carry state between views: _colaborador and _tema
' select what is shown, _pasos/_idxPaso drive the flashcards,
' _preguntas/_idxPregunta/_aciertos/_respondida drive the quiz, and _modoActual tells
' ProcessCmdKey whether the arrow keys move between cards. On load, and again when a quiz ends,
' async subs download the plan and upload pending answers without blocking the form; Option
' Compare Text makes string comparisons such as the _modoActual check case-insensitive.
Option Compare Text

Partial Public Class FrmCapacitacionV15
    Inherits Form

    ''' <summary>
    ''' Shared read-only palette used by every view; the "Claro" variants are light backgrounds
    ''' paired with the matching strong color for text.
    ''' </summary>
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(240, 242, 245)
    Private Shared ReadOnly ClrCard As Color = Color.White
    Private Shared ReadOnly ClrNavy As Color = Color.FromArgb(44, 62, 80)
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(127, 140, 141)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(223, 228, 234)
    Private Shared ReadOnly ClrAzul As Color = Color.FromArgb(41, 128, 185)
    Private Shared ReadOnly ClrVerde As Color = Color.FromArgb(39, 174, 96)
    Private Shared ReadOnly ClrVerdeClaro As Color = Color.FromArgb(212, 239, 223)
    Private Shared ReadOnly ClrRojo As Color = Color.FromArgb(231, 76, 60)
    Private Shared ReadOnly ClrRojoClaro As Color = Color.FromArgb(250, 219, 216)
    Private Shared ReadOnly ClrInputBg As Color = Color.FromArgb(248, 249, 250)
    Private Shared ReadOnly ClrNaranja As Color = Color.FromArgb(230, 126, 34)

    ''' <summary>
    ''' Selected collaborator; Nothing while the combo shows its placeholder text. IniciarQuiz and
    ''' FinalizarQuiz both need it set.
    ''' </summary>
    Private _colaborador As CapacitacionV15Service.Colaborador
    ''' <summary>
    ''' Selected module; card Paint handlers compare its Code to draw the highlight. It is cleared
    ''' when the collaborator changes and after a module is passed.
    ''' </summary>
    Private _tema As CapacitacionV15Service.TemaItem
    ''' <summary>
    ''' Questions of the running quiz, loaded by IniciarQuiz and indexed by _idxPregunta.
    ''' </summary>
    Private _preguntas As List(Of CapacitacionV15Service.PreguntaItem)
    Private _idxPregunta As Integer
    ''' <summary>
    ''' Correct answers counted by Responder, reset to zero by each IniciarQuiz.
    ''' </summary>
    Private _aciertos As Integer
    ''' <summary>
    ''' True once the shown question has been answered; RenderPregunta resets it, and FinalizarQuiz
    ''' uses it to decide whether the current question counts as seen.
    ''' </summary>
    Private _respondida As Boolean
    ''' <summary>
    ''' Flashcard texts, one per non-empty line of the module's ResumenMaterial, walked by _idxPaso.
    ''' </summary>
    Private _pasos As List(Of String)
    Private _idxPaso As Integer
    ''' <summary>
    ''' Current view: "menu", "flash", "quiz" or "resultado"; only "flash" changes how keys are
    ''' handled.
    ''' </summary>
    Private _modoActual As String = "menu"

    ''' <summary>
    ''' Sets fixed 96-DPI scaling, colors and double buffering on the form, then builds the static
    ''' shell; the views are filled later by the Load handler.
    ''' </summary>
    Public Sub New()
        ' 96 DPI y modo Dpi: medidas idénticas en cualquier máquina.
        Me.AutoScaleDimensions = New SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = AutoScaleMode.Dpi
        Me.BackColor = ClrFondo
        Me.Text = "Capacitación"
        Me.KeyPreview = True
        ' El doble buffer va en el propio formulario para toda la jerarquía.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        ' Must run before Load, because CargarColaboradores and RefrescarTemas write into the
        ' combo and panels created here.
        BuildLayout()
    End Sub

    ''' <summary>
    ''' Fills the combo first, shows the welcome view, then starts the background sync; the sync
    ''' does not hold up the form's first paint.
    ''' </summary>
    Private Sub FrmCapacitacionV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When there are no collaborators, the placeholder selection inside this call already
        ' fires SelectedIndexChanged with _colaborador left as Nothing.
        CargarColaboradores()
        RenderBienvenida()
        ' Se descarga el plan y se vacía lo anotado offline.
        SincronizarYDrenarEnBackground()
    End Sub

    Private Sub BuildLayout()
        Me.SuspendLayout()
        ' Header row: a title on the left in a 100% column and a subtitle on the right in an
        ' auto-sized column.
        Dim header As New TableLayoutPanel With {
            .Dock = DockStyle.Top, .Height = 52, .ColumnCount = 2, .RowCount = 1,
            .BackColor = ClrFondo, .Padding = New Padding(20, 10, 20, 0)}
        header.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        header.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ' LblTituloVista, CmbColaborador, FlowTemas and PanelEstudio are assigned here and used by
        ' the other methods, so BuildLayout has to run before any of them.
        LblTituloVista = New Label With {.Text = "Gestión · Capacitación", .Font = New Font("Segoe UI", 15, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .Anchor = AnchorStyles.Left}
        header.Controls.Add(LblTituloVista, 0, 0)
        header.Controls.Add(New Label With {.Text = "Aprende y valida tus habilidades en Callavia", .Font = New Font("Segoe UI", 9.5!),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Anchor = AnchorStyles.Right}, 1, 0)

        ' Body: the left card column takes 34% of the width and the study panel 66%, in a single
        ' row that fills the height.
        Dim body As New TableLayoutPanel With {
            .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1, .BackColor = ClrFondo,
            .Padding = New Padding(14, 4, 14, 12)}
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 34))
        body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 66))
        body.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        ' Columna izquierda: selector de colaborador + módulos del plan
        Dim col As TableLayoutPanel = CrearColumnaVertical(filas:=4, filaCrece:=3)
        col.Controls.Add(New Label With {.Text = "COLABORADOR", .Font = New Font("Segoe UI", 8.5!, FontStyle.Bold),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 0, 0, 3)}, 0, 0)
        CmbColaborador = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Font = New Font("Segoe UI", 10),
            .Dock = DockStyle.Fill, .Margin = New Padding(0, 0, 0, 10)}
        AddHandler CmbColaborador.SelectedIndexChanged, AddressOf CmbColaborador_SelectedIndexChanged
        col.Controls.Add(CmbColaborador, 0, 1)
        col.Controls.Add(New Label With {.Text = "MÓDULOS DEL PLAN", .Font = New Font("Segoe UI", 8.5!, FontStyle.Bold),
            .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(0, 0, 0, 3)}, 0, 2)
        ' Module cards stack top to bottom without wrapping; AutoScroll provides the vertical
        ' scrollbar that AnchoTema subtracts.
        FlowTemas = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .BackColor = ClrCard, .AutoScroll = True,
            .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Margin = New Padding(0)}
        ' Keeps every card as wide as the panel whenever the panel is resized.
        AddHandler FlowTemas.Resize, AddressOf ReajustarAnchoTemas
        col.Controls.Add(FlowTemas, 0, 3)

        ' Panel de estudio
        PanelEstudio = New BufferedPanel With {.Dock = DockStyle.Fill, .BackColor = ClrCard, .Padding = New Padding(18)}
        ' The border is drawn at Width-1/Height-1 because a one-pixel pen covers the pixel at the
        ' given end coordinate; for a 300-px panel that is columns 0 through 299.
        AddHandler PanelEstudio.Paint, Sub(s, e)
                                           Using p As New Pen(ClrBorde, 1)
                                               e.Graphics.DrawRectangle(p, 0, 0, PanelEstudio.Width - 1, PanelEstudio.Height - 1)
                                           End Using
                                       End Sub
        body.Controls.Add(CrearCard(col), 0, 0)
        body.Controls.Add(PanelEstudio, 1, 0)

        ' Body is added before header on purpose: WinForms docks in reverse z-order, so the
        ' header, added last, takes the top strip first and the Fill body gets the rest.
        Me.Controls.Add(body)
        Me.Controls.Add(header)
        ' ResumeLayout(False) skips an immediate layout pass; the form lays out when it is shown.
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Builds a single-column table where every row auto-sizes except row filaCrece, which takes
    ''' all remaining height; with filas=4 and filaCrece=3, rows 0–2 fit their content and row 3
    ''' stretches. A filaCrece outside 0..filas-1 leaves every row auto-sized.
    ''' </summary>
    Private Shared Function CrearColumnaVertical(filas As Integer, filaCrece As Integer) As TableLayoutPanel
        Dim col As New TableLayoutPanel With {.ColumnCount = 1, .RowCount = filas, .BackColor = ClrCard,
            .Dock = DockStyle.Fill}
        col.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        For i As Integer = 0 To filas - 1
            col.RowStyles.Add(If(i = filaCrece,
                New RowStyle(SizeType.Percent, 100),
                New RowStyle(SizeType.AutoSize)))
        Next
        Return col
    End Function

    ''' <summary>
    ''' Wraps a control in a white, bordered, double-buffered panel; the 10-px right margin
    ''' separates it from the study panel.
    ''' </summary>
    Private Function CrearCard(contenido As Control) As Panel
        Dim card As New BufferedPanel With {.Dock = DockStyle.Fill, .BackColor = ClrCard, .Margin = New Padding(0, 0, 10, 0),
            .Padding = New Padding(14)}
        AddHandler card.Paint, Sub(s, e)
                                   Using p As New Pen(ClrBorde, 1)
                                       e.Graphics.DrawRectangle(p, 0, 0, card.Width - 1, card.Height - 1)
                                   End Using
                               End Sub
        card.Controls.Add(contenido)
        Return card
    End Function

    ''' <summary>
    ''' Rebuilds the combo from ListarColaboradores. The items are Colaborador objects so the
    ''' selection handler can cast them back.
    ''' </summary>
    Private Sub CargarColaboradores()
        CmbColaborador.Items.Clear()
        For Each c As CapacitacionV15Service.Colaborador In CapacitacionV15Service.ListarColaboradores()
            CmbColaborador.Items.Add(c)
        Next
        If CmbColaborador.Items.Count = 0 Then
            ' The placeholder is a plain string, so the TryCast in the selection handler yields
            ' Nothing and no collaborator is ever active in this state.
            CmbColaborador.Items.Add("(sin colaboradores con documento — sincroniza desde Configuración)")
            CmbColaborador.SelectedIndex = 0
            ' Disabling stops the user from re-selecting the placeholder, which would only repeat
            ' the same empty state.
            CmbColaborador.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Progress and locks depend on the person, so a new selection drops the chosen module, reloads
    ''' the module list and returns to the welcome view.
    ''' </summary>
    Private Sub CmbColaborador_SelectedIndexChanged(sender As Object, e As EventArgs)
        _colaborador = TryCast(CmbColaborador.SelectedItem, CapacitacionV15Service.Colaborador)
        _tema = Nothing
        RefrescarTemas()
        RenderBienvenida()
    End Sub

    ' ---------------------------------------------------------------- temas

    Private Sub RefrescarTemas()
        ' Layout is suspended while every card is replaced so the panel does not re-layout once
        ' per added control.
        FlowTemas.SuspendLayout()
        ' Controls.Clear alone removes children without disposing them. LiberarControles disposes
        ' the old cards and their fonts first, while they are still children and their fonts can
        ' still be collected.
        LiberarControles(FlowTemas)
        FlowTemas.Controls.Clear()
        ' With no collaborator the list stays empty, with no placeholder label.
        If _colaborador IsNot Nothing Then
            ' Each TemaItem returned for the collaborator's Documento becomes one card, in the
            ' returned order.
            For Each t As CapacitacionV15Service.TemaItem In CapacitacionV15Service.ListarTemasConAvance(_colaborador.Documento)
                FlowTemas.Controls.Add(CrearCardTema(t))
            Next
            ' The explanatory label is also a child of FlowTemas, so ReajustarAnchoTemas resizes
            ' it along with any cards.
            If FlowTemas.Controls.Count = 0 Then
                FlowTemas.Controls.Add(New Label With {.Text = "Sin módulos aún (el plan baja del panel).",
                    .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto, .AutoSize = True, .Margin = New Padding(6)})
            End If
        End If
        FlowTemas.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Ancho disponible para las cards del plan, restando el ancho del
    ''' scrollbar vertical del FlowLayoutPanel. Se usa al crear cada card
    ''' y al redimensionar el panel.
    ''' </summary>
    Private Function AnchoTema() As Integer
        ' Example: a client width of 300 with a 17-px scrollbar gives 300-17-8 = 275; any client
        ' width below 185 falls back to the 160-px floor.
        Return Math.Max(160, FlowTemas.ClientSize.Width - SystemInformation.VerticalScrollBarWidth - 8)
    End Function

    ''' <summary>
    ''' Runs on every FlowTemas resize and sets each child, cards or placeholder label, to the same
    ''' computed width.
    ''' </summary>
    Private Sub ReajustarAnchoTemas(sender As Object, e As EventArgs)
        Dim ancho As Integer = AnchoTema()
        For Each ctrl As Control In FlowTemas.Controls
            ctrl.Width = ancho
        Next
    End Sub

    ''' <summary>
    ''' Builds one clickable module card: a colored side strip, a title of up to two lines, a
    ''' percentage label and a progress bar painted at the bottom. Locked modules get a grey
    ''' background, a "no" cursor and a tooltip instead of click handlers.
    ''' </summary>
    Private Function CrearCardTema(t As CapacitacionV15Service.TemaItem) As Panel
        Dim fuenteTitulo As New Font("Segoe UI", 9.5!, FontStyle.Bold)
        ' Altura mínima para que quepa el título en hasta 2 líneas sin
        ' montarse sobre el porcentaje y la barra de avance.
        Dim hEtiqueta As Integer = TextRenderer.MeasureText("Ag", fuenteTitulo).Height
        ' Example: a line height of 17 gives 10 + 34 + 22 + 10 = 76 px of card height.
        Dim altura As Integer = 10 + (hEtiqueta * 2) + 22 + 10 ' padding sup + 2 líneas + fila (% + barra) + padding inf
        ' The card starts at the current AnchoTema width, and ReajustarAnchoTemas changes it
        ' later; Tag keeps the TemaItem with the card.
        Dim card As New BufferedPanel With {.Size = New Size(AnchoTema(), altura),
            .BackColor = If(t.Bloqueado, ClrInputBg, ClrCard),
            .Margin = New Padding(2, 2, 2, 6),
            .Cursor = If(t.Bloqueado, Cursors.No, Cursors.Hand), .Tag = t}
        ' Color de la franja lateral y de la barra: gris si bloqueado, verde
        ' si el módulo está completo, azul si no ha empezado, naranja si está
        ' en progreso.
        Dim colorBarra As Color =
            If(t.Bloqueado, ClrSubTexto,
               If(t.AvancePct >= 100, ClrVerde,
                  If(t.AvancePct <= 0, ClrAzul, ClrNaranja)))

        AddHandler card.Paint, Sub(s, e)
                                   ' The selection is read at paint time, so SeleccionarTema only
                                   ' has to invalidate the cards to move the highlight.
                                   Dim sel As Boolean = (_tema IsNot Nothing AndAlso _tema.Code = t.Code)
                                   Using p As New Pen(If(sel, ClrAzul, ClrBorde), If(sel, 2, 1))
                                       e.Graphics.DrawRectangle(p, 0, 0, card.Width - 1, card.Height - 1)
                                   End Using
                                   Using b As New SolidBrush(colorBarra)
                                       e.Graphics.FillRectangle(b, 0, 0, 4, card.Height)
                                   End Using
                                   ' Barra de avance en la parte inferior de la card.
                                   Dim by As Integer = card.Height - 16, bw As Integer = card.Width - 70
                                   ' Grey track first, then the colored fill on top. The track is
                                   ' 70 px narrower than the card, leaving room for the percentage
                                   ' label on its right.
                                   Using b As New SolidBrush(ClrInputBg)
                                       e.Graphics.FillRectangle(b, 12, by, bw, 7)
                                   End Using
                                   Using b As New SolidBrush(colorBarra)
                                       ' Example: a 275-px card gives a 205-px track; at 40% the
                                       ' fill is CInt(205 * 40 / 100) = 82 px. Values above 100
                                       ' are capped, so the fill never passes the track.
                                       e.Graphics.FillRectangle(b, 12, by, CInt(bw * Math.Min(t.AvancePct, 100) / 100.0), 7)
                                   End Using
                               End Sub

        ' Locked modules get a padlock prefix in their title text.
        Dim txt As String = If(t.Bloqueado, "🔒 ", "") & t.Nombre
        ' El título (hasta 2 líneas) ocupa la parte superior; el porcentaje va
        ' a la derecha, abajo. AutoSize=False + wrap para que no se monte con
        ' el porcentaje.
        Dim titulo As New Label With {.Text = txt, .Font = fuenteTitulo,
            .ForeColor = ClrNavy, .AutoSize = False, .Location = New Point(12, 8),
            .Size = New Size(card.Width - 24, hEtiqueta * 2), .BackColor = card.BackColor,
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right}
        card.Controls.Add(titulo)
        Dim pct As New Label With {.Text = $"{t.AvancePct}%", .Font = New Font("Segoe UI", 9, FontStyle.Bold),
            .ForeColor = colorBarra, .AutoSize = True, .BackColor = card.BackColor,
            .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        card.Controls.Add(pct)
        ' The label is placed after adding, at its preferred width from the right edge and 22 px
        ' above the bottom, on the bar's row. The Top|Right anchor keeps it there when
        ' ReajustarAnchoTemas widens the card.
        pct.Location = New Point(card.Width - pct.PreferredWidth - 10, card.Height - 22)
        ' Only unlocked modules react to clicks, on both the card and the title label, since the
        ' label covers most of the card.
        If Not t.Bloqueado Then
            AddHandler card.Click, Sub() SeleccionarTema(t)
            AddHandler titulo.Click, Sub() SeleccionarTema(t)
        Else
            ' Each locked card gets its own ToolTip with the prerequisite code. It is disposed
            ' together with the card because the card does not own it.
            Dim lockTip As New ToolTip
            lockTip.SetToolTip(card, $"Domina primero el módulo previo ({t.PrereqCode}).")
            AddHandler card.Disposed, Sub() lockTip.Dispose()
        End If
        Return card
    End Function

    ''' <summary>
    ''' Invalidate(True) repaints every card and its children, so the old highlight disappears and
    ''' the new one is drawn; the study panel then switches to this module's menu.
    ''' </summary>
    Private Sub SeleccionarTema(t As CapacitacionV15Service.TemaItem)
        _tema = t
        FlowTemas.Invalidate(True)
        RenderMenuTema()
    End Sub

    ''' <summary>
    ''' Shared first step of every view: disposes and removes whatever the study panel showed
    ''' before.
    ''' </summary>
    Private Sub LimpiarEstudio()
        PanelEstudio.SuspendLayout()
        LiberarControles(PanelEstudio)
        PanelEstudio.Controls.Clear()
        PanelEstudio.ResumeLayout()
    End Sub

    ' Libera los hijos del contenedor y las fuentes asignadas a ellos.
    Private Shared Sub LiberarControles(contenedor As Control)
        Dim fuentes As New List(Of Font)
        ' Fonts are gathered before disposing because afterwards the children, and the references
        ' to their fonts, are gone.
        ReunirFuentes(contenedor, fuentes)
        ' The collection is copied first because disposing a control removes it from its parent's
        ' Controls, which would change the collection while it is being iterated.
        For Each c As Control In contenedor.Controls.Cast(Of Control)().ToList()
            c.Dispose()
        Next
        ' Fonts are disposed only after every control that used them has been disposed.
        For Each f As Font In fuentes
            f.Dispose()
        Next
    End Sub

    ' Solo se reúnen las fuentes propias, no las heredadas del padre.
    Private Shared Sub ReunirFuentes(padre As Control, fuentes As List(Of Font))
        For Each c As Control In padre.Controls
            ' A control without its own font returns its parent's Font object, so the reference
            ' check skips inherited fonts. Contains keeps a font shared by several children from
            ' being disposed twice, and the recursion reaches nested children.
            If c.Font IsNot padre.Font AndAlso Not fuentes.Contains(c.Font) Then fuentes.Add(c.Font)
            ReunirFuentes(c, fuentes)
        Next
    End Sub

    ' -------------------------------------------------------------- vistas

    Private Sub RenderBienvenida()
        ' Welcome view. It also resets the mode, so arrow keys stop moving between flashcards.
        _modoActual = "menu"
        LimpiarEstudio()
        Dim col As TableLayoutPanel = CrearColumnaVertical(filas:=3, filaCrece:=2)
        col.Controls.Add(New Label With {.Text = "👋 Bienvenido a Capacitación",
            .Font = New Font("Segoe UI", 14, FontStyle.Bold), .ForeColor = ClrNavy,
            .AutoSize = True, .Margin = New Padding(0, 6, 0, 6)}, 0, 0)
        ' The text depends on whether a real collaborator is selected; with the placeholder only
        ' the prompt to pick a name is shown.
        Dim texto As String = If(_colaborador Is Nothing,
            "Selecciona tu nombre en la lista de la izquierda para comenzar.",
            $"Hola {_colaborador.Nombre}: elige un módulo de la izquierda. Primero repasa el material y luego presenta el quiz.")
        col.Controls.Add(New Label With {.Text = texto, .Font = New Font("Segoe UI", 10.5!),
            .ForeColor = ClrSubTexto, .AutoSize = True, .MaximumSize = New Size(560, 0), .Margin = New Padding(0, 0, 0, 8)}, 0, 1)
        PanelEstudio.Controls.Add(col)
    End Sub

    ''' <summary>
    ''' Module menu: name, a summary line, the material and buttons for flashcards or quiz. It is
    ''' also where flashcards return after the last card or via "Volver al módulo", and it does
    ''' nothing when no module is selected.
    ''' </summary>
    Private Sub RenderMenuTema()
        If _tema Is Nothing Then Return
        _modoActual = "menu"
        LimpiarEstudio()
        ' Filas: título / detalle (crece) / botonera.
        Dim col As TableLayoutPanel = CrearColumnaVertical(filas:=4, filaCrece:=2)
        col.Controls.Add(New Label With {.Text = _tema.Nombre,
            .Font = New Font("Segoe UI", 13, FontStyle.Bold), .ForeColor = ClrNavy,
            .AutoSize = True, .Margin = New Padding(0, 2, 0, 2)}, 0, 0)
        ' The pass mark shown comes from CapacitacionV15Service.APROBACION_PCT, the same constant
        ' FinalizarQuiz uses to decide approval.
        col.Controls.Add(New Label With {
            .Text = $"Avance: {_tema.AvancePct}%  ·  {_tema.QuestionCount} pregunta(s) en el quiz  ·  Aprueba con {CapacitacionV15Service.APROBACION_PCT}%",
            .Font = New Font("Segoe UI", 9), .ForeColor = ClrSubTexto,
            .AutoSize = True, .Margin = New Padding(0, 0, 0, 8)}, 0, 1)
        ' El detalle puede ser muy grande y se desborda de la ventana, así
        ' que va en un TextBox multilínea de solo lectura (con scroll
        ' vertical) que rellena la fila que crece.
        Dim detalle As New TextBox With {.Multiline = True, .ReadOnly = True,
            .ScrollBars = ScrollBars.Vertical, .Font = New Font("Segoe UI", 10.5!),
            .ForeColor = ClrNavy, .BackColor = ClrInputBg, .BorderStyle = BorderStyle.FixedSingle,
            .Dock = DockStyle.Fill, .Text = _tema.ResumenMaterial.Replace(vbLf, Environment.NewLine),
            .Margin = New Padding(0, 0, 0, 10), .TabStop = False}
        ' A multiline TextBox only breaks lines on CRLF, so bare LF separators in ResumenMaterial
        ' are converted before display.
        col.Controls.Add(detalle, 0, 2)
        ' Two equal buttons in a bar at least 46 px tall, in the last auto-sized row under the
        ' stretched material.
        Dim barra As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 1, .Height = 46,
            .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .MinimumSize = New Size(0, 46)}
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        Dim btnRepasar As Button = CrearBotonGrande("📖  Repasar (tarjetas)", ClrAzul, Color.White)
        AddHandler btnRepasar.Click, Sub() IniciarFlashcards()
        Dim btnQuiz As Button = CrearBotonGrande("📝  Presentar quiz", ClrVerde, Color.White)
        AddHandler btnQuiz.Click, Sub() IniciarQuiz()
        barra.Controls.Add(btnRepasar, 0, 0)
        barra.Controls.Add(btnQuiz, 1, 0)
        col.Controls.Add(barra, 0, 3)
        PanelEstudio.Controls.Add(col)
    End Sub

    ''' <summary>
    ''' Full-cell flat button without a border. Each call creates a new Font, which LiberarControles
    ''' later disposes with the view.
    ''' </summary>
    Private Shared Function CrearBotonGrande(texto As String, bg As Color, fg As Color) As Button
        Dim b As New Button With {.Text = texto, .Dock = DockStyle.Fill, .FlatStyle = FlatStyle.Flat,
            .BackColor = bg, .ForeColor = fg, .Font = New Font("Segoe UI", 10.5!, FontStyle.Bold),
            .Cursor = Cursors.Hand, .Margin = New Padding(4)}
        b.FlatAppearance.BorderSize = 0
        Return b
    End Function

    ' ----------------------------------------------------------- flashcards

    Private Sub IniciarFlashcards()
        ' Turns each non-empty line of the material into one card; for example, "Paso 1\nPaso
        ' 2\n\nPaso 3" gives three cards because the empty entry is dropped.
        If _tema Is Nothing Then Return
        _pasos = _tema.ResumenMaterial.Split({vbLf, Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).ToList()
        ' Material without any text lines leaves the current view unchanged.
        If _pasos.Count = 0 Then Return
        _idxPaso = 0
        RenderFlashcard()
    End Sub

    ''' <summary>
    ''' Shows card _idxPaso of _pasos; it relies on IniciarFlashcards or NavegarFlash having left
    ''' the index in range.
    ''' </summary>
    Private Sub RenderFlashcard()
        _modoActual = "flash"
        LimpiarEstudio()
        ' Rows: header with position, the card text (which stretches), a keyboard hint, and the
        ' button bar.
        Dim col As TableLayoutPanel = CrearColumnaVertical(filas:=4, filaCrece:=1)
        col.Controls.Add(New Label With {.Text = $"📖 {_tema.Nombre} — tarjeta {_idxPaso + 1} de {_pasos.Count}",
            .Font = New Font("Segoe UI", 11, FontStyle.Bold), .ForeColor = ClrNavy,
            .AutoSize = True, .Margin = New Padding(0, 2, 0, 10)}, 0, 0)
        Dim tarjeta As New Label With {.Text = _pasos(_idxPaso), .Font = New Font("Segoe UI", 14),
            .ForeColor = ClrNavy, .Dock = DockStyle.Fill, .BackColor = ClrInputBg,
            .TextAlign = ContentAlignment.MiddleCenter, .Padding = New Padding(24),
            .Margin = New Padding(0, 0, 0, 10)}
        col.Controls.Add(tarjeta, 0, 1)
        col.Controls.Add(New Label With {.Text = "Usa ← → del teclado o los botones para navegar.",
            .Font = New Font("Segoe UI", 8.5!), .ForeColor = ClrSubTexto, .AutoSize = True,
            .Margin = New Padding(0, 0, 0, 6)}, 0, 2)
        Dim barra As New TableLayoutPanel With {.ColumnCount = 3, .RowCount = 1, .Height = 46,
            .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .MinimumSize = New Size(0, 46)}
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33))
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 34))
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33))
        Dim btnPrev As Button = CrearBotonGrande("←  Anterior", ClrInputBg, ClrNavy)
        AddHandler btnPrev.Click, Sub() NavegarFlash(-1)
        Dim btnVolver As Button = CrearBotonGrande("Volver al módulo", ClrInputBg, ClrNavy)
        AddHandler btnVolver.Click, Sub() RenderMenuTema()
        Dim btnNext As Button = CrearBotonGrande("Siguiente  →", ClrAzul, Color.White)
        AddHandler btnNext.Click, Sub() NavegarFlash(1)
        barra.Controls.Add(btnPrev, 0, 0)
        barra.Controls.Add(btnVolver, 1, 0)
        barra.Controls.Add(btnNext, 2, 0)
        col.Controls.Add(barra, 0, 3)
        PanelEstudio.Controls.Add(col)
    End Sub

    ''' <summary>
    ''' Moves by delta cards. Going before the first card is ignored, and going past the last
    ''' returns to the module menu; for example, with 5 cards at index 4, delta +1 gives 5, which is
    ''' at least 5, so the menu is shown.
    ''' </summary>
    Private Sub NavegarFlash(delta As Integer)
        If _pasos Is Nothing OrElse _pasos.Count = 0 Then Return
        Dim nuevo As Integer = _idxPaso + delta
        If nuevo < 0 Then Return
        If nuevo >= _pasos.Count Then
            RenderMenuTema()
            Return
        End If
        _idxPaso = nuevo
        RenderFlashcard()
    End Sub

    ' ----------------------------------------------------------------- quiz

    Private Sub IniciarQuiz()
        ' A quiz needs both a module and a collaborator, because each answer is recorded against
        ' the collaborator.
        If _tema Is Nothing OrElse _colaborador Is Nothing Then Return
        ' Questions are fetched by the module's Code and Categoria each time, so a retry reloads
        ' them.
        _preguntas = CapacitacionV15Service.PreguntasDeTema(_tema.Code, _tema.Categoria)
        If _preguntas.Count = 0 Then
            MessageBox.Show("Este módulo aún no tiene preguntas cargadas.", "Capacitación",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Both counters restart for every attempt, including retries from the result view.
        _idxPregunta = 0
        _aciertos = 0
        RenderPregunta()
    End Sub

    ''' <summary>
    ''' Rebuilds the view for question _idxPregunta and clears _respondida so the new options accept
    ''' one answer.
    ''' </summary>
    Private Sub RenderPregunta()
        _modoActual = "quiz"
        LimpiarEstudio()
        _respondida = False
        Dim p As CapacitacionV15Service.PreguntaItem = _preguntas(_idxPregunta)

        ' Filas: progreso • enunciado • opciones (con scroll) • botonera fija.
        Dim col As TableLayoutPanel = CrearColumnaVertical(filas:=4, filaCrece:=2)
        col.Controls.Add(New Label With {
            .Text = $"📝 Pregunta {_idxPregunta + 1} de {_preguntas.Count}  ·  Aciertos: {_aciertos}",
            .Font = New Font("Segoe UI", 10, FontStyle.Bold), .ForeColor = ClrSubTexto,
            .AutoSize = True, .Margin = New Padding(0, 2, 0, 8)}, 0, 0)
        col.Controls.Add(New Label With {.Text = p.Texto, .Font = New Font("Segoe UI", 12.5!, FontStyle.Bold),
            .ForeColor = ClrNavy, .AutoSize = True, .MaximumSize = New Size(640, 0),
            .Margin = New Padding(0, 0, 0, 10)}, 0, 1)

        ' Opciones en un panel con scroll vertical. Se recalcula el ancho de
        ' cada botón al redimensionar para que fluyan de forma natural.
        Dim flowOpc As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown,
            .WrapContents = False, .AutoScroll = True, .BackColor = ClrCard,
            .Margin = New Padding(0, 0, 0, 8)}
        For i As Integer = 0 To p.Opciones.Count - 1
            Dim idx As Integer = i
            ' Options are lettered from their index (0 → "A)", 1 → "B)"), and Tag keeps the
            ' zero-based index that Responder compares with p.Correcta.
            Dim b As New Button With {.Text = $"{ChrW(Asc("A") + idx)})  {p.Opciones(i)}", .AutoSize = True,
                .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                .MinimumSize = New Size(520, 44), .MaximumSize = New Size(640, 0),
                .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(12, 6, 12, 6),
                .FlatStyle = FlatStyle.Flat, .BackColor = ClrInputBg, .ForeColor = ClrNavy,
                .Font = New Font("Segoe UI", 10.5!), .Cursor = Cursors.Hand,
                .Margin = New Padding(0, 0, 0, 6), .Tag = idx}
            b.FlatAppearance.BorderColor = ClrBorde
            ' Copying i into idx gives each click handler its own option index; the handler also
            ' gets the options panel and the table so Responder can update this view.
            AddHandler b.Click, Sub() Responder(idx, flowOpc, col)
            flowOpc.Controls.Add(b)
        Next
        ' Options follow the panel width minus 24 px, never below 300; for example, a 600-px panel
        ' gives a 576-px minimum width.
        AddHandler flowOpc.Resize, Sub()
                                       For Each ctrl As Control In flowOpc.Controls
                                           ctrl.MinimumSize = New Size(Math.Max(300, flowOpc.ClientSize.Width - 24), 44)
                                       Next
                                   End Sub
        col.Controls.Add(flowOpc, 0, 2)

        ' Botonera fija al pie: al responder se reutiliza la celda izquierda
        ' para mostrar la explicación y la derecha para el botón siguiente.
        Dim barra As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 1, .AutoSize = True,
            .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .MinimumSize = New Size(0, 46)}
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 70))
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 30))
        Dim btnSalir As Button = CrearBotonGrande("Salir del quiz", ClrInputBg, ClrNavy)
        ' Leaving needs confirmation; answers already given were recorded by Responder, and
        ' FinalizarQuiz(True) scores only the questions reached.
        AddHandler btnSalir.Click, Sub()
                                       If MessageBox.Show("¿Salir del quiz? El avance de las preguntas ya respondidas queda guardado.", "Capacitación",
                                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                           FinalizarQuiz(True)
                                       End If
                                   End Sub
        ' Empty placeholder in the left cell, which Responder replaces with the explanation.
        barra.Controls.Add(New Panel With {.Dock = DockStyle.Fill, .BackColor = ClrCard}, 0, 0)
        barra.Controls.Add(btnSalir, 1, 0)
        col.Controls.Add(barra, 0, 3)

        PanelEstudio.Controls.Add(col)
    End Sub

    ''' <summary>
    ''' Scores the chosen option, colors the options, records the answer and swaps the bottom bar
    ''' for the explanation and a next/result button.
    ''' </summary>
    Private Sub Responder(idx As Integer, flowOpc As FlowLayoutPanel, tlp As TableLayoutPanel)
        ' Only the first click counts; later clicks on the same question are ignored.
        If _respondida Then Return
        _respondida = True
        Dim p As CapacitacionV15Service.PreguntaItem = _preguntas(_idxPregunta)
        ' p.Correcta is the zero-based index of the right option, the same numbering stored in
        ' each button's Tag.
        Dim correcta As Boolean = (idx = p.Correcta)
        If correcta Then _aciertos += 1
        ' Every option is disabled; the correct one turns green, a wrong choice turns red and the
        ' rest keep their colors.
        For Each ctrl As Control In flowOpc.Controls
            Dim k As Integer = CInt(ctrl.Tag)
            ctrl.Enabled = False
            If k = p.Correcta Then
                ctrl.BackColor = ClrVerdeClaro
                ctrl.ForeColor = ClrVerde
            ElseIf k = idx Then
                ctrl.BackColor = ClrRojoClaro
                ctrl.ForeColor = ClrRojo
            End If
        Next
        ' Se anota la respuesta del colaborador.
        CapacitacionV15Service.RegistrarRespuesta(_colaborador, p.Code, correcta)

        ' Celda de la explicación y celda del "Siguiente/Ver resultado".
        Dim barra As TableLayoutPanel = TryCast(tlp.GetControlFromPosition(0, 3), TableLayoutPanel)
        ' The bar is looked up at column 0, row 3 of the question table; if it is not a
        ' TableLayoutPanel, the answer stays recorded but no explanation or next button appears.
        If barra Is Nothing Then Return
        Dim panelRespuesta As New Panel With {.Dock = DockStyle.Fill, .BackColor = If(correcta, ClrVerdeClaro, ClrRojoClaro),
            .Padding = New Padding(10, 4, 10, 4)}

        panelRespuesta.Controls.Add(New Label With {.Text = If(correcta, "✅ ¡Correcto! ", "❌ No es esa. ") & p.Explicacion,
            .Font = New Font("Segoe UI", 9.5!), .ForeColor = If(correcta, ClrVerde, ClrRojo),
            .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft})
        ' The cell is emptied before the new control is added at the same position, and the same
        ' is done below for the exit button.
        barra.Controls.Remove(barra.GetControlFromPosition(0, 0))
        barra.Controls.Add(panelRespuesta, 0, 0)
        ' Computed once for this question and captured by the button handler, which either shows
        ' the result or moves to the next question.
        Dim esUltima As Boolean = (_idxPregunta = _preguntas.Count - 1)
        Dim btnSig As Button = CrearBotonGrande(If(esUltima, "Ver resultado", "Siguiente  →"), ClrAzul, Color.White)
        AddHandler btnSig.Click, Sub()
                                     If esUltima Then
                                         FinalizarQuiz(False)
                                     Else
                                         _idxPregunta += 1
                                         RenderPregunta()
                                     End If
                                 End Sub
        barra.Controls.Remove(barra.GetControlFromPosition(1, 0))
        barra.Controls.Add(btnSig, 1, 0)
    End Sub

    ''' <summary>
    ''' Scores the attempt and shows the result. An abandoned quiz counts only the questions
    ''' reached: at index 2 with the current one answered, 3 are seen, and 2 correct gives
    ''' Floor(66.67) = 66%. Leaving on the first question unanswered counts 1 seen, giving 0%.
    ''' </summary>
    Private Sub FinalizarQuiz(abandonado As Boolean)
        Dim vistas As Integer = If(abandonado, Math.Max(_idxPregunta + (If(_respondida, 1, 0)), 1), _preguntas.Count)
        ' Math.Max keeps the divisor at least 1, so an empty count cannot divide by zero.
        Dim pct As Integer = CInt(Math.Floor(_aciertos * 100.0 / Math.Max(vistas, 1)))
        ' An abandoned quiz never passes, even at 100% of the questions reached.
        Dim aprobado As Boolean = Not abandonado AndAlso pct >= CapacitacionV15Service.APROBACION_PCT
        ' Sube al panel lo anotado pendiente.
        DrenarEnBackground()

        ' Result view: title, score text, a filler row and the button bar.
        _modoActual = "resultado"
        LimpiarEstudio()
        Dim col As TableLayoutPanel = CrearColumnaVertical(filas:=4, filaCrece:=2)
        col.Controls.Add(New Label With {
            .Text = If(aprobado, "🏆 ¡Módulo aprobado!", If(abandonado, "Quiz interrumpido", "Sigue practicando")),
            .Font = New Font("Segoe UI", 15, FontStyle.Bold), .ForeColor = If(aprobado, ClrVerde, ClrNavy),
            .AutoSize = True, .Margin = New Padding(0, 6, 0, 6)}, 0, 0)
        col.Controls.Add(New Label With {
            .Text = $"{_colaborador.Nombre}: {_aciertos} de {vistas} correctas ({pct}%). " &
                    If(aprobado, "¡Excelente trabajo!", $"Necesitas {CapacitacionV15Service.APROBACION_PCT}% para aprobar. Repasa las tarjetas y reintenta."),
            .Font = New Font("Segoe UI", 11), .ForeColor = ClrSubTexto,
            .AutoSize = True, .MaximumSize = New Size(600, 0), .Margin = New Padding(0, 0, 0, 10)}, 0, 1)

        ' Relleno para empujar la barra de botones al pie de la columna.
        col.Controls.Add(New Panel With {.Dock = DockStyle.Fill, .BackColor = ClrCard}, 0, 2)

        ' Botonera fija al pie.
        Dim barra As New TableLayoutPanel With {.ColumnCount = 2, .RowCount = 1, .Height = 46,
            .Dock = DockStyle.Fill, .BackColor = ClrCard,
            .MinimumSize = New Size(0, 46)}
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        barra.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        Dim btnRepasar As Button = CrearBotonGrande("📖 Repasar tarjetas", ClrInputBg, ClrNavy)
        AddHandler btnRepasar.Click, Sub() IniciarFlashcards()
        ' A passed module leads back to the module list; otherwise the main button retries the
        ' same quiz.
        Dim btnAccion As Button = CrearBotonGrande(If(aprobado, "Volver a los módulos", "🔁 Reintentar quiz"),
            If(aprobado, ClrAzul, ClrVerde), Color.White)
        ' The module list is refreshed first so progress and lock states reflect what the service
        ' now returns; passing also clears the selection before the welcome view.
        AddHandler btnAccion.Click, Sub()
                                        RefrescarTemas()
                                        If aprobado Then
                                            _tema = Nothing
                                            RenderBienvenida()
                                        Else
                                            IniciarQuiz()
                                        End If
                                    End Sub
        barra.Controls.Add(btnRepasar, 0, 0)
        barra.Controls.Add(btnAccion, 1, 0)
        col.Controls.Add(barra, 0, 3)
        PanelEstudio.Controls.Add(col)
    End Sub

    ''' <summary>
    ''' Arrow keys move between flashcards only in flash mode. Returning True consumes the key so it
    ''' does not also move focus between buttons; every other key and mode goes to the default
    ''' handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If _modoActual = "flash" Then
            If keyData = Keys.Right Then
                NavegarFlash(1) : Return True
            ElseIf keyData = Keys.Left Then
                NavegarFlash(-1) : Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    'Panel con doble buffer para repintar sin parpadeo al navegar entre vistas.
    Private NotInheritable Class BufferedPanel
        Inherits Panel
        ''' <summary>
        ''' Double buffering plus AllPaintingInWmPaint and UserPaint make the panel paint in one
        ''' buffered pass, so the custom borders do not flicker.
        ''' </summary>
        Public Sub New()
            Me.DoubleBuffered = True
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or
                        ControlStyles.OptimizedDoubleBuffer, True)
        End Sub
    End Class

    '-------------------------------------------------------SINCRONIZACIÓN DE CATÁLOGOS EN SEGUNDO PLANO -------------------------------------------------------

    ''' <summary>
    ''' Descarga el plan desde el panel y vacía el avance anotado offline.
    ''' Corre en background y nunca bloquea el formulario. Si la descarga
    ''' fue correcta, refresca los módulos.
    ''' </summary>
    Private Async Sub SincronizarYDrenarEnBackground()
        ' Any failure of the download is caught here, so this Async Sub never surfaces an
        ' exception to the form.
        Try
            ' The plan is downloaded for the business id given by CallaviaApiAuthHelper.
            Dim res = Await CapacitacionSyncDownloadService.SincronizarAsync(
                CallaviaApiAuthHelper.GetBusinessId())
            ' The module list is refreshed only after a successful download, and only while the
            ' form still has a live handle, which BeginInvoke requires. BeginInvoke queues the
            ' refresh on the form's UI thread.
            If (res.Ok AndAlso Me.IsHandleCreated AndAlso Not Me.IsDisposed) Then
                Me.BeginInvoke(Sub() RefrescarTemas())
            End If
        Catch ex As Exception
        End Try
        ' Pending answers are uploaded after the download attempt, whether it succeeded or failed.
        DrenarEnBackground()
    End Sub

    ''' <summary>
    ''' Sube al panel los resultados anotados sin conexión. Corre en segundo
    ''' plano y nunca bloquea ni rompe el formulario.
    ''' </summary>
    Private Async Sub DrenarEnBackground()
        ' The upload is awaited inside the Try, so a failure stays inside this Async Sub; it runs
        ' both after the load-time sync and at the end of every quiz.
        Try
            Dim subidos As Integer = Await CapacitacionV15Service.DrenarProgresoPendienteAsync()
        Catch
            'Si falla, el formulario sigue funcionando.
        End Try
    End Sub
End Class
