Option Compare Text

Imports System.Data.OleDb

Public Class FrmSeparar

    Dim Fila As Integer
    Dim Cantidad As Integer

    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BackColor = Color_Fondo
        Fun_Alto_Filas(Mesa_Principal)
        Fun_Alto_Filas(Mesa_Traspaso)

        'Asignamos el color al texto de los Botones
        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form
        Pasar.ForeColor = Color_Label
        Pasar.BackColor = Color_Form
        Pasar_Todo.ForeColor = Color_Label
        Pasar_Todo.BackColor = Color_Form
        Regresar.ForeColor = Color_Label
        Regresar.BackColor = Color_Form
        Confirmar.ForeColor = Color_Label
        Confirmar.BackColor = Color_Form

        '---------------------------------------------
        ' Asignar color de fondo a los Labels', Combos y forms
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form
        '-------------------------------------------
        ' Asignar color al texto de los Labels
        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label

        LlenarGrid()
        LLenarMesas()

    End Sub
    Private Sub LlenarGrid()

        'Limpiamos el grid
        Mesa_Principal.Rows.Clear()

        'Añadimos las columnas al grid
        Mesa_Principal.Columns.Add("Producto", "Producto")
        Mesa_Principal.Columns.Add("Cantidad", "Cantidad")
        Mesa_Principal.Columns.Add("Precio", "Precio")
        Mesa_Principal.Columns.Add("Total", "Total")
        Mesa_Principal.Columns.Add("ID", "ID")
        Mesa_Principal.Columns.Add("ID_Venta", "ID_Venta")
        Mesa_Principal.Columns.Item("ID").Visible = False
        Mesa_Principal.Columns.Item("ID_Venta").Visible = False
        ' Formato de separacion de Miles
        Mesa_Principal.Columns("Total").DefaultCellStyle.Format = "c0"
        Mesa_Principal.Columns("Precio").DefaultCellStyle.Format = "c0"
        ' Alineacion de columnas
        Mesa_Principal.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Mesa_Principal.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Mesa_Principal.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Mesa_Principal.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        'Asignar Ancho de columna 
        Mesa_Principal.Columns("Producto").Width = 220
        Mesa_Principal.Columns("Cantidad").Width = 60
        Mesa_Principal.Columns("Precio").Width = 100
        Mesa_Principal.Columns("Total").Width = 140
        'Hacemos que las columnas Producto, Precio y Total no sean editables
        Mesa_Principal.Columns("Producto").ReadOnly = True
        Mesa_Principal.Columns("Precio").ReadOnly = True
        Mesa_Principal.Columns("Total").ReadOnly = True

        'Instruccion General
        Instruccion = "SELECT Producto, Cantidad, Precio, Total, ID, ID_Venta FROM Mesa WHERE Mesa = ?"


        ' Variables
        Dim Sql As New OleDbDataAdapter(Instruccion, Conexion_Datos)
        ' OLE DB matches "?" placeholders by position, not by name. Prefixing "" turns a Nothing
        ' table name into an empty string, so the parameter always has a value.
        Sql.SelectCommand.Parameters.AddWithValue("@Mesa", "" & Nombre_Mesa)
        Dim TablaMesa As New DataTable
        ' This local Fila hides the form-level Fila, so filling the grid does not change the row
        ' index used by Pasar and Regresar.
        Dim Fila As Integer = 0

        'Llenamos la tabla
        Sql.Fill(TablaMesa)
        'Proceso para llenar las filas
        For Each row As DataRow In TablaMesa.Rows
            Mesa_Principal.Rows.Add()
            ' Cell indexes 0 to 5 depend on the SELECT column order matching the order the grid
            ' columns were added.
            Mesa_Principal.Rows(Fila).Cells(0).Value = row(0)
            Mesa_Principal.Rows(Fila).Cells(1).Value = row(1)
            Mesa_Principal.Rows(Fila).Cells(2).Value = row(2)
            Mesa_Principal.Rows(Fila).Cells(3).Value = row(3)
            Mesa_Principal.Rows(Fila).Cells(4).Value = row(4)
            Mesa_Principal.Rows(Fila).Cells(5).Value = row(5)

            Fila = Fila + 1
        Next row


        'Limpiamos el grid
        Mesa_Traspaso.Rows.Clear()

        'Añadimos las columnas al grid
        Mesa_Traspaso.Columns.Add("Producto", "Producto")
        Mesa_Traspaso.Columns.Add("Cantidad", "Cantidad")
        Mesa_Traspaso.Columns.Add("Precio", "Precio")
        Mesa_Traspaso.Columns.Add("Total", "Total")
        Mesa_Traspaso.Columns.Add("ID", "ID")
        Mesa_Traspaso.Columns.Add("ID_Venta", "ID_Venta")
        Mesa_Traspaso.Columns.Item("ID").Visible = False
        Mesa_Traspaso.Columns.Item("ID_Venta").Visible = False
        ' Formato de separacion de Miles
        Mesa_Traspaso.Columns("Total").DefaultCellStyle.Format = "c0"
        Mesa_Traspaso.Columns("Precio").DefaultCellStyle.Format = "c0"
        ' Alineacion de columnas
        Mesa_Traspaso.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Mesa_Traspaso.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Mesa_Traspaso.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Mesa_Traspaso.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        'Asignar Ancho de columna 
        Mesa_Traspaso.Columns("Producto").Width = 220
        Mesa_Traspaso.Columns("Cantidad").Width = 60
        Mesa_Traspaso.Columns("Precio").Width = 100
        Mesa_Traspaso.Columns("Total").Width = 140
        'Hacemos que las columnas Producto, Precio y Total no sean editables
        Mesa_Traspaso.Columns("Producto").ReadOnly = True
        Mesa_Traspaso.Columns("Precio").ReadOnly = True
        Mesa_Traspaso.Columns("Total").ReadOnly = True

        Try
            'Instruccion General
            Instruccion = "SELECT SUM(Total) FROM Mesa WHERE Mesa = '" & Replace(Nombre_Mesa, "'", "''") & "'"
            Fun_Cargar_Dato_Unico(Txt_Total_Principal, "Datos", "0")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub
    Public Sub LLenarMesas()


        Dim Inicio As Integer
        Dim Final As Integer
        Dim Mesa As Integer

        ' Ciclo for para llenar la lista de mesas por la cantidad que se asigne (Es fija)
        Final = Cantidad_Mesas - 1
        For Inicio = 0 To Final
            'Agregamos Los Datos Al Combo (Las Filas Empiezan En 0)
            If Inicio = 0 Then
                Cmb_Mesa.Items.Add("Caja")
            Else
                Cmb_Mesa.Items.Add(Inicio)
            End If
        Next Inicio


        'Llamamos a la instruccion para Buscar los datos 
        Instruccion = "SELECT Mesa FROM Mesa"
        'Agrupamos toda la tabla Por el Campo Mesa
        Instruccion += " GROUP By Mesa "

        Dim Datos As DataTable = Fun_Cargar_Datos_Multiples("Datos")

        'Recorre la consulta de la base de datos, siempre que la consulta tenga algun resultado
        For Mesa = 0 To Datos.Rows.Count - 1

            ' Extrae el numero de la mesa revisada, para saber cuales se muestran en el combo

            If Mid(Datos.Rows(Mesa).Item(0).ToString(), 4, 5) = "0" Then
                ' Inicio is an Integer, so the text after "Mesa" is converted to a number.
                ' "Mesa05".Substring(4) gives "05", which becomes 5.
                Inicio = Datos.Rows(Mesa).Item(0).ToString().Substring(5)
            Else
                Inicio = Datos.Rows(Mesa).Item(0).ToString().Substring(4)
            End If
            ' Cuando encuentre una mesa la va buscando y comparando con las posiciones del 
            ' combo para asi poder remover las que ya tienen datos.
            If Datos.Rows(Mesa).Item(0).ToString() = "Mesa00" Then
                Cmb_Mesa.Items.Remove("Caja")
            Else
                'Completamos los valores de las mesas recorriendo el Bucle
                Cmb_Mesa.Items.Remove(Inicio)
            End If
        Next Mesa


    End Sub
    Private Sub Pasar_Click(sender As Object, e As EventArgs) Handles Pasar.Click

        Fila = Mesa_Traspaso.Rows.Count
        ' The spinner's limit is the current row's quantity, however the row was selected; a
        ' higher value drops to it.
        If Mesa_Principal.CurrentRow IsNot Nothing Then Nup_Cantidad.Maximum = Mesa_Principal.CurrentRow.Cells("Cantidad").Value
        ' The spinner text is converted to Integer here. The spinner's Minimum of 1 keeps it above
        ' zero.
        Cantidad = Nup_Cantidad.Text

        If Cantidad > 0 And Mesa_Principal.Rows.Count > 0 Then

            Mesa_Traspaso.Rows.Add()

            ' Every Pasar adds a new row to the transfer grid, even for a product already moved.
            ' Repeated moves of one item show up as separate rows.
            Mesa_Traspaso.Rows(Fila).Cells(0).Value = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Producto").Value
            Mesa_Traspaso.Rows(Fila).Cells(1).Value = Cantidad
            Mesa_Traspaso.Rows(Fila).Cells(2).Value = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Precio").Value
            ' For example, moving 3 at a Precio of 2500 puts 7500 in Total.
            Mesa_Traspaso.Rows(Fila).Cells(3).Value = Cantidad * Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Precio").Value
            Mesa_Traspaso.Rows(Fila).Cells(4).Value = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("ID").Value
            Mesa_Traspaso.Rows(Fila).Cells(5).Value = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("ID_Venta").Value

            ' A partial move keeps the row and recalculates it. With 5 ordered and 2 moved, 3
            ' remain and Total becomes 3 × Precio. Moving the full quantity removes the row.
            If Cantidad <> Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Cantidad").Value Then

                Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Cantidad").Value -= Cantidad
                Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Total").Value = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Cantidad").Value * Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Precio").Value

            Else
                Mesa_Principal.Rows.Remove(Mesa_Principal.CurrentRow)
            End If

            ' This runs after the row is changed or removed, so the spinner limit follows whatever
            ' row is current now.
            Actualizar_Cantidad()
            Calcular_Totales()

        End If
    End Sub
    Private Sub Pasar_Todo_Click(sender As Object, e As EventArgs) Handles Pasar_Todo.Click
        For Each _Fila As DataGridViewRow In Mesa_Principal.Rows.Cast(Of DataGridViewRow).ToList()
            Mesa_Principal.CurrentCell = _Fila.Cells(0)
            Actualizar_Cantidad()
            Pasar_Click(sender, e)
        Next
    End Sub
    Private Sub Regresar_Click(sender As Object, e As EventArgs) Handles Regresar.Click

        Fila = Mesa_Principal.Rows.Count

        If Mesa_Traspaso.Rows.Count > 0 Then

            Mesa_Principal.Rows.Add()

            ' The row comes back whole as a new row. It is not merged with a remaining partial row
            ' of the same product, and the spinner limit is not refreshed here.
            Mesa_Principal.Rows(Fila).Cells(0).Value = Mesa_Traspaso.Rows(Mesa_Traspaso.CurrentRow.Index).Cells("Producto").Value
            Mesa_Principal.Rows(Fila).Cells(1).Value = Mesa_Traspaso.Rows(Mesa_Traspaso.CurrentRow.Index).Cells("Cantidad").Value
            Mesa_Principal.Rows(Fila).Cells(2).Value = Mesa_Traspaso.Rows(Mesa_Traspaso.CurrentRow.Index).Cells("Precio").Value
            Mesa_Principal.Rows(Fila).Cells(3).Value = Mesa_Traspaso.Rows(Mesa_Traspaso.CurrentRow.Index).Cells("Total").Value
            Mesa_Principal.Rows(Fila).Cells(4).Value = Mesa_Traspaso.Rows(Mesa_Traspaso.CurrentRow.Index).Cells("ID").Value
            Mesa_Principal.Rows(Fila).Cells(5).Value = Mesa_Traspaso.Rows(Mesa_Traspaso.CurrentRow.Index).Cells("ID_Venta").Value

            Mesa_Traspaso.Rows.Remove(Mesa_Traspaso.CurrentRow)

            Calcular_Totales()

        End If

    End Sub
    Private Sub Mesa_Principal_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Mesa_Principal.CellContentClick

        Actualizar_Cantidad()

    End Sub
    Private Sub Txt_Cantidad_TextChanged(sender As Object, e As EventArgs)
    End Sub
    Public Sub Actualizar_Cantidad()

        If Mesa_Principal.RowCount > 0 Then
            ' Maximum is set before Value, because NumericUpDown throws if Value is set above the
            ' current Maximum.
            Nup_Cantidad.Maximum = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Cantidad").Value
            Nup_Cantidad.Value = Mesa_Principal.Rows(Mesa_Principal.CurrentRow.Index).Cells("Cantidad").Value
        End If

    End Sub
    Public Sub Calcular_Totales()

        ' Totals are summed as Integer, so cell values become whole amounts, matching the "c0"
        ' display format.
        Dim Total As Integer = 0


        For Each dgr As DataGridViewRow In Mesa_Principal.Rows
            Total = Total + dgr.Cells("Total").Value
        Next
        ' Setting Text raises TextChanged, which sends the value through Formato_Moneda.
        Txt_Total_Principal.Text = Total

        Total = 0

        For Each dgr As DataGridViewRow In Mesa_Traspaso.Rows
            Total = Total + dgr.Cells("Total").Value
        Next
        Txt_Total_Separar.Text = Total

    End Sub
    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        'Se declaran las variables a utiliza en el ciclo
        Dim Producto As String
        Dim Id_Producto As Integer

        Dim Cantidad As Double
        Dim Precio As Integer
        Dim Total As Integer
        Dim ID_Venta As Integer
        Dim Num_Mesa As String


        'Trabajamos sobre la tabla de traspaso
        With Mesa_Traspaso

            ' Asignamos el numero de la mesa
            If Cmb_Mesa.Text = "" Then
                MsgBox("Seleccione la mesa de destino", vbInformation, Nombre_Empresa)
                Exit Sub
            ElseIf Cmb_Mesa.Text = "Caja" Then
                Num_Mesa = "Mesa00"
            ElseIf CInt(Cmb_Mesa.Text) > 0 And CInt(Cmb_Mesa.Text) < 10 Then
                ' Single digits are padded to match the stored names: 7 becomes "Mesa07", while 12
                ' becomes "Mesa12".
                Num_Mesa = "Mesa0" & Cmb_Mesa.Text
            Else
                Num_Mesa = "Mesa" & Cmb_Mesa.Text
            End If


            If .Rows.Count > 0 Then

                'Recorre todas las filas de la tabla de traspaso
                For Each row As DataGridViewRow In .Rows
                    'Se asigna el dato de cada fila
                    Producto = row.Cells("Producto").Value
                    Cantidad = row.Cells("Cantidad").Value
                    Precio = row.Cells("Precio").Value
                    Id_Producto = row.Cells("ID").Value
                    ' Total is recalculated from Cantidad × Precio rather than read from the
                    ' grid's Total cell.
                    Total = Cantidad * Precio
                    ID_Venta = row.Cells("ID_Venta").Value

                    'Se agrega la instruccion de insertar los datos
                    Instruccion = "INSERT INTO Mesa (PRODUCTO, CANTIDAD, PRECIO, TOTAL, ID, Mesa"
                    Instruccion += ", Estado"
                    Instruccion += ")"
                    'Se asignas lo valores de los datos a insertar
                    Instruccion += "VALUES ('" & Replace(Producto, "'", "''") & "','" & Cantidad & "','" & Precio
                    Instruccion += "','" & Total & "'," & Id_Producto & ",'" & Num_Mesa & "'"
                    Instruccion += ",'Nueva'"
                    Instruccion += ")"
                    'Se ejecuta insert
                    Fun_Ejecutar_Consulta("Datos")

                    ' La linea sale de la mesa de origen (por su ID_Venta): se descuenta y se borra si queda vacia
                    Comando.Parameters.Clear()
                    Comando.Parameters.AddWithValue("@Cantidad", Cantidad)
                    Comando.Parameters.AddWithValue("@Total", Total)
                    Comando.Parameters.AddWithValue("@ID_Venta", ID_Venta)
                    Instruccion = "UPDATE Mesa SET Cantidad = Cantidad - ?, Total = Total - ? WHERE ID_Venta = ?"
                    Fun_Ejecutar_Consulta("Datos")
                    Comando.Parameters.Clear()
                    Comando.Parameters.AddWithValue("@ID_Venta", ID_Venta)
                    Instruccion = "DELETE FROM Mesa WHERE ID_Venta = ? AND Cantidad <= 0"
                    Fun_Ejecutar_Consulta("Datos")
                    Comando.Parameters.Clear()

                Next
                'Limpiamos el grid
                Mesa_Traspaso.Rows.Clear()

            End If

        End With
    End Sub
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click

        Close()
        Dispose()

    End Sub
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Total_Separar.KeyPress
        Call Fun_Boton_Enter(sender, e, Nothing)
    End Sub
    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Total_Separar.KeyDown
        Call Fun_Felchas_Direccion(sender, e, Me)
    End Sub
    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Mesa.KeyDown
        Call Fun_Cmb_Enter(sender, e, Nothing)
    End Sub
    Private Sub Combo_Leave(sender As Object, e As EventArgs) Handles Cmb_Mesa.Leave
        Call Fun_Cmb_Leave(sender, e, "")
    End Sub
    Private Sub Solo_Numeros_Textos_KeyPress(sender As Object, e As KeyPressEventArgs)
        Call Fun_Solo_Numeros(sender, e)
    End Sub
    ''' <summary>
    ''' Both total boxes share this handler, so every change to either total is reformatted as
    ''' currency.
    ''' </summary>
    Private Sub Formato_Moneda(sender As Object, e As EventArgs) Handles Txt_Total_Separar.TextChanged, Txt_Total_Principal.TextChanged
        Fun_Formato_Moneda(sender, e, "")
    End Sub

End Class
