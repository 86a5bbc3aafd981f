' Manages inventory settings in two modes picked in Cmb_Tipo: "Empaque" links a product to a
' packaging supply and a quantity in Configuracion_Inventario, and "Grupos" writes a group name
' into the product's Grupo column. Every database step first builds the shared Instruccion string
' and then calls a Fun_ helper, so that string must be set right before each call. Load, a change
' of mode, confirming and deleting all end by refilling the combos or the grid for the current
' mode. Option Compare Text makes the mode checks case-insensitive, so typing "grupos" still
' selects the group branch.
Option Compare Text

Public Class FrmConfiguracion_Inventario
    Inherits DpiFormBaseOptimized

    ''' <summary>
    ''' Builds the designer controls first and then applies the DPI settings to them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Configuración DPI optimizada
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    ''' <summary>
    ''' Applies the shared theme colours and starts in "Empaque" mode, so the first load shows
    ''' packaging rows.
    ''' </summary>
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form

        Gestion.ForeColor = Color_Label
        Gestion.BackColor = Color_Form

        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label

        Cmb_Tipo.Items.Add("Empaque")
        Cmb_Tipo.Items.Add("Grupos")
        Cmb_Tipo.Text = "Empaque"

        ' Clears the shared answer slot so an earlier dialog's result cannot affect a later
        ' delete.
        Respuesta(0) = Nothing

        LlenarCombo()
        LlenarGrid()
    End Sub
    ''' <summary>
    ''' Fills Cmb_Item with every product, and fills Cmb_Insumo with either packaging supplies or
    ''' group names, depending on the mode.
    ''' </summary>
    Private Sub LlenarCombo()
        Select Case Cmb_Tipo.Text
            Case "Empaque"
                Instruccion = "SELECT Producto FROM Productos"
                Call Fun_Cargar_Combo_Box(Cmb_Item, "Datos", "Producto")

                Instruccion = "SELECT INSUMO FROM INSUMOS"
                ' Lists only supplies whose names start with "Empaque" and whose
                ' Inventario_Directo flag is False.
                Instruccion = Instruccion & " WHERE Inventario_Directo = False AND Insumo LIKE 'Empaque%'"
                Call Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")

            Case "Grupos"
                Instruccion = "SELECT Producto FROM Productos"
                Call Fun_Cargar_Combo_Box(Cmb_Item, "Datos", "Producto")

                Instruccion = "SELECT Grupo FROM Grupos_Productos"
                Call Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Grupo")

        End Select

    End Sub
    ''' <summary>
    ''' In "Grupos" mode the grid lists products, not configuration rows, so only products with a
    ''' non-empty Grupo appear.
    ''' </summary>
    Private Sub LlenarGrid()

        Select Case Cmb_Tipo.Text
            Case "Empaque"
                Instruccion = "SELECT * FROM Configuracion_Inventario "
                Instruccion = Instruccion & " WHERE Tipo = 'Empaque' "
                Call Fun_Cargar_Tabla(Configuraciones, "Datos")
            Case "Grupos"
                Instruccion = "SELECT Producto, Grupo FROM Productos "
                Instruccion = Instruccion & " WHERE Grupo <> '' "
                Call Fun_Cargar_Tabla(Configuraciones, "Datos")
        End Select

        Configuraciones.AutoResizeColumns()

    End Sub

    Private Sub Gestion_Click(sender As Object, e As EventArgs) Handles Gestion.Click
        My.Forms.FrmGestion_Grupos.ShowDialog()
    End Sub
    ''' <summary>
    ''' Leaving the type combo toggles the group-management button and hides the quantity field in
    ''' "Grupos" mode, where no quantity is stored, and then reloads both lists.
    ''' </summary>
    Private Sub Cmb_Leave_Tipo(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave

        If Cmb_Tipo.Text = "Grupos" Then
            Gestion.Visible = True
            Label3.Text = "Grupo:      "
            Label2.Visible = False
            Txt_Cantidad.Visible = False
        Else
            Gestion.Visible = False
            Label3.Text = "Insumo:     "
            Label2.Visible = True
            Txt_Cantidad.Visible = True
        End If
        LlenarCombo()
        LlenarGrid()
    End Sub

    ''' <summary>
    ''' Grabs the current row index before any reload, so the selection can be put back afterwards.
    ''' </summary>
    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click

        Dim Fila As Integer
        If Configuraciones.CurrentRow Is Nothing Then Exit Sub
        Fila = Configuraciones.CurrentRow.Index

        Select Case Cmb_Tipo.Text
            Case "Empaque"
                Call Fun_Eliminar_Dato(Configuraciones, "ID", "Configuracion_Inventario", "ID", "Datos", "¿Esta seguro que desea eliminar el parametro seleccionado?", "No")
                ' The grid is reloaded only when the delete helper has left 1 in Respuesta(0).
                If Respuesta(0) = 1 Then
                    LlenarGrid()
                End If
                ' Reselects the ID cell at the old index only if that row still exists and is not
                ' row 0.
                If Fila > 0 AndAlso Fila < Configuraciones.Rows.Count Then
                    Configuraciones.Rows(Fila).Cells("ID").Selected = True
                End If
            Case "Grupos"
                Dim Producto As String

                ' Deleting in "Grupos" mode clears the product's Grupo, which drops it from the
                ' grid's Grupo <> '' filter.
                Producto = Configuraciones.Rows(Fila).Cells("Producto").Value

                Instruccion = "UPDATE Productos SET "
                Instruccion = Instruccion & "Grupo = '' "
                ' Doubling single quotes keeps a name with an apostrophe inside the SQL literal,
                ' for example O'Neil becomes O''Neil.
                Instruccion = Instruccion & "WHERE Producto = '" & Replace(Producto, "'", "''") & "'"
                Call Fun_Ejecutar_Consulta("Datos")

                LlenarGrid()

        End Select

    End Sub

    ''' <summary>
    ''' Nothing is saved unless every field shown for the mode is filled in; an empty mode matches
    ''' the first Case and does nothing.
    ''' </summary>
    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click

        Dim Item As String
        Dim Insumo As String
        Dim Cantidad As Integer
        Dim Tipo As String
        Dim Grupo As String

        Select Case Cmb_Tipo.Text
            Case Is = ""
            Case "Empaque"
                If Cmb_Item.Text <> "" And Cmb_Insumo.Text <> "" And Txt_Cantidad.Text <> "" Then
                    Tipo = Cmb_Tipo.Text
                    Item = Cmb_Item.Text
                    Insumo = Cmb_Insumo.Text
                    ' The text is converted implicitly to Integer, and Cantidad is then joined
                    ' into the SQL without quotes, as a numeric value.
                    Cantidad = Txt_Cantidad.Text

                    Instruccion = "INSERT INTO Configuracion_Inventario (Item, Insumo, Cantidad, Tipo)"
                    Instruccion = Instruccion & " VALUES ('" & Replace(Item, "'", "''") & "','" & Replace(Insumo, "'", "''") & "'," & Cantidad & ",'" & Replace(Tipo, "'", "''") & "')"
                    Call Fun_Ejecutar_Consulta("Datos")
                    LlenarGrid()
                    MsgBox("Confiuracion realizada correctamente", vbInformation, Nombre_Empresa)
                End If
            Case "Grupos"
                If Cmb_Item.Text <> "" And Cmb_Insumo.Text <> "" Then
                    Item = Cmb_Item.Text
                    Grupo = Cmb_Insumo.Text

                    ' Assigning a group overwrites any group the product already had, so a product
                    ' belongs to one group at a time.
                    Instruccion = "UPDATE Productos SET "
                    Instruccion = Instruccion & "Grupo = '" & Replace(Grupo, "'", "''") & "' "
                    Instruccion = Instruccion & "WHERE Producto = '" & Replace(Item, "'", "''") & "'"
                    Call Fun_Ejecutar_Consulta("Datos")
                    LlenarGrid()
                    MsgBox("El producto fue asignado al grupo correctamente", vbInformation, Nombre_Empresa)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Resets the shared globals before closing, so the next form does not inherit this form's
    ''' answer or temporary value.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Respuesta(0) = Nothing
        Temporal = Nothing
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Txt_Cantidad.KeyPress has two handlers here: this one for the Enter key and
    ''' Solo_Numeros_Textos_KeyPress for numeric-only input.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress
        Call Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Cantidad.KeyDown
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Item.KeyDown, Cmb_Insumo.KeyDown, Cmb_Tipo.KeyDown
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    ''' <summary>
    ''' Cmb_Tipo.Leave is also handled by Cmb_Leave_Tipo, so leaving it runs both the shared leave
    ''' helper and the mode switch.
    ''' </summary>
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Item.Leave, Cmb_Insumo.Leave, Cmb_Tipo.Leave
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub
    Private Sub Solo_Numeros_Textos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress
        Call Fun_Solo_Numeros(sender, e)
    End Sub

End Class
