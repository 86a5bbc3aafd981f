' Impresiones: facturas, ordenes, comandas, reimpresiones y hojas de arqueo/conteo, cada una a la cola PDF de
' CUPS (Entorno.ImpresoraPdf); la impresora inexistente muestra FrmNotificacionImpresora.
Public Class ImpresionTests

    Private Sub Preparar(Optional impresora As String = Entorno.ImpresoraPdf)
        Entorno.Preparar()
        Carga_Configuracion()
        Permisos_Usuario()
        Impresora_Factura = impresora
        Impresora_Orden = impresora
        Impresora_Orden_2 = ""
        Formato_Impresion = "POS"
        Pc_Auxiliar = "Principal"
        Domicilio = "No"
        For i = 0 To 50 : Orden(i) = "No" : Next
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Hamburguesa', 12000, False, '')")
        Ejecutar("Datos", "INSERT INTO Productos (Producto, Precio, Inventario_Directo, Grupo) VALUES ('Limonada', 4500, False, '')")
        Llenar_Cmb_Productos()
    End Sub

    Private Shared Sub Ejecutar(base As String, sql As String)
        Instruccion = sql
        Fun_Ejecutar_Consulta(base)
    End Sub

    Private Shared Function Valor(base As String, sql As String) As String
        Instruccion = sql
        Dim t = Fun_Cargar_Datos_Multiples(base)
        Return If(t.Rows.Count = 0, "", String.Join("|", t.Rows(0).ItemArray))
    End Function

    Private Shared Sub Disparar(control As Control, metodo As String, e As EventArgs)
        control.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    ' Una mesa con su pedido, tomado como lo toma el usuario, lista para cobrar en efectivo.
    Private Shared Function MesaConPedido(nombre As String) As FrmVentas
        Nombre_Mesa = nombre
        Casilla = Callavia.My.MyProject.Forms.Ventana_Principal.Controls.Find(nombre, True)(0)
        Mesa = New FrmVentas
        Mesa.Show()
        For Each linea In {({"Hamburguesa", "2"}), ({"Limonada", "1"})}
            Mesa.Cmb_Producto.Text = linea(0)
            Disparar(Mesa.Cmb_Producto, "OnLeave", EventArgs.Empty)
            Mesa.Txt_Cantidad.Text = linea(1)
            Disparar(Mesa.Txt_Cantidad, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Next
        Mesa.Imprimir_Factura.Checked = True
        Mesa.Imprimir_Orden.Checked = False
        Entorno.AlMostrar("FrmCambio") = Sub(f)
                                             Dim c = CType(f, FrmCambio)
                                             c.Cmb_Metodo.Text = "Efectivo"
                                             c.Txt_Efectivo.Text = "30000"
                                             c.Confirmar.PerformClick()
                                         End Sub
        Return Mesa
    End Function

    <Fact>
    Public Sub Factura_carta_de_la_venta_lleva_productos_y_totales()
        Preparar()
        Try
            Formato_Impresion = "Carta"
            Dim frm = MesaConPedido("Mesa03")
            Dim desde = DateTime.Now
            frm.Registrar.PerformClick()
            Dim texto = String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", ".")
            Assert.True(texto.Contains("Hamburguesa"), texto & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("Limonada", texto)
            Assert.Contains("$24.000", texto)
            Assert.Contains("TOTAL  $28.500", texto)
            Assert.Contains("$1.500", texto)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Hoja_de_arqueo_lleva_saldos_del_dia()
        Preparar()
        Try
            Ejecutar("Registros", $"INSERT INTO Arqueo (Fecha, Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario, Hora) VALUES ('{Now.ToShortDateString}', '150000', '0', '0', '173000', '23000', 'Admin', '10:00')")
            Dim desde = DateTime.Now
            Dim frm As New FrmArqueo
            frm.Show()
            frm.Imprimir.PerformClick()
            Dim texto = String.Join(vbLf, Entorno.Impresos(desde)).Replace(",", ".")
            Assert.True(texto.Contains("Saldo Inicial: $150.000"), texto & String.Join(vbLf, Entorno.Dialogos))
            Assert.Contains("Saldo Actual: $173.000", texto)
            Assert.Contains("Diferencia: $23.000", texto)
            frm.Close()
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    ' Sin la impresora configurada la venta queda registrada y se avisa con FrmNotificacionImpresora.
    <Fact>
    Public Sub Impresora_inexistente_avisa_y_la_venta_queda()
        Preparar("Impresora_Que_No_Existe")
        Try
            Dim frm = MesaConPedido("Mesa04")
            Dim aviso As Boolean = False
            Entorno.AlMostrar("FrmNotificacionImpresora") = Sub(f)
                                                                aviso = True
                                                                CType(f, FrmNotificacionImpresora).BtnAceptar.PerformClick()
                                                            End Sub
            Dim desde = DateTime.Now
            frm.Registrar.PerformClick()
            Assert.True(aviso, String.Join(vbLf, Entorno.Dialogos))
            Assert.Empty(Entorno.Impresos(desde, 0, 2))
            Assert.Equal("28500", Valor("Registros", "SELECT SUM(Total) FROM Ingresos"))
            Assert.Equal("0", Valor("Datos", "SELECT COUNT(*) FROM Mesa WHERE Mesa = 'Mesa04'"))
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    Private Shared Function Llamar(obj As Object, metodo As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(obj, args)
    End Function

    Private Shared Sub PrepararV15()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        Impresora_Factura = Entorno.ImpresoraPdf
        Impresora_Orden = Entorno.ImpresoraPdf
        Nombre_Empresa = "Callavia Pruebas"
    End Sub

    <Fact>
    Public Sub Comandas_v15_salen_una_por_impresora_y_la_factura_lleva_el_total()
        PrepararV15()
        Try
            Dim ds = V15DataServiceFactory.GetService()
            ds.ExecuteNonQuery("INSERT INTO categorias (id, nombre, rol, impresora) VALUES (7, 'Cocina', 'seccion', '" & Entorno.ImpresoraPdf & "')")
            ds.ExecuteNonQuery("INSERT INTO productos (id, nombre, precio, seccion_id) VALUES (1, 'Hamburguesa', 15000, 7)")
            ds.ExecuteNonQuery("INSERT INTO productos (id, nombre, precio) VALUES (2, 'Gaseosa', 4000)")
            Impresora_Orden = ""
            Using frm As New FrmVentaV15()
                frm.Show()
                Llamar(frm, "AgregarProducto", New VentaV15Service.ProductoItem With {.Id = 1, .Nombre = "Hamburguesa", .Precio1 = 15000}, 2D, 1)
                Llamar(frm, "AgregarProducto", New VentaV15Service.ProductoItem With {.Id = 2, .Nombre = "Gaseosa", .Precio1 = 4000}, 1D, 1)
                Dim desde = DateTime.Now
                Llamar(frm, "ImprimirComanda", False)
                Dim comandas = Entorno.Impresos(desde, 2)
                Assert.True(comandas.Count = 2, String.Join(vbLf, comandas.Concat(Entorno.Dialogos)))
                Assert.Single(comandas, Function(t) t.Contains("2 x Hamburguesa") AndAlso Not t.Contains("Gaseosa"))
                Assert.Single(comandas, Function(t) t.Contains("1 x Gaseosa") AndAlso Not t.Contains("Hamburguesa"))

                desde = DateTime.Now
                Llamar(frm, "ConfirmarVenta")
                Dim factura = String.Join(vbLf, Entorno.Impresos(desde))
                Assert.True(factura.Contains("Hamburguesa"), factura & String.Join(vbLf, Entorno.Dialogos))
                Assert.Contains("Gaseosa", factura)
                Assert.Contains("34.000", factura.Replace(",", "."))
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub Hoja_de_arqueo_v15_lleva_saldo_inicial_e_ingresos()
        PrepararV15()
        Try
            Dim ds = V15DataServiceFactory.GetService()
            Dim hoy = Date.Today.ToString("yyyy-MM-dd")
            ds.ExecuteNonQuery("INSERT INTO ventas (fecha, hora, total, estado) VALUES ('" & hoy & "', '10:00', 27000, 'activa')")
            ds.ExecuteNonQuery("INSERT INTO arqueos (fecha, hora, caja, saldo_inicial, total_ingresos, total_egresos, saldo_final, diferencia) VALUES ('" & hoy & "', '18:00', 'Principal', 50000, 27000, 0, 77000, 0)")
            Using frm As New FrmArqueoV15()
                frm.Show()
                Dim desde = DateTime.Now
                Llamar(frm, "OnImprimirClick", frm, EventArgs.Empty)
                Dim texto = String.Join(vbLf, Entorno.Impresos(desde))
                Assert.True(texto.Contains("Arqueo de Caja"), texto & String.Join(vbLf, Entorno.Dialogos))
                Assert.Contains("50.000", texto.Replace(",", "."))
                Assert.Contains("27.000", texto.Replace(",", "."))
            End Using
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

End Class
