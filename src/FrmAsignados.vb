' Links products that are not direct-inventory to their supplies (insumos), each with a quantity,
' unit cost and running total. It also keeps a per-product summary of assignment count, cost,
' price, profit and margin. Loading styles the controls, fills both combos and builds the summary
' grid. Picking a product, from the grid or the combo, loads its detail list and recomputes its
' cost, writing the sum back to Productos. Adding or deleting refreshes the detail first and then
' the summary. Every query is built in the shared Instruccion variable just before the Fun_ helper
' that runs it, so the two lines must stay together.
Option Compare Text

Public Class FrmAsignados
    Inherits DpiFormBaseOptimized

    Sub New()
        ' Llamada requerida por el Diseñador
        InitializeComponent()
        ' Configuración DPI OPTIMIZADA - Compatible con DpiFormBaseOptimized
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_GRANDE, False)
    End Sub

    Private Sub FrmAsignados_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '--DataGrid---------------------------------------

        Lista_Asignados.DefaultCellStyle.SelectionBackColor = Color_Form
        '--Formulario--------------------------------------
        Me.BackColor = Color_Fondo
        '--Botones--------------------------------------
        Agregar.ForeColor = Color_Label
        Agregar.BackColor = Color_Form

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

        Eliminar.ForeColor = Color_Label
        Eliminar.BackColor = Color_Form_Oscuro

        '--Labels
        Label1.BackColor = Color_Form
        Label2.BackColor = Color_Form
        Label3.BackColor = Color_Form
        Label4.BackColor = Color_Form
        Label5.BackColor = Color_Form

        Label1.ForeColor = Color_Label
        Label2.ForeColor = Color_Label
        Label3.ForeColor = Color_Label
        Label4.ForeColor = Color_Label
        Label5.ForeColor = Color_Label

        LlenarCombo()
        LlenarGrid_Asignaciones()

        ' Restriccion is assigned before Restriccion_Version is called, so this order must be
        ' kept.
        Restriccion = "Insumos-Asignados"
        Restricciones.Restriccion_Version()
    End Sub

    Private Sub LlenarCombo()

        ' Same Inventario_Directo = False filter as the summary grid, so the combo and the grid
        ' list the same products.
        Instruccion = "SELECT Producto FROM Productos WHERE Inventario_Directo = False"
        Fun_Cargar_Combo_Box(Cmb_Producto, "Datos", "Producto")

        Instruccion = "SELECT Insumo FROM Insumos"
        Fun_Cargar_Combo_Box(Cmb_Insumo, "Datos", "Insumo")
    End Sub

    Private Sub LlenarGrid_Asignaciones()
        ' Old columns are removed so the reloaded table's columns replace them instead of piling
        ' up.
        Productos.Columns.Clear()

        ' The LEFT JOIN keeps products with no assignments: COUNT gives 0 for them and SUM gives
        ' Null, which the NullValue settings below show as "0". For price 10000 and cost 6000,
        ' Utilidad is 4000 and Porcentaje is 0.4, shown as a percentage.
        Instruccion = "Select Productos.Producto as Producto, COUNT(Insumos_Asignados.Producto) As Asignaciones, SUM(Insumos_Asignados.Total) AS Costo, Productos.Precio as Precio, "
        Instruccion &= " (Precio - Costo) AS Utilidad, Utilidad/Precio as Porcentaje "
        Instruccion &= "FROM Productos LEFT JOIN Insumos_Asignados "
        Instruccion &= " ON Productos.Producto = Insumos_Asignados.Producto "
        Instruccion &= " WHERE Productos.Inventario_Directo = False GROUP BY Productos.Producto, Productos.Precio"
        Fun_Cargar_Tabla(Productos, "Datos")

        Productos.Sort(Productos.Columns.Item("Producto"), System.ComponentModel.ListSortDirection.Ascending)
        Productos.DefaultCellStyle.NullValue = "0"
        ' "c0" shows currency without decimals.
        Productos.Columns("Costo").DefaultCellStyle.Format = "c0"
        Productos.Columns("Precio").DefaultCellStyle.Format = "c0"
        Productos.Columns("Utilidad").DefaultCellStyle.Format = "c0"
        Productos.Columns("Porcentaje").DefaultCellStyle.Format = "p"
        Productos.Columns("Porcentaje").DefaultCellStyle.NullValue = "0%"

        Productos.Columns("Producto").Width = 120
        Productos.Columns("Asignaciones").Width = 55
        Productos.Columns("Costo").Width = 50
        Productos.Columns("Precio").Width = 50
        Productos.Columns("Utilidad").Width = 50
        Productos.Columns("Porcentaje").Width = 60
    End Sub

    Private Sub LlenarGrid_Detalle()
        ' Doubling single quotes keeps names like O'Neil inside the SQL literal as O''Neil.
        Dim producto As String = Replace(Cmb_Producto.Text, "'", "''")

        Instruccion = "SELECT * FROM INSUMOS_ASIGNADOS WHERE PRODUCTO = '" & producto & "'"
        Fun_Cargar_Tabla(Lista_Asignados, "Datos")

        ' These indexes depend on the column order returned by SELECT *.
        Lista_Asignados.Columns.Item(0).Visible = False
        Lista_Asignados.Columns.Item(1).Visible = False
        Lista_Asignados.Columns.Item(2).Width = 250
        Lista_Asignados.Columns.Item(3).Width = 60
        Lista_Asignados.Columns("Costo").DefaultCellStyle.Format = "c0"
        Lista_Asignados.Columns("Total").DefaultCellStyle.Format = "c0"

        ' Every detail refresh also recomputes and saves the product cost, so just viewing a
        ' product updates Productos.Costo.
        Calcular_Costo()
    End Sub

    Private Sub Calcular_Costo()
        Dim texto As String
        Dim Num_Val As Integer = 0
        texto = Replace(Cmb_Producto.Text, "'", "''")

        Instruccion = "SELECT SUM(Total) FROM INSUMOS_ASIGNADOS WHERE PRODUCTO = '" & texto & "'"
        Fun_Cargar_Dato_Unico(Txt_Total, "Datos", "0")

        ' Implicit String-to-Integer conversion: a value of 2500.5 becomes 2500 by banker's
        ' rounding, and non-numeric text throws.
        Num_Val = Txt_Total.Text

        Instruccion = "UPDATE Productos SET "
        Instruccion &= "Costo ='" & Num_Val & "' "
        Instruccion &= "WHERE Producto = '" & texto & "'"
        Fun_Ejecutar_Consulta("Datos")

    End Sub

    Private Sub Productos_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Productos.CellClick
        ' The product name goes into the combo because LlenarGrid_Detalle and Calcular_Costo read
        ' Cmb_Producto.Text.
        Cmb_Producto.Text = Productos.Rows(Productos.CurrentRow.Index).Cells("Producto").Value
        LlenarGrid_Detalle()
    End Sub

    Private Sub Agregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Agregar.Click
        If Txt_Cantidad.Text <> "" And Cmb_Producto.Text <> "" And Cmb_Insumo.Text <> "" Then
            ' A zero quantity exits silently without saving.
            If Txt_Cantidad.Text = 0 Then Exit Sub
            Try
                Dim Cantidad, Costo, Total, Fila As Integer
                Dim Producto, Insumo As String

                Cantidad = Txt_Cantidad.Text
                Producto = Replace(Cmb_Producto.Text, "'", "''")
                Insumo = Replace(Cmb_Insumo.Text, "'", "''")
                Costo = Txt_Costo.Text
                ' The row index is captured before the summary grid is rebuilt, so the selection
                ' can be restored afterwards. With no current row this throws, and the Catch
                ' reports it.
                Fila = Productos.CurrentRow.Index

                ' Example: unit cost 1500 times quantity 3 gives a Total of 4500.
                Total = Costo * Cantidad
                'Verificación de Datos
                Instruccion = "SELECT Count(Insumo) FROM Insumos_Asignados WHERE Producto = '" & Producto & "' AND Insumo = '" & Insumo & "'"
                ' No existing pair means a new row is inserted; otherwise the existing row is
                ' accumulated.
                If Fun_Verificar_Consulta("Datos") = 0 Then
                    'Creación Datos 
                    Instruccion = "INSERT INTO INSUMOS_ASIGNADOS (PRODUCTO,INSUMO, CANTIDAD, Costo, Total) "
                    Instruccion &= "VALUES ('" & Producto & "','" & Insumo & "'," & Cantidad & ",'" & Costo & "','" & Total & "')"
                    Fun_Ejecutar_Consulta("Datos")
                Else
                    'Actualización de Datos
                    Instruccion = "UPDATE INSUMOS_ASIGNADOS SET "
                    ' Quantity and total add onto the stored values, while the unit cost is
                    ' overwritten. Example: 2 units with total 3000, plus 3 more at 1500, gives 5
                    ' units, total 7500 and cost 1500.
                    Instruccion &= "CANTIDAD = Cantidad + " & Cantidad & ", "
                    Instruccion &= "Costo ='" & Costo & "', "
                    Instruccion &= "Total = Total + '" & Total & "' "
                    Instruccion &= "WHERE PRODUCTO ='" & Producto & "' AND INSUMO ='" & Insumo & "' "
                    Fun_Ejecutar_Consulta("Datos")
                End If
19:             LlenarGrid_Detalle()
                Cmb_Insumo.ResetText()
                Txt_Cantidad.Clear()
                Txt_Costo.Clear()
                Cmb_Producto.Focus()
                ' The summary is rebuilt after the detail because Calcular_Costo has just changed
                ' Productos.Costo.
                LlenarGrid_Asignaciones()
                Productos.Rows(Fila).Cells("Producto").Selected = True
                MsgBox("Item asignado correctamente", MsgBoxStyle.Information, Nombre_Empresa)
            Catch ex As Exception
                ' Shows the full exception text, including the stack trace.
                MsgBox(ex.ToString)
            End Try
        End If
    End Sub

    Private Sub Cmb_Producto_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cmb_Producto.Leave
        Fun_Cmb_Leave(sender, e, "Seleccione un producto valido")
        If Cmb_Producto.Text <> "" Then
            Try
                ' Any failure while loading the detail or saving the cost is reported as missing
                ' product configuration.
                LlenarGrid_Detalle()
            Catch ex As Exception
                MsgBox("Faltan datos del Producto por configurar", MsgBoxStyle.Information, Nombre_Empresa)
            End Try
        End If
    End Sub

    Private Sub Cmb_Insumo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cmb_Insumo.Leave
        Fun_Cmb_Leave(sender, e, "Seleccione un Insumo valido")
        '--Solicitamos el costo del insumo
        Instruccion = "SELECT Costo FROM Insumos WHERE Insumo = '" & Replace(Cmb_Insumo.Text, "'", "''") & "'"
        Fun_Cargar_Dato_Unico(Txt_Costo, "Datos", "0")

    End Sub

    Private Sub Eliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Eliminar.Click
        Dim Fila As Integer = -1
        ' Fila stays -1 when no summary row is current.
        If Productos.CurrentRow IsNot Nothing Then Fila = Productos.CurrentRow.Index
        Fun_Eliminar_Dato(Lista_Asignados, "ID", "Insumos_Asignados", "ID", "Datos", "¿Esta seguro que desea eliminar el item seleccionado?", "No")
        ' Both grids are reloaded only when Respuesta(0) equals 1 after the delete prompt.
        If Respuesta(0) = 1 Then LlenarGrid_Detalle()
        If Respuesta(0) = 1 Then LlenarGrid_Asignaciones()
        If Fila > 0 Then Productos.Rows(Fila).Cells("Producto").Selected = True
    End Sub

    Private Sub Cerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cerrar.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' One handler serves the key presses of both combos.
    ''' </summary>
    Private Sub Cmb_Producto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Cmb_Insumo.KeyDown, Cmb_Producto.KeyDown
        Fun_Cmb_Enter(sender, e, Nothing)
    End Sub

    ''' <summary>
    ''' Txt_Cantidad.KeyPress is also handled by Solo_Numeros_Textos_KeyPress, so both handlers run
    ''' for each key.
    ''' </summary>
    Private Sub Boton_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Cantidad.KeyPress, Txt_Costo.KeyPress, Txt_Total.KeyPress
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub Flechas_Direccion(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_Cantidad.KeyDown
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

    Private Sub Solo_Numeros_Textos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Cantidad.KeyPress
        Fun_Solo_Numeros(sender, e)
    End Sub

    ''' <summary>
    ''' The same formatting call handles both the total and the unit cost boxes.
    ''' </summary>
    Private Sub Txt_Total_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_Total.TextChanged, Txt_Costo.TextChanged
        Fun_Formato_Moneda(sender, e, "")
    End Sub

End Class
