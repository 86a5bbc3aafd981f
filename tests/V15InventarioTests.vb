Imports System.Data.SQLite
Imports System.IO
Imports System.Reflection

' V1.5: productos, insumos, articulos de alquiler, hub de inventario, movimientos y conteo fisico.
Public Class V15InventarioTests
    Implements IDisposable

    Private Shared Sub Preparar()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        Entorno.RespuestaDialogos = DialogResult.Yes
        Usuario = "Ana"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Entorno.RespuestaDialogos = DialogResult.OK
        Entorno.Cerrar()
    End Sub

    Private Shared Function Sql(consulta As String) As DataTable
        Using c As New SQLiteConnection("Data Source=" & Path.Combine(Ruta.TrimEnd("\"c), "callavia.db") & ";Version=3;")
            c.Open()
            Dim t As New DataTable()
            Using cmd As New SQLiteCommand(consulta, c), r = cmd.ExecuteReader()
                t.Load(r)
            End Using
            Return t
        End Using
    End Function

    Private Shared Function Valor(consulta As String) As Object
        Dim t = Sql(consulta)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Private Shared Function Campo(Of T)(obj As Object, nombre As String) As T
        Dim tipo = obj.GetType()
        Do Until tipo Is Nothing
            Dim f = If(tipo.GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance),
                       tipo.GetField("_" & nombre, BindingFlags.NonPublic Or BindingFlags.Instance))
            If f IsNot Nothing Then Return CType(f.GetValue(obj), T)
            tipo = tipo.BaseType
        Loop
        Throw New MissingFieldException(nombre)
    End Function

    Private Shared Function Llamar(obj As Object, metodo As String, ParamArray args As Object()) As Object
        Dim tipo = obj.GetType()
        Do Until tipo Is Nothing
            Dim m = tipo.GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If m IsNot Nothing Then Return m.Invoke(obj, args)
            tipo = tipo.BaseType
        Loop
        Throw New MissingMethodException(metodo)
    End Function

    Private Shared Sub Clic(frm As Form, manejador As String)
        Llamar(frm, manejador, Nothing, EventArgs.Empty)
        Application.DoEvents()
    End Sub

    Private Shared Function Forma(Of T As Form)(f As T) As T
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Private Shared Function Grilla(f As Form) As DataGridView
        Return Campo(Of DataGridView)(f, "ListaItems")
    End Function

    Private Shared Sub Seleccionar(f As Form, columna As String, valor As String)
        Dim g = Grilla(f)
        Dim fila = g.Rows.Cast(Of DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(columna).Value) = valor)
        g.CurrentCell = fila.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        Application.DoEvents()
    End Sub

    ' J43: un producto con inventario directo crea su insumo y su receta 1:1, y guarda seccion, categorias y grupo.
    <Fact>
    Public Sub Producto_con_inventario_directo_crea_su_insumo_y_su_clasificacion()
        Preparar()
        Sql("INSERT INTO categorias (id, nombre, rol) VALUES (1, 'Bebidas', 'seccion'), (2, 'Frias', 'categoria'), (3, 'Nevera', 'grupo')")
        Dim frm = Forma(New FrmProductosV15())
        Clic(frm, "OnNuevoClick")
        Campo(Of TextBox)(frm, "Txt_Producto").Text = "gaseosa cola"
        Campo(Of TextBox)(frm, "Txt_Precio").Text = "4000"
        Campo(Of ComboBox)(frm, "Cmb_Inventario").Text = "Si"
        Campo(Of TextBox)(frm, "Txt_Cantidad").Text = "24"
        Campo(Of TextBox)(frm, "Txt_Costo").Text = "2500"
        Campo(Of ComboBox)(frm, "_cmbSeccion").SelectedIndex = 0
        Campo(Of CheckedListBox)(frm, "_lstCategorias").SetItemChecked(0, True)
        Campo(Of ComboBox)(frm, "_cmbGrupo").SelectedIndex = 0
        Clic(frm, "OnGuardarClick")
        Dim p = Sql("SELECT id, precio, inventario_directo, inventario, costo, seccion_id, grupo_id FROM productos WHERE nombre = 'Gaseosa Cola'").Rows(0)
        Assert.Equal({4000.0, 1L, 24.0, 2500.0, 1L, 3L}, {p("precio"), p("inventario_directo"), p("inventario"), p("costo"), p("seccion_id"), p("grupo_id")})
        Dim i = Sql("SELECT id, inventario, costo FROM insumos WHERE nombre = 'Gaseosa Cola'").Rows(0)
        Assert.Equal({24.0, 2500.0}, {i("inventario"), i("costo")})
        Assert.Equal(1.0, Valor($"SELECT cantidad FROM recetas WHERE producto_id = {p("id")} AND insumo_id = {i("id")}"))
        Assert.Equal(2L, Valor($"SELECT categoria_id FROM producto_categorias WHERE producto_id = {p("id")}"))
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Producto agregado correctamente"))
    End Sub

End Class
