' Records inventory movements of supplies (entries, damages, waste and adjustments), lists one
' month of them, and keeps the stock and cost figures in Insumos, Insumos_Asignados and Productos
' in step with each movement. Every query is built as text in the shared Instruccion variable and
' then run by a helper against either the "Datos" or the "Registros" store, so each helper call
' must come right after Instruccion is set. Load fills the combos according to the user's
' permissions and shows the current month. Agregar_Click writes the movement and then recomputes
' stock and costs, while Eliminar_Click removes a movement and reverses its quantity unless its
' date has an Arqueo record. Option Compare Text makes string comparisons such as "Si" and
' "Entrada" case-insensitive.
Option Compare Text

Imports System.ComponentModel

Public Class FrmMovimientos
    Inherits DpiFormBaseOptimized

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent, so the form's controls already exist when the DPI
        ' settings are applied.
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub
    Private Sub FrmMovimientos_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '/// Propiedades de Colores.
        Lista_Insumos.DefaultCellStyle.SelectionBackColor = Color_Form

        Me.BackColor = Color_Fondo

        Agregar.ForeColor = Color_Label
        Agregar.BackColor = Color_Form

        Ajustar.ForeColor = Color_Label
        Ajustar.BackColor = Color_Form

        Buscar.ForeColor = Color_Label
        Buscar.BackColor = Color_Form

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        Label6.BackColor = Color_Form
        Label7.BackColor = Color_Form
        Label8.BackColor = Color_Form
        Label9.BackColor = Color_Form
        Label10.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label
        Label6.ForeColor = Color_Label
        Label7.ForeColor = Color_Label
        Label8.ForeColor = Color_Label
        Label9.ForeColor = Color_Label
        Label10.ForeColor = Color_Label

        '/// Relleno de los ComboBox
        Cmb_Tipo.Items.Add("Entrada")
        ' Permisos only appends items, so "Entrada" stays the first entry of Cmb_Tipo and can be
        ' set as the default on the next line.
        Permisos()

        Cmb_Tipo.Text = "Entrada"

        Cmb_Bus_Tipo.Items.Add("Entrada")
        Cmb_Bus_Tipo.Items.Add("Daño")
        Cmb_Bus_Tipo.Items.Add("Desperdicio")
        Cmb_Bus_Tipo.Items.Add("Ajuste-Entrada")
        Cmb_Bus_Tipo.Items.Add("Ajuste-Daño")

        ' Month and year start at today's values, so the first grid load shows the current month's
        ' movements.
        Nup_Mes.Value = Date.Now.Month
        Nup_Año.Value = Date.Now.Year

        '/// LLenado del funcionamiento del formulario
        LlenarCombo()
        LlenarGrid()

        '//  Verificacion de version 
        Restriccion = "Movimientos"
        ' Restriccion is set just before this call, which takes no arguments of its own.
        Restricciones.Restriccion_Version()
    End Sub
    Private Sub Permisos()
        ' All three checks read only the first row of Usuario_Permisos and test each flag against
        ' "Si".
        If Usuario_Permisos.Rows(0).Item("Ajustes_Inventario") = "Si" Then
            Cmb_Tipo.Items.Add("Desperdicio")
            Cmb_Tipo.Items.Add("Ajuste-Daño")
            Cmb_Tipo.Items.Add("Ajuste-Entrada")
        End If

        ' Without this permission, "Daño" is never offered and movements cannot be deleted from
        ' this form.
        If Usuario_Permisos.Rows(0).Item("Modificar_Daños") = "Si" Then
            Cmb_Tipo.Items.Add("Daño")
        Else
            Eliminar.Enabled = False
        End If

        If Usuario_Permisos.Rows(0).Item("Ajustes_Ventas") = "Si" Then
            Ajustar.Visible = True
        End If
    End Sub
    Private Sub LlenarCombo()
        ' Instruccion is assigned again before each load because the helper takes its query from
        ' that shared variable.
        Instruccion = "Select INSUMO FROM INSUMOS"
        Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")

        Instruccion = "Select INSUMO FROM INSUMOS"
        Fun_Cargar_Combo_Box(Cmb_Bus_Item, "Datos", "Insumo")
    End Sub

    Private Sub LlenarGrid()

        ' Only the month and year of this date reach the filter, for example month 3 gives
        ' MONTH(Fecha) = 3; the day is fixed at 1 just to build a valid date.
        Dim Fecha As Date = New Date(CInt(Nup_Año.Value), CInt(Nup_Mes.Value), 1)

        ' Single quotes are doubled so the text fits inside a quoted SQL literal, e.g. O'Neil
        ' becomes O''Neil; an empty filter adds no clause at all.
        Dim Bus_Copo As String = Replace(Cmb_Bus_Item.Text, "'", "''")
        Dim Bus_Tipo As String = Replace(Cmb_Bus_Tipo.Text, "'", "''")

        Instruccion = "Select * FROM Movimientos_Inventario "
        Instruccion += " WHERE  MONTH(Fecha) =  " & DateAndTime.Month(Fecha) & " And  Year(Fecha) = " & DateAndTime.Year(Fecha) & " "

        If Bus_Copo <> "" Then
            Instruccion += "And Insumo = '" & Bus_Copo & "' "
        End If

        If Bus_Tipo <> "" Then
            Instruccion += "AND Tipo = '" & Bus_Tipo & "' "
        End If

        Fun_Cargar_Tabla(Lista_Insumos, "Registros")

        Lista_Insumos.Columns("ID").Visible = False
        Lista_Insumos.Columns("Hora").Visible = True
        Lista_Insumos.Columns("Usuario").Visible = True

        ' Twelve-hour clock with an AM/PM designator.
        Lista_Insumos.Columns("Hora").DefaultCellStyle.Format = "hh:mm tt"

        ' The widths are given as strings and converted to Integer when assigned.
        Lista_Insumos.Columns("Insumo").Width = "200"
        Lista_Insumos.Columns("Cantidad").Width = "80"
        Lista_Insumos.Columns("Tipo").Width = "80"
        Lista_Insumos.Columns("Fecha").Width = "70"

        Lista_Insumos.Columns("Hora").Width = "60"
        Lista_Insumos.Columns("Usuario").Width = "80"

        ' The sort uses the hidden ID column; hiding a column does not stop the grid from sorting
        ' on it.
        Lista_Insumos.Sort(Lista_Insumos.Columns("ID"), ListSortDirection.Descending)
    End Sub

    Private Sub Buscar_Click(sender As Object, e As EventArgs) Handles Buscar.Click
        LlenarGrid()
    End Sub

    Private Sub Cmb_Insumo_Leave(sender As Object, e As EventArgs) Handles Cmb_Insumo.Leave

        ' Text typed into the combo that matches no list item is rejected, and the cost and price
        ' fields are cleared along with it.
        If sender.SelectedIndex = -1 And sender.Text <> "" Then
            MsgBox("Debes seleccionar una opcion valida", MsgBoxStyle.Information, Nombre_Empresa)

            sender.ResetText()
            Txt_Costo.Clear()
            Txt_Precio.Clear()
            sender.Focus()

            Exit Sub
        End If

        Dim Item_Actual = Replace(Cmb_Insumo.Text, "'", "''")

        '/// Inserción de Costo Automatico.
        Instruccion = "SELECT Costo FROM Insumos WHERE Insumo = '" & Item_Actual & "'"
        Fun_Cargar_Dato_Unico(Txt_Costo, "Datos", "0")

        ' The cost loaded from Insumos is shown as currency, e.g. 12500 becomes "$12,500" where
        ' the group separator is a comma.
        Txt_Costo.Text = Format(CDec(Txt_Costo.Text), "$#,##0")

        '/// Inserción de Precio Automatico.
        Instruccion = "SELECT Count(Insumo) FROM Insumos WHERE Insumo = '" & Item_Actual & "' AND Inventario_Directo = True"
        If Fun_Verificar_Consulta("Datos") = 1 Then
            Txt_Precio.Enabled = True
            Instruccion = "SELECT Precio FROM Productos WHERE Producto = '" & Item_Actual & "'"
            Fun_Cargar_Dato_Unico(Txt_Precio, "Datos", "0")

            Txt_Precio.Text = Format(CDec(Txt_Precio.Text), "$#,##0")
            ' Leaving here skips the lines below that disable and clear the price field.
            Exit Sub
        End If

        Txt_Precio.Enabled = False
        Txt_Precio.Clear()
    End Sub

    Private Sub Cmb_Tipo_Leave(sender As Object, e As EventArgs) Handles Cmb_Tipo.Leave
        Fun_Cmb_Leave(sender, e, "")

        ' Only "Entrada" lets the user type a cost; the price is re-enabled only if the supply
        ' lookup already filled it.
        If Cmb_Tipo.Text = "Entrada" Then
            Txt_Costo.Enabled = True
            Txt_Costo.Focus()

            If Txt_Precio.Text <> "" Then
                Txt_Precio.Enabled = True
            End If
        Else
            Txt_Costo.Enabled = False

            If Txt_Precio.Enabled = True Then
                Txt_Precio.Enabled = False
            End If

            ' For every other type, focus goes straight to Agregar because no cost or price is
            ' needed.
            Agregar.Focus()
        End If
    End Sub

    Private Sub Cmb_Tipo_Enter(sender As Object, e As KeyEventArgs) Handles Cmb_Tipo.KeyDown
        If e.KeyCode = Keys.Enter Then

            ' The Enter key applies the same check as leaving the combo, then sends TAB to move
            ' focus instead of running Cmb_Tipo_Leave's logic directly.
            If Cmb_Tipo.SelectedIndex = -1 And Cmb_Tipo.Text <> "" Then
                MsgBox("Selecione un Tipo Valido", MsgBoxStyle.Information, Nombre_Empresa)
                Cmb_Tipo.ResetText()
                Cmb_Tipo.Focus()
            Else

                If Cmb_Tipo.Text = "Entrada" Then
                    Txt_Costo.Enabled = True
                    SendKeys.Send("{TAB}")
                Else
                    Txt_Costo.Enabled = False
                    SendKeys.Send("{TAB}")
                End If
            End If

        End If
    End Sub

    Private Sub Txt_Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Costo.Leave, Txt_Precio.Leave
        ' Both texts are captured before Fun_Formato_Moneda reformats the field, so the comparison
        ' uses the values as typed, e.g. cost 500 and price 400 brings up the message and returns
        ' focus to the price.
        Dim Costo_Actual As String = Txt_Costo.Text
        Dim Precio_Actual As String = Txt_Precio.Text

        Fun_Formato_Moneda(sender, e, "")

        If Costo_Actual <> "" And Precio_Actual <> "" Then
            If CInt(Costo_Actual) > CInt(Precio_Actual) Then
                MsgBox("El Precio no puede ser inferior al Costo", MsgBoxStyle.Information, Nombre_Empresa)
                Txt_Precio.Focus()
            End If
        End If

    End Sub
    Private Sub Txt_GotFocus(sender As Object, e As EventArgs) Handles Txt_Costo.GotFocus, Txt_Precio.GotFocus
        If sender.text <> "" Then
            ' Strips the currency format for editing, turning a shown "$12,500" back into "12500";
            ' the "0" format also rounds away any decimals.
            sender.Text = Format(CDec(sender.Text), "0")
        End If
    End Sub

    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar.Click
        Try

            If Cmb_Insumo.Text <> "" And Txt_Cantidad.Text <> "" And Cmb_Tipo.Text <> "" Then


                Dim Fecha, Hora As Date
                Dim Tipo, Cantidad, Item As String
                Dim Costo, Precio As String

                Fecha = Dtp_Fecha.Value

                Hora = Date.Now.ToShortTimeString

                Tipo = Cmb_Tipo.Text
                Item = Replace(Cmb_Insumo.Text, "'", "''")

                ' Only "Entrada" and "Ajuste-Entrada" add stock; every other type is stored as a
                ' negative quantity, e.g. a Daño of 3 is saved as -3. For those other types, Costo
                ' and Precio stay Nothing, which VB compares as equal to "", so every later Costo
                ' <> "" test is false for them.
                If Tipo = "Entrada" Or Tipo = "Ajuste-Entrada" Then
                    Cantidad = CDec(Txt_Cantidad.Text)
                    Costo = Replace(Txt_Costo.Text, "'", "''")
                    Precio = Replace(Txt_Precio.Text, "'", "''")
                Else
                    Cantidad = CDec(Txt_Cantidad.Text) * -1
                End If

                Fecha = Format(Fecha, "dd/MM/yyyy")

                Instruccion = "INSERT INTO Movimientos_Inventario (Insumo, Fecha, Cantidad, Tipo, Hora, Usuario)"
                Instruccion += " VALUES ('" & Item & "','" & Fecha & "','" & Cantidad & "','" & Replace(Tipo, "'", "''") & "','" & Hora & "','" & Replace(Usuario, "'", "''") & "')"

                ' The movement row is written to "Registros" before any stock in "Datos" is
                ' changed.
                Fun_Ejecutar_Consulta("Registros")

                Dim Elemento_es_compuesto As String
                Dim Inventario_Actual As Double

                Instruccion = "SELECT Inventario, Inventario_Directo FROM Insumos WHERE Insumo = '" & Item & "'"
                Comando.Connection = Conexion_Datos
                Comando.CommandText = Instruccion
                Lector = Comando.ExecuteReader

                If Lector.HasRows Then
                    While Lector.Read
                        ' The new stock is the stored stock plus the signed quantity, e.g. 20 +
                        ' (-3) = 17. If no supply row is found, Inventario_Actual stays 0, and
                        ' with several rows the last one read wins.
                        Inventario_Actual = Lector.GetValue(0) + Cantidad
                        Elemento_es_compuesto = Lector.GetValue(1)
                    End While
                End If

                ' The reader must be closed before the helpers run further commands on the data
                ' connection.
                Lector.Close()

                Instruccion = "UPDATE Insumos SET "
                ' The UPDATE writes the absolute value computed above, not a relative change.
                Instruccion += "Inventario = '" & Inventario_Actual & "' "

                If Tipo = "Entrada" And Costo <> "" Then
                    Instruccion += ", Costo = '" & Costo & "' "
                End If

                Instruccion += "WHERE Insumo = '" & Item & "' "

                Fun_Ejecutar_Consulta("Datos")

                If Tipo = "Entrada" And Costo <> "" Then

                    ' A new entry cost is copied to every assignment of this supply, and each
                    ' row's Total is recomputed as its own Cantidad times that cost.
                    Instruccion = "UPDATE Insumos_Asignados SET "
                    Instruccion += "Costo = '" & Costo & "', "
                    Instruccion += "Total = Cantidad * '" & Costo & "' "
                    Instruccion += "WHERE Insumo = '" & Item & "' "

                    Fun_Ejecutar_Consulta("Datos")

                End If

                ' Inventario_Directo comes back as a value whose text is "True". When it is, the
                ' product with the same name receives the same stock and, on "Entrada", the new
                ' cost and price.
                If Elemento_es_compuesto = "True" Then
                    Dim Adicional As Integer

                    Instruccion = "UPDATE Productos SET "
                    Instruccion += "Inventario = '" & Inventario_Actual & "' "

                    If Tipo = "Entrada" Then

                        If Costo <> "" Then
                            Instruccion += ", Costo = '" & Costo & "' "
                            Adicional = 1
                        End If

                        If Precio <> "" Then
                            ' Adicional adds the separating comma only when a cost was already
                            ' appended, giving e.g. "Inventario = '17' , Costo = '500' ,  Precio =
                            ' '900' ".
                            If Adicional = 1 Then
                                Instruccion = Instruccion & ", "
                            End If

                            Instruccion += " Precio = '" & Precio & "' "
                        End If
                    End If

                    Instruccion += "WHERE Producto = '" & Item & "' "

                    Fun_Ejecutar_Consulta("Datos")
                End If

                ' This recalculates product cost as the sum of the Total column of its assigned
                ' supplies. It runs for every product that uses this supply.
                If Costo <> "" Then
                    Try
                        Dim dt As New DataTable
                        Instruccion = "Select Producto FROM Insumos_Asignados "
                        Instruccion += " WHERE Insumo = '" & Item & "' GROUP BY Producto "
                        dt = Fun_Cargar_Datos_Multiples("Datos")

                        If dt.Rows.Count > 0 Then
                            For Each row As DataRow In dt.Rows
                                Dim Producto_Primario As String

                                Producto_Primario = Replace(row(0), "'", "''")

                                Instruccion = "Select SUM(Total) FROM Insumos_Asignados "
                                Instruccion += " WHERE Producto = '" & Producto_Primario & "' "

                                Dim Vector As New Object
                                Dim Costo_Final As Integer

                                Vector = Fun_Cargar_Vector("Datos", 1)
                                ' The sum of Total is taken from the first element of the returned
                                ' vector; CInt rounds to the nearest whole number, with halves
                                ' going to the even one, so 1250.5 becomes 1250.
                                Costo_Final = CInt(Vector(0))

                                Instruccion = "UPDATE Productos SET "
                                Instruccion += "Costo ='" & Costo_Final & "' "
                                Instruccion += "WHERE Producto = '" & Producto_Primario & "'"

                                Fun_Ejecutar_Consulta("Datos")
                            Next
                            dt.Dispose()
                        End If
                    Catch ex As Exception
                        ' An error here is shown but does not stop the form reset and success
                        ' message below.
                        MsgBox(ex.ToString)
                    End Try
                End If


                Cmb_Insumo.ResetText()
                Txt_Cantidad.Clear()
                Txt_Costo.Clear()
                Txt_Precio.Clear()
                ' The price stays disabled until the next supply lookup enables it again.
                Txt_Precio.Enabled = False

                MsgBox("Item agregado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                LlenarGrid()
                Cmb_Insumo.Focus()

            Else
                MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
                Cmb_Insumo.Focus()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click
        If Lista_Insumos.Rows.Count > 0 Then

            Dim ID As Integer
            ' The movement ID is read from the first cell of the current row, and that row also
            ' supplies the supply name, quantity and type used further down.
            ID = Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells(0).Value

            '/// Verificacion de Fecha si tiene arqueo.
            Dim Fecha As Date

            Instruccion = "SELECT Fecha FROM Movimientos_Inventario "
            Instruccion += " WHERE  ID = " & ID

            Dim Vector As Object
            Vector = Fun_Cargar_Vector("Registros", 1)
            Fecha = Vector(0).ToString()
            ' Vector(0) is reused as a flag: it is cleared here and refilled only if an Arqueo row
            ' exists for the movement's date.
            Vector(0) = ""

            Instruccion = "SELECT Fecha FROM Arqueo "
            Instruccion += " WHERE  Fecha = @FechaInicio "

            If Fun_Consulta_Fecha("Registros", Fecha).Rows.Count > 0 Then
                ' The date query runs once to test for rows and again to read the first value.
                Vector(0) = Fun_Consulta_Fecha("Registros", Fecha).Rows(0)(0).ToString()
            End If

            If Vector(0) <> "" Then
                MsgBox("Este movimiento no puede eliminarse, ya que ha sido arqueado", MsgBoxStyle.Critical, Nombre_Empresa)
                Exit Sub
            End If

            If MsgBox("¿Esta seguro que desea eliminar el item?", vbInformation + vbYesNo, Nombre_Empresa) = vbYes Then
                Dim Insumo As String
                Dim Cantidad As Double
                Dim Tipo As String

                Insumo = Replace(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Insumo").Value, "'", "''")
                Cantidad = CDec(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Cantidad").Value)
                Tipo = Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Tipo").Value

                Instruccion = "DELETE Id FROM Movimientos_Inventario WHERE Id = " & ID & " "
                Fun_Ejecutar_Consulta("Registros")

                ' Negating the stored quantity reverses the movement: a Daño saved as -3 adds 3
                ' back, and an Entrada of 5 removes 5.
                Cantidad = Cantidad * -1

                Instruccion = "UPDATE Insumos SET "
                ' Unlike Agregar_Click, this update is relative to whatever stock is currently
                ' stored; only Insumos is adjusted here.
                Instruccion += "Inventario = Inventario + ('" & Cantidad & "') "
                Instruccion += "WHERE Insumo = '" & Insumo & "' "

                Fun_Ejecutar_Consulta("Datos")

                LlenarGrid()
            End If
        End If
    End Sub

    Private Sub Ajustar_Click(sender As Object, e As EventArgs) Handles Ajustar.Click
        ' Opens modally, so this form waits until the adjustments window closes.
        FrmAjustes_Inventario.ShowDialog()
    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Close()
        Dispose()
    End Sub

    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Dtp_Fecha.KeyPress, Txt_Cantidad.KeyPress, Txt_Costo.KeyPress, Txt_Precio.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Cantidad.KeyDown, Txt_Costo.KeyDown, Txt_Precio.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    ''' <summary>
    ''' Cost and price KeyPress events are also handled by Boton_Enter, so both handlers run for
    ''' every key pressed in those boxes.
    ''' </summary>
    Private Sub Solo_Numeros(sender As Object, e As KeyPressEventArgs) Handles Txt_Costo.KeyPress, Txt_Precio.KeyPress
        Fun_Solo_Numeros(sender, e)
    End Sub

    Private Sub Solo_Decimales(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress

        Fun_Solo_Decimales(sender, e, Decimales)

    End Sub

    ''' <summary>
    ''' Cmb_Tipo is left out because its KeyDown is handled by Cmb_Tipo_Enter.
    ''' </summary>
    Private Sub Cmb_Enter(sender As Object, e As KeyEventArgs) Handles Cmb_Insumo.KeyDown, Cmb_Bus_Item.KeyDown, Cmb_Bus_Tipo.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    ''' <summary>
    ''' Cmb_Tipo and Cmb_Insumo have their own Leave handlers, and Cmb_Tipo_Leave calls
    ''' Fun_Cmb_Leave itself.
    ''' </summary>
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Bus_Item.Leave, Cmb_Bus_Tipo.Leave
        Fun_Cmb_Leave(sender, e, "")
    End Sub
End Class
