Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class UserCard

    Public Event UserCardClick(sender As Object, e As EventArgs)
    Public Event UserCardDoubleClick(sender As Object, e As EventArgs)

    Private _userName As String = ""
    Private _userRole As String = ""
    ''' <summary>
    ''' UserStatus starts True, but the dot is drawn only once the property is set.
    ''' </summary>
    Private _userStatus As Boolean = True
    Private _isSelected As Boolean = False

    ' Constructor
    Public Sub New()

        ' Inicializar componentes UI
        InitializeComponent()

        ' SetupControl reads lblAvatar's size, so it must run after InitializeComponent
        ' creates the label.
        SetupControl()

        ' Asegurarse de que el control sea visible y tenga tamaño
        Me.Visible = True
        If Me.Size.Width = 0 OrElse Me.Size.Height = 0 Then
            Me.Size = New Size(280, 80) ' Tamaño por defecto
        End If

        ' Asegurarse de que el fondo sea visible (ya está configurado en InitializeComponent)
        If Me.BackColor = Color.Transparent OrElse Me.BackColor.A = 0 Then
            Me.BackColor = Color.White
        End If

        If Me.pnlUserCard IsNot Nothing Then
            If Me.pnlUserCard.BackColor = Color.Transparent OrElse Me.pnlUserCard.BackColor.A = 0 Then
                Me.pnlUserCard.BackColor = Color.White
            End If
        End If

    End Sub

    Private Sub SetupControl()
        ' Configurar avatar circular
        Dim path As New System.Drawing.Drawing2D.GraphicsPath()
        ' The circular clip uses the avatar's size at construction; resizing the label later
        ' keeps the old ellipse.
        path.AddEllipse(0, 0, lblAvatar.Width, lblAvatar.Height)
        lblAvatar.Region = New Region(path)
    End Sub

    ' Propiedades
    Public Property UserName As String
        Get
            Return _userName
        End Get
        Set(value As String)
            _userName = value
            lblUserName.Text = value
            UpdateAvatar()
        End Set
    End Property

    Public Property UserRole As String
        Get
            Return _userRole
        End Get
        Set(value As String)
            _userRole = value
            lblUserRole.Text = value
        End Set
    End Property

    Public Property UserStatus As Boolean
        Get
            Return _userStatus
        End Get
        Set(value As Boolean)
            _userStatus = value
            UpdateStatus()
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            _isSelected = value
            UpdateSelection()
        End Set
    End Property

    ' Métodos de actualización
    Private Sub UpdateAvatar()
        ' Generar iniciales del nombre
        If String.IsNullOrEmpty(_userName) Then
            ' A null or empty name shows "??" and keeps the previous avatar colour.
            lblAvatar.Text = "??"
            Return
        End If

        ' RemoveEmptyEntries stops repeated spaces from producing empty parts, whose
        ' Substring(0, 1) would throw. A name made only of spaces leaves no parts, so the
        ' avatar text becomes empty.
        Dim parts() As String = _userName.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim initials As String = ""

        If parts.Length >= 2 Then
            initials = parts(0).Substring(0, 1).ToUpper() + parts(1).Substring(0, 1).ToUpper()
        ElseIf parts.Length = 1 Then
            If parts(0).Length >= 2 Then
                initials = parts(0).Substring(0, 2).ToUpper()
            Else
                initials = parts(0).Substring(0, 1).ToUpper()
            End If
        End If

        lblAvatar.Text = initials

        ' Generar color basado en el nombre para consistencia
        Dim hash As Integer = _userName.GetHashCode()
        ' Each channel lands in 100..199, because the absolute remainder by 100 is 0..99. For
        ' example, hash 123456 gives r 156, g 134 and b 112.
        Dim r As Integer = Math.Abs(hash Mod 100) + 100
        Dim g As Integer = Math.Abs((hash \ 100) Mod 100) + 100
        Dim b As Integer = Math.Abs((hash \ 10000) Mod 100) + 100

        lblAvatar.BackColor = Color.FromArgb(r, g, b)
    End Sub

    Private Sub UpdateStatus()
        ' Actualizar indicador de estado
        If _userStatus Then
            ' The ellipse below is filled with this BackColor, so it must be assigned first.
            picStatus.BackColor = Color.FromArgb(76, 175, 80)  ' Verde para activo
        Else
            picStatus.BackColor = Color.FromArgb(255, 152, 0)  ' Naranja para inactivo
        End If

        ' Crear un círculo para el indicador de estado
        Dim bmp As New Bitmap(picStatus.Width, picStatus.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            Using brush As New SolidBrush(picStatus.BackColor)
                g.FillEllipse(brush, 0, 0, picStatus.Width, picStatus.Height)
            End Using
        End Using
        Dim oldImage As Image = picStatus.Image
        picStatus.Image = bmp
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    Private Sub UpdateSelection()
        ' Actualizar estado visual de selección
        If _isSelected Then
            pnlUserCard.BackColor = Color.FromArgb(230, 240, 255)  ' Azul claro para seleccionado
            ' Both states keep a single border, so selection shows only through the background
            ' colour.
            pnlUserCard.BorderStyle = BorderStyle.FixedSingle
        Else
            pnlUserCard.BackColor = Color.White
            pnlUserCard.BorderStyle = BorderStyle.FixedSingle
        End If
    End Sub

    ' Métodos de eventos
    Private Sub UserCard_Click(sender As Object, e As EventArgs) Handles pnlUserCard.Click, lblUserName.Click, lblUserRole.Click, lblAvatar.Click
        ' Clicks on the panel and labels are forwarded so that the whole card is clickable.
        ' The sender is always the card, not the child that was clicked.
        RaiseEvent UserCardClick(Me, e)
    End Sub

    ''' <summary>
    ''' Only the panel raises the double-click; double clicks on the labels or avatar do not.
    ''' </summary>
    Private Sub UserCard_DoubleClick(sender As Object, e As EventArgs) Handles pnlUserCard.DoubleClick
        RaiseEvent UserCardDoubleClick(Me, e)
    End Sub

    ' Aplicar estilos del tema actual
    Public Sub ApplyThemeStyles()
        ' Any failure in the style manager is swallowed, and the current colours stay as they
        ' are.
        Try
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()
            Dim buttonColor = CallaviaStyleManager.Instance.ObtenerColor(temaActual, TypeDefinitions.CallaviaElementType.Boton)

            ' Aplicar color al avatar y otros elementos adecuados
            If _isSelected Then
                lblAvatar.BackColor = buttonColor
                pnlUserCard.BackColor = Color.FromArgb(240, 248, 255)  ' Fondo sutilmente azul para seleccionados
            End If
        Catch ex As Exception
            ' Ignorar errores al aplicar estilos para evitar problemas al inicio
        End Try
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)
        ' Selected cards keep their highlight while hovered.
        If Not _isSelected Then
            pnlUserCard.BackColor = Color.FromArgb(245, 245, 245)  ' Ligera variación al pasar el mouse
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        UpdateSelection()  ' Restaurar al estado correcto
    End Sub
End Class
