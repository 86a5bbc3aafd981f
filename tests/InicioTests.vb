Public Class InicioTests

    <Fact>
    Public Sub Carga_de_datos_en_plantillas_nuevas()
        Entorno.Preparar()
        Try
            Assert.True(Conexion_Datos.State = ConnectionState.Open, String.Join(vbLf, Entorno.Dialogos))
            Assert.Equal(ConnectionState.Open, Conexion_Registros.State)
            Assert.Equal(ConnectionState.Open, Conexion_Configuracion.State)
        Finally
            Entorno.Cerrar()
        End Try
    End Sub

End Class
