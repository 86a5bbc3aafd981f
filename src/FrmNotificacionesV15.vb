' Shows a read-only list of the owner's alerts from the last 30 days in the base listing form's
' grid and detail boxes. On load it first checks NotificacionesPropietarioService.PuedeVerBandeja
' and closes the form if that returns false. Otherwise it initializes the base form, loads the
' alerts and then shows the form, in that order. CargarAlertas binds the service's DataTable to
' ListaItems, sizes the columns and updates the total label. CargarDatosDesdeFila copies a row's
' Tipo, Alerta and Detalle cells into the text boxes. SaveItem returns -1, and DeleteItem and
' LoadItemDetails are empty.
Partial Public Class FrmNotificacionesV15
    Inherits Callavia.FrmBaseListadoVisual

    Private TxtTipo As TextBox
    Private TxtAlerta As TextBox
    Private TxtDetalle As TextBox

    Protected Overrides Function ObtenerTituloFormulario() As String
        Return "Notificaciones del propietario"
    End Function

    Protected Overrides Function ObtenerNombreItem() As String
        Return "alerta"
    End Function

    Protected Overrides Sub ConfigurarCamposDetalle()
        TxtTipo = AgregarCampoTexto("Tipo:")
        TxtAlerta = AgregarCampoTexto("Alerta:")
        TxtDetalle = AgregarCampoTexto("Detalle:")

        TxtTipo.ReadOnly = True
        TxtAlerta.ReadOnly = True
        TxtDetalle.ReadOnly = True
    End Sub

    Protected Overrides Sub ConfigurarColumnasGrid()
        ' Each column is checked with Contains because the columns come from whatever DataTable
        ' the service returns, so a missing column is skipped instead of failing.
        If ListaItems.Columns.Contains("Fecha") Then
            ListaItems.Columns("Fecha").Width = 100
        End If
        If ListaItems.Columns.Contains("Tipo") Then
            ListaItems.Columns("Tipo").Width = 140
        End If
        If ListaItems.Columns.Contains("Alerta") Then
            ListaItems.Columns("Alerta").Width = 220
        End If
        If ListaItems.Columns.Contains("Detalle") Then
            ' Detalle takes whatever width the three fixed columns leave.
            ListaItems.Columns("Detalle").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
    End Sub

    Protected Overrides Sub CargarDatosDesdeFila(row As DataGridViewRow)
        If row Is Nothing Then Return
        TxtTipo.Text = ValorCelda(row, "Tipo")
        TxtAlerta.Text = ValorCelda(row, "Alerta")
        TxtDetalle.Text = ValorCelda(row, "Detalle")
    End Sub

    Protected Overrides Function ValidarCamposRequeridos() As String
        Return ""
    End Function

    Protected Overrides Sub LimpiarCamposDetalle()
        TxtTipo.Clear()
        TxtAlerta.Clear()
        TxtDetalle.Clear()
    End Sub

    ''' <summary>
    ''' The flag is ignored, so the boxes stay read-only whether the base asks to enable or disable
    ''' them.
    ''' </summary>
    Protected Overrides Sub SetCamposDetalleHabilitados(habilitado As Boolean)
        TxtTipo.ReadOnly = True
        TxtAlerta.ReadOnly = True
        TxtDetalle.ReadOnly = True
    End Sub

    ''' <summary>
    ''' The page number is ignored, and the full 30-day set is reloaded on every call.
    ''' </summary>
    Protected Overrides Sub LoadPage(page As Integer)
        CargarAlertas()
    End Sub

    Protected Overrides Sub LoadItemDetails(itemId As Integer)
    End Sub

    Protected Overrides Function SaveItem() As Integer
        Return -1
    End Function

    Protected Overrides Sub DeleteItem(itemId As Integer)
    End Sub

    ''' <summary>
    ''' The count comes from the bound grid rows, so it matches the last CargarAlertas result. Any
    ''' exception yields 0.
    ''' </summary>
    Protected Overrides Function GetTotalItems() As Integer
        Try
            If ListaItems IsNot Nothing AndAlso ListaItems.Rows IsNot Nothing Then
                Return ListaItems.Rows.Count
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns the cell text, or "" when the cell or its value is Nothing or the lookup throws, for
    ''' example on an unknown column name.
    ''' </summary>
    Private Shared Function ValorCelda(row As DataGridViewRow, columna As String) As String
        Try
            If row.Cells(columna) IsNot Nothing AndAlso row.Cells(columna).Value IsNot Nothing Then
                Return Convert.ToString(row.Cells(columna).Value)
            End If
        Catch
        End Try
        Return ""
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub FrmNotificacionesV15_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This check runs before InicializarFormularioBase, so a user without access never
        ' triggers the base setup or the alert query.
        If Not NotificacionesPropietarioService.PuedeVerBandeja() Then
            MessageBox.Show("Esta bandeja es exclusiva del propietario del negocio.", "Notificaciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Close()
            Return
        End If

        InicializarFormularioBase()
        CargarAlertas()
        MostrarFormularioBase()
    End Sub

    Private Sub CargarAlertas()
        Try
            ' The 30 passed here must match the "30 dias" wording in the label below.
            Dim dt As DataTable = NotificacionesPropietarioService.ObtenerAlertas(30)
            ListaItems.DataSource = dt
            ConfigurarColumnasGrid()

            If lblTotal IsNot Nothing Then
                ' For example, 3 rows give "3 alerta(s) en los ultimos 30 dias", and 0 rows give
                ' the no-news text.
                lblTotal.Text = If(dt.Rows.Count = 0, "Sin novedades en los ultimos 30 dias", $"{dt.Rows.Count} alerta(s) en los ultimos 30 dias")
            End If
        Catch ex As Exception
            ' A failure in the query, the binding or the column setup is reported here instead of
            ' propagating out of the Load handler.
            MessageBox.Show("No se pudieron cargar las notificaciones: " & ex.Message, "Notificaciones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
