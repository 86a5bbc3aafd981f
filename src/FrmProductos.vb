' Maintains the product catalogue. It loads the Productos table into a grid, adds new products,
' saves price, cost and code edits made in the grid, deletes one product or every zero-stock
' direct product, and filters by exact name or code. Each database step writes SQL into the shared
' Variables_Generales.Instruccion and then runs it, either through the shared Comando or through a
' Funciones helper given "Datos" or "Registros", so each statement must be set just before its
' call. A product with direct inventory is tied by name to an Insumos row, a self-assignment in
' Insumos_Asignados and a stock movement, and the add, cost-edit and delete paths keep these rows
' in step. Option Compare Text makes every string comparison here, such as Text = "Si",
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports Callavia.Variables_Generales

Public Class FrmProductos
    ''' <summary>
    ''' The DPI configuration runs after InitializeComponent, because the controls it scales are
    ''' created there.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        
        ' Configurar DPI automático y escalado
        DpiManager.ConfigureFormDpiComplete(Me, DpiConfiguration.DPI_144, DpiConfiguration.TAMAÑO_MEDIANO, True)
    End Sub

    ''' <summary>
    ''' Applies theme colours, seeds the inventory combo, and loads the grid before Parametrizacion
    ''' and the responsive layout run. The search combo is bound last.
    ''' </summary>
    Private Sub FrmProductos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Establecemos titulos del formulario
        Me.Text = "Productos"
        ' Selected rows take the form colour, so the grid highlight follows the theme.
        Lista_Productos.DefaultCellStyle.SelectionBackColor = Variables_Generales.Color_Form
        Me.BackColor = Variables_Generales.Color_Fondo

        Agregar.ForeColor = Variables_Generales.Color_Label
        Agregar.BackColor = Variables_Generales.Color_Form

        Cerrar.ForeColor = Variables_Generales.Color_Label
        Cerrar.BackColor = Variables_Generales.Color_Form

        Masivo.ForeColor = Variables_Generales.Color_Label
        Masivo.BackColor = Variables_Generales.Color_Form


        Asignacion.ForeColor = Variables_Generales.Color_Label
        Asignacion.BackColor = Variables_Generales.Color_Form

        Filtrar.ForeColor = Variables_Generales.Color_Label
        Filtrar.BackColor = Variables_Generales.Color_Form

        Eliminar.ForeColor = Variables_Generales.Color_Label
        ' Eliminar, Quitar and the zero-stock delete button use the darker form colour. The other
        ' buttons use Color_Form.
        Eliminar.BackColor = Variables_Generales.Color_Form_Oscuro

        Quitar.ForeColor = Variables_Generales.Color_Label
        Quitar.BackColor = Variables_Generales.Color_Form_Oscuro

        ' Botones de borrado de inventario en 0 y de ajuste rapido de precios
        BtnBorrarInventarioCero.ForeColor = Variables_Generales.Color_Label
        BtnBorrarInventarioCero.BackColor = Variables_Generales.Color_Form_Oscuro

        BtnAjustePrecios.ForeColor = Variables_Generales.Color_Label
        BtnAjustePrecios.BackColor = Variables_Generales.Color_Form


        Label1.BackColor = Variables_Generales.Color_Form
        Label2.BackColor = Variables_Generales.Color_Form
        Label3.BackColor = Variables_Generales.Color_Form
        Label4.BackColor = Variables_Generales.Color_Form
        Label5.BackColor = Variables_Generales.Color_Form

        Label7.BackColor = Variables_Generales.Color_Form

        Label6.BackColor = Variables_Generales.Color_Form
        Label10.BackColor = Variables_Generales.Color_Form

        Label1.ForeColor = Variables_Generales.Color_Label
        Label2.ForeColor = Variables_Generales.Color_Label
        Label3.ForeColor = Variables_Generales.Color_Label
        Label4.ForeColor = Variables_Generales.Color_Label
        Label5.ForeColor = Variables_Generales.Color_Label

        Label7.ForeColor = Variables_Generales.Color_Label
        Label6.ForeColor = Variables_Generales.Color_Label
        Label10.ForeColor = Variables_Generales.Color_Label
        ' Agregamos información a combos y listas desplegables
        Cmb_Inventario.Items.Add("Si")
        ' These two items are the only valid choices. The leave and key handlers reject anything
        ' else by checking SelectedIndex.
        Cmb_Inventario.Items.Add("No")
        ' "Si" is the default, so a new product is treated as direct inventory and needs a
        ' quantity unless the user switches to "No".
        Cmb_Inventario.Text = "Si"
        ' Llamamos sub para ingresar informacion al grid
        LlenarGrid()
        ' Parametrizacion reads Rows(0) of Tabla_Configuracion. Its first two lookups are outside
        ' any Try, so an empty configuration table raises an exception from Load.
        Parametrizacion()

        ' Configurar controles responsive después de cargar datos
        ConfiguradorUI.ConfigurarFrmProductos(Me)

        ' Disables the stock inputs when the product is not direct inventory, the same rule
        ' Cmb_Inventario_Leave applies.
        If Cmb_Inventario.Text = "No" Then
            Txt_Cantidad.Enabled = False
            Txt_Costo.Enabled = False
        End If

        ' Agregamos información al combo
        Cmb_Bus_Producto.DataSource = Variables_Generales.Tabla_Sistema
        Cmb_Bus_Producto.DisplayMember = "Producto"
        Cmb_Bus_Producto.ResetText()

    End Sub

    ''' <summary>
    ''' Turns on optional controls from configuration row 0. It only ever shows Asignacion and
    ''' Chk_Venta_Unica and never hides them. When single sale is enabled, the box starts checked.
    ''' </summary>
    Private Sub Parametrizacion()

        If Variables_Generales.Tabla_Configuracion.Rows(0).Item("Asignacion_Colectiva").ToString = "Si" Then
            Asignacion.Visible = True
        End If

        If Variables_Generales.Tabla_Configuracion.Rows(0).Item("Venta_Unica").ToString = "Si" Then
            Chk_Venta_Unica.Visible = True
            Chk_Venta_Unica.Checked = True
        End If

        ' Mostrar botón de ajuste rápido de precios solo si hay más de un precio
        Try
            ' Integer.TryParse writes 0 into cantidadPrecios when the text is not a number, so the
            ' starting value of 1 does not survive a failed parse. For example, "3" gives 3 and
            ' "abc" gives 0, which hides the button.
            Dim cantidadPrecios As Integer = 1
            Integer.TryParse(Variables_Generales.Tabla_Configuracion.Rows(0).Item("Cantidad_Precios").ToString(), cantidadPrecios)
            Dim puedeEditarPrecios As Boolean = (Variables_Generales.Usuario_Permisos.Rows(0).Item("Modificar_Productos").ToString = "Si")
            ' The button shows only with two or more price tiers and the Modificar_Productos
            ' permission. The Catch hides it when a table is empty or a column is missing.
            BtnAjustePrecios.Visible = If(cantidadPrecios < 2, False, puedeEditarPrecios)
        Catch ex As Exception
            BtnAjustePrecios.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Opens the price adjustment form modally. Using disposes it, and the grid is reloaded only
    ''' when that form returns OK.
    ''' </summary>
    Private Sub BtnAjustePrecios_Click(sender As Object, e As EventArgs) Handles BtnAjustePrecios.Click
        ' Abre el formulario independiente de ajuste rápido de precios
        Try
            Using frm As New FrmAjustePrecios()
                If frm.ShowDialog(Me) = DialogResult.OK Then
                    ' Tras cerrar, refrescamos el grid para mostrar los precios ya guardados
                    LlenarGrid()
                    ConfiguradorUI.ConfigurarFrmProductos(Me)
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir el ajuste de precios: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Reloads every product and reapplies the column settings. Instruccion must hold the query
    ''' before Fun_Cargar_Tabla runs. Each column except sync_uuid is looked up by name without a
    ''' check, so a missing column throws.
    ''' </summary>
    Private Sub LlenarGrid()
        ' Cargamos la información de productos
        Variables_Generales.Instruccion = "SELECT * FROM Productos"
        Funciones.Fun_Cargar_Tabla(Lista_Productos, "Datos")
        Lista_Productos.Columns("ID").Visible = False
        Lista_Productos.Columns("Inventario").Visible = False
        ' The "c0" format shows currency with no decimals, so a stored 1500.75 displays rounded,
        ' while the cell value is unchanged.
        Lista_Productos.Columns("Precio").DefaultCellStyle.Format = "c0"
        Lista_Productos.Columns("Precio").Width = "20"
        Lista_Productos.Columns("Inventario_Directo").Width = "15"
        Lista_Productos.Columns("Inventario_Directo").ReadOnly = True
        Lista_Productos.Columns("Costo").DefaultCellStyle.Format = "c0"
        Lista_Productos.Columns("Costo").Width = "20"
        ' Rows are re-sorted by name on every reload. Row indices that other handlers save and
        ' reuse refer to this sorted order.
        Lista_Productos.Sort(Lista_Productos.Columns("Producto"), ListSortDirection.Ascending)
        ' Names cannot be edited in the grid. Renaming goes through FrmModificar from the
        ' double-click handler.
        Lista_Productos.Columns("Producto").ReadOnly = True
        Lista_Productos.Columns("Estado").Visible = False
        Lista_Productos.Columns("Grupo").Visible = False
        If Lista_Productos.Columns.Contains("sync_uuid") Then
            Lista_Productos.Columns("sync_uuid").Visible = False
        End If
        ' Users without cost permission only have the Costo column hidden. The column still
        ' exists, so code that reads Cells("Costo") keeps working.
        If Variables_Generales.Usuario_Permisos.Rows(0).Item("Visualizar_Costos") = "No" Then
            Lista_Productos.Columns("Costo").Visible = False
        End If

        ' Configurar responsive después de llenar el grid
        ConfiguradorUI.ConfigurarFrmProductos(Me)
    End Sub

    ''' <summary>
    ''' The restriction key must be stored in Variables_Generales before Restriccion_Version runs,
    ''' because that routine reads it from shared state.
    ''' </summary>
    Private Sub Asignacion_Click(sender As Object, e As EventArgs) Handles Asignacion.Click
        Variables_Generales.Restriccion = "Asignacion-Automatica"
        Restricciones.Restriccion_Version()
    End Sub


    ''' <summary>
    ''' Saves a grid edit to the database, choosing what to save by the name of the current column
    ''' rather than by the event arguments. The row is read through CurrentRow, so the edited cell
    ''' must still be the current one.
    ''' </summary>
    Private Sub Lista_Productos_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Lista_Productos.CellValueChanged

        Dim ID As Integer = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("ID").Value
        ' Precio and Costo are Integer, so a cell value of 1234.6 is rounded to 1235 before any
        ' comparison or update.
        Dim Precio As Integer
        Dim Costo As Integer
        Dim Producto As String = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Producto").Value
        Dim Codigo As String
        Dim Inventario_Directo As String = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Inventario_Directo").Value
        Dim Fecha As Date = Now.ToShortDateString
        Dim Index As Integer = Lista_Productos.CurrentRow.Index
        ' This column name selects the branch below. Columns other than the three price columns,
        ' Costo and Codigo are not saved.
        Dim Columna As String = Lista_Productos.Columns(Lista_Productos.CurrentCell.ColumnIndex).Name.ToString
        Dim Actualizacion As Integer = 0

        ' Comando is reset to the data connection on every edit, because the add path leaves it on
        ' Conexion_Registros after logging a stock movement.
        Variables_Generales.Comando.CommandType = CommandType.Text
        Variables_Generales.Comando.Connection = Variables_Generales.Conexion_Datos

        Try

            ' se capturan los inputs del usuario
            If IsDBNull(Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Costo").Value) Then
                ' An empty cost counts as 0, so any positive price passes the price-over-cost
                ' check.
                Costo = 0
            Else
                Costo = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Costo").Value
            End If

            Select Case Columna

                ' A price is saved only when it is positive and above the cost. For example, with
                ' cost 2000, a price of 2500 is saved, while 1800 shows the error and reloads the
                ' stored value. A price of 0 or less saves nothing, and the grid is not reloaded.
                Case "Precio", "Precio_2", "Precio_3"
                    Precio = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells(Columna).Value
                    If Precio > 0 Then
                        If Precio > Costo Then
                            'actualizamos producto
                            Variables_Generales.Instruccion = "UPDATE Productos SET "
                            ' Columna can only be one of the three Case names here, so the column
                            ' name put into the SQL comes from that fixed set.
                            Variables_Generales.Instruccion += Columna & " = " & Precio & " "
                            Variables_Generales.Instruccion += "WHERE ID = " & ID & " "
                            Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                            Variables_Generales.Comando.ExecuteNonQuery()
                            Actualizacion = 1

                        Else
                            MsgBox("Estas ingresando un Precio menor que el Costo", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                            ' Jumps to the Salir label inside the success block. This skips the
                            ' success message but still reloads the grid and reselects the cell.
                            GoTo Salir
                        End If
                    End If


                Case "Costo"
                    ' Cost is saved only for direct-stock products, since only they have an
                    ' Insumos row with the same name.
                    If Costo >= 0 And Inventario_Directo Then

                        ' Only the base Precio is read here, and only to decide whether to show
                        ' the cost-above-price warning.
                        Precio = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Precio").Value
                        'actualizamos producto
                        Variables_Generales.Instruccion = "UPDATE Productos SET "
                        Variables_Generales.Instruccion += "Costo = '" & Costo & "' "
                        Variables_Generales.Instruccion += "WHERE ID = " & ID & " "
                        Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                        Variables_Generales.Comando.ExecuteNonQuery()

                        'actualizamos insumo
                        Variables_Generales.Instruccion = "UPDATE Insumos SET "
                        Variables_Generales.Instruccion += "Costo = '" & Costo & "' "
                        ' The Insumos row is matched by product name, not by ID, so it must still
                        ' have the same name that Agregar gave it.
                        Variables_Generales.Instruccion += "WHERE Insumo = '" & Producto.Replace("'", "''") & "' "
                        Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                        Variables_Generales.Comando.ExecuteNonQuery()

                        ' A cost above the price is still saved to both tables. For example, price
                        ' 1000 and cost 1200 is stored and then shows the reminder.
                        If Costo > Precio Then
                            MsgBox("Ha ingresado un costo mayor al precio, recuerde ajustar el precio", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                        End If

                        Actualizacion = 1

                    End If

                Case "Codigo"

                    ' The code is upper-cased and trimmed before saving, so " ab12 " is stored as
                    ' "AB12". An empty cell makes StrConv throw, which lands in the Catch.
                    Codigo = StrConv(Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Codigo").Value, VbStrConv.Uppercase).Trim
                    Variables_Generales.Instruccion = "UPDATE Productos SET "
                    Variables_Generales.Instruccion += "Codigo = '" & Codigo.Replace("'", "''") & "' "
                    Variables_Generales.Instruccion += "WHERE ID = " & ID & " "
                    Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                    Variables_Generales.Comando.ExecuteNonQuery()
                    Actualizacion = 1

            End Select


            ' Reached only after a statement has run. The grid reload re-sorts by name, and the
            ' cell at the same row index and column is reselected.
            If Actualizacion = 1 Then

                ' Se notifica al usuario de la transacción
                MsgBox(Columna & " modificado correctamente", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)

Salir:
                ' Se limpian los controles
19:
                LlenarGrid()
                Lista_Productos.Rows(Index).Cells(Columna).Selected = True

            End If

        Catch ex As Exception
            ' The full exception text is shown, then the grid is reloaded from the database so it
            ' matches what was stored.
            MsgBox(ex.ToString())
            LlenarGrid()
            Lista_Productos.Rows(Index).Cells(Columna).Selected = True


        End Try

    End Sub


    ''' <summary>
    ''' Adds a product after validating the form. The column list and the VALUES list are built
    ''' under the same conditions in the same order, so they line up. For example, with direct
    ''' stock, code "AB1", two price tiers and no single sale, the columns are Producto, Precio,
    ''' Inventario_Directo, Inventario, Costo, Codigo, Precio_2.
    ''' </summary>
    Private Sub Agregar_Click(sender As Object, e As EventArgs) Handles Agregar.Click

        Try

            ' Se revisa que se hayan llenado los campos obligatorios
            If Txt_Producto.Text <> "" And Txt_Precio.Text <> "" Then

                ' Se pide la cantidad de producto, si el inventario directo es si
                If Cmb_Inventario.Text = "Si" And Txt_Cantidad.Text = "" Then
                    MsgBox("Por favor ingresa una cantidad de producto", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    Txt_Cantidad.Focus()
                    ' Jumps to the label at the end of the sub, leaving the form untouched so the
                    ' quantity can be entered.
                    GoTo Salir
                End If


                ' Se capturan los datos del formulario
                Dim Producto As String = StrConv(Txt_Producto.Text, vbProperCase).Trim
                ' Inventario is a String. Assigning True or False stores "True" or "False", which
                ' If converts back to Boolean and which the SQL receives unquoted.
                Dim Inventario As String = Cmb_Inventario.Text
                ' ToShortDateString converted back to Date gives today at midnight. Concatenated
                ' into SQL, it is written as text in the current culture's format.
                Dim Fecha As Date = Now.ToShortDateString
                Dim Codigo As String = Txt_Codigo.Text
                Dim Cantidad As Double
                Dim Costo As String = ""
                Dim Estado As String = ""

                ' Se estructuran y se depuran los datos
                If Txt_Codigo.Text <> "" Then
                    Codigo = StrConv(Txt_Codigo.Text, VbStrConv.Uppercase).Trim
                Else
                    ' VB treats Nothing as an empty string in comparisons, so both <> Nothing and
                    ' <> "" below are False when there is no code.
                    Codigo = Nothing
                End If

                If Cmb_Inventario.Text = "Si" Then
                    Inventario = True
                    Cantidad = Txt_Cantidad.Text

                    If Txt_Costo.Text = "" Then
                        ' An empty cost is stored as "0", so the Costo column and the inventory
                        ' rows receive zero rather than empty text.
                        Txt_Costo.Text = 0
                    End If
                    Costo = Txt_Costo.Text
                Else
                    Inventario = False
                End If

                ' Se revisa si se uso una venta unica antes de guardar el producto
                If Variables_Generales.Tabla_Configuracion.Rows(0).Item("Venta_Unica").ToString = "Si" Then
                    If Inventario And Chk_Venta_Unica.Checked Then
                        Estado = "Venta Unica"
                    Else
                        Estado = ""
                    End If
                End If


                ' Se verifica si código de barras ya esta registrado
                Dim Existe As Integer
                ' Fun_Verificar_Consulta runs the count held in Instruccion. Any result other than
                ' 0 blocks the insert with the duplicate code message.
                If Codigo <> Nothing Then
                    Variables_Generales.Instruccion = "SELECT Count(Producto) FROM Productos WHERE Codigo = '" & Codigo.Replace("'", "''") & "'"
                    Existe = Funciones.Fun_Verificar_Consulta("Datos")
                Else
                    Existe = 0
                End If

                ' Segun el registro de codigo se ejecuta la instruccion
                If Existe = 0 Then

                    Variables_Generales.Comando.CommandType = CommandType.Text
                    Variables_Generales.Comando.Connection = Variables_Generales.Conexion_Datos

                    ' The extra price columns follow Cantidad_Precios. A value of 2 adds Precio_2,
                    ' a value of 3 or more adds Precio_2 and Precio_3, and a failed parse (0) or a
                    ' swallowed exception adds neither.
                    Dim Tiene_Precio2 As Boolean = False
                    Dim Tiene_Precio3 As Boolean = False
                    Try
                        If Variables_Generales.Tabla_Configuracion IsNot Nothing AndAlso Variables_Generales.Tabla_Configuracion.Rows.Count > 0 Then
                            Dim cantidadPrecios As Integer = 1
                            Integer.TryParse(Variables_Generales.Tabla_Configuracion.Rows(0).Item("Cantidad_Precios").ToString(), cantidadPrecios)
                            Tiene_Precio2 = (cantidadPrecios >= 2)
                            Tiene_Precio3 = (cantidadPrecios >= 3)
                        End If
                    Catch
                    End Try

                    ' Producto, Precio and Inventario_Directo are always inserted. The other
                    ' columns are appended only when their condition holds.
                    Variables_Generales.Instruccion = "INSERT INTO Productos (Producto, Precio, Inventario_Directo"

                    If Inventario Then
                        Variables_Generales.Instruccion &= ", Inventario, Costo"
                    End If

                    If Codigo <> "" Then
                        Variables_Generales.Instruccion &= ", Codigo"
                    End If

                    If Estado <> "" Then
                        Variables_Generales.Instruccion &= ", Estado"
                    End If

                    If Tiene_Precio2 Then
                        Variables_Generales.Instruccion &= ", Precio_2"
                    End If

                    If Tiene_Precio3 Then
                        Variables_Generales.Instruccion &= ", Precio_3"
                    End If

                    Variables_Generales.Instruccion &= ")"

                    Variables_Generales.Instruccion &= " VALUES ('" & Producto.Replace("'", "''") & "','" & Txt_Precio.Text.Replace("'", "''") & "'," & Inventario


                    If Inventario Then
                        ' Quantity and cost follow the Inventario, Costo column order added above.
                        Variables_Generales.Instruccion &= ",'" & Cantidad & "','" & Costo.Replace("'", "''") & "'"
                    End If

                    If Codigo <> "" Then
                        Variables_Generales.Instruccion &= ",'" & Codigo.Replace("'", "''") & "'"
                    End If

                    If Estado <> "" Then
                        Variables_Generales.Instruccion &= ",'" & Estado & "'"
                    End If
                    If Tiene_Precio2 Then
                        ' Txt_Precio_Leave copies the formatted base price into both extra price
                        ' boxes, so they hold the base price unless they were edited after it.
                        Variables_Generales.Instruccion &= ",'" & Txt_Precio2.Text.Replace("'", "''") & "'"
                    End If

                    If Tiene_Precio3 Then
                        Variables_Generales.Instruccion &= ",'" & Txt_Precio3.Text.Replace("'", "''") & "'"
                    End If

                    Variables_Generales.Instruccion &= ")"

                    Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                    Variables_Generales.Comando.ExecuteNonQuery()


                    ' Se ejecuta el registro del insumo en inventario
                    If Inventario = "True" Then

                        'se ingresa el insumo con su cantidad
                        Variables_Generales.Instruccion = "INSERT INTO Insumos (Insumo, Fecha_Ingreso, Inventario_Directo, Inventario, Costo)"
                        ' Creates the same-named Insumos row that later cost edits and deletions
                        ' match by name. It holds today's date, the starting quantity and the
                        ' cost.
                        Variables_Generales.Instruccion += " VALUES ('" & Producto.Replace("'", "''") & "','" & Fecha & "'," & Inventario & ",'" & Cantidad & "','" & Costo.Replace("'", "''") & "')"
                        Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                        Variables_Generales.Comando.ExecuteNonQuery()


                        'se ingresa insumo asignado con cantidad 1
                        Variables_Generales.Instruccion = "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total)"
                        ' Links the product to its own supply with quantity 1, so Total equals
                        ' Costo. For example, a cost of 800 gives Total 800.
                        Variables_Generales.Instruccion += " VALUES ('" & Producto.Replace("'", "''") & "','" & Producto.Replace("'", "''") & "', 1 ,'" & Costo.Replace("'", "''") & "','" & Costo.Replace("'", "''") & "')"
                        Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                        Variables_Generales.Comando.ExecuteNonQuery()


                        'Se ingresa movimiento en registros
                        Variables_Generales.Comando.Connection = Variables_Generales.Conexion_Registros
                        ' Movements are logged through the Registros connection as an 'Entrada' of
                        ' the starting quantity. Comando stays on this connection until something
                        ' resets it.
                        Variables_Generales.Instruccion = "INSERT INTO Movimientos_Inventario (Fecha, Insumo, Cantidad, Tipo)"
                        Variables_Generales.Instruccion += " VALUES ('" & Fecha & "','" & Producto.Replace("'", "''") & "','" & Cantidad & "','Entrada')"
                        Variables_Generales.Comando.CommandText = Variables_Generales.Instruccion
                        Variables_Generales.Comando.ExecuteNonQuery()

                        ' Quantity and cost are cleared only on the direct-inventory path, because
                        ' they are not used otherwise.
                        Txt_Cantidad.Clear()
                        Txt_Costo.Clear()

                    End If

                    Txt_Producto.Clear()
                    Txt_Precio.Clear()
                    Txt_Precio2.Clear()
                    Txt_Precio3.Clear()
                    Txt_Codigo.Clear()

                    MsgBox("Producto agregado correctamente", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)

                    ' The shared product lists are refreshed before the grid, then the search
                    ' combo text is cleared.
                    Funciones.Llenar_Cmb_Productos()
                    LlenarGrid()

                    Txt_Producto.Focus()
                    Cmb_Bus_Producto.ResetText()

                Else

                    ' Nothing is inserted, and the typed fields are kept so the code can be
                    ' corrected.
                    MsgBox("Codigo de producto duplicado, por favor verifiquelo", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                    Txt_Producto.Focus()

                End If

            Else

                MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
                Txt_Producto.Focus()

            End If

        Catch ex As Exception

            ' Every exception raised in the Try block ends here and is shown with its own message.
            MsgBox("No se pudo agregar el producto: " & ex.Message, MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            Txt_Producto.Focus()

        End Try

' Target of the missing-quantity jump, and also the end of normal flow.
Salir:

    End Sub

    ''' <summary>
    ''' A double-click on the name cell opens FrmModificar modally. Respuesta(0) tells that form
    ''' which field is being changed.
    ''' </summary>
    Private Sub Lista_Productos_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Lista_Productos.CellDoubleClick

        If Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Producto").Selected Then

            Variables_Generales.Respuesta(0) = "Producto"
            FrmModificar.ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' Public so code outside this form can ask for the grid to be reloaded.
    ''' </summary>
    Public Sub Modificar()

        LlenarGrid()

    End Sub

    ''' <summary>
    ''' Filters by exact equality on either the name or the code, chosen by Rdb_Producto. For
    ''' example, "Cafe" does not match "Cafe Negro", and an empty search matches only empty values.
    ''' </summary>
    Private Sub Busqueda_Click(sender As Object, e As EventArgs) Handles Filtrar.Click

        Dim Insumo As String = Cmb_Bus_Producto.Text
        Dim Codigo As String = Txt_Bus_Codigo.Text

        Variables_Generales.Instruccion = "SELECT * FROM Productos"

        ' Se revisa el filtro elegido
        If Rdb_Producto.Checked Then

            Variables_Generales.Instruccion += " WHERE  Producto = '" & Insumo.Replace("'", "''") & "'"

        Else

            Variables_Generales.Instruccion += " WHERE  Codigo =  '" & Codigo.Replace("'", "''") & "'"

        End If


        ' Se llena el grid con el filtro deseado
        Funciones.Fun_Cargar_Tabla(Lista_Productos, "Datos")
        ' Repeats the column setup from LlenarGrid so the filtered view looks the same. A change
        ' to one of the two must be copied to the other.
        Lista_Productos.Columns("ID").Visible = False
        Lista_Productos.Columns("Inventario").Visible = False
        Lista_Productos.Columns("Precio").DefaultCellStyle.Format = "c0"
        Lista_Productos.Columns("Precio").Width = "20"
        Lista_Productos.Columns("Inventario_Directo").Width = "15"
        Lista_Productos.Columns("Inventario_Directo").ReadOnly = True
        Lista_Productos.Columns("Costo").DefaultCellStyle.Format = "c0"
        Lista_Productos.Columns("Costo").Width = "20"
        Lista_Productos.Sort(Lista_Productos.Columns("Producto"), ListSortDirection.Ascending)
        Lista_Productos.Columns("Producto").ReadOnly = True
        Lista_Productos.Columns("Estado").Visible = False
        Lista_Productos.Columns("Grupo").Visible = False
        If Lista_Productos.Columns.Contains("sync_uuid") Then
            Lista_Productos.Columns("sync_uuid").Visible = False
        End If
        If Variables_Generales.Usuario_Permisos.Rows(0).Item("Visualizar_Costos") = "No" Then
            Lista_Productos.Columns("Costo").Visible = False
        End If

        ConfiguradorUI.ConfigurarFrmProductos(Me)

    End Sub


    ''' <summary>
    ''' Clears a filter by reloading all products.
    ''' </summary>
    Private Sub Quitar_Click(sender As Object, e As EventArgs) Handles Quitar.Click

        LlenarGrid()

    End Sub

    Private Sub Eliminar_Click(sender As Object, e As EventArgs) Handles Eliminar.Click

        ' Checked before the cells are read, because CurrentRow is Nothing when no row is current.
        If Lista_Productos.CurrentRow Is Nothing Then Exit Sub

        ' Se capturan los datos del registro
        Dim ID As Integer = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("ID").Value
        Dim Producto As String = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Producto").Value
        Dim Inventario As String = Lista_Productos.Rows(Lista_Productos.CurrentRow.Index).Cells("Inventario_Directo").Value
        Dim Index As Integer = Lista_Productos.CurrentRow.Index

        If Lista_Productos.Rows.Count > 0 Then

            ' Se pide confirmación al usuario
            If MsgBox("¿Esta seguro que desea eliminar el producto? Se eliminaran las asignaciones de insumos", MsgBoxStyle.Information + MsgBoxStyle.YesNo, Variables_Generales.Nombre_Empresa) = MsgBoxResult.Yes Then

                ' Se elimina el producto
                Variables_Generales.Instruccion = "DELETE ID FROM Productos WHERE ID = " & ID & " "
                ' Deletes in this order: the product by ID, then its assignments and Mesa rows by
                ' name, then its Insumos row, which is removed only for direct products.
                Funciones.Fun_Ejecutar_Consulta("Datos")

                'se elimina el producto de insumos asignados
                Variables_Generales.Instruccion = "DELETE Producto FROM Insumos_Asignados WHERE Producto = '" & Producto.Replace("'", "''") & "' "
                Funciones.Fun_Ejecutar_Consulta("Datos")

                'se elimina el producto de Mesa
                Variables_Generales.Instruccion = "DELETE Producto FROM Mesa WHERE Producto = '" & Producto.Replace("'", "''") & "' "
                Funciones.Fun_Ejecutar_Consulta("Datos")

                ' Se elimina el producto de insumos físicos
                If Inventario = "True" Then
                    ' Only direct-inventory products got an Insumos row when added, so only they
                    ' have one to remove.
                    Variables_Generales.Instruccion = "DELETE Insumo FROM Insumos WHERE Insumo = '" & Producto.Replace("'", "''") & "' "
                    Funciones.Fun_Ejecutar_Consulta("Datos")
                End If

                LlenarGrid()
                Funciones.Llenar_Cmb_Productos()
                Cmb_Bus_Producto.ResetText()

                ' Index is the deleted row's old position. For example, deleting index 4 of 5 rows
                ' leaves 4 rows, so index 3 is selected. Deleting index 2 selects the row that
                ' moved up into 2. Index 0 selects nothing explicitly.
                If Index = Lista_Productos.Rows.Count And Index <> 0 Then
                    Lista_Productos.Rows(Index - 1).Cells("Producto").Selected = True
                Else
                    If Index > 0 Then
                        Lista_Productos.Rows(Index).Cells("Producto").Selected = True
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' The form is closed and then disposed, so it cannot be shown again.
    ''' </summary>
    Private Sub Salir_Click(sender As Object, e As EventArgs) Handles Cerrar.Click

        Me.Close()
        Me.Dispose()

    End Sub

    Private Sub Masivo_Click(sender As Object, e As EventArgs) Handles Masivo.Click
        ' The restriction key is stored before Restriccion_Version runs, as in Asignacion_Click.
        Variables_Generales.Restriccion = "Cadena"
        Restricciones.Restriccion_Version()
    End Sub

    ' ============================================================================
    ' FUNCIÓN AUXILIAR: Eliminar productos con inventario en 0
    ' ============================================================================
    Private Sub BtnBorrarInventarioCero_Click(sender As Object, e As EventArgs) Handles BtnBorrarInventarioCero.Click
        ' Deletes every direct product whose Insumos stock is 0 from four tables, matching by
        ' name. A failure on one name is skipped, and that name is not counted.
        Try
            ' Confirmar antes de eliminar
            If MsgBox("¿Está seguro que desea eliminar todos los productos que tengan inventario de insumos en 0?", 
                      MsgBoxStyle.YesNo + MsgBoxStyle.Question, Variables_Generales.Nombre_Empresa) = MsgBoxResult.No Then
                Exit Sub
            End If

            ' Obtener todos los productos únicos que tienen inventario en 0 en la tabla Insumos
            Variables_Generales.Instruccion = "SELECT DISTINCT Insumo FROM Insumos WHERE Inventario = 0 AND Inventario_Directo = True AND Insumo IN (SELECT Producto FROM Productos)"
            Dim tablaInsumosCero As DataTable = Funciones.Fun_Cargar_Datos_Multiples("Datos")

            If tablaInsumosCero Is Nothing OrElse tablaInsumosCero.Rows.Count = 0 Then
                MsgBox("No se encontraron productos con inventario en 0", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Exit Sub
            End If

            ' Counts the names whose four deletes all finished without an exception.
            Dim contadoreliminados As Integer = 0

            ' Para cada insumo con inventario en 0, buscar y eliminar productos relacionados
            For Each fila As DataRow In tablaInsumosCero.Rows
                Dim insumoNombre As String = fila("Insumo").ToString().Trim()
                
                Try
                    ' Eliminar de la tabla de Productos
                    Variables_Generales.Instruccion = "DELETE FROM Productos WHERE Producto = '" & insumoNombre.Replace("'", "''") & "'"
                    Funciones.Fun_Ejecutar_Consulta("Datos")

                    ' Eliminar de la tabla de Insumos_Asignados
                    Variables_Generales.Instruccion = "DELETE FROM Insumos_Asignados WHERE Producto = '" & insumoNombre.Replace("'", "''") & "'"
                    Funciones.Fun_Ejecutar_Consulta("Datos")

                    ' Eliminar de la tabla de Mesa
                    Variables_Generales.Instruccion = "DELETE FROM Mesa WHERE Producto = '" & insumoNombre.Replace("'", "''") & "'"
                    Funciones.Fun_Ejecutar_Consulta("Datos")

                    ' Finalmente, eliminar de la tabla de Insumos
                    Variables_Generales.Instruccion = "DELETE FROM Insumos WHERE Insumo = '" & insumoNombre.Replace("'", "''") & "'"
                    Funciones.Fun_Ejecutar_Consulta("Datos")

                    contadoreliminados += 1
                Catch ex As Exception
                    ' Continuar con el siguiente si hay error
                End Try
            Next

            ' Actualizar grid y combos
            LlenarGrid()
            Funciones.Llenar_Cmb_Productos()
            Cmb_Bus_Producto.ResetText()

            MsgBox($"Se eliminaron {contadoreliminados} producto(s) con inventario en 0", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)

        Catch ex As Exception
            MsgBox($"Error al eliminar productos: {ex.Message}", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
        End Try
    End Sub
    ''' <summary>
    ''' These text boxes also have other KeyPress handlers in this class, and each handler runs on
    ''' every key press.
    ''' </summary>
    Private Sub Boton_Enter(sender As Object, e As KeyPressEventArgs) Handles Txt_Costo.KeyPress, Txt_Precio.KeyPress, Txt_Cantidad.KeyPress, Txt_Codigo.KeyPress, Txt_Precio2.KeyPress, Txt_Precio3.KeyPress, Txt_Producto.KeyPress, Txt_Bus_Codigo.KeyPress

        Funciones.Fun_Boton_Enter(sender, e, Nothing)

    End Sub

    Private Sub Boton_Enter_Combo(sender As Object, e As KeyEventArgs) Handles Cmb_Bus_Producto.KeyDown

        ' The combo's KeyDown is passed to Funciones.Fun_Cmb_Enter with Nothing as the third
        ' argument.
        Funciones.Fun_Cmb_Enter(sender, e, Nothing)

    End Sub
    Private Sub Cmb_Leave(sender As Object, e As EventArgs) Handles Cmb_Bus_Producto.Leave

        ' Leaving the search combo calls Funciones.Fun_Cmb_Leave with an empty string as the third
        ' argument.
        Funciones.Fun_Cmb_Leave(sender, e, "")

    End Sub

    ''' <summary>
    ''' The price and cost boxes use the digits-only filter. Quantity uses the decimal filter below.
    ''' </summary>
    Private Sub Solo_Numeros(sender As Object, e As KeyPressEventArgs) Handles Txt_Costo.KeyPress, Txt_Precio.KeyPress, Txt_Precio2.KeyPress, Txt_Precio3.KeyPress

        Funciones.Fun_Solo_Numeros(sender, e)

    End Sub

    Private Sub Solo_Decimales(sender As Object, e As KeyPressEventArgs) Handles Txt_Cantidad.KeyPress

        ' The decimal setting from Variables_Generales is passed to the filter for the quantity
        ' box.
        Funciones.Fun_Solo_Decimales(sender, e, Variables_Generales.Decimales)

    End Sub

    Private Sub Flechas_Direccion(sender As Object, e As KeyEventArgs) Handles Txt_Costo.KeyDown, Txt_Precio.KeyDown, Txt_Cantidad.KeyDown, Txt_Codigo.KeyDown, Txt_Precio2.KeyDown, Txt_Precio3.KeyDown, Txt_Producto.KeyDown, Txt_Bus_Codigo.KeyDown

        ' Arrow-key handling for all form text boxes is passed to Funciones.Fun_Felchas_Direccion
        ' together with this form.
        Funciones.Fun_Felchas_Direccion(sender, e, Me)

    End Sub
    Private Sub Sin_Simbolos_Esp(sender As Object, e As KeyPressEventArgs) Handles Txt_Producto.KeyPress

        ' The name box has the symbol filter in addition to the Enter handler.
        Funciones.Fun_Sin_Simbolos_Esp(sender, e)

    End Sub

    Private Sub Txt_Costo_Leave(sender As Object, e As EventArgs) Handles Txt_Costo.Leave

        Funciones.Fun_Formato_Moneda(sender, e, "") ' Todos estos muestran el valor del precio con formato de moneda una vez salen del área de edición

    End Sub

    ''' <summary>
    ''' Formats the base price and copies it into both extra price boxes, replacing what they held.
    ''' For example, 1500 becomes "$1,500", with the group separator taken from the current culture.
    ''' Any conversion failure empties Txt_Precio.
    ''' </summary>
    Private Sub Txt_Precio_Leave(sender As Object, e As EventArgs) Handles Txt_Precio.Leave

        Try

            Dim Precio As Integer = Txt_Precio.Text
            Dim Costo As Integer

            If Txt_Costo.Text <> "" Then
                Costo = Txt_Costo.Text
            Else
                Costo = 0
            End If

            Txt_Precio.Text = Format(CDec(Txt_Precio.Text), "$#,##0") ' Todos estos muestran el valor del precio con formato de moneda una vez salen del área de edición
            Txt_Precio2.Text = Format(CDec(Txt_Precio.Text), "$#,##0") ' Todos estos muestran el valor del precio con formato de moneda una vez salen del área de edición
            Txt_Precio3.Text = Format(CDec(Txt_Precio.Text), "$#,##0") ' Todos estos muestran el valor del precio con formato de moneda una vez salen del área de edición

            ' mostramos si se esta ingresando un precio menor al costo
            If Cmb_Inventario.Text = "Si" And Txt_Costo.Text <> "" And Precio < Costo Then
                ' For example, cost 2000 and price 1500 shows this message and clears all three
                ' price boxes.
                MsgBox("Esta ingresando un Precio de Venta menor al Costo", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Txt_Precio.Clear()
                Txt_Precio2.Clear()
                Txt_Precio3.Clear()

            End If

        Catch ex As Exception
            Txt_Precio.Text = ""
        End Try



    End Sub

    ''' <summary>
    ''' Works like Txt_Precio_Leave but formats and checks only the second price, leaving the other
    ''' boxes unchanged.
    ''' </summary>
    Private Sub Txt_Precio2_Leave(sender As Object, e As EventArgs) Handles Txt_Precio2.Leave

        Try

            Dim Precio2 As Integer = Txt_Precio2.Text
            Dim Costo As Integer

            If Txt_Costo.Text <> "" Then
                Costo = Txt_Costo.Text
            Else
                Costo = 0
            End If


            Txt_Precio2.Text = Format(CDec(Txt_Precio2.Text), "$#,##0") ' Todos estos muestran el valor del precio con formato de moneda una vez salen del área de edición


            ' mostramos si se esta ingresando un precio menor al costo
            If Cmb_Inventario.Text = "Si" And Txt_Costo.Text <> "" And Precio2 < Costo Then
                MsgBox("Esta ingresando un Precio de Venta menor al Costo", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Txt_Precio2.Clear()
            End If

        Catch ex As Exception
            Txt_Precio2.Text = ""
        End Try

    End Sub

    ''' <summary>
    ''' Works like Txt_Precio_Leave but formats and checks only the third price.
    ''' </summary>
    Private Sub Txt_Precio3_Leave(sender As Object, e As EventArgs) Handles Txt_Precio3.Leave

        Try

            Dim Precio3 As Integer = Txt_Precio3.Text
            Dim Costo As Integer

            If Txt_Costo.Text <> "" Then
                Costo = Txt_Costo.Text
            Else
                Costo = 0
            End If


            Txt_Precio3.Text = Format(CDec(Txt_Precio3.Text), "$#,##0") ' Todos estos muestran el valor del precio con formato de moneda una vez salen del área de edición


            ' mostramos si se esta ingresando un precio menor al costo
            If Cmb_Inventario.Text = "Si" And Txt_Costo.Text <> "" And Precio3 < Costo Then
                MsgBox("Esta ingresando un Precio de Venta menor al Costo", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Txt_Precio3.Clear()
            End If

        Catch ex As Exception
            Txt_Precio3.Text = ""
        End Try

    End Sub

    Private Sub Edicion_DataGridView(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles Lista_Productos.EditingControlShowing


        ' The rule is chosen by the current cell's column name each time an editor opens.
        If Lista_Productos.Columns(Lista_Productos.CurrentCell.ColumnIndex).Name.ToString <> "Codigo" Then

            Try
                ' Removing before adding keeps the digits-only filter from being attached twice,
                ' because the grid reuses its editing control. The Codigo column has it removed so
                ' letters can be typed in codes.
                RemoveHandler e.Control.KeyPress, AddressOf Funciones.Fun_Solo_Numeros
                AddHandler e.Control.KeyPress, AddressOf Funciones.Fun_Solo_Numeros
            Catch ex As Exception
                MsgBox("Estas ingresando un valor no valido", MsgBoxStyle.Critical, Variables_Generales.Nombre_Empresa)
            End Try

        Else

            RemoveHandler e.Control.KeyPress, AddressOf Funciones.Fun_Solo_Numeros

        End If

    End Sub

    Private Sub Cmb_Inventario_Leave(sender As Object, e As EventArgs) Handles Cmb_Inventario.Leave

        ' SelectedIndex is -1 when the text is not one of the two items. The combo is then cleared
        ' and refocused until a valid choice is made.
        If Cmb_Inventario.SelectedIndex = -1 Then

            MsgBox("Selecione una opcion valida", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
            Cmb_Inventario.ResetText()
            Cmb_Inventario.Focus()

        Else

            If Cmb_Inventario.Text = "Si" Then
                Txt_Cantidad.Enabled = True
                Txt_Costo.Enabled = True
                Txt_Cantidad.Focus()
            Else
                Txt_Cantidad.Enabled = False
                Txt_Costo.Enabled = False
                ' Only direct-inventory products can be single sale, so choosing "No" clears the
                ' box.
                Chk_Venta_Unica.Checked = False
                Txt_Precio.Focus()
            End If

        End If

    End Sub

    ''' <summary>
    ''' On Enter, this applies the same enable rule as Leave and then sends Tab, which moves focus
    ''' and so raises the Leave handler as well.
    ''' </summary>
    Private Sub Cmb_Inventario_KeyDown(sender As Object, e As KeyEventArgs) Handles Cmb_Inventario.KeyDown

        If e.KeyCode = Keys.Enter Then

            If Cmb_Inventario.SelectedIndex = -1 Then

                MsgBox("Selecione una opcion valida", MsgBoxStyle.Information, Variables_Generales.Nombre_Empresa)
                Cmb_Inventario.ResetText()
                Cmb_Inventario.Focus()

            Else

                If Cmb_Inventario.Text = "Si" Then
                    Txt_Cantidad.Enabled = True
                    Txt_Costo.Enabled = True
                    SendKeys.Send("{TAB}")
                Else
                    Txt_Cantidad.Enabled = False
                    Txt_Costo.Enabled = False
                    SendKeys.Send("{TAB}")
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs as soon as the button is clicked. It sets Inventario to 0 on every row of Productos and
    ''' Insumos, then deletes every movement with ID above 0 through the Registros connection.
    ''' </summary>
    Private Sub Dep_Click(sender As Object, e As EventArgs) Handles Dep.Click

        Variables_Generales.Instruccion = "UPDATE Productos SET "
        Variables_Generales.Instruccion += "Inventario = 0"
        Funciones.Fun_Ejecutar_Consulta("Datos")

        Variables_Generales.Instruccion = "UPDATE Insumos SET "
        Variables_Generales.Instruccion += "Inventario = 0"
        Funciones.Fun_Ejecutar_Consulta("Datos")

        Variables_Generales.Instruccion = "DELETE FROM Movimientos_Inventario WHERE ID > 0 "
        Funciones.Fun_Ejecutar_Consulta("Registros")

    End Sub

End Class
