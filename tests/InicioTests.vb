' Inicio del legado sobre las plantillas de Access (el sustituto de OleDb sobre SQLite).
Public Class InicioTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ' En plantillas nuevas se abren las tres bases, las mejoras de esquema de una base vieja se
    ' reaplican sin error (desde la 3.4 una por arranque) hasta la version actual y la configuracion queda cargada.
    <Fact>
    Public Sub Base_vieja_se_actualiza_y_la_configuracion_carga()
        Entorno.Preparar(mesas:=0)
        Assert.Equal(ConnectionState.Open, Conexion_Registros.State)
        Instruccion = "UPDATE Configuracion SET Version_BD = '2,3'"
        Fun_Ejecutar_Consulta("Configuracion")
        For arranque = 1 To 8
            Modificacion_BD()
        Next
        Assert.Equal("4,0", Consulta("Configuracion", "SELECT Version_BD FROM Configuracion").Rows(0)(0).ToString())
        Assert.Empty(Entorno.Dialogos)
        Carga_Configuracion()
        Assert.Equal(21, Cantidad_Mesas)
    End Sub

    ' Access compara texto sin mayusculas y toma fechas #m/d/aaaa#, TOP n y parametros en orden.
    <Fact>
    Public Sub Consultas_de_access_funcionan_sobre_el_sustituto()
        Entorno.Preparar()
        Instruccion = "INSERT INTO Productos (Producto, Precio) VALUES ('Hamburguesa', 15000)"
        Fun_Ejecutar_Consulta("Datos")
        Assert.Equal(1, Consulta("Datos", "SELECT TOP 1 Producto FROM Productos WHERE Producto = 'HAMBURGUESA'").Rows.Count)
        Instruccion = "INSERT INTO Egresos (ID, Pago, Fecha, Total, Metodo) VALUES ('1', 'No', '" & Date.Today.ToShortDateString & "', 5000, 'Caja')"
        Fun_Ejecutar_Consulta("Registros")
        Instruccion = "INSERT INTO Egresos (ID, Pago, Fecha, Total, Metodo) VALUES ('2', 'No', '" & Date.Today.AddDays(-1).ToShortDateString & "', 7000, 'Caja')"
        Fun_Ejecutar_Consulta("Registros")
        Instruccion = "SELECT ID, Total FROM Egresos WHERE Fecha = @FechaInicio AND Metodo = 'Caja'"
        Dim delDia = Fun_Consulta_Fecha("Registros", Date.Today)
        Assert.Equal(1, delDia.Rows.Count)
        Assert.Equal(5000.0, CDbl(delDia.Rows(0)("Total")))
        Dim hoy = Date.Today.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture)
        Assert.Equal(1, Consulta("Registros", "SELECT ID FROM Egresos WHERE Fecha = #" & hoy & "#").Rows.Count)
    End Sub

    ' Cerrar de FrmAyuda, mostrado modal sobre la ventana principal, cierra el programa (la ventana principal
    ' pide cerrarse; aqui se cancela para que su FormClosed no termine el proceso de las pruebas).
    <Fact>
    Public Sub Cerrar_de_ayuda_cierra_la_ventana_principal()
        Entorno.Preparar()
        Global.Callavia.My.MyProject.Forms.Ventana_Principal = Nothing
        Dim vp = Global.Callavia.My.MyProject.Forms.Ventana_Principal
        ' La carga inicial (con las compuertas de licencia) ya la hizo Preparar.
        RemoveHandler vp.Load, DirectCast([Delegate].CreateDelegate(GetType(EventHandler), vp, "MDIParent1_Load"), EventHandler)
        Dim cierre As Boolean = False
        AddHandler vp.FormClosing, Sub(s, e)
                                       cierre = True
                                       e.Cancel = True
                                   End Sub
        vp.Show()
        Entorno.AlMostrar("FrmAyuda") = Sub(f) DirectCast(f, FrmAyuda).Cerrar.PerformClick()
        Using ayuda As New FrmAyuda()
            ayuda.ShowDialog()
        End Using
        Global.Callavia.My.MyProject.Forms.Ventana_Principal = Nothing
        Assert.True(cierre, String.Join(vbLf, Entorno.Dialogos))
    End Sub

End Class
