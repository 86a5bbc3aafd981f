' Shows internal stock movements for one month and year in a grid, optionally narrowed by product
' and by type (Refrigerio or Cortesia). On load the form takes its colors from shared palette
' values, fills its combos and loads the grid for the current month. The Buscar button reloads the
' grid using whatever the filter controls hold. LlenarGrid builds the query text in Instruccion,
' which is declared outside this form, and only then calls Fun_Cargar_Tabla to fill
' Lista_Movimientos.
Option Compare Text
Option Explicit On

Public Class FrmMovimientos_Internos
#Region "MOVER PANEL"

#End Region


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "CARGAR FORMULARIO"
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color_Fondo
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Activar_Anular.ForeColor = Color_Label
        Activar_Anular.BackColor = Color_Form_Oscuro

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label

        Cmb_Tipo.Items.Add("Refrigerio")
        Cmb_Tipo.Items.Add("Cortesia")

        ' Cmb_Tipo gets Refrigerio as its default, while the search combo Cmb_Bus_Tipo is left
        ' empty so the first load does not filter by type.
        Cmb_Tipo.Text = "Refrigerio"

        Cmb_Bus_Tipo.Items.Add("Refrigerio")
        Cmb_Bus_Tipo.Items.Add("Cortesia")

        ' Month and year must be set before LlenarGrid runs, because it reads them to build the
        ' date filter.
        Nup_Mes.Value = Date.Now.Month
        Nup_Año.Value = Date.Now.Year

        LlenarCombo()
        LlenarGrid()
    End Sub

#End Region

#Region "RUTINAS ESPECIALES"


    Private Sub LlenarCombo()


        ' Both product combos bind to the same Tabla_Sistema. ResetText clears the text shown
        ' after binding, so Cmb_Bus_Producto starts empty and the first load is not filtered by
        ' product.
        Cmb_Producto.DataSource = Tabla_Sistema
        Cmb_Producto.DisplayMember = "Producto"
        Cmb_Producto.ResetText()

        Cmb_Bus_Producto.DataSource = Tabla_Sistema
        Cmb_Bus_Producto.DisplayMember = "Producto"
        Cmb_Bus_Producto.ResetText()

    End Sub
    Private Sub LlenarGrid()

        ' The date is built from year, month and day 1, so it does not depend on the culture;
        ' month 3 and year 2024 give 1 March
        ' 2024.
        Dim Fecha As Date = New Date(CInt(Nup_Año.Value), CInt(Nup_Mes.Value), 1)
        Dim Consulnombre As String
        Dim Cosulttipo As String

        Consulnombre = Cmb_Bus_Producto.Text
        Cosulttipo = Cmb_Bus_Tipo.Text


        ' For March 2024 with type Cortesia, the text ends "WHERE MONTH(Fecha) = 3 And Year(Fecha)
        ' = 2024 AND Tipo = 'Cortesia' ".
        Instruccion = "Select * FROM Movimientos_Internos "

        Instruccion = Instruccion & " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " And  Year(Fecha) = " & Year(Fecha) & " "

        ' Under Option Compare Text these comparisons ignore case, and an empty combo adds no
        ' condition. Single quotes in a value are doubled, so a name containing an apostrophe
        ' stays one SQL literal.
        If Consulnombre <> "" Then
            Instruccion = Instruccion & "And Producto = '" & Replace(Consulnombre, "'", "''") & "' "
        End If

        If Not Cosulttipo = "" Then
            Instruccion = Instruccion & "AND Tipo = '" & Replace(Cosulttipo, "'", "''") & "' "
        End If
        Fun_Cargar_Tabla(Lista_Movimientos, "Registros")

        ' These column names must match the columns the query returns, since Columns.Item fails on
        ' a missing name.
        Lista_Movimientos.Columns.Item("ID").Visible = False
        Lista_Movimientos.Columns.Item("Hora").Visible = True
        Lista_Movimientos.Columns.Item("Usuario").Visible = True

        Lista_Movimientos.Columns.Item("Hora").DefaultCellStyle.Format = "hh:mm tt"

        Lista_Movimientos.Columns.Item("Producto").Width = "200"
        Lista_Movimientos.Columns.Item("Cantidad").Width = "80"
        Lista_Movimientos.Columns.Item("Tipo").Width = "80"
        Lista_Movimientos.Columns.Item("Estado").Width = "80"
        Lista_Movimientos.Columns.Item("Fecha").Width = "70"
        Lista_Movimientos.Columns.Item("Hora").Width = "60"
        Lista_Movimientos.Columns.Item("Usuario").Width = "80"

        ' Sorting by ID descending puts the highest IDs first, even though the ID column is
        ' hidden.
        Lista_Movimientos.Sort(Lista_Movimientos.Columns("ID"), System.ComponentModel.ListSortDirection.Descending)

    End Sub
#End Region

#Region "EVENTOS TOOLSTRIP"


    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Dispose()
        Me.Close()
    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        LlenarGrid()
    End Sub

#End Region

#Region "EVENTOS TEXT BOX"


    ''' <summary>
    ''' Key presses in TextBox1 and Cmb_Tipo are handed to shared helpers, so this form adds no key
    ''' handling of its own.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub
#End Region


#Region "EVENTOS COMBO BOX"


#End Region

#Region "COMBOS"

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Tipo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub

#End Region

End Class
