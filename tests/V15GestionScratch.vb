Public Class V15GestionScratch
    <Fact>
    Public Sub Scratch()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        V15DataServiceFactory.GetService()
        V15DataServiceFactory.GetService().ExecuteNonQuery("INSERT INTO ventas (fecha, hora, total, estado) VALUES (date('now','localtime'), '10:00', 5000, 'Activa')")
        Dim frm As New FrmIngresosV15()
        Dim g0 = CType(GetType(FrmBaseListadoVisual).GetField("ListaItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), DataGridView)
        Dim n = 0
        AddHandler g0.ColumnRemoved, Sub(s, e)
                                         n += 1
                                         If n = 1 Then Console.WriteLine("SCR removed " & Environment.StackTrace)
                                     End Sub
        AddHandler g0.DataSourceChanged, Sub(s, e) Console.WriteLine("SCR dschanged " & (g0.DataSource Is Nothing).ToString() & " h=" & g0.IsHandleCreated & " bc=" & (g0.BindingContext IsNot Nothing) & " vis=" & g0.Visible & " cols=" & g0.Columns.Count & " " & If(g0.DataSource IsNot Nothing, Environment.StackTrace.Split(CChar(vbLf)).Skip(3).Take(6).Aggregate(Function(a, b) a & b), ""))
        AddHandler g0.HandleDestroyed, Sub(s, e) Console.WriteLine("SCR destroyed " & Environment.StackTrace.Split(CChar(vbLf)).Skip(3).Take(25).Aggregate(Function(a, b) a & b))
        AddHandler g0.ColumnStateChanged, Sub(s, e) Console.WriteLine("SCR colstate")
        AddHandler g0.Columns.CollectionChanged, Sub(s, e) If g0.Columns.Count = 0 Then Console.WriteLine("SCR clear " & Environment.StackTrace.Split(CChar(vbLf)).Skip(3).Take(25).Aggregate(Function(a, b) a & b))
        frm.Show()
        Application.DoEvents()
        Dim g = CType(GetType(FrmBaseListadoVisual).GetField("ListaItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), DataGridView)
        Dim ds = TryCast(g.DataSource, DataTable)
        Console.WriteLine("SCR rows=" & g.Rows.Count & " cols=" & g.Columns.Count & " ds=" & If(ds Is Nothing, "null", ds.Rows.Count.ToString()) & " dlg=" & String.Join(";", Entorno.Dialogos))
        Try
            frm.GetType().GetMethod("LoadPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {1})
        Catch ex As Exception
            Console.WriteLine("SCR ex " & ex.ToString())
        End Try
        ds = TryCast(g.DataSource, DataTable)
        Console.WriteLine("SCR2 rows=" & g.Rows.Count & " cols=" & g.Columns.Count & " ds=" & If(ds Is Nothing, "null", ds.Rows.Count.ToString()) & " total=" & frm.GetType().GetField("_totalItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm).ToString())
        Console.WriteLine("SCR3 " & V15DataServiceFactory.GetService().ExecuteScalar("SELECT COUNT(*) FROM ventas WHERE date(fecha) >= '2026-12-01'").ToString())
        frm.Dispose()
        Entorno.Cerrar()
    End Sub
End Class
