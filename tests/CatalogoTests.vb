' Catalogo e inventario del legado: productos, insumos, recetas, existencias, movimientos, conteo fisico y alquiler.
Public Class CatalogoTests

    Implements IDisposable

    ''' <summary>
    ''' Captures the thread culture when the test instance is built, so that Dispose can put it back
    ''' after a test changes it.
    ''' </summary>
    Private ReadOnly _cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    ''' <summary>
    ''' Nombre_Empresa and Usuario are shared globals that some tests overwrite; this copy and the
    ''' next are taken before any test body runs and are written back in Dispose.
    ''' </summary>
    Private ReadOnly _empresa As String = Nombre_Empresa
    Private ReadOnly _usuario As String = Usuario

    ' Un PC de la lista trabaja en español de Colombia (fechas dd/MM/yyyy).
    Private Sub Preparar(Optional precios As Integer = 1)
        ' The shared environment is reset first; the configuration update and reloads below depend
        ' on the database it leaves behind.
        Entorno.Preparar()
        ' Confirmation prompts raised by the forms are answered Yes, so flows that ask "are you
        ' sure" continue without a person clicking.
        Entorno.RespuestaDialogos = DialogResult.Yes
        ' Cantidad_Precios decides how many price columns the product screens use; the three-price
        ' tests pass 3 and all others use the default of 1.
        Consulta("Datos", "UPDATE Configuracion SET Cantidad_Precios = " & precios)
        ' The configuration is reloaded after the update so the new price count reaches the
        ' in-memory settings the forms read. Without this step the UPDATE would have no effect on
        ' this run.
        Carga_Configuracion()
        ' Loads the permissions table that menu actions check; the permission test later edits row
        ' 0 of Usuario_Permisos, which must exist by then.
        Permisos_Usuario()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Environment cleanup runs first, and then the globals that tests change are put back to
        ' fixed values or to the values captured at construction. The next test therefore starts
        ' in the traditional inventory mode, with the count marked as done and no linked business.
        Entorno.Limpiar()
        Inventario_Realizado = "Si"
        Modo_Inventario = "Tradicional"
        Business_Id = Nothing
        Nombre_Empresa = _empresa
        Usuario = _usuario
        ' Restores the culture captured in _cultura, covering any test that switched it.
        Threading.Thread.CurrentThread.CurrentCulture = _cultura
    End Sub

    ''' <summary>
    ''' Returns the descendants of a given control type in the order Controles yields them; callers
    ''' pick boxes by index, so reordering a form's controls changes which box a test fills.
    ''' </summary>
    Private Shared Function Hijos(Of T As Control)(raiz As Control) As List(Of T)
        Return Controles(raiz).OfType(Of T).ToList()
    End Function

    ' Un producto con tres precios y una receta de dos insumos muestra su costo calculado.
    <Fact>
    Public Sub Producto_con_tres_precios_y_receta_de_dos_insumos_muestra_su_costo()
        ' Three price columns are enabled so that Txt_Precio2 and Txt_Precio3 are saved along with
        ' the main price.
        Preparar(3)
        Dim frm = Forma(Global.Callavia.My.MyProject.Forms.FrmProductos)
        frm.Txt_Producto.Text = "hamburguesa doble"
        ' Inventario set to "No" means no quantity is typed; the rejection test shows that "Si"
        ' without a quantity is refused.
        frm.Cmb_Inventario.Text = "No"
        frm.Txt_Precio.Text = "12000"
        frm.Txt_Precio2.Text = "13000"
        frm.Txt_Precio3.Text = "14000"
        frm.Agregar.PerformClick()
        frm.Close()
        ' The name was typed in lower case but is looked up title-cased, so the save also
        ' normalises the capitalisation.
        Dim p = Consulta("Datos", "SELECT Precio, Precio_2, Precio_3 FROM Productos WHERE Producto = 'Hamburguesa Doble'")
        ' The failure message lists every dialog shown, which explains why the insert did not
        ' happen.
        Assert.True(p.Rows.Count = 1, String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal({12000D, 13000D, 14000D}, {CDec(p.Rows(0)(0)), CDec(p.Rows(0)(1)), CDec(p.Rows(0)(2))})

        ' Two insumos, 800 and 2500 each, are later assigned at quantity 2 to build the recipe
        ' cost.
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario, Costo) VALUES ('Pan', False, 10, 800)")
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario, Costo) VALUES ('Carne', False, 10, 2500)")
        Dim asg = Forma(New FrmAsignados())
        For Each insumo In {"Pan", "Carne"}
            ' The product row is re-selected on each pass so that both insumos attach to the same
            ' product.
            asg.Productos.CurrentCell = asg.Productos.Rows(0).Cells("Producto")
            asg.Cmb_Producto.Text = "Hamburguesa Doble"
            asg.Cmb_Insumo.Text = insumo
            ' Focus moves from the insumo box to the quantity box so that any handlers tied to
            ' those focus changes run before Agregar, as they would for a user tabbing through the
            ' form.
            asg.Cmb_Insumo.Focus() : asg.Txt_Cantidad.Focus()
            asg.Txt_Cantidad.Text = "2"
            asg.Agregar.PerformClick()
        Next
        ' Recipe cost is 2 × 800 + 2 × 2500 = 1600 + 5000 = 6600, read back from the grid as text.
        Assert.True("6600" = Convert.ToString(asg.Productos.Rows(0).Cells("Costo").Value), String.Join(vbLf, Entorno.Dialogos))
        asg.Close()
        ' After the form closes, the same 6600 must also be stored as the product's Costo.
        Assert.Equal(6600D, CDec(Valor("Datos", "SELECT Costo FROM Productos WHERE Producto = 'Hamburguesa Doble'")))
    End Sub

    ' El ajuste masivo pone Precio_2 = Precio + monto en todos los productos.
    <Fact>
    Public Sub Ajuste_masivo_cambia_el_precio_2_de_todos()
        Preparar(3)
        ' Both products start with all three prices equal to Precio, so any change in one column
        ' shows up against the other columns.
        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Precio_2, Precio_3) VALUES ('Jugo', 3000, False, 3000, 3000)")
        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Precio_2, Precio_3) VALUES ('Te', 2000, False, 2000, 2000)")
        Dim frm = Forma(New FrmAjustePrecios())
        ' Takes the first ComboBox among the form's direct controls; the form has no designer
        ' names to look it up by.
        Dim cmb = DirectCast(frm.Controls.Cast(Of Control).First(Function(c) TypeOf c Is ComboBox), ComboBox)
        ' "Precio 3" is chosen, so only Precio_3 is expected to move.
        cmb.SelectedItem = "Precio 3"
        ' The rebate option subtracts the amount: Jugo 3000 − 500 = 2500 and Te 2000 − 500 = 1500.
        frm.Controls.OfType(Of RadioButton)().First(Function(r) r.Text = "Rebajar precio").Checked = True
        ' The first TextBox among the direct controls is the amount box.
        frm.Controls.OfType(Of TextBox)().First().Text = "500"
        frm.Controls.OfType(Of Button)().First(Function(b) b.Text = "Aplicar").PerformClick()
        ' A successful apply closes the dialog with OK; any other result means it refused the
        ' input.
        Assert.Equal(DialogResult.OK, frm.DialogResult)
        Dim t = Consulta("Datos", "SELECT Producto, Precio_2, Precio_3 FROM Productos ORDER BY Producto")
        Assert.Equal({"Jugo", "Te"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
        ' Expected order is Jugo Precio_2 and Precio_3, then Te Precio_2 and Precio_3. Precio_2
        ' stays at its starting value, so only the chosen column was rewritten.
        Assert.Equal({3000D, 2500D, 2000D, 1500D}, {CDec(t.Rows(0)(1)), CDec(t.Rows(0)(2)), CDec(t.Rows(1)(1)), CDec(t.Rows(1)(2))})
    End Sub

    ' Cambiar el nombre de un producto llega a toda tabla que lo nombra.
    <Fact>
    Public Sub Renombrar_producto_llega_a_todas_las_tablas()
        Preparar()
        ' "Gaseosa" is placed as product, insumo, recipe line, table order, inventory setting,
        ' sale and stock movement. This spans both the Datos and Registros stores, so the rename
        ' must reach each of these places.
        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Inventario, Costo) VALUES ('Gaseosa', 2500, True, 5, 1000)")
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario_Directo, Inventario, Costo) VALUES ('Gaseosa', True, 5, 1000)")
        Consulta("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Gaseosa', 'Gaseosa', 1, 1000, 1000)")
        Consulta("Datos", "INSERT INTO Mesa (Producto, Cantidad, Precio, Total, Mesa) VALUES ('Gaseosa', 1, 2500, 2500, 'Mesa 1')")
        Consulta("Datos", "INSERT INTO Configuracion_Inventario (Item, Insumo, Cantidad, Tipo) VALUES ('Gaseosa', 'Vaso', 1, 'Empaque')")
        Consulta("Registros", "INSERT INTO Ingresos (ID, Fecha, Producto, Cantidad, Precio, Total, Estado) VALUES (1, '2025-01-02', 'Gaseosa', 1, 2500, 2500, 'Activa')")
        Consulta("Registros", "INSERT INTO Movimientos_Inventario (Fecha, Insumo, Cantidad, Tipo) VALUES ('2025-01-02', 'Gaseosa', 5, 'Entrada')")
        Dim prod = Forma(Global.Callavia.My.MyProject.Forms.FrmProductos)
        ' Selecting the product row is what lets FrmModificar pick up the current name shown in
        ' Txt_Actual.
        prod.Lista_Productos.CurrentCell = prod.Lista_Productos.Rows(0).Cells("Producto")
        ' Respuesta(0) is set to "Producto" before FrmModificar opens; the form then shows the
        ' selected product as the current value.
        Respuesta(0) = "Producto"
        Dim frm = Forma(Global.Callavia.My.MyProject.Forms.FrmModificar)
        Assert.Equal("Gaseosa", frm.Txt_Actual.Text)
        ' The new name is typed in lower case; every table is expected to hold it title-cased as
        ' "Gaseosa Personal".
        frm.Txt_Nuevo.Text = "gaseosa personal"
        frm.Confirmar.PerformClick()
        For Each c In {"Datos|SELECT Producto FROM Productos", "Datos|SELECT Insumo FROM Insumos", "Datos|SELECT Producto FROM Insumos_Asignados",
                       "Datos|SELECT Insumo FROM Insumos_Asignados", "Datos|SELECT Producto FROM Mesa", "Datos|SELECT Item FROM Configuracion_Inventario",
                       "Registros|SELECT Producto FROM Ingresos", "Registros|SELECT Insumo FROM Movimientos_Inventario"}
            ' Each entry is "store|query", split so that the same loop can read from both Datos
            ' and Registros.
            Dim partes = c.Split("|"c)
            ' The failure message names the table that kept the old name, plus any dialogs that
            ' were shown.
            Assert.True("Gaseosa Personal" = CStr(Valor(partes(0), partes(1))), c & vbLf & String.Join(vbLf, Entorno.Dialogos))
        Next
        ' The open product list must refresh too, not only the database.
        Assert.Equal("Gaseosa Personal", CStr(prod.Lista_Productos.Rows(0).Cells("Producto").Value))
        prod.Close()
    End Sub

    ' Un insumo nuevo entra con su cantidad y su movimiento de entrada; un costo nuevo llega a recetas y productos.
    <Fact>
    Public Sub Insumo_nuevo_registra_su_entrada_y_se_lista()
        Preparar()
        ' Lower-case input again checks that the name is stored title-cased as "Queso".
        Dim frm = Forma(New FrmInsumos_Legacy())
        frm.Txt_Insumo.Text = "queso"
        frm.Txt_Cantidad.Text = "12"
        frm.Txt_Costo.Text = "900"
        frm.Agregar.PerformClick()
        Assert.True(12D = CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Queso'")), String.Join(vbLf, Entorno.Dialogos))
        ' Adding an insumo with a quantity also writes one Entrada movement of that same quantity,
        ' here 12.
        Assert.Equal(12D, CDec(Valor("Registros", "SELECT Cantidad FROM Movimientos_Inventario WHERE Insumo = 'Queso' AND Tipo = 'Entrada'")))
        ' Single fails if the new insumo is missing from the list or appears twice.
        Dim fila = frm.Lista_Insumos.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("Insumo").Value) = "Queso")

        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo) VALUES ('Arepa', 4000, False)")
        ' Arepa uses 2 Queso at the old cost of 900, so Total starts at 1800.
        Consulta("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Arepa', 'Queso', 2, 900, 1800)")
        ' The cell is made current before its value changes, so the edit goes through the grid's
        ' edit handlers as a user edit would.
        frm.Lista_Insumos.CurrentCell = fila.Cells("Costo")
        fila.Cells("Costo").Value = 1000
        ' The recipe line is recalculated straight away: 2 × 1000 = 2000.
        Assert.Equal(2000D, CDec(Valor("Datos", "SELECT Total FROM Insumos_Asignados")))
        frm.Cerrar.PerformClick()
        ' Closing the form carries the new recipe total into the product's Costo.
        Assert.Equal(2000D, CDec(Valor("Datos", "SELECT Costo FROM Productos WHERE Producto = 'Arepa'")))
    End Sub

    ''' <summary>
    ''' Fills the movement form's three inputs and presses Agregar. An empty quantity string is
    ''' passed on as is, which the rejection test relies on.
    ''' </summary>
    Private Shared Sub Mover(frm As FrmMovimientos, insumo As String, tipo As String, cantidad As String)
        frm.Cmb_Insumo.Text = insumo
        frm.Cmb_Tipo.Text = tipo
        frm.Txt_Cantidad.Text = cantidad
        frm.Agregar.PerformClick()
    End Sub

    ' Una entrada y un daño cambian la existencia del insumo y su historial del dia.
    <Fact>
    Public Sub Entrada_y_danio_cambian_existencia_e_historial()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Costo) VALUES ('Pan Dulce', 3000, False, 1000)")
        Consulta("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Pan Dulce', 'Harina', 2, 500, 1000)")
        Dim mov = Forma(New FrmMovimientos())
        ' A unit cost is typed before the entry, so the Entrada also updates the insumo cost used
        ' by recipes.
        mov.Txt_Costo.Text = "600"
        Mover(mov, "Harina", "Entrada", "5")
        Mover(mov, "Harina", "Daño", "2")
        ' Stock is 10 + 5 − 2 = 13; the message shows any dialog that blocked a movement.
        Assert.True(13D = CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Harina'")), String.Join(vbLf, Entorno.Dialogos))
        ' La entrada con costo recalcula el costo del unico producto que usa el insumo: 2 x 600.
        Assert.Equal(1200D, CDec(Valor("Datos", "SELECT Costo FROM Productos WHERE Producto = 'Pan Dulce'")))
        ' Ordering by ID keeps the movements in insertion order.
        Dim t = Consulta("Registros", "SELECT Tipo, Cantidad FROM Movimientos_Inventario WHERE Insumo = 'Harina' ORDER BY ID")
        ' A Daño is stored with a negative quantity, so sums of Cantidad give the net change.
        Assert.Equal({"Entrada:5", "Daño:-2"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & ":" & r(1))).ToArray())
        ' The movement list shows the two movements of the day.
        Assert.Equal(2, mov.Lista_Insumos.Rows.Count)
        mov.Close()

        Dim inv = Forma(New FrmInventario())
        ' FrmInventario reads the same stock, 13, for its single insumo row.
        Assert.Equal("13", Convert.ToString(inv.Insumos.Rows(0).Cells("Inventario").Value))
        Dim his = Global.Callavia.My.MyProject.Forms.FrmHistorial_Insumos
        Dim vistos As String = Nothing
        ' FrmHistorial_Insumos is shown modally when Historial_Insumo is clicked. This handler
        ' therefore runs inside that call: it presses Confirmar and captures the totals before
        ' control returns to the test.
        AddHandler his.Shown, Sub()
                                  his.Confirmar.PerformClick()
                                  ' The four fields are joined as entries|outflows|initial|current
                                  ' for one comparison.
                                  vistos = his.Txt_Entradas.Text & "|" & his.Txt_Salidas.Text & "|" & his.Txt_Inventario_Inicial.Text & "|" & his.Txt_Inventario_Actual.Text
                              End Sub
        inv.Insumos.CurrentCell = inv.Insumos.Rows(0).Cells(0)
        inv.Historial_Insumo.PerformClick()
        ' Initial stock 10, plus 5 in, minus 2 out, gives the current 13.
        Assert.Equal("5|-2|10|13", vistos)
    End Sub

    ' La planilla de conteo que escribe FrmInventario, llenada y cargada, deja las mismas cantidades.
    <Fact>
    Public Sub Planilla_excel_de_conteo_vuelve_con_las_mismas_cantidades()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Azucar', 4, 300)")
        Dim inv = Forma(New FrmInventario())
        ' Ruta is a path ending in a backslash; the folder box gets it without the trailing
        ' separator, and the form adds its own separator when it builds the file name.
        inv.Txt_Ruta_Carpeta.Text = Ruta.TrimEnd("\"c)
        inv.Txt_Inicial.Text = "1"
        inv.Txt_Cantidad.Text = "2"
        inv.Crear.PerformClick()
        ' The workbook name is built from Txt_Inicial, giving "Inventario - 1.xlsx".
        Dim archivo = Ruta & "Inventario - 1.xlsx"
        Assert.True(IO.File.Exists(archivo), String.Join(vbLf, Entorno.Dialogos))

        ' This step uses Excel automation, so the test needs Excel installed on the machine.
        Dim excel As New Microsoft.Office.Interop.Excel.Application()
        Dim libro = excel.Workbooks.Open(archivo)
        Dim hoja As Object = libro.Sheets(1)
        ' Counts per insumo name: Azucar stays at 4 while Harina drops from 10 to 7.
        Dim conteo As New Dictionary(Of String, Integer) From {{"Azucar", 4}, {"Harina", 7}}
        ' Rows 2 and 3 hold the two insumos below a header row. Column 1 has the name and column 2
        ' takes the count, looked up by name so that row order does not matter; a name missing
        ' from the dictionary would throw.
        For fila = 2 To 3
            hoja.Cells.Item(fila, 2) = conteo(hoja.Cells.Item(fila, 1).Value)
        Next
        libro.SaveAs(archivo)

        ' Loading the edited workbook is what applies the counted quantities.
        inv.Txt_Ruta_Archivo.Text = archivo
        inv.Cargar.PerformClick()
        Dim t = Consulta("Datos", "SELECT Insumo, Inventario FROM Insumos ORDER BY Insumo")
        Assert.True({"Azucar:4", "Harina:7"}.SequenceEqual(t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & ":" & r(1)))), String.Join(vbLf, Entorno.Dialogos))
        ' Harina going from 10 to 7 produces one Ajuste-Daño of −3. Azucar, with no difference, is
        ' expected to leave no movement.
        Assert.Equal("Ajuste-Daño:-3", Consulta("Registros", "SELECT Tipo, Cantidad FROM Movimientos_Inventario WHERE Insumo = 'Harina'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & ":" & r(1))).Single())
    End Sub

    ''' <summary>
    ''' Writes a count only into rows whose insumo is in the dictionary; other rows, including the
    ''' new-row placeholder, are left untouched.
    ''' </summary>
    Private Shared Sub Contar(frm As FrmVerificacion_Inventario, conteo As Dictionary(Of String, Integer))
        For Each fila As DataGridViewRow In frm.Inventario.Rows
            Dim insumo = Convert.ToString(fila.Cells("Insumo").Value)
            If conteo.ContainsKey(insumo) Then fila.Cells("Verificacion").Value = conteo(insumo)
        Next
    End Sub

    ' Un conteo fisico con una diferencia, confirmado, fija la existencia y escribe el ajuste.
    <Fact>
    Public Sub Conteo_fisico_con_una_diferencia_confirmado_fija_existencia_y_ajuste()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Azucar', 4, 300)")
        Dim frm = Forma(New FrmVerificacion_Inventario())
        ' The new-row placeholder is excluded, so the count equals the two inserted insumos.
        Assert.Equal(2, frm.Inventario.Rows.Cast(Of DataGridViewRow).Count(Function(f) Not f.IsNewRow))
        Contar(frm, New Dictionary(Of String, Integer) From {{"Harina", 8}, {"Azucar", 4}})
        frm.Confirmar.PerformClick()
        ' Harina is counted at 8 against 10 in stock, so the stock is set to 8.
        Assert.True(8D = CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Harina'")), String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal(4D, CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Azucar'")))
        ' Only one movement exists in total: Harina −2 as Ajuste-Daño. An insumo counted equal to
        ' its stock writes no movement.
        Assert.Equal("Harina:-2:Ajuste-Daño", Consulta("Registros", "SELECT Insumo, Cantidad, Tipo FROM Movimientos_Inventario").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & ":" & r(1) & ":" & r(2))).Single())
        ' Each counted insumo gets a Confirmacion row, two here, even though only one differed.
        Assert.Equal(2, CInt(Valor("Registros", "SELECT COUNT(*) FROM Verificacion_Inventario WHERE Tipo = 'Confirmacion'")))
        ' Confirming the count marks the day's inventory as done in the shared global.
        Assert.Equal("Si", Inventario_Realizado)
        ' After confirming, the grid keeps only the rows that had a difference.
        Assert.Equal({"Harina"}, frm.Inventario.Rows.Cast(Of DataGridViewRow).Where(Function(f) Not f.IsNewRow).Select(Function(f) CStr(f.Cells("Insumo").Value)).ToArray())
        ' Selecting the saved verification and pressing Cargar brings back both counted rows.
        frm.Verificaciones_Inventario.CurrentCell = frm.Verificaciones_Inventario.Rows(0).Cells("Tipo")
        frm.Cargar.PerformClick()
        Assert.Equal(2, frm.Inventario.Rows.Cast(Of DataGridViewRow).Count(Function(f) Not f.IsNewRow))
    End Sub

    ' Un conteo borrado antes de cambiar de pagina (50 por pagina) no vuelve ni se confirma desde otra pagina.
    <Fact>
    Public Sub Conteo_borrado_no_se_confirma_desde_otra_pagina()
        Preparar()
        ' 51 insumos named I01 to I51 fill one page of 50 plus a second page of one.
        For i = 1 To 51
            Consulta("Datos", $"INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('I{i:00}', 10, 100)")
        Next
        Dim frm = Forma(New FrmVerificacion_Inventario())
        ' I01 is on the first page and gets a count of 5.
        Editar(frm.Inventario, 0, "Verificacion", "5")
        Clic(frm, "BtnSiguienteInventario_Click")
        Clic(frm, "BtnAnteriorInventario_Click")
        ' The count survives a round trip to page 2 and back, so counts are kept per page.
        Assert.Equal("5", Convert.ToString(frm.Inventario.Rows(0).Cells("Verificacion").Value))
        ' Vaciada como la deja la grilla de .NET al borrar el texto (Mono no acepta "" en una celda con numero).
        frm.Inventario.Rows(0).Cells("Verificacion").Value = DBNull.Value
        Clic(frm, "BtnSiguienteInventario_Click")
        ' Confirming from page 2 must not bring back the erased count of 5, so I01 stays at 10.
        frm.Confirmar.PerformClick()
        Assert.Equal(10D, CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'I01'")))
    End Sub

    ' El conteo hecho en la pagina web (panel) se descarga del API a la columna Verificacion y se confirma.
    <Fact>
    Public Sub Conteo_del_panel_web_se_descarga_y_confirma()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Azucar', 4, 300)")
        Business_Id = "neg-1"
        Nombre_Empresa = "Tienda Prueba"
        ' The stubbed API returns one verification row for business neg-1. Its items use "harina"
        ' in lower case and "Azucar", so matching must ignore case to apply both items.
        Using api = Entorno.IniciarApi("{""businesses"":[{""businessId"":""neg-1"",""displayName"":""Tienda Prueba""}],""sync"":[{""table"":""verificacion_inventario"",""businessId"":""neg-1"",""rowId"":""r1"",""data"":" &
                                       "{""fecha"":""2025-06-01"",""usuario"":""Ana"",""insumos_contados"":2,""items"":[{""insumo"":""harina"",""contado"":8},{""insumo"":""Azucar"",""contado"":4}]}}]}")
            Dim frm = Forma(New FrmVerificacion_Inventario())
            ' The message boxes that follow are answered OK instead of Yes.
            Entorno.RespuestaDialogos = DialogResult.OK
            frm.Controls.OfType(Of Button)().First(Function(b) b.Text = "Descargar conteo del panel").PerformClick()
            ' The download runs asynchronously; the test waits for either a success or an error
            ' message, ignores the wait's result and lets the assertions below report the outcome.
            Esperar(Function() Entorno.Dialogos.Any(Function(d) d.Contains("Conteo aplicado") OrElse d.Contains("Error") OrElse d.Contains("No se pudo")), 15)
            ' Both items, including the lower-case "harina", are applied.
            Assert.True(Entorno.Dialogos.Any(Function(d) d.Contains("Items aplicados: 2")), String.Join(vbLf, Entorno.Dialogos))
            Dim harina = frm.Inventario.Rows.Cast(Of DataGridViewRow).First(Function(f) CStr(f.Cells("Insumo").Value) = "Harina")
            ' The downloaded count lands in the Verificacion column, just as a hand-typed count
            ' would.
            Assert.Equal("8", Convert.ToString(harina.Cells("Verificacion").Value))
            frm.Confirmar.PerformClick()
        End Using
        ' After Confirmar, the downloaded 8 becomes Harina's stock, checked once the API stub is
        ' gone.
        Assert.Equal(8D, CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Harina'")))
    End Sub

    ' La sesion web de conteo lleva solo el grupo y el tipo elegidos en su dialogo (Secos, Parcial).
    <Fact>
    Public Sub Sesion_web_de_conteo_lleva_el_grupo_y_tipo_del_dialogo()
        Preparar()
        ' Harina and Azucar share the Secos group; Azucar has zero stock.
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo, Grupo) VALUES ('Harina', 10, 500, 'Secos')")
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo, Grupo) VALUES ('Azucar', 0, 300, 'Secos')")
        ' Leche is in another group and must not be sent.
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo, Grupo) VALUES ('Leche', 5, 900, 'Lacteos')")
        Business_Id = "neg-1"
        Nombre_Empresa = "Tienda Prueba"
        Usuario = "Ana"
        Using api = Entorno.IniciarApi("{""businesses"":[{""businessId"":""neg-1"",""displayName"":""Tienda Prueba""}]}")
            Dim frm = Forma(New FrmVerificacion_Inventario())
            ' El dialogo se arma en codigo, sin nombre; el resumen que le sigue se acepta y lo demas se responde No.
            Entorno.RespuestaDialogos = DialogResult.No
            ' The options dialog has no name, so it is caught by the empty key. The first ComboBox
            ' takes the count type and the second the group.
            Entorno.AlMostrar("") = Sub(f)
                                        Dim combos = f.Controls.OfType(Of ComboBox)().ToList()
                                        combos(0).SelectedItem = "Parcial"
                                        combos(1).SelectedItem = "Secos"
                                        ' The handler is swapped before AcceptButton is pressed,
                                        ' so the next unnamed form, the summary, is closed with
                                        ' Yes instead of running this handler again.
                                        Entorno.AlMostrar("") = Sub(m) m.DialogResult = DialogResult.Yes
                                        f.AcceptButton.PerformClick()
                                    End Sub
            Clic(frm, "GenerarLista_Click")
            ' The stub records what was posted in api.Archivo. The first entry under "sesiones" is
            ' the session just sent; the null-conditional yields Nothing if none was recorded.
            Dim sesion = Newtonsoft.Json.Linq.JObject.Parse(IO.File.ReadAllText(api.Archivo))("sesiones")?.First
            Assert.True(sesion IsNot Nothing, String.Join(vbLf, Entorno.Dialogos))
            ' Only Harina is listed: Leche falls outside the group and Azucar, in the group with
            ' zero stock, is not expected in the session either.
            Assert.Equal("Secos|Parcial|Harina", $"{sesion("grupo")}|{sesion("tipo")}|" & String.Join(",", sesion("insumos").Select(Function(i) CStr(i("insumo")))))
        End Using
    End Sub

    ' Un prestamo baja la cantidad disponible, su devolucion la sube, y uno vencido se colorea.
    <Fact>
    Public Sub Prestamo_baja_disponible_devolucion_sube_y_vencido_se_colorea()
        Preparar()
        Dim art = Forma(New FrmArticulosAlquiler())
        Boton(art, "Nuevo").PerformClick()
        ' Controls are picked by position. The second TextBox is the name and the first two
        ' NumericUpDowns are set to 10, which the next assertion reads back as 10 available.
        Hijos(Of TextBox)(art)(1).Text = "Silla"
        Hijos(Of NumericUpDown)(art)(0).Value = 10
        Hijos(Of NumericUpDown)(art)(1).Value = 10
        Boton(art, "Guardar").PerformClick()
        art.Close()
        Assert.True(10D = CDec(Valor("Datos", "SELECT Disponible FROM Articulos_Alquiler WHERE Nombre = 'Silla'")), String.Join(vbLf, Entorno.Dialogos))
        ' Guardar el articulo sin tocar su costo conserva los centavos.
        Consulta("Datos", "UPDATE Articulos_Alquiler SET Costo_Alquiler = 1500.5")
        art = Forma(New FrmArticulosAlquiler())
        Boton(art, "Guardar").PerformClick()
        art.Close()
        ' The saved cost must still be 1500.5, not a rounded value coming from the numeric box.
        Assert.True(1500.5D = CDec(Valor("Datos", "SELECT Costo_Alquiler FROM Articulos_Alquiler")), String.Join(vbLf, Entorno.Dialogos))

        Dim pre = Forma(New FrmNuevoPrestamo())
        ' The first TextBox is the client name and the first NumericUpDown is the quantity lent,
        ' 3.
        Hijos(Of TextBox)(pre)(0).Text = "Ana"
        Hijos(Of NumericUpDown)(pre)(0).Value = 3
        ' The second DateTimePicker is set two days in the past, which makes this loan overdue for
        ' the checks below.
        Hijos(Of DateTimePicker)(pre)(1).Value = Date.Today.AddDays(-2)
        Boton(pre, "Registrar Préstamo").PerformClick()
        ' 10 available minus 3 lent leaves 7.
        Assert.True(7D = CDec(Valor("Datos", "SELECT Disponible FROM Articulos_Alquiler WHERE Nombre = 'Silla'")), String.Join(vbLf, Entorno.Dialogos))

        Dim act = Forma(New FrmPrestamosActivos())
        Dim grid = Hijos(Of DataGridView)(act).Single()
        Dim colores As New List(Of Color)
        ' Back colours are collected from CellFormatting while the grid repaints, since the
        ' overdue colour is applied there and not stored in the cells.
        AddHandler grid.CellFormatting, Sub(s, e) colores.Add(e.CellStyle.BackColor)
        grid.Refresh()
        ' DoEvents processes the pending repaint so that CellFormatting actually fires before the
        ' colours are checked.
        Application.DoEvents()
        ' Color.FromArgb(60, 20, 20) is the overdue row colour expected for the loan dated two
        ' days ago.
        Assert.Contains(Color.FromArgb(60, 20, 20), colores)
        Assert.Contains(Hijos(Of Label)(act), Function(l) l.Text.Contains("Vencidos: 1"))
        act.Close()

        Dim dev = Forma(New FrmDevolucion())
        Boton(dev, "Confirmar Devolución").PerformClick()
        ' The return brings the 3 units back, so availability is 10 again and the loan is marked
        ' Devuelto.
        Assert.True(10D = CDec(Valor("Datos", "SELECT Disponible FROM Articulos_Alquiler WHERE Nombre = 'Silla'")), String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal("Devuelto", CStr(Valor("Datos", "SELECT Estado FROM Prestamos")))
    End Sub

    ' En modo Alquiler el menu Referencias recibe una sola vez los cuatro items, y avisa de los prestamos vencidos.
    <Fact>
    Public Sub Menu_de_alquiler_se_agrega_una_vez_y_avisa_vencidos()
        Preparar()
        ' The expected return date has passed, so this loan counts as overdue.
        Consulta("Datos", "INSERT INTO Prestamos (Cliente, Articulo, Cantidad, Fecha_Salida, Fecha_Esperada, Estado) VALUES ('Ana', 'Silla', 2, '2025-01-01', '2025-01-05', 'Activo')")
        Modo_Inventario = "Alquiler"
        ' Clearing the default instance makes the next access build a fresh Ventana_Principal in
        ' Alquiler mode.
        Global.Callavia.My.MyProject.Forms.Ventana_Principal = Nothing
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        vp.ConfigurarMenuAlquiler()
        ' The second call checks that the setup adds nothing twice: four items, not eight.
        vp.ConfigurarMenuAlquiler()
        Dim items = vp.ReferenciasToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().Where(Function(i) i.Name.StartsWith("MnuAlquiler")).Select(Function(i) i.Name)
        Assert.Equal({"MnuAlquilerArticulos", "MnuAlquilerPrestamo", "MnuAlquilerDevolucion", "MnuAlquilerActivos"}, items.ToArray())
        ' Only one overdue warning is expected, even though the menu setup ran twice.
        Assert.Single(Entorno.Dialogos.Where(Function(d) d.Contains("1 préstamo(s) vencido(s)")))
    End Sub

    ' Cantidades vacias, negativas, en cero o mayores a lo disponible se rechazan donde el codigo lo revisa.
    <Fact>
    Public Sub Cantidades_vacias_o_invalidas_se_rechazan()
        Preparar()
        Dim prod = Forma(Global.Callavia.My.MyProject.Forms.FrmProductos)
        prod.Txt_Producto.Text = "Agua"
        ' With direct inventory set to "Si", a quantity is required; none is typed, so the save is
        ' refused.
        prod.Cmb_Inventario.Text = "Si"
        prod.Txt_Precio.Text = "2000"
        prod.Agregar.PerformClick()
        prod.Close()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("ingresa una cantidad de producto"))

        Dim ins = Forma(New FrmInsumos_Legacy())
        ins.Txt_Insumo.Text = "Sal"
        ' A negative quantity is refused, so no insumo is stored.
        ins.Txt_Cantidad.Text = "-3"
        ins.Agregar.PerformClick()
        ins.Close()
        Assert.Equal(0, CInt(Valor("Datos", "SELECT COUNT(*) FROM Insumos")))
        Assert.Equal(0, CInt(Valor("Datos", "SELECT COUNT(*) FROM Productos")))

        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Dim mov = Forma(New FrmMovimientos())
        ' An empty quantity writes no movement.
        Mover(mov, "Harina", "Entrada", "")
        Assert.Equal(0, CInt(Valor("Registros", "SELECT COUNT(*) FROM Movimientos_Inventario")))

        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo) VALUES ('Pan Dulce', 3000, False)")
        Dim asg = Forma(New FrmAsignados())
        asg.Cmb_Producto.Text = "Pan Dulce"
        asg.Cmb_Insumo.Text = "Harina"
        ' A recipe quantity of zero is refused.
        asg.Txt_Cantidad.Text = "0"
        asg.Agregar.PerformClick()
        Assert.Equal(0, CInt(Valor("Datos", "SELECT COUNT(*) FROM Insumos_Asignados")))

        ' The article has 0 available out of 2.
        Consulta("Datos", "INSERT INTO Articulos_Alquiler (Codigo, Nombre, Cantidad_Total, Disponible, Costo_Alquiler, Periodo, Activo) VALUES ('S1', 'Silla', 2, 0, 0, 'Por día', 'Si')")
        Dim pre = Forma(New FrmNuevoPrestamo())
        ' The first press has no client name; the second has a name but asks for units while none
        ' are available. Each press leaves its own message.
        Boton(pre, "Registrar Préstamo").PerformClick()
        Hijos(Of TextBox)(pre)(0).Text = "Ana"
        Boton(pre, "Registrar Préstamo").PerformClick()
        Assert.Equal(0, CInt(Valor("Datos", "SELECT COUNT(*) FROM Prestamos")))
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Solo hay 0 unidades"))
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Ingresa el nombre del cliente"))

        Consulta("Datos", "INSERT INTO Prestamos (Cliente, Articulo, Cantidad, Fecha_Salida, Fecha_Esperada, Estado) VALUES ('Ana', 'Silla', 2, '2025-01-01', '2030-01-05', 'Activo')")
        Dim dev = Forma(New FrmDevolucion())
        Dim nud = Hijos(Of NumericUpDown)(dev)
        nud(0).Value = 1
        ' The second box is set above the first, and the message says it cannot exceed the
        ' returned quantity, so nothing is recorded.
        nud(1).Value = 2
        Boton(dev, "Confirmar Devolución").PerformClick()
        Assert.Equal(0, CInt(Valor("Datos", "SELECT COUNT(*) FROM Devoluciones")))
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("no puede superar la devuelta"))
    End Sub

    ' Borrar un movimiento revierte la existencia, salvo que su dia ya tenga arqueo.
    <Fact>
    Public Sub Borrar_movimiento_revierte_existencia_salvo_dia_arqueado()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Dim mov = Forma(New FrmMovimientos())
        ' The entry takes stock to 15; deleting it must bring stock back to 10 and remove the
        ' movement.
        Mover(mov, "Harina", "Entrada", "5")
        mov.Lista_Insumos.CurrentCell = mov.Lista_Insumos.Rows(0).Cells("Insumo")
        mov.Eliminar.PerformClick()
        Assert.True(10D = CDec(Valor("Datos", "SELECT Inventario FROM Insumos")), String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal(0, CInt(Valor("Registros", "SELECT COUNT(*) FROM Movimientos_Inventario")))

        Mover(mov, "Harina", "Daño", "2")
        ' An Arqueo row dated today closes the day, so movements dated today can no longer be
        ' deleted.
        Consulta("Registros", "INSERT INTO Arqueo (Fecha, Saldo, Usuario) VALUES ('" & Date.Today.ToString("yyyy-MM-dd") & "', 0, 'Ana')")
        mov.Lista_Insumos.CurrentCell = mov.Lista_Insumos.Rows(0).Cells("Insumo")
        mov.Eliminar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("ha sido arqueado"))
        ' The Daño of 2 stays in force, leaving 8 in stock and one movement row.
        Assert.Equal(8D, CDec(Valor("Datos", "SELECT Inventario FROM Insumos")))
        Assert.Equal(1, CInt(Valor("Registros", "SELECT COUNT(*) FROM Movimientos_Inventario")))
    End Sub

    ' En la lista de productos un precio por debajo del costo no se guarda; uno por encima si.
    <Fact>
    Public Sub Precio_por_debajo_del_costo_no_se_guarda()
        Preparar()
        Consulta("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Costo) VALUES ('Torta', 5000, False, 3000)")
        Dim prod = Forma(Global.Callavia.My.MyProject.Forms.FrmProductos)
        ' The formatted price must fit inside the Precio column's width.
        Assert.True(TextRenderer.MeasureText(CStr(prod.Lista_Productos.Rows(0).Cells("Precio").FormattedValue), prod.Lista_Productos.DefaultCellStyle.Font).Width <= prod.Lista_Productos.Columns("Precio").Width)
        prod.Lista_Productos.CurrentCell = prod.Lista_Productos.Rows(0).Cells("Precio")
        ' 2500 is below the cost of 3000, so a warning is shown and the stored price stays at
        ' 5000.
        prod.Lista_Productos.Rows(0).Cells("Precio").Value = 2500
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Precio menor que el Costo"))
        Assert.Equal(5000D, CDec(Valor("Datos", "SELECT Precio FROM Productos")))
        prod.Lista_Productos.CurrentCell = prod.Lista_Productos.Rows(0).Cells("Precio")
        ' 6000 is above cost and is saved straight from the grid edit.
        prod.Lista_Productos.Rows(0).Cells("Precio").Value = 6000
        Assert.Equal(6000D, CDec(Valor("Datos", "SELECT Precio FROM Productos")))
    End Sub

    ' Desde Movimientos, el ajuste neto deja un solo movimiento con la diferencia entre un ajuste de entrada y uno de daño.
    <Fact>
    Public Sub Ajuste_neto_entre_entrada_y_danio_deja_la_diferencia()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        Dim mov = Forma(New FrmMovimientos())
        Mover(mov, "Harina", "Ajuste-Daño", "3")
        Mover(mov, "Harina", "Ajuste-Entrada", "2")
        ' 10 − 3 + 2 = 9 after the two adjustments.
        Assert.Equal(9D, CDec(Valor("Datos", "SELECT Inventario FROM Insumos")))
        ' FrmAjustes_Inventario is opened by Ajustar. The handler selects Harina in both boxes,
        ' searches, confirms and closes it before the test continues.
        Entorno.AlMostrar("FrmAjustes_Inventario") = Sub(f)
                                                         Dim aj = DirectCast(f, FrmAjustes_Inventario)
                                                         aj.Cmb_Insumo.Text = "Harina"
                                                         aj.Cmb_Insumo2.Text = "Harina"
                                                         aj.Buscar.PerformClick()
                                                         aj.Confirmar.PerformClick()
                                                         aj.Close()
                                                     End Sub
        Assert.True(mov.Ajustar.Visible)
        mov.Ajustar.PerformClick()
        ' The adjustments −3 and +2 are replaced by a single Ajuste-Daño of −1.
        Assert.True("Ajuste-Daño:-1" = String.Join(",", Consulta("Registros", "SELECT Tipo, Cantidad FROM Movimientos_Inventario").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0) & ":" & r(1)))), String.Join(vbLf, Entorno.Dialogos))
        ' Netting only rewrites the movements; stock stays at 9.
        Assert.Equal(9D, CDec(Valor("Datos", "SELECT Inventario FROM Insumos")))
    End Sub

    ' Con Visualizar_Inventario, la existencia queda oculta hasta confirmar el conteo del dia.
    <Fact>
    Public Sub Existencia_oculta_hasta_confirmar_el_conteo_del_dia()
        Preparar()
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 10, 500)")
        ' The restriction check runs while today's count has not been confirmed in this
        ' environment; the warning and the hidden column below depend on that.
        Comprobacion_Restricciones()
        Dim inv = Forma(New FrmInventario())
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Debe realizar la verificacion de inventario"))
        ' The Inventario column is hidden, so stock cannot be read before the count.
        Assert.False(inv.Insumos.Columns("Inventario").Visible)
        inv.Close()

        Dim ver = Forma(New FrmVerificacion_Inventario())
        Contar(ver, New Dictionary(Of String, Integer) From {{"Harina", 10}})
        ver.Confirmar.PerformClick()
        ver.Close()
        ' The flag is forced back to "No" so the next check has to find today's confirmed count by
        ' itself.
        Inventario_Realizado = "No"
        Comprobacion_Restricciones()
        ' With today's count confirmed, the check sets the flag back to "Si".
        Assert.Equal("Si", Inventario_Realizado)
        Assert.True(Forma(New FrmInventario()).Insumos.Columns("Inventario").Visible)
    End Sub

    ' Las recetas solo se abren desde el menu con el permiso Modificar_Asignaciones.
    <Fact>
    Public Sub Recetas_piden_el_permiso_modificar_asignaciones()
        Preparar()
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        ' The permission is turned off in row 0 of the permissions table loaded by Preparar.
        Usuario_Permisos.Rows(0)("Modificar_Asignaciones") = "No"
        vp.Tsp_Insumos_Asigandos.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Esta opcion esta restringida"))
        Usuario_Permisos.Rows(0)("Modificar_Asignaciones") = "Si"
        Dim abierto As Boolean = False
        ' The handler marks the form as opened and closes it at once, so the menu click returns.
        Entorno.AlMostrar("FrmAsignados") = Sub(f)
                                                abierto = True
                                                f.Close()
                                            End Sub
        vp.Tsp_Insumos_Asigandos.PerformClick()
        Assert.True(abierto)
    End Sub

    ' Un producto de inventario directo crea su insumo, su asignacion y su entrada; al borrarlo se van con el.
    <Fact>
    Public Sub Producto_de_inventario_directo_crea_y_borra_su_insumo()
        Preparar()
        Dim prod = Forma(Global.Callavia.My.MyProject.Forms.FrmProductos)
        prod.Txt_Producto.Text = "agua"
        prod.Cmb_Inventario.Text = "Si"
        prod.Txt_Cantidad.Text = "6"
        prod.Txt_Costo.Text = "1000"
        prod.Txt_Precio.Text = "2000"
        prod.Agregar.PerformClick()
        ' A direct-inventory product creates an insumo of the same name, flagged
        ' Inventario_Directo, holding the 6 units.
        Assert.True(6D = CDec(Valor("Datos", "SELECT Inventario FROM Insumos WHERE Insumo = 'Agua' AND Inventario_Directo = True")), String.Join(vbLf, Entorno.Dialogos))
        ' Its recipe is 1 unit of itself at cost 1000, so Total is 1000.
        Assert.Equal(1000D, CDec(Valor("Datos", "SELECT Total FROM Insumos_Asignados WHERE Producto = 'Agua' AND Insumo = 'Agua'")))
        Assert.Equal(6D, CDec(Valor("Registros", "SELECT Cantidad FROM Movimientos_Inventario WHERE Insumo = 'Agua' AND Tipo = 'Entrada'")))

        prod.Lista_Productos.CurrentCell = prod.Lista_Productos.Rows(0).Cells("Producto")
        prod.Eliminar.PerformClick()
        ' Deleting the product removes its insumo and its recipe line too.
        For Each consultaSql In {"SELECT COUNT(*) FROM Productos", "SELECT COUNT(*) FROM Insumos", "SELECT COUNT(*) FROM Insumos_Asignados"}
            Assert.Equal(0, CInt(Valor("Datos", consultaSql)))
        Next
    End Sub

    ' La existencia a una fecha pasada descuenta los movimientos y devuelve el consumo de las ventas desde entonces.
    <Fact>
    Public Sub Existencia_a_una_fecha_pasada()
        Preparar()
        ' Today Harina stands at 13 after an entry of 5, and one Pan sold today used 2 Harina.
        Consulta("Datos", "INSERT INTO Insumos (Insumo, Inventario, Costo) VALUES ('Harina', 13, 500)")
        Consulta("Datos", "INSERT INTO Insumos_Asignados (Producto, Insumo, Cantidad, Costo, Total) VALUES ('Pan', 'Harina', 2, 500, 1000)")
        Dim hoy = Date.Today.ToString("yyyy-MM-dd")
        Consulta("Registros", "INSERT INTO Movimientos_Inventario (Fecha, Insumo, Cantidad, Tipo) VALUES ('" & hoy & "', 'Harina', 5, 'Entrada')")
        Consulta("Registros", "INSERT INTO Ingresos (ID, Fecha, Producto, Cantidad, Precio, Total, Estado) VALUES (1, '" & hoy & "', 'Pan', 1, 3000, 3000, 'Activa')")
        Dim inv = Forma(New FrmInventario())
        ' Asking for yesterday gives 13 − 5 + 2 = 10: today's entry is taken off and the sale's
        ' consumption is added back.
        inv.Mtp_Fecha.SetDate(Date.Today.AddDays(-1))
        ' DoEvents lets the date-change handling finish before the grid is read.
        Application.DoEvents()
        Assert.True("10" = Convert.ToString(inv.Insumos.Rows(0).Cells("Inventario").Value), String.Join(vbLf, Entorno.Dialogos) & " " & Convert.ToString(inv.Insumos.Rows(0).Cells("Inventario").Value))
    End Sub

    ' La lista V1.5 muestra solo el nombre; un producto nuevo lleva su precio a precio_2 y precio_3, y editar otro los conserva.
    <Fact>
    Public Sub Productos_V15_muestran_solo_el_nombre_y_guardan_los_tres_precios()
        Entorno.Preparar()
        ' The V1.5 data service is reset and created again so that it opens the freshly prepared
        ' database.
        V15DataServiceFactory.Reset()
        V15DataServiceFactory.GetService()
        Entorno.RespuestaDialogos = DialogResult.Yes
        ' Pan has three distinct prices, 1000, 1100 and 1200, so saving it without edits must keep
        ' each one.
        Sql("INSERT INTO productos (id, nombre, precio, precio_2, precio_3, inventario_directo, costo) VALUES (1, 'Pan', 1000, 1100, 1200, 0, 0)")
        Dim frm = Forma(New FrmProductosV15())
        ' Of all the grid's columns, only the Producto column may be visible.
        Assert.Equal({"Producto"}, Grilla(frm).Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.Name).ToArray())
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "Txt_Producto").Text = "arepa"
        Campo(Of TextBox)(frm, "Txt_Precio").Text = "4000"
        ' The new product is saved with one price, and that 4000 must be copied into precio_2 and
        ' precio_3.
        Clic(frm, "OnGuardarClick")
        Seleccionar(frm, "Producto", "Pan")
        Clic(frm, "OnGuardarClick")
        ' Saving Pan twice without changes must not overwrite its second and third prices.
        Clic(frm, "OnGuardarClick")
        Assert.Equal({"Arepa:4000:4000:4000", "Pan:1000:1100:1200"}, Sql("SELECT nombre, precio, precio_2, precio_3 FROM productos ORDER BY nombre").Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray)).ToArray())
    End Sub

    ' En Movimientos internos, Buscar lista el mes elegido.
    <Fact>
    Public Sub Movimientos_internos_buscar_lista_el_mes_elegido()
        Preparar()
        Dim mes = Date.Today.AddMonths(-1)
        ' Dates are written with ToShortDateString, so they follow the thread culture's format.
        Ejecutar("Registros", $"INSERT INTO Movimientos_Internos (Fecha, Producto, Cantidad, Tipo, Estado) VALUES ('{Date.Today.ToShortDateString}', 'Arepa', 1, 'Refrigerio', 'Activo')")
        Ejecutar("Registros", $"INSERT INTO Movimientos_Internos (Fecha, Producto, Cantidad, Tipo, Estado) VALUES ('{mes.ToShortDateString}', 'Jugo', 2, 'Cortesia', 'Activo')")
        Dim frm = Forma(New FrmMovimientos_Internos())
        ' Month and year of the previous month are chosen, so only the Jugo row, dated a month
        ' ago, should be listed.
        frm.Nup_Mes.Value = mes.Month
        frm.Nup_Año.Value = mes.Year
        frm.Buscar.PerformClick()
        Assert.Equal({"Jugo"}, frm.Lista_Movimientos.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("Producto").Value)).ToArray())
    End Sub

    ' La caja Tipo de Movimientos internos se ve delante de su etiqueta: el borde derecho de la etiqueta, que cae
    ' dentro de la caja, no se ve sobre ella.
    <Fact>
    Public Sub Movimientos_internos_la_etiqueta_no_tapa_su_caja()
        Preparar()
        Dim frm = Forma(New FrmMovimientos_Internos())
        ' A wait whose condition is never true only lets time pass, so the form finishes painting
        ' before the screen is read.
        Esperar(Function() False, 1)
        ' A one-pixel column at the label's right edge, inside the combo box's height less 4
        ' pixels at the top and bottom.
        Dim borde = frm.RectangleToScreen(New Rectangle(frm.Label1.Right - 1, frm.Cmb_Tipo.Top + 4, 1, frm.Cmb_Tipo.Height - 8))
        Using bmp As New Bitmap(1, borde.Height), g = Graphics.FromImage(bmp)
            g.CopyFromScreen(borde.Location, Point.Empty, bmp.Size)
            ' Fewer than half of those pixels may be dark (brightness under 0.3); a label drawn
            ' over the box would darken that column.
            Assert.True(Enumerable.Range(0, borde.Height).Count(Function(y) bmp.GetPixel(0, y).GetBrightness() < 0.3F) < borde.Height \ 2)
        End Using
        frm.Close()
    End Sub

    ' Editar el telefono de un cliente en la lista pregunta una vez y lo guarda.
    <Fact>
    Public Sub Cliente_editado_en_la_lista_pregunta_una_vez_y_guarda()
        Preparar()
        Ejecutar("Datos", "INSERT INTO Clientes (ID, Nombre, Telefono, Direccion, Anexo, Correo) VALUES ('900', 'Ana Ruiz', '3001234567', 'Calle 1', 'Casa 2', 'a@b.co')")
        Dim grid = Forma(Global.Callavia.My.MyProject.Forms.FrmClientes).Clientes
        ' Si la recarga confirmara la edicion otra vez, la tercera confirmacion se cancela: la prueba falla sin caer.
        Dim confirmaciones As Integer = 0
        ' Each validation is counted, and a third one is cancelled so that repeated confirmation
        ' fails the assertion instead of looping.
        AddHandler grid.CellValidating, Sub(s, e)
                                            confirmaciones += 1
                                            e.Cancel = confirmaciones > 2
                                        End Sub
        grid.CurrentCell = grid.Rows(0).Cells("Telefono")
        ' The edit goes through the editing control and EndEdit, so validation and the save run as
        ' they would for a typed change.
        grid.BeginEdit(True)
        grid.EditingControl.Text = "3110000000"
        grid.EndEdit()
        ' Exactly one confirmation dialog is expected for the single edit.
        Assert.Single(Entorno.Dialogos.Where(Function(d) d.Contains("modificar los datos del Cliente")))
        ' The new telephone number is stored in the Clientes table.
        Assert.Equal("3110000000", CStr(Valor("Datos", "SELECT Telefono FROM Clientes")))
    End Sub

End Class
