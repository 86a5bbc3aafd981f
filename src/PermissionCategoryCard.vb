' A card control for one permission category, showing an icon, a name, a permission count and a
' checkbox that turns the category on or off. The property setters write to the private fields,
' copy the values into the labels, and call UpdateVisuals, which picks the card colors from the
' enabled flag alone. Setting the name also looks up a matching icon. Checkbox changes update the
' flag and raise CategoryToggled. The hover handlers tint disabled cards, and leaving calls
' UpdateVisuals, which also undoes any colors set by ApplyThemeStyles.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class PermissionCategoryCard

    Public Event CategoryToggled(sender As Object, e As EventArgs)

    ' Propiedades
    Private _categoryName As String = ""
    Private _permissionCount As Integer = 0
    Private _isEnabled As Boolean = False
    ''' <summary>
    ''' This icon stays when the name has no entry in CategoryIcons. The CategoryIcon setter can
    ''' replace it directly.
    ''' </summary>
    Private _categoryIcon As String = "📄"  ' Icono predeterminado


    ' Iconos predeterminados por categoría
    Private Shared ReadOnly CategoryIcons As New Dictionary(Of String, String) From {
    {"ARQUEO", "💰"},
    {"ESPECIALES", "⭐"},
    {"FINANCIERO", "📊"},
    {"INVENTARIO", "📦"},
    {"VENTAS", "🛒"},
    {"CONFIGURACIÓN", "⚙" & ChrW(&HFE0F)},
    {"USUARIOS", "👥"},
    {"REPORTES", "📋"}
}


    ' Constructor
    Public Sub New()
        ' Inicializar componentes UI
        InitializeComponent()
        ' This must run after InitializeComponent, because UpdateVisuals writes to the
        ' designer-created panel and label.
        SetupControl()
    End Sub

    Private Sub SetupControl()
        ' Configuración inicial de visuales
        UpdateVisuals()
    End Sub

    ' Propiedades
    Public Property CategoryName As String
        Get
            Return _categoryName
        End Get
        Set(value As String)
            _categoryName = value
            lblCategoryName.Text = value
            ' The lookup upper-cases the name, so "ventas" finds the VENTAS entry. A name with no
            ' entry keeps whatever icon was set before.
            UpdateCategoryIcon()
            UpdateVisuals()
        End Set
    End Property

    Public Property PermissionCount As Integer
        Get
            Return _permissionCount
        End Get
        Set(value As Integer)
            _permissionCount = value
            ' The label adds "s" for any count other than one: 1 gives "1 permiso", while 0 and 3
            ' give "0 permisos" and "3 permisos".
            lblPermissionCount.Text = $"{value} permiso{If(value <> 1, "s", "")}"
            UpdateVisuals()
        End Set
    End Property

    Public Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Set(value As Boolean)
            _isEnabled = value
            ' When the value differs from the current check state, CheckedChanged fires, so
            ' setting this property also raises CategoryToggled.
            chkCategoryEnabled.Checked = value
            UpdateVisuals()
        End Set
    End Property

    Public Property CategoryIcon As String
        Get
            Return _categoryIcon
        End Get
        Set(value As String)
            _categoryIcon = value
            lblIcon.Text = value
        End Set
    End Property

    ' Actualizar icono basado en el nombre de categoría
    Private Sub UpdateCategoryIcon()
        If CategoryIcons.ContainsKey(_categoryName.ToUpper()) Then
            _categoryIcon = CategoryIcons(_categoryName.ToUpper())
            lblIcon.Text = _categoryIcon
        End If
    End Sub

    ' Actualizar visualización según estado
    Private Sub UpdateVisuals()
        If _isEnabled Then
            ' Tarjeta habilitada (fondo azul claro)
            pnlCategoryCard.BackColor = Color.FromArgb(240, 248, 255)
            lblCategoryName.ForeColor = Color.FromArgb(0, 120, 215)
        Else
            ' Tarjeta deshabilitada
            pnlCategoryCard.BackColor = Color.White
            lblCategoryName.ForeColor = Color.FromArgb(50, 50, 50)
        End If
    End Sub

    ' Eventos
    Private Sub ChkCategoryEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkCategoryEnabled.CheckedChanged
        ' The field is read back from the checkbox so that user clicks and property sets leave the
        ' field in the same state.
        _isEnabled = chkCategoryEnabled.Checked
        UpdateVisuals()
        RaiseEvent CategoryToggled(Me, e)
    End Sub

    ' Aplicar estilos del tema actual
    Public Sub ApplyThemeStyles()
        Try
            Dim temaActual = CallaviaStyleManager.Instance.ObtenerTemaActual()
            ' The theme's button color serves as the accent color for enabled cards.
            Dim buttonColor = CallaviaStyleManager.Instance.ObtenerColor(temaActual, TypeDefinitions.CallaviaElementType.Boton)

            ' Aplicar color de acento a elementos adecuados
            If _isEnabled Then
                pnlCategoryCard.BackColor = Color.FromArgb(240, 248, 255)
                ' This color lasts only until the next UpdateVisuals call, such as on mouse leave,
                ' which brings back the fixed blue.
                lblCategoryName.ForeColor = buttonColor
            End If
        Catch ex As Exception
            ' Ignorar errores al aplicar estilos para evitar problemas al inicio
        End Try
    End Sub

    ''' <summary>
    ''' The same hover rule is wired to both the panel's events and the control's own overrides, so
    ''' the tint appears whichever surface the pointer enters.
    ''' </summary>
    Private Sub PnlCategoryCard_MouseEnter(sender As Object, e As EventArgs) Handles pnlCategoryCard.MouseEnter
        If Not _isEnabled Then
            pnlCategoryCard.BackColor = Color.FromArgb(245, 245, 245)  ' Ligera variación al pasar el mouse
        End If
    End Sub

    Private Sub PnlCategoryCard_MouseLeave(sender As Object, e As EventArgs) Handles pnlCategoryCard.MouseLeave
        UpdateVisuals()  ' Restaurar al estado correcto
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)
        If Not _isEnabled Then
            pnlCategoryCard.BackColor = Color.FromArgb(245, 245, 245)  ' Ligera variación al pasar el mouse
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        UpdateVisuals()  ' Restaurar al estado correcto
    End Sub
End Class
