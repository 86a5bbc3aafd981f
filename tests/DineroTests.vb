Imports System.IO

' Dinero del legado: historial de ventas, creditos, egresos, clientes, arqueo, fidelizacion y reportes del mes.
Public Class DineroTests

    Implements IDisposable

    Private ReadOnly _cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    ' Un PC de la lista trabaja en español de Colombia (fechas dd/MM/yyyy, moneda $).
    Private Sub Preparar()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-CO")
        Entorno.Preparar()
        Entorno.RespuestaDialogos = DialogResult.Yes
        V15DataServiceFactory.Reset()
        PermisosV15Helper.LimpiarCache()
        Carga_Configuracion()
        Try : Permisos_Usuario() : Catch : End Try
        Usuario_Permisos.Rows(0)("Rol") = "Propietario"
        Impresora_Factura = Entorno.ImpresoraPdf
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Entorno.Cerrar()
        Threading.Thread.CurrentThread.CurrentCulture = _cultura
    End Sub

    Private Shared Function Consulta(base As String, sql As String) As DataTable
        Instruccion = sql
        Return Fun_Cargar_Datos_Multiples(base)
    End Function

    Private Shared Function Valor(base As String, sql As String) As Object
        Dim t = Consulta(base, sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ' Una linea de venta como la escribe FrmVentas.Registrar.
    Private Shared Sub Venta(id As Integer, producto As String, total As Integer, estado As String, Optional cliente As String = "", Optional idCliente As String = "")
        Instruccion = "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, ID_Cliente, Usuario) VALUES ('" &
            id & "','" & Date.Today & "','" & producto & "','1','" & total & "','" & total & "','" & CDate(Now.ToShortTimeString) & "', '" & estado & "','" & cliente & "','" & idCliente & "','Administrador')"
        Fun_Ejecutar_Consulta("Registros")
    End Sub

    ' Un egreso ya registrado como lo deja FrmEgresos (fila de la grilla con concepto, pagada).
    Private Shared Sub Egreso(id As Integer, concepto As String, total As Integer, metodo As String)
        Instruccion = "INSERT INTO Egresos (ID, Concepto, Fecha, Codigo, Hora, Pago, Metodo, Total) VALUES (" & id & ", '" & concepto & "', '" & Date.Today.ToShortDateString & "', 'Variable', '" & CDate(Now.ToShortTimeString) & "', 'Si', '" & metodo & "', " & total & ")"
        Fun_Ejecutar_Consulta("Registros")
    End Sub

    ' Los manejadores privados de un formulario corren al dispararse su evento (Leave, ...).
    Private Shared Sub Disparar(control As Control, evento As String)
        GetType(Control).GetMethod("On" & evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    Private Shared Sub Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 15)
        Dim limite = DateTime.Now.AddSeconds(segundos)
        Do Until condicion() OrElse DateTime.Now > limite
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Private Shared Function Fila(grid As DataGridView, columna As String, valor As Object) As DataGridViewRow
        Return grid.Rows.Cast(Of DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(columna).Value) = CStr(valor))
    End Function

    Private Shared Function Pesos(v As Decimal) As String
        Return Format(v, "$#,##0")
    End Function

    Private Shared Function Editar(grid As DataGridView, fila As Integer, columna As String, texto As String) As Boolean
        grid.CurrentCell = grid.Rows(fila).Cells(columna)
        grid.BeginEdit(True)
        grid.EditingControl.Text = texto
        Return grid.EndEdit()
    End Function

    ' J19: el historial del dia con su total; anular (con el motivo de FrmApertura_Cajon en la bitacora) y reactivar.
    <Fact>
    Public Sub Ingresos_anular_con_motivo_saca_la_factura_del_total_y_reactivar_la_devuelve()
        Preparar()
        Venta(1, "Almuerzo", 12000, "Activa")
        Venta(2, "Jugo", 5000, "Activa")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmIngresos
        frm.Show()
        frm.Dtp_Fecha_Inicial.Value = Date.Today
        frm.Buscar.PerformClick()
        Assert.Equal(2, frm.Facturas.Rows.Count)
        Assert.Equal(Pesos(17000), frm.Txt_TotalMes.Text)

        Entorno.AlMostrar("FrmApertura_Cajon") = Sub(f)
                                                   DirectCast(f, FrmApertura_Cajon).Txt_Detalle.Text = "Cliente no recibio"
                                                   DirectCast(f, FrmApertura_Cajon).Confirmar.PerformClick()
                                               End Sub
        frm.Facturas.CurrentCell = Fila(frm.Facturas, "ID", 2).Cells("ID")
        frm.Activar_Anular.PerformClick()
        Assert.Equal("Anulada", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 2"))
        Assert.Equal("Cliente no recibio", Valor("Registros", "SELECT Observacion FROM Notificaciones WHERE Tipo = 'Modificacion Factura' AND Detalle = '2'"))
        Assert.Equal(Pesos(12000), frm.Txt_TotalMes.Text)

        frm.Facturas.CurrentCell = Fila(frm.Facturas, "ID", 2).Cells("ID")
        ' Mono deja deshabilitado al dueño de un dialogo que se desecha en su propio manejador (FrmApertura_Cajon).
        frm.Enabled = True
        frm.Activar_Anular.PerformClick()
        Assert.Equal("Activa", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 2"))
        Assert.Equal(Pesos(17000), frm.Txt_TotalMes.Text)
    End Sub

    ' J19: Cambiar Metodo abre FrmCambioMetodo y deja el cambio y su motivo en callavia.db de Ruta.
    <Fact>
    Public Sub Ingresos_cambia_el_medio_de_pago_con_su_motivo()
        Preparar()
        Venta(1, "Almuerzo", 12000, "Activa")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmIngresos
        frm.Show()
        frm.Dtp_Fecha_Inicial.Value = Date.Today
        frm.Buscar.PerformClick()
        frm.Facturas.CurrentCell = Fila(frm.Facturas, "ID", 1).Cells("ID")
        Entorno.AlMostrar("") = Sub(f)
                                    Dim metodo = f.Controls.OfType(Of ComboBox).First()
                                    metodo.SelectedItem = "Efectivo"
                                    f.Controls.OfType(Of TextBox).First().Text = "Pago en efectivo, no tarjeta"
                                    f.DialogResult = DialogResult.OK
                                End Sub
        Dim boton = frm.Controls.Find("BtnCambiarMetodo", True).Single()
        DirectCast(boton, Button).PerformClick()
        Dim sqlite = Path.Combine(Ruta.TrimEnd("\"c), "callavia.db")
        Using c As New SQLite.SQLiteConnection("Data Source=" & sqlite)
            c.Open()
            Using cmd As New SQLite.SQLiteCommand("SELECT v.medio_pago || '|' || h.motivo FROM ventas v JOIN venta_metodo_historial h ON h.venta_id = v.id WHERE v.legacy_access_id = 1", c)
                Assert.True("Efectivo|Pago en efectivo, no tarjeta" = CStr(cmd.ExecuteScalar()), String.Join(vbLf, Entorno.Dialogos))
            End Using
        End Using
    End Sub

    ' J20: una venta a credito pagada en dos abonos muestra su saldo tras cada uno; un abono mayor que el saldo se rechaza.
    <Fact>
    Public Sub Creditos_dos_abonos_dejan_la_factura_pagada_y_el_abono_de_mas_se_rechaza()
        Preparar()
        Venta(7, "Bandeja", 30000, "Credito", "Ana Ruiz")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmCreditos
        frm.Show()
        frm.Creditos.CurrentCell = Nothing
        frm.Creditos.CurrentCell = Fila(frm.Creditos, "ID", 7).Cells("ID")
        Assert.Equal(Pesos(30000), frm.Txt_Saldo_Abonos_Factura.Text)

        frm.Cmb_Tipo_Abono.Text = "Efectivo"
        frm.Txt_Entregado.Text = "10000"
        frm.Confirmar.PerformClick()
        Assert.Equal(Pesos(20000), frm.Txt_Saldo_Abonos_Factura.Text)

        frm.Txt_Entregado.Text = "25000"
        frm.Confirmar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("El abono super la cantidad del credito"))
        Assert.Equal(1L, CLng(Valor("Registros", "SELECT COUNT(*) FROM Creditos WHERE ID = 7")))

        frm.Cmb_Tipo_Abono.Text = "Transferencia"
        frm.Txt_Entregado.Text = "20000"
        frm.Confirmar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("La Factura se ha pagado completamente"))
        Assert.Equal("Pagada", Valor("Registros", "SELECT Estado FROM Ingresos WHERE ID = 7"))
        Assert.Equal("Abono-Transferencia", Valor("Registros", "SELECT Estado FROM Creditos WHERE ID = 7 AND Total = 20000"))
    End Sub

    ' J21: un rubro nuevo, un egreso con dos items bajo ese rubro; un egreso vacio se rechaza.
    <Fact>
    Public Sub Egresos_con_dos_items_aparecen_bajo_su_rubro_y_el_egreso_vacio_se_rechaza()
        Preparar()
        Dim rubros = Global.Callavia.My.MyProject.Forms.FrmRubros
        rubros.Show()
        rubros.Txt_Concepto.Text = "servicios publicos"
        rubros.Cmb_Tipo.Text = "Fijo"
        rubros.Agregar.PerformClick()
        Assert.Equal("Fijo", Valor("Registros", "SELECT Codigo FROM Rubros WHERE Concepto = 'Servicios Publicos'"))
        rubros.Close()

        Dim frm = Global.Callavia.My.MyProject.Forms.FrmEgresos
        frm.Show()
        frm.Confirmar.PerformClick()
        Assert.Contains(Entorno.Dialogos, Function(d) d.Contains("Faltan datos"))
        Assert.Equal(0L, CLng(Valor("Registros", "SELECT COUNT(*) FROM Egresos")))

        frm.Cmb_Concepto.Text = "Servicios Publicos"
        frm.Txt_Total.Text = "50000"
        frm.Cmb_Metodo.Text = "Caja"
        frm.Confirmar.PerformClick()
        Dim id = CInt(Valor("Registros", "SELECT ID FROM Egresos WHERE Concepto = 'Servicios Publicos'"))
        Dim t = Consulta("Registros", "SELECT ID, Concepto, Total, Pago FROM Egresos")
        Throw New Exception(String.Join(vbLf, t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))) & vbLf & String.Join(vbLf, frm.Egresos.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells("ID").Value) & "|" & Convert.ToString(r.Cells("Concepto").Value))) & String.Join(vbLf, Entorno.Dialogos))

        frm.Egresos.CurrentCell = Fila(frm.Egresos, "ID", id).Cells("Concepto")
        Dim agregar = DirectCast(frm.Controls.Find("btnAgregarItem", True).Single(), Button)
        agregar.PerformClick()
        Editar(frm.Detalle_Egresos, 0, "colConcepto", "Agua")
        Editar(frm.Detalle_Egresos, 0, "colValorUnitario", "20000")
        agregar.PerformClick()
        Editar(frm.Detalle_Egresos, 1, "colConcepto", "Energia")
        Editar(frm.Detalle_Egresos, 1, "colValorUnitario", "30000")
        Dim items = New EgresoItemsService("Data Source=" & Path.Combine(Ruta.TrimEnd("\"c), "callavia.db")).ListarPorEgreso(id)
        Assert.True(2 = items.Count, String.Join(vbLf, Entorno.Dialogos))
        Assert.Equal(50000D, items.Sum(Function(i) i.Subtotal))

        frm.Rdb_Ranking.Checked = True
        frm.Buscar.PerformClick()
        Assert.Equal(50000D, CDec(Fila(frm.Egresos, "Concepto", "Servicios Publicos").Cells("Total").Value))
    End Sub

End Class
