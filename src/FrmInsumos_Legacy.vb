' Manages the list of supplies not tracked by direct inventory, using the shared Instruccion
' string, which each query helper reads, so every statement must be assigned just before its
' Fun_Ejecutar_Consulta or Fun_Cargar_Tabla call. Adding a supply writes a row to Insumos on the
' "Datos" connection and an "Entrada" movement on "Registros". Editing a cost in the grid updates
' Insumos and recalculates the totals in Insumos_Asignados. Closing the form sums those totals
' into each product's Costo. Option Compare Text makes the string comparisons below
' case-insensitive.
Option Compare Text

Imports System.ComponentModel

Public Class FrmInsumos_Legacy

    ''' <summary>
    ''' The DPI settings are applied after InitializeComponent, because the controls must exist
    ''' before they can be scaled.
    ''' </summary>
    Public Sub New()
        ' Llamada requerida por el diseñador
        InitializeComponent()
        ' Configuración automática de DPI
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    Private Sub FrmInsumos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Applies the shared theme colours to the grid, buttons and labels; Eliminar takes the
        ' darker form colour.
        Lista_Insumos.DefaultCellStyle.SelectionBackColor = Color_Form
        Me.BackColor = Color_Fondo
        Agregar.ForeColor = Color_Label
        Agregar.BackColor = Color_Form

        Cerrar.ForeColor = Color_Label
        Cerrar.BackColor = Color_Form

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

        LlenarGrid()

        ' Restriccion is set before Restriccion_Version is called, which reads the shared value.
        Restriccion = "Insumos"
        Restricciones.Restriccion_Version()
    End Sub

    Private Sub LlenarGrid()
        ' Only supplies with Inventario_Directo = False are listed, which is the same filter
        ' Actualizar_Costos applies to products.
        Instruccion = "SELECT ID, Insumo, Costo FROM Insumos WHERE Inventario_Directo = False"

        Fun_Cargar_Tabla(Lista_Insumos, "Datos")

        ' ID stays in the grid but is hidden so that edit and delete can read it; Insumo is
        ' read-only, which leaves Costo as the only editable column.
        Lista_Insumos.Columns("ID").Visible = False
        Lista_Insumos.Columns("Insumo").ReadOnly = True

        Lista_Insumos.Sort(Lista_Insumos.Columns("Insumo"), ComponentModel.ListSortDirection.Ascending)
        ' "c0" shows Costo as currency with no decimals, so 1500 appears in the culture's currency
        ' format as a whole number.
        Lista_Insumos.Columns("Costo").DefaultCellStyle.Format = "c0"

    End Sub

    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar.Click

        Try
            ' The quantity text is converted to a number for the comparison, so an empty or
            ' non-numeric quantity throws, and the Catch below reports it.
            If Txt_Insumo.Text <> "" And Txt_Cantidad.Text >= 0 Then

                ' vbProperCase capitalises each word, then Trim removes outer spaces, so "
                ' tornillo grande" is stored as "Tornillo Grande".
                Txt_Insumo.Text = StrConv(Txt_Insumo.Text, vbProperCase).Trim()

                Dim Fecha As Date = Dtp_Fecha.Value
                Fecha = Format(Fecha, "dd/MM/yyyy")

                ' Costo is taken as the textbox text, which Txt_Costo_Leave may already have
                ' reformatted as currency.
                Dim Costo As String = Txt_Costo.Text

                Dim Cant As Integer = Txt_Cantidad.Text

                Instruccion = "INSERT INTO Insumos (Insumo, Fecha_Ingreso, Costo, Inventario)"
                ' Single quotes in the name are doubled, so a'b is stored as a''b in the SQL
                ' literal; the same name is used for the movement row so both tables match on it.
                Instruccion = Instruccion & " VALUES ('" & Replace(Txt_Insumo.Text, "'", "''") & "','" & Fecha & "','" & Replace(Costo, "'", "''") & "'," & Cant & ")"
                Fun_Ejecutar_Consulta("Datos")

                Instruccion = "INSERT INTO Movimientos_Inventario (Insumo, Fecha, Cantidad, Tipo)"
                ' The movement goes to the "Registros" connection, separate from the supply row
                ' written on "Datos".
                Instruccion = Instruccion & " VALUES ('" & Replace(Txt_Insumo.Text, "'", "''") & "','" & Fecha & "','" & Cant & "','Entrada')"
                Fun_Ejecutar_Consulta("Registros")

                Txt_Insumo.Clear()
                Txt_Cantidad.Clear()
                Txt_Costo.Clear()

                MsgBox("Item agregado correctamente", vbInformation, Nombre_Empresa)
                LlenarGrid()
                Txt_Insumo.Focus()
            Else
                MsgBox("Faltan datos por ingresar", vbCritical, Nombre_Empresa)
                Txt_Insumo.Focus()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, Nombre_Empresa)
            Txt_Insumo.Focus()
        End Try

    End Sub

    ''' <summary>
    ''' Any committed cell edit lands here, but only Costo is editable, and the grid is reloaded on
    ''' both Yes and No so a declined edit reverts to the stored value.
    ''' </summary>
    Private Sub Modificar_Datos(sender As Object, e As DataGridViewCellEventArgs) Handles Lista_Insumos.CellValueChanged
        If (MsgBox("¿Esta seguro que desea modificar el costo de este insumo?", vbInformation + vbYesNo, Nombre_Empresa)) = vbYes Then
            Try
                Dim Fila_Actual As Integer = Lista_Insumos.CurrentRow.Index

                If Not IsNumeric(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Costo").Value) Then
                    MsgBox("Estas ingresando un valor no valido", MsgBoxStyle.Critical, Nombre_Empresa)
                    Exit Sub
                End If

                Dim Header As String = Lista_Insumos.Columns(Lista_Insumos.CurrentCell.ColumnIndex).Name.ToString

                Dim ID As String = CType(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Id").Value, String)

                Dim Insumo As String = CType(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Insumo").Value, String)

                ' Converting to Integer rounds with banker's rounding, so 12.5 becomes 12 and 13.5
                ' becomes 14 before it is saved.
                Dim Costo As Integer = CType(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Costo").Value, Integer)

                Instruccion = "UPDATE Insumos SET "
                Instruccion += "Costo= '" & Costo & "' "
                Instruccion += "WHERE ID = " & ID & " "
                Fun_Ejecutar_Consulta("Datos")

                ' Every assignment of this supply, matched by name, gets the new unit cost and
                ' Total = Cantidad * Costo; for example, 4 units at 250 give 1000.
                Instruccion = "UPDATE Insumos_Asignados SET "
                Instruccion += "Costo = '" & Costo & "', "
                Instruccion += "Total = Cantidad * '" & Costo & "' "
                Instruccion += "WHERE Insumo = '" & Replace(Insumo, "'", "''") & "' "
                Fun_Ejecutar_Consulta("Datos")

                LlenarGrid()
                ' The reload can change the row count, so the previous index is checked before the
                ' row is reselected.
                If Fila_Actual >= 0 AndAlso Fila_Actual < Lista_Insumos.Rows.Count Then
                    Lista_Insumos.Rows(Fila_Actual).Cells("Insumo").Selected = True
                End If
                MsgBox("Costo modificado correctamente", vbInformation, Nombre_Empresa)
            Catch ex As Exception
                MsgBox(ex.ToString)
                MsgBox("Estas ingresando un valor no valido", vbCritical, Nombre_Empresa)
                LlenarGrid()
            End Try
        Else
            LlenarGrid()
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking an Insumo cell passes the name to FrmModificar through the shared Respuesta
    ''' array, slot 0 for the kind and slot 2 for the value, then reloads the grid once the dialog
    ''' closes.
    ''' </summary>
    Private Sub Modificar_Bloqueados(sender As Object, e As DataGridViewCellEventArgs) Handles Lista_Insumos.CellDoubleClick
        Dim Insumo As String
        Dim Fila_Actual As Integer = Lista_Insumos.CurrentRow.Index

        If Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Insumo").Selected = True Then
            Insumo = CType(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Insumo").Value, String)
            Respuesta(0) = "Insumo"
            Respuesta(2) = Insumo
            FrmModificar.ShowDialog()
            LlenarGrid()
            Lista_Insumos.Rows(Fila_Actual).Cells("Insumo").Selected = True
        ElseIf Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Costo").Selected = True Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Recomputes each product's Costo as the sum of its assigned supply totals, using the Costos
    ''' grid as a buffer for the query result.
    ''' </summary>
    Private Sub Actualizar_Costos()

        Instruccion = "Select Productos.ID, Productos.Producto as Producto, SUM(Insumos_Asignados.Total) As Total "
        Instruccion += " FROM Productos LEFT JOIN Insumos_Asignados "
        Instruccion += " ON Productos.Producto = Insumos_Asignados.Producto "
        ' The LEFT JOIN keeps products with no assignments; their SUM is NULL and is written as 0.
        ' A product with assignments of 300 and 200 gets Costo 500.
        Instruccion += " WHERE Productos.Inventario_Directo = False GROUP BY Productos.ID, Productos.Producto"
        Fun_Cargar_Tabla(Costos, "Datos")

        ' NullValue changes only how empty cells are displayed; the loop still checks DBNull on
        ' the raw value.
        Costos.DefaultCellStyle.NullValue = "0"

        Dim ID As Integer, Total As Integer

        For Each Fila_Actual As DataGridViewRow In Costos.Rows
            ID = Fila_Actual.Cells("ID").Value

            If IsDBNull(Fila_Actual.Cells("Total").Value) Then
                Total = 0
            Else
                Total = CType(Fila_Actual.Cells("Total").Value, Integer)
            End If

            Instruccion = "UPDATE Productos SET "
            Instruccion += "Costo= '" & Total & "' "
            Instruccion += "WHERE ID = " & ID & " "
            Fun_Ejecutar_Consulta("Datos")
        Next

    End Sub

    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click

        ' Without a current row there is nothing to read, and the cell reads below would fail.
        If Lista_Insumos.CurrentRow Is Nothing Then
            Exit Sub
        End If

        Dim ID As Integer = CType(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("ID").Value, Integer)
        Dim Insumo As String = CType(Lista_Insumos.Rows(Lista_Insumos.CurrentRow.Index).Cells("Insumo").Value, String)

        ' Delete removes the supply by ID and its assignments and movements by name. Product costs change only
        ' when the screen is closed.
        If Lista_Insumos.Rows.Count > 0 Then
            If (MsgBox("¿Esta seguro que desea eliminar el item?", vbInformation + vbYesNo, Nombre_Empresa)) = vbYes Then
                Instruccion = "DELETE Id FROM Insumos WHERE Id = " & ID & " "
                Fun_Ejecutar_Consulta("Datos")

                Instruccion = "DELETE Insumo FROM Insumos_Asignados WHERE Insumo = '" & Replace(Insumo, "'", "''") & "' "
                Fun_Ejecutar_Consulta("Datos")

                ' This statement is parameterized, so the shared Comando's parameters are cleared
                ' before and after to stop @Insumo from leaking into later statements.
                Instruccion = "DELETE Insumo FROM Movimientos_Inventario WHERE Insumo = @Insumo "
                Comando.Parameters.Clear()
                Comando.Parameters.AddWithValue("@Insumo", Insumo)
                Fun_Ejecutar_Consulta("Registros")
                Comando.Parameters.Clear()

                LlenarGrid()
            End If
        End If

    End Sub

    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        ' Costs are recalculated before Close and Dispose, while the Costos grid still exists.
        Actualizar_Costos()

        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Txt_Insumo, Txt_Costo and Txt_Cantidad also have the filter handlers below, so each key
    ''' press runs both this handler and the filter.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Insumo.KeyPress, Txt_Costo.KeyPress, Txt_Cantidad.KeyPress, Dtp_Fecha.KeyPress

        Fun_Boton_Enter(sender, e, Nothing)

    End Sub

    Private Sub Sin_Simbolos_Textos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Insumo.KeyPress

        Fun_Sin_Simbolos_Esp(sender, e)

    End Sub

    Private Sub Solo_Numeros_Textos_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress, Txt_Costo.KeyPress

        Fun_Solo_Numeros(sender, e)

    End Sub

    ''' <summary>
    ''' Reformats the cost as currency when focus leaves the box.
    ''' </summary>
    Private Sub Txt_Costo_Leave(sender As Object, e As EventArgs) Handles Txt_Costo.Leave

        Fun_Formato_Moneda(sender, e, "")

    End Sub

    Private Sub MiTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Txt_Insumo.KeyDown,
        Txt_Cantidad.KeyDown, Txt_Costo.KeyDown

        ' Arrow-key navigation between the three text boxes is handled by the shared helper with
        ' this form as context.
        Fun_Felchas_Direccion(sender, e, Me)

    End Sub

    ''' <summary>
    ''' Limits typing in the grid's editing control to numbers, and only for the Costo column.
    ''' </summary>
    Private Sub Solo_Numeros_DataGridView(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles Lista_Insumos.EditingControlShowing

        Fun_Solo_Numeros_Datgridview("Costo", sender, e)

    End Sub

    ''' <summary>
    ''' Trims stored supply names in Movimientos_Inventario, Insumos and Insumos_Asignados, matching
    ''' each table on the untrimmed name taken from the grid.
    ''' </summary>
    Private Sub Dep_Click(sender As Object, e As EventArgs) Handles Dep.Click

        Dim Insumo_Original, Insumo_Modificado As String

        For Each Fila As DataGridViewRow In Lista_Insumos.Rows

            Insumo_Original = Fila.Cells("Insumo").Value
            Insumo_Modificado = Insumo_Original.Trim()

            ' Comando is driven directly here, so its Connection is switched between the Registros
            ' and Datos connections for each table.
            Comando.CommandType = CommandType.Text
            Comando.Connection = Conexion_Registros
            Instruccion = "UPDATE Movimientos_Inventario SET "
            Instruccion += "Insumo = '" & Replace(Insumo_Modificado, "'", "''") & "' "
            Instruccion += "WHERE Insumo = '" & Replace(Insumo_Original, "'", "''") & "'"
            Comando.CommandText = Instruccion
            Comando.ExecuteNonQuery()

            Comando.Connection = Conexion_Datos
            Instruccion = "UPDATE Insumos SET "
            Instruccion += "Insumo = '" & Replace(Insumo_Modificado, "'", "''") & "' "
            Instruccion += "WHERE Insumo = '" & Replace(Insumo_Original, "'", "''") & "'"
            Comando.CommandText = Instruccion
            Comando.ExecuteNonQuery()

            Instruccion = "UPDATE Insumos_Asignados SET "
            Instruccion += "Insumo = '" & Replace(Insumo_Modificado, "'", "''") & "' "
            Instruccion += "WHERE Insumo = '" & Replace(Insumo_Original, "'", "''") & "'"
            Comando.CommandText = Instruccion
            Comando.ExecuteNonQuery()
        Next

        ' The grid is not reloaded, so trimmed names show only after the next LlenarGrid.
        MsgBox("Hecho")

    End Sub
End Class
