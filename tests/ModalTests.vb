' Dialogos modales: al cerrarse como los cierra su propio codigo, la ventana de debajo queda habilitada.
Public Class ModalTests

    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Entorno.Limpiar()
    End Sub

    ' Anular una factura abre FrmApertura_Cajon; su boton Cerrar cancela y devuelve FrmIngresos utilizable.
    <Fact>
    Public Sub Cerrar_el_motivo_de_anulacion_deja_habilitado_el_historial()
        Entorno.Preparar()
        Carga_Configuracion()
        Permisos_Usuario()
        Instruccion = "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Usuario) VALUES ('1','" &
            Date.Today & "','Almuerzo','1','12000','12000','" & CDate(Now.ToShortTimeString) & "','Activa','Administrador')"
        Fun_Ejecutar_Consulta("Registros")
        Dim frm = Global.Callavia.My.MyProject.Forms.FrmIngresos
        frm.Show()
        frm.Dtp_Fecha_Inicial.Value = Date.Today
        frm.Buscar.PerformClick()
        ' Lo que deja un clic en la fila (Facturas_CellClick).
        frm.Txt_ID.Text = "1"

        Entorno.AlMostrar("FrmApertura_Cajon") = Sub(f) DirectCast(f, FrmApertura_Cajon).Cerrar.PerformClick()
        frm.Activar_Anular.PerformClick()

        Assert.Equal("No", Respuesta(0))
        Assert.True(frm.Enabled, String.Join(vbLf, Entorno.Dialogos))
    End Sub

End Class
