' Shows a login or user-switch dialog that lists active users from the local database and accepts
' either a PIN typed on an on-screen pad or a password. The constructor builds every control first
' and then loads the users; picking another user clears the typed PIN. A PIN is hashed with the
' user's collaborator UUID and compared with the stored hash, while a password goes to an
' authentication controller taken from the dependency container. Both paths end in
' CompletarCambio, which sets the global user and permissions, stores the name for UsuarioNuevo
' and closes the form with DialogResult.OK.
Option Compare Text

Imports System.Security.Cryptography
Imports System.Text

''' <summary>Dialogo de acceso con PIN de colaborador (hash SHA256) y alternativa por contrasena con Authentication.</summary>
Public Class FrmCambioUsuarioV15
    Inherits Form

#Region "Paleta"
    Private Shared ReadOnly ClrFondo As Color = Color.FromArgb(18, 18, 24)
    Private Shared ReadOnly ClrPanel As Color = Color.FromArgb(28, 28, 36)
    Private Shared ReadOnly ClrBorde As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrTexto As Color = Color.White
    Private Shared ReadOnly ClrSubTexto As Color = Color.FromArgb(160, 160, 180)
    Private Shared ReadOnly ClrBoton As Color = Color.FromArgb(0, 195, 210)
    Private Shared ReadOnly ClrBotonTexto As Color = Color.FromArgb(10, 10, 16)
    Private Shared ReadOnly ClrTecla As Color = Color.FromArgb(44, 52, 64)
#End Region

#Region "Estado"
    ''' <summary>
    ''' Upper bound on typed digits; OnTecla ignores further digit keys once _pin reaches this
    ''' length, so the display shows at most eight dots.
    ''' </summary>
    Private Const PIN_MAX As Integer = 8
    Private _cmbUsuarios As NxComboBoxLegible
    Private _lblPinDisplay As Label
    Private _lblEstado As Label
    Private _pnlPinPad As Panel
    Private _pnlPassword As Panel
    Private _txtPassword As TextBox
    Private _lnkModo As LinkLabel
    ''' <summary>
    ''' Digits typed so far, kept only in memory; LimpiarPin empties it when the user changes, when
    ''' the mode switches and after a wrong PIN.
    ''' </summary>
    Private _pin As String = ""
    ''' <summary>
    ''' Picks which of the two overlapping panels is visible; AlternarModo flips it and keeps the
    ''' panels, the dot display and the link text consistent with it.
    ''' </summary>
    Private _modoPassword As Boolean = False

    Private _usuarioNuevo As String = ""
    ''' <summary>
    ''' Empty until CompletarCambio succeeds, so callers should read it only after the dialog
    ''' returns OK.
    ''' </summary>
    Public ReadOnly Property UsuarioNuevo As String
        Get
            Return _usuarioNuevo
        End Get
    End Property
    ''' <summary>
    ''' Set once in the constructor; it only chooses between the title "Iniciar sesion" and "Cambiar
    ''' de usuario".
    ''' </summary>
    Private ReadOnly _esLoginInicial As Boolean
#End Region

#Region "UsuarioItem"
    ''' <summary>
    ''' One combo entry per active user row, holding the stored PIN hash and UUID so ValidarPin
    ''' needs no further database query.
    ''' </summary>
    Private NotInheritable Class UsuarioItem
        Public Property Nombre As String
        Public Property Rol As String
        Public Property PinHash As String
        Public Property Uuid As String
        Public Overrides Function ToString() As String
            ' The combo shows this text, e.g. "Ana  —  Caja", or just the name when the role is
            ' blank.
            If Not String.IsNullOrWhiteSpace(Rol) Then Return $"{Nombre}  —  {Rol}"
            Return Nombre
        End Function
    End Class
#End Region

    Public Sub New(Optional esLoginInicial As Boolean = False)
        _esLoginInicial = esLoginInicial
        ' BuildLayout must run first because CargarUsuarios fills _cmbUsuarios and writes messages
        ' to _lblEstado, and both are created there.
        BuildLayout()
        CargarUsuarios()
    End Sub

#Region "Layout"
    Private Sub BuildLayout()
        Dim titulo = If(_esLoginInicial, "Iniciar sesion", "Cambiar de usuario")
        Me.Text = titulo
        Me.ClientSize = New Size(460, 700)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.BackColor = ClrFondo

        Dim PAD_W As Integer = 404
        ' Centers the outer panel: (460 - 404) \ 2 = 28 pixels on each side.
        Dim marginX = (460 - PAD_W) \ 2

        Dim pnl As New Panel With {
            .Location = New Point(marginX, 24),
            .Size = New Size(PAD_W, 652),
            .BackColor = ClrPanel
        }
        Me.Controls.Add(pnl)
        DibujarBordeCian(pnl)

        Dim INSET = 28
        ' Inner width 404 - 2 * 28 = 348, shared by the combo, the labels, both mode panels and
        ' the buttons.
        Dim innerW = PAD_W - INSET * 2

        pnl.Controls.Add(New Label With {
            .Text = titulo,
            .Font = New Font("Segoe UI", 14, FontStyle.Bold),
            .ForeColor = ClrTexto,
            .Location = New Point(INSET, 22),
            .Size = New Size(innerW, 40),
            .TextAlign = ContentAlignment.MiddleLeft
        })

        pnl.Controls.Add(New Label With {
            .Text = "Selecciona tu usuario y digita tu PIN de colaborador.",
            .Font = New Font("Segoe UI", 9),
            .ForeColor = ClrSubTexto,
            .Location = New Point(INSET, 62),
            .Size = New Size(innerW, 24),
            .TextAlign = ContentAlignment.MiddleLeft
        })

        _cmbUsuarios = New NxComboBoxLegible With {
            .Location = New Point(INSET, 96),
            .Width = innerW,
            .Font = New Font("Segoe UI", 11)
        }
        pnl.Controls.Add(_cmbUsuarios)
        ' Any change of selected user discards the partial PIN and the status message so digits
        ' never carry over to another account.
        AddHandler _cmbUsuarios.SelectedIndexChanged, Sub() LimpiarPin()

        _lblPinDisplay = New Label With {
            .Text = "",
            .Font = New Font("Segoe UI", 20, FontStyle.Bold),
            .ForeColor = ClrBorde,
            .Location = New Point(INSET, 142),
            .Size = New Size(innerW, 44),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        pnl.Controls.Add(_lblPinDisplay)

        ' The PIN pad and the password panel sit at the same location and size; only one is
        ' visible at a time.
        _pnlPinPad = New Panel With {
            .Location = New Point(INSET, 196),
            .Size = New Size(innerW, 292),
            .BackColor = ClrPanel
        }
        pnl.Controls.Add(_pnlPinPad)

        Const gap As Integer = 8
        ' Key width is (348 - 16) \ 3 = 110; four rows take 4 * 64 + 3 * 8 = 280 pixels, which
        ' fits the 292-pixel panel.
        Dim tW = (innerW - gap * 2) \ 3
        Dim tH As Integer = 64
        Dim teclas = New String() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "⌫", "0", "OK"}
        For i = 0 To teclas.Length - 1
            Dim fila = i \ 3
            Dim col = i Mod 3
            ' Declared inside the loop so each Click lambda keeps its own key text instead of
            ' sharing the last one.
            Dim clave = teclas(i)
            ' With Option Compare Text this comparison ignores case.
            Dim esOK = (clave = "OK")
            Dim btnTeclaBase As Button = CrearBoton(
                clave,
                New Point(col * (tW + gap), fila * (tH + gap)),
                New Size(tW, tH),
                If(esOK, ClrBoton, ClrTecla),
                If(esOK, ClrBotonTexto, ClrTexto))
            btnTeclaBase.Font = New Font("Segoe UI", 16, FontStyle.Bold)
            AddHandler btnTeclaBase.Click, Sub(s, ev) OnTecla(clave)
            _pnlPinPad.Controls.Add(btnTeclaBase)
        Next

        ' Starts hidden because the dialog opens in PIN mode.
        _pnlPassword = New Panel With {
            .Location = New Point(INSET, 196),
            .Size = New Size(innerW, 292),
            .BackColor = ClrPanel,
            .Visible = False
        }
        pnl.Controls.Add(_pnlPassword)
        _pnlPassword.Controls.Add(New Label With {
            .Text = "Contraseña:",
            .Font = New Font("Segoe UI", 9),
            .ForeColor = ClrSubTexto,
            .Location = New Point(0, 8),
            .Size = New Size(innerW, 24),
            .TextAlign = ContentAlignment.MiddleLeft
        })
        _txtPassword = New TextBox With {
            .Location = New Point(0, 36),
            .Width = innerW,
            .Font = New Font("Consolas", 12),
            .UseSystemPasswordChar = True,
            .BackColor = ClrTecla,
            .ForeColor = ClrTexto,
            .BorderStyle = BorderStyle.FixedSingle
        }
        _pnlPassword.Controls.Add(_txtPassword)
        AddHandler _txtPassword.KeyPress, Sub(s, ev)
                                              If ev.KeyChar = ChrW(13) Then
                                                  ' Marking Enter as handled stops the text box from
                                                  ' processing it, and the password is validated as if
                                                  ' the Entrar button were clicked.
                                                  ev.Handled = True
                                                  ValidarPassword()
                                              End If
                                          End Sub

        Dim btnLoginPw As Button = CrearBoton("Entrar", New Point(0, 84), New Size(innerW, 52), ClrBoton, ClrBotonTexto)
        AddHandler btnLoginPw.Click, Sub() ValidarPassword()
        _pnlPassword.Controls.Add(btnLoginPw)

        _lblEstado = New Label With {
            .Text = "",
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Italic),
            .ForeColor = Color.FromArgb(231, 76, 60),
            .Location = New Point(INSET, 496),
            .Size = New Size(innerW, 60),
            .TextAlign = ContentAlignment.TopLeft
        }
        pnl.Controls.Add(_lblEstado)

        _lnkModo = New LinkLabel With {
            .Text = "Usar contraseña (usuarios sin PIN)",
            .Font = New Font("Segoe UI", 9),
            .LinkColor = ClrBorde,
            .ActiveLinkColor = ClrTexto,
            .Location = New Point(INSET, 560),
            .Size = New Size(innerW, 24)
        }
        pnl.Controls.Add(_lnkModo)
        AddHandler _lnkModo.LinkClicked, Sub() AlternarModo()

        Dim btnCancelar As Button = CrearBoton("Cancelar", New Point(INSET, 592), New Size(innerW, 44), Color.FromArgb(60, 60, 74), ClrTexto)
        AddHandler btnCancelar.Click, Sub()
                                          ' Lets the caller tell a cancelled dialog from a
                                          ' completed change, which sets OK.
                                          Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                                          Me.Close()
                                      End Sub
        pnl.Controls.Add(btnCancelar)
    End Sub

    Private Shared Function CrearBoton(texto As String, loc As Point, sz As Size, bgColor As Color, fgColor As Color) As Button
        Dim btn As New Button With {
            .Text = texto,
            .Location = loc,
            .Size = sz,
            .Font = New Font("Segoe UI", 10, FontStyle.Bold),
            .BackColor = bgColor,
            .ForeColor = fgColor,
            .FlatStyle = FlatStyle.Flat,
            .Cursor = Cursors.Hand
        }
        ' Removes the flat-style border so the key colors fill the whole button.
        btn.FlatAppearance.BorderSize = 0
        Return btn
    End Function

    Private Sub DibujarBordeCian(pnl As Panel)
        AddHandler pnl.Paint, Sub(s, e)
                                  Using p As New Pen(ClrBorde, 1)
                                      ' Width - 1 and Height - 1 keep the one-pixel rectangle
                                      ' inside the panel's client area, so all four edges are
                                      ' visible.
                                      e.Graphics.DrawRectangle(p, 0, 0, pnl.Width - 1, pnl.Height - 1)
                                  End Using
                              End Sub
    End Sub
#End Region

#Region "Datos"
    Private Sub CargarUsuarios()
        Try
            Dim svc = V15DataServiceFactory.GetService()
            ' With no service or an unavailable database the combo stays empty and only the status
            ' message explains why.
            If svc Is Nothing OrElse Not svc.IsAvailable Then
                _lblEstado.Text = "Base de datos local no disponible."
                Return
            End If
            ' COALESCE turns missing values into empty strings so the later blank checks work, and
            ' the activo filter accepts several text forms of true, e.g. 'si' or ' -1 ' after
            ' UPPER and TRIM.
            Dim dt = svc.ExecuteQuery(
                "SELECT nombre, COALESCE(rol,'') AS rol, COALESCE(pin_hash,'') AS pin_hash, COALESCE(colaborador_uuid,'') AS colaborador_uuid " &
                "FROM usuarios WHERE UPPER(TRIM(CAST(COALESCE(activo,'') AS TEXT))) IN ('1','-1','SI','TRUE','VERDADERO') " &
                "ORDER BY nombre")
            ' Clearing first keeps a repeated load from adding duplicate entries.
            _cmbUsuarios.Items.Clear()
            For Each row As DataRow In dt.Rows
                _cmbUsuarios.Items.Add(New UsuarioItem With {
                    .Nombre = Convert.ToString(row("nombre")),
                    .Rol = Convert.ToString(row("rol")),
                    .PinHash = Convert.ToString(row("pin_hash")),
                    .Uuid = Convert.ToString(row("colaborador_uuid"))
                })
            Next
            If _cmbUsuarios.Items.Count = 0 Then _lblEstado.Text = "No hay usuarios activos en la base local."
        Catch ex As Exception
            _lblEstado.Text = $"Error cargando usuarios: {ex.Message}"
        End Try
    End Sub
#End Region

#Region "PIN"
    Private Sub OnTecla(key As String)
        Select Case key
            Case "⌫"
                ' Backspace on an empty PIN does nothing but still redraws the display.
                If _pin.Length > 0 Then _pin = _pin.Substring(0, _pin.Length - 1)
                RefrescarPinDisplay()
            Case "OK"
                ValidarPin()
            Case Else
                If _pin.Length < PIN_MAX Then _pin &= key
                RefrescarPinDisplay()
        End Select
    End Sub

    Private Sub RefrescarPinDisplay()
        ' Shows one dot per digit, never the digits; e.g. "4821" shows as four dots.
        _lblPinDisplay.Text = New String("●"c, _pin.Length)
    End Sub

    Private Sub LimpiarPin()
        _pin = ""
        RefrescarPinDisplay()
        ' Also clears the status, so callers that report an error must set the message after
        ' calling this.
        _lblEstado.Text = ""
    End Sub

    Private Sub ValidarPin()
        Dim sel = TryCast(_cmbUsuarios.SelectedItem, UsuarioItem)
        ' The checks run in order: a user, then a typed PIN, then a stored hash, then a UUID, and
        ' each stops with its own message.
        If sel Is Nothing Then _lblEstado.Text = "Selecciona tu usuario primero." : Return
        If _pin.Length = 0 Then _lblEstado.Text = "Digita tu PIN." : Return
        If String.IsNullOrWhiteSpace(sel.PinHash) Then
            _lblEstado.Text = "Este usuario no tiene PIN. Configuralo en el Panel (Colaboradores) y sincroniza en Gestión → Usuarios, o entra con contraseña."
            Return
        End If
        ' The UUID is part of the hashed text, so without it the stored hash cannot be reproduced.
        If String.IsNullOrWhiteSpace(sel.Uuid) Then
            _lblEstado.Text = "Falta sincronizar colaboradores para habilitar el PIN (Gestión → Usuarios → Sincronizar con Panel)."
            Return
        End If

        ' HashPin yields lowercase hex, and the stored value is trimmed and lowercased so stray
        ' spaces or uppercase hex still match under the ordinal comparison.
        If String.Equals(HashPin(_pin, sel.Uuid), sel.PinHash.Trim().ToLowerInvariant(), StringComparison.Ordinal) Then
            CompletarCambio(sel.Nombre)
        Else
            ' A wrong PIN wipes the typed digits; the message is set afterwards because LimpiarPin
            ' blanks the label.
            LimpiarPin()
            _lblEstado.Text = "PIN incorrecto. Intenta de nuevo."
        End If
    End Sub

    ''' <summary>
    ''' Hashes the UTF-8 text "pin:uuid", e.g. "1234:abc", with SHA-256 and returns 64 lowercase hex
    ''' characters with the dashes from BitConverter removed.
    ''' </summary>
    Friend Shared Function HashPin(pin As String, colaboradorUuid As String) As String
        Using sha = SHA256.Create()
            Dim raw = Encoding.UTF8.GetBytes($"{pin}:{colaboradorUuid}")
            Return BitConverter.ToString(sha.ComputeHash(raw)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function
#End Region

#Region "Modo contraseña"
    Private Sub AlternarModo()
        _modoPassword = Not _modoPassword
        _pnlPinPad.Visible = Not _modoPassword
        _pnlPassword.Visible = _modoPassword
        _lnkModo.Text = If(_modoPassword, "Usar PIN", "Usar contraseña (usuarios sin PIN)")
        _lblPinDisplay.Visible = Not _modoPassword
        ' Switching modes drops any typed PIN and clears the status; the password text box keeps
        ' its contents.
        LimpiarPin()
        If _modoPassword Then _txtPassword.Focus()
    End Sub

    ''' <summary>
    ''' Async Sub because it is started from event handlers; exceptions are caught here and shown in
    ''' the status label.
    ''' </summary>
    Private Async Sub ValidarPassword()
        Dim sel = TryCast(_cmbUsuarios.SelectedItem, UsuarioItem)
        If sel Is Nothing Then _lblEstado.Text = "Selecciona tu usuario primero." : Return
        If String.IsNullOrEmpty(_txtPassword.Text) Then _lblEstado.Text = "Digita la contraseña." : Return
        Try
            _lblEstado.ForeColor = ClrSubTexto
            _lblEstado.Text = "Validando..."
            ' Authentication services are registered on first use when no IUserRepository is
            ' found, so the resolves below have something to return.
            If Not DependencyContainer.Instance.IsRegistered(Of IUserRepository)() Then
                DependencyContainer.ConfigureAuthenticationServices()
            End If
            Dim authService = DependencyContainer.Instance.Resolve(Of IAuthenticationService)()
            Dim sessionRepo = DependencyContainer.Instance.Resolve(Of ISessionRepository)()
            Dim controller As New AuthenticationController(authService, sessionRepo)
            Dim result = Await controller.Login(sel.Nombre, _txtPassword.Text)
            ' Restores the error color after the wait so the next message appears in red.
            _lblEstado.ForeColor = Color.FromArgb(231, 76, 60)
            If result.IsSuccess Then
                CompletarCambio(sel.Nombre)
            Else
                _lblEstado.Text = "Contraseña incorrecta."
                ' Selecting the rejected text lets the user overwrite it at once.
                _txtPassword.SelectAll()
                _txtPassword.Focus()
            End If
        Catch ex As Exception
            _lblEstado.ForeColor = Color.FromArgb(231, 76, 60)
            _lblEstado.Text = $"Error validando: {ex.Message}"
        End Try
    End Sub
#End Region

    Private Async Sub CompletarCambio(nombre As String)
        Try
            ' The global user is set before loading permissions so it is already current when
            ' LoadUserPermissionsAsync runs.
            Variables_Generales.Usuario = nombre
            Try
                If Not DependencyContainer.Instance.IsRegistered(Of IUserRepository)() Then
                    DependencyContainer.ConfigureAuthenticationServices()
                End If
                Variables_Generales.Usuario_Permisos = Await DependencyContainer.Instance.Resolve(Of PermissionService)().LoadUserPermissionsAsync(nombre)
            Catch ex As Exception
                ' If loading permissions fails, the change still goes ahead with an empty
                ' permissions table instead of the user being blocked.
                Variables_Generales.Usuario_Permisos = New DataTable()
            End Try
            ' Stored before closing so callers reading UsuarioNuevo after the dialog returns OK
            ' see the new name.
            _usuarioNuevo = nombre
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            _lblEstado.Text = $"Error cambiando de usuario: {ex.Message}"
        End Try
    End Sub
End Class
