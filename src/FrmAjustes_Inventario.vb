' Matches up a month's inventory movements so that a damage record ("Ajuste-Daño") for one supply
' can be offset against an entry record ("Ajuste-Entrada"). The two combos pick the supplies, and
' the two grids list that month's damage and entry movements. Confirming either nets the two
' selected rows into one ("Ajuste") or deletes both when prices and quantities cancel ("Canje").
' Every query is built in the shared Instruccion variable just before the Fun_ call that runs it,
' so an assignment and its call must stay together. Option Compare Text makes comparisons such as
' Cmb_Tipo.Text = "Ajuste" ignore case.
Option Compare Text

Public Class FrmAjustes_Inventario
    Inherits DpiFormBaseOptimized

    Public Sub New()
        InitializeComponent()
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    Private Sub Frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form
        Buscar.ForeColor = Color_Label
        Buscar.BackColor = Color_Form

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label
        ' "Ajuste" is the default mode, and Cmb_Insumo2 starts disabled because in that mode
        ' Cmbs_Leave copies Cmb_Insumo's text into it.
        Cmb_Tipo.Items.Add("Canje")
        Cmb_Tipo.Items.Add("Ajuste")
        Cmb_Tipo.Text = "Ajuste"
        Cmb_Insumo2.Enabled = False


        ' The period defaults to the current month and year.
        Nup_Mes.Value = Date.Now.Month
        Nup_Año.Value = Date.Now.Year
        LlenarCombo()
        LlenarGrid()
    End Sub
    ''' <summary>
    ''' The same query is rebuilt before each combo load because Fun_Cargar_Combo_Box reads
    ''' Instruccion. In "Canje" mode both lists keep only supplies whose Inventario_Directo is
    ''' 'True'.
    ''' </summary>
    Private Sub LlenarCombo()
        Instruccion = "SELECT INSUMO FROM INSUMOS"
        If Cmb_Tipo.Text = "Canje" Then Instruccion &= " WHERE Inventario_Directo = 'True'"
        Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")

        Instruccion = "SELECT INSUMO FROM INSUMOS"
        If Cmb_Tipo.Text = "Canje" Then Instruccion &= " WHERE Inventario_Directo = 'True'"
        Fun_Cargar_Combo_Box(Cmb_Insumo2, "Datos", "Insumo")
    End Sub
    Private Sub LlenarGrid()
        ' Only the month and year of this date reach the queries, so day 1 just makes a valid
        ' date.
        Dim Fecha As Date = New Date(CInt(Nup_Año.Value), CInt(Nup_Mes.Value), 1)
        Dim Insumo As String = Cmb_Insumo.Text
        Dim Insumo2 As String = Cmb_Insumo2.Text
        Dim Tipo As String = Cmb_Tipo.Text

        ' The damage grid follows Cmb_Insumo. Replace doubles single quotes so a name containing
        ' an apostrophe stays inside the SQL literal.
        Instruccion = "SELECT * FROM Movimientos_Inventario "
        Instruccion &= " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
        Instruccion &= "AND Tipo = 'Ajuste-Daño' "
        Instruccion &= "AND Insumo = '" & Insumo.Replace("'", "''") & "' "
        Fun_Cargar_Tabla(Ajuste_Daños, "Registros")

        ' The entry grid follows Cmb_Insumo2, which holds the same supply as Cmb_Insumo in
        ' "Ajuste" mode.
        Instruccion = "SELECT * FROM Movimientos_Inventario "
        Instruccion &= " WHERE  MONTH(Fecha) =  " & Month(Fecha) & " AND  YEAR(Fecha) = " & Year(Fecha) & " "
        Instruccion &= "AND Tipo = 'Ajuste-Entrada' "
        Instruccion &= "AND Insumo = '" & Insumo2.Replace("'", "''") & "' "
        Fun_Cargar_Tabla(Ajuste_Entradas, "Registros")

    End Sub


    ''' <summary>
    ''' One Leave handler serves all three combos. It uses late binding on sender. A typed text that
    ''' matches no list item (SelectedIndex -1) is rejected, cleared and given focus again.
    ''' </summary>
    Private Sub Cmbs_Leave(sender As Object, e As EventArgs) Handles Cmb_Insumo.Leave, Cmb_Insumo2.Leave, Cmb_Tipo.Leave
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Selecciona una opcion valida", MsgBoxStyle.Critical, Nombre_Empresa)
            sender.ResetText()
            sender.Focus()
        ElseIf sender.Text <> "" And sender.name = "Cmb_Insumo" Then
            ' In "Ajuste" both grids must show the same supply, so the second combo mirrors the
            ' first. In "Canje" the product price is loaded for the later equality check.
            If Cmb_Tipo.Text = "Ajuste" Then
                Cmb_Insumo2.Text = Cmb_Insumo.Text
            Else
                Instruccion = "SELECT Precio " &
                                      "FROM Productos " &
                                      "WHERE Producto= '" & Cmb_Insumo.Text.Replace("'", "''") & "'"
                Fun_Cargar_Dato_Unico(Txt_Precio, "Datos", "0")
            End If
        ElseIf sender.Text <> "" And sender.name = "Cmb_Insumo2" Then
            If Cmb_Tipo.Text = "Canje" Then
                Instruccion = "SELECT Precio " &
                                  "FROM Productos " &
                                  "WHERE Producto= '" & Cmb_Insumo2.Text.Replace("'", "''") & "'"
                Fun_Cargar_Dato_Unico(Txt_Precio2, "Datos", "0")
            End If
        ElseIf sender.Text <> "" And sender.name = "Cmb_Tipo" Then
            ' A change of type clears both supplies, both prices and both grids, then reloads the
            ' combos, because the supply filter depends on the type.
            Cmb_Insumo.ResetText()
            Cmb_Insumo2.ResetText()
            Txt_Precio.Clear()
            Txt_Precio2.Clear()
            Ajuste_Entradas.DataSource = Nothing
            Ajuste_Daños.DataSource = Nothing
            LlenarCombo()

            If sender.text = "Ajuste" Then
                Cmb_Insumo2.Enabled = False
            Else
                Cmb_Insumo2.Enabled = True
            End If

        End If
    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        ' Both supplies are required. In "Ajuste" mode Cmb_Insumo2 is filled automatically when
        ' Cmb_Insumo is left.
        If Cmb_Insumo.Text <> "" And Cmb_Insumo2.Text <> "" Then
            LlenarGrid()
        Else
            MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
        End If
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        ' Both grids need rows, because the selected current row of each supplies the quantity and
        ' ID used below.
        If Ajuste_Entradas.RowCount > 0 And Ajuste_Daños.RowCount > 0 Then

            Dim Cantidad_Entradas As Integer = Ajuste_Entradas.Rows(Ajuste_Entradas.CurrentRow.Index).Cells("Cantidad").Value
            Dim Id_Entradas As String = Ajuste_Entradas.Rows(Ajuste_Entradas.CurrentRow.Index).Cells("ID").Value
            Dim Cantidad_Daños As Integer = Ajuste_Daños.Rows(Ajuste_Daños.CurrentRow.Index).Cells("Cantidad").Value
            Dim Id_Daños As String = Ajuste_Daños.Rows(Ajuste_Daños.CurrentRow.Index).Cells("ID").Value
            ' The quantities are added, so damage quantities carrying the opposite sign cancel
            ' entries. For example, entry 5 and damage -8 give -3, entry 10 and damage -4 give 6,
            ' and entry 4 and damage -4 give 0.
            Dim Diferencia As Integer = Cantidad_Entradas + Cantidad_Daños
            If Cmb_Tipo.Text = "Ajuste" Then
                ' With a negative net, as in the -3 example, the damage row keeps the net and the
                ' entry row is removed.
                If Diferencia < 0 Then
                    Instruccion = "UPDATE Movimientos_Inventario SET "
                    Instruccion &= "Cantidad = " & Diferencia & " "
                    Instruccion &= "WHERE ID = " & Id_Daños & " "
                    Fun_Ejecutar_Consulta("Registros")

                    Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & Id_Entradas & " "
                    Fun_Ejecutar_Consulta("Registros")

                ElseIf Diferencia > 0 Then
                    Instruccion = "UPDATE Movimientos_Inventario SET "
                    Instruccion &= "Cantidad = " & Diferencia & " "
                    Instruccion &= "WHERE ID = " & Id_Entradas & " "
                    Fun_Ejecutar_Consulta("Registros")

                    Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & Id_Daños & " "
                    Fun_Ejecutar_Consulta("Registros")
                ElseIf Diferencia = 0 Then
                    Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & Id_Entradas & " "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & Id_Daños & " "
                    Fun_Ejecutar_Consulta("Registros")
                End If
                ' Reloading the grids shows the merged or removed rows.
                LlenarGrid()
                MsgBox("Ajuste realizado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
            Else
                ' A swap needs the two price texts to be identical and the quantities to cancel,
                ' for example $100 and $100 with 4 and -4. The comparison is between the formatted
                ' strings, not numbers.
                If Txt_Precio.Text = Txt_Precio2.Text And Diferencia = 0 Then
                    Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & Id_Entradas & " "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & Id_Daños & " "
                    Fun_Ejecutar_Consulta("Registros")
                    LlenarGrid()
                    MsgBox("Canje realizado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                Else
                    MsgBox("Ambos precios y cantidades deben ser iguales para poder realizar el canje", MsgBoxStyle.Critical, Nombre_Empresa)
                    Cmb_Insumo.Focus()
                End If

            End If

        Else
            MsgBox("Faltan datos para poder realizar la confirmacion", MsgBoxStyle.Critical, Nombre_Empresa)
            Cmb_Insumo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The form is closed and then disposed explicitly.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The Enter key in the price and period fields goes to the shared Fun_Boton_Enter helper.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Precio.KeyPress, Txt_Precio2.KeyPress, Nup_Mes.KeyPress, Nup_Año.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    ''' <summary>
    ''' Arrow keys in the price boxes go to the shared Fun_Felchas_Direccion helper along with this
    ''' form.
    ''' </summary>
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Precio.KeyDown, Txt_Precio2.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Insumo.KeyDown, Cmb_Insumo2.KeyDown, Cmb_Tipo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    ''' <summary>
    ''' Each edit of a price box passes it to Fun_Formato_Moneda with the "$0" pattern. The text it
    ''' leaves is the text compared in the "Canje" check.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Precio.TextChanged, Txt_Precio2.TextChanged
        Fun_Formato_Moneda(sender, e, "$0")
    End Sub

End Class
