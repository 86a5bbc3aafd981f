Imports System.Reflection
Public Class V15PosScratch
    Private Shared Function Campo(Of T)(obj As Object, nombre As String) As T
        Dim f = If(obj.GetType().GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance), obj.GetType().GetField("_" & nombre, BindingFlags.NonPublic Or BindingFlags.Instance))
        Return CType(f.GetValue(obj), T)
    End Function
    Private Shared Function Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 30) As Boolean
        Dim limite = DateTime.Now.AddSeconds(segundos)
        Do Until condicion()
            If DateTime.Now > limite Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function
    <Fact>
    Public Sub Scratch()
        Entorno.Preparar()
        V15DataServiceFactory.Reset()
        Dim log As New List(Of String)
        Dim shell As New VentanaPrincipalV15()
        Try
            Using api = Entorno.IniciarApi("{""versiones"":{""callavia_desktop"":{""version"":""0.0.0.1"",""stable"":true}}}")
                ConfigurationService.Instance.SetConfigValue("API_Url_Produccion", "http://127.0.0.1:5258", "String", "x")
                ConfigurationService.Instance.SetConfigValue("Business_Id", "neg-1", "String", "x")
                shell.Show()
                Esperar(Function() False, 3)
                log.Add("embedded: " & String.Join(",", shell.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)).OfType(Of Form).Select(Function(f) f.GetType().Name)))
                log.Add("orders running " & Campo(Of Boolean)(RemoteOrderService.Instance, "_isRunning"))
                Campo(Of Button)(shell, "BtnAyuda").PerformClick()
                log.Add("remota visible " & Campo(Of Button)(shell, "BtnAyudaRemota").Visible)
                Campo(Of Button)(shell, "BtnAyudaRemota").PerformClick()
                Esperar(Function() False, 1)
                log.Add("after remota: " & String.Join(" | ", Entorno.Dialogos))
                Entorno.Dialogos.Clear()
                Campo(Of Button)(shell, "BtnAyudaActualizar").PerformClick()
                Esperar(Function() Campo(Of Button)(shell, "BtnAyudaActualizar").Enabled, 40)
                Esperar(Function() False, 1)
                log.Add("after actualizar: " & String.Join(" | ", Entorno.Dialogos))
                Campo(Of Button)(shell, "BtnVolverV1").PerformClick()
                log.Add("visible after volver: " & shell.Visible & " disposed " & shell.IsDisposed)
                log.Add("orders running " & Campo(Of Boolean)(RemoteOrderService.Instance, "_isRunning"))
                log.Add(String.Join(vbLf, IO.File.ReadAllLines(Ruta & "Logs\v15_init.log")))
            End Using
        Catch ex As Exception
            log.Add(ex.ToString())
        Finally
            shell.Dispose()
            Entorno.Cerrar()
        End Try
        Assert.True(False, String.Join(vbLf, log))
    End Sub
End Class
