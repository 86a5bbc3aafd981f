Option Compare Text

Imports System.Data.OleDb

Partial Module Funciones

    ''' <summary>Calcula DirectBootV15 según la configuración Shell_V15 y el nombre del equipo.</summary>
    Public Sub CalcularDirectBootV15()
        ' Any failure while reading Shell_V15 leaves DirectBootV15 False, which keeps the login
        ' path in Permisos_Usuario.
        Try
            Dim valorV15 = ConfigurationService.Instance.GetConfigValue("Shell_V15", "").Trim()
            Dim esEquipoPredeterminado = (Nombre_Pc = "CAJA-CENTRAL-01")

            If valorV15.Equals("Si", StringComparison.OrdinalIgnoreCase) Then
                DirectBootV15 = True
            ElseIf valorV15.Equals("No", StringComparison.OrdinalIgnoreCase) Then
                DirectBootV15 = False
            Else
                ' The machine name decides only when Shell_V15 is neither Si nor No. For example,
                ' an empty value on CAJA-CENTRAL-01 gives True, and the same value on any other
                ' machine gives False.
                DirectBootV15 = esEquipoPredeterminado
            End If
        Catch ex As Exception
            DirectBootV15 = False
        End Try
    End Sub

    Public Sub Permisos_Usuario()

        ' This call must come first, because the branch below reads DirectBootV15.
        CalcularDirectBootV15()

        Instruccion = "Select COUNT(Rol) as Rol FROM Usuarios WHERE Rol = 'Propietario'"
        Dim Resultado As DataTable = Fun_Cargar_Datos_Multiples("Datos")

        ' The login is shown only when at least one Propietario exists and direct boot is off. A
        ' count of 0, or direct boot on, grants full permissions without a login.
        If CDbl(Resultado.Rows(0)("Rol").ToString) >= 1 AndAlso Not DirectBootV15 Then

            'Inicia el programa con Login
            FrmLoginNew.ShowDialog()
            FrmLoginNew.Dispose()
        Else
            'Obtener los permisos de los usuarios
            Instruccion = "SELECT * FROM Usuarios WHERE Activo = True"
            Usuario_Permisos = Fun_Cargar_Datos_Multiples("Datos")

            ' When no user is active, an empty row is added so that row 0 exists for the
            ' permission loop.
            If Usuario_Permisos.Rows.Count = 0 Then Usuario_Permisos.Rows.Add()
            ' Only row 0 is changed, from column index 6 to the second-to-last column. With 10
            ' columns, indexes 6, 7 and 8 become "Si".
            For Desde_ = 6 To Usuario_Permisos.Columns.Count - 2
                Usuario_Permisos.Rows(0).Item(Desde_) = "Si"
            Next

            Ventana_Principal.Txt_Usuario.Text = "Administrador"
            Ventana_Principal.Txt_Rol.Text = "Propietario"

        End If

    End Sub

    ''' <summary>
    ''' This reads Tabla_Configuracion row 0 and Arqueo_Prioritario, so Carga_Configuracion has to
    ''' run first.
    ''' </summary>
    Public Sub Comprobacion_Restricciones()

        ' Turning the short date string back into a Date drops the time, so the query below
        ' matches today's date only.
        Dim Fecha_Consulta As Date = Date.Now.ToShortDateString

        ' Turning the short time string back into a Date keeps only the time of day, with the
        ' default date part.
        Dim Ahora As Date = Now.ToShortTimeString
        Dim Fecha_Actual As Date = Now.ToShortDateString()

        'Variable para obtener información
        If Tabla_Configuracion.Rows(0).Item("Visualizar_Inventario").ToString = "Si" Then

            ' The query text is put in the shared Instruccion before Fun_Consulta_Fecha is called.
            ' At this point Fecha_Consulta still holds today's date.
            Instruccion = "SELECT Count(Tipo) FROM Verificacion_Inventario "
            Instruccion &= " WHERE  Fecha = @FechaInicio AND Tipo = 'Confirmacion' "
            Instruccion &= " GROUP BY Tipo "

            Dim Datos_Inventario = Fun_Consulta_Fecha("Registros", Fecha_Consulta)

            ' GROUP BY returns no row when nothing matches, so the number of rows decides the
            ' result, not the count value.
            If Datos_Inventario.Rows.Count > 0 Then
                Inventario_Realizado = "Si"
            Else
                Inventario_Realizado = "No"
            End If

        End If


        ' Before Hora_Arqueo the check looks at the cash count from two days ago, and from then on
        ' at yesterday's. On the 10th, that is the 8th before the cutoff and the 9th after it.
        If Ahora < Hora_Arqueo Then
            Fecha_Consulta = DateAdd(DateInterval.Day, -2, Fecha_Actual).ToShortDateString
        Else
            Fecha_Consulta = DateAdd(DateInterval.Day, -1, Fecha_Actual).ToShortDateString
        End If

        If Arqueo_Prioritario = "Si" Then

            Instruccion = "SELECT Count(ID) FROM Arqueo "
            Instruccion &= " WHERE  Fecha = @FechaInicio  "
            Instruccion &= " GROUP BY ID "

            Dim Datos_Arqueo = Fun_Consulta_Fecha("Registros", Fecha_Consulta)

            If Datos_Arqueo.Rows.Count > 0 Then
                Arqueo_Realizado = "Si"
            Else : Arqueo_Realizado = "No"
            End If

        End If

    End Sub

    Public Sub Carga_Configuracion()

        'Variables Generales
        Instruccion = "Select Impresora_Factura, Impresora_Orden, Impresora_Orden_2, Cantidad_Ordenes FROM Configuracion"

        Dim Datos_Impresoras = New Object
        ' Fun_Cargar_Vector gives four values in the order of the selected columns. A Nothing
        ' entry leaves the earlier global value unchanged.
        Datos_Impresoras = Fun_Cargar_Vector("Datos", 4)

        If Not IsNothing(Datos_Impresoras(0)) Then
            Impresora_Factura = Datos_Impresoras(0).ToString.Trim
        End If

        If Not IsNothing(Datos_Impresoras(1)) Then
            Impresora_Orden = Datos_Impresoras(1).ToString.Trim
        End If

        If Not IsNothing(Datos_Impresoras(2)) Then
            Impresora_Orden_2 = Datos_Impresoras(2).ToString.Trim
        End If

        If Not IsNothing(Datos_Impresoras(3)) Then
            Cantidad_Ordenes = Datos_Impresoras(3).ToString.Trim
        End If

        'Obtener la informacion del sistema
        Tabla_Configuracion.Clear()

        Instruccion = "SELECT * FROM Configuracion"
        ' The table is cleared before the fill so rows do not pile up. Every read below takes row
        ' 0, so Configuracion must hold at least one row.
        Adaptador_Sistema = New OleDbDataAdapter(Instruccion, Conexion_Datos)
        Adaptador_Sistema.Fill(Tabla_Configuracion)

        Extension_Factura = Tabla_Configuracion.Rows(0).Item("Extension_Factura").ToString

        'Articulos Agrupados
        Agrupacion_Ventas = Tabla_Configuracion.Rows(0).Item("Agrupacion_Ventas").ToString

        'Cantidad de Mesas
        Cantidad_Mesas = Tabla_Configuracion.Rows(0).Item("Cantidad_Mesas").ToString

        'Venta Predeterminada
        Venta_Predeterminada = Tabla_Configuracion.Rows(0).Item("Venta_Predeterminada").ToString

        'Arqueo Prioritario
        Arqueo_Prioritario = Tabla_Configuracion.Rows(0).Item("Arqueo_Prioritario").ToString

        ' Garantizar mesas suficientes y 3 precios en modo AM
        If Not String.IsNullOrEmpty(Business_Id) Then
            ' This runs only when Business_Id is set, and the outer Catch ignores any failure. A
            ' table count of 0 or less becomes 3 in AM mode and 21 otherwise, in both the database
            ' and the global value.
            Try
                ' Forzar mínimo de mesas
                If Cantidad_Mesas <= 0 Then
                    Dim mesasMin As Integer = If(Modo_Instalador = "AM", 3, 21)
                    Cantidad_Mesas = mesasMin
                    Using cmd As New OleDbCommand("UPDATE Configuracion SET Cantidad_Mesas = " & CStr(mesasMin), Conexion_Datos)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                ' AM → 3 precios
                If Modo_Instalador = "AM" Then
                    ' With its own Try, an error on this column does not undo the table fix above.
                    ' An empty value or "1" is set to 3 in the database and in the loaded row, so
                    ' later reads see 3 without a reload.
                    Try
                        Dim cantPrecios As String = Tabla_Configuracion.Rows(0)("Cantidad_Precios").ToString
                        If String.IsNullOrEmpty(cantPrecios) OrElse cantPrecios = "1" Then
                            Dim cmd2 As New OleDbCommand("UPDATE Configuracion SET Cantidad_Precios = 3", Conexion_Datos)
                            cmd2.ExecuteNonQuery()
                            Tabla_Configuracion.Rows(0)("Cantidad_Precios") = "3"
                        End If
                    Catch ex As Exception
                        ' Columna Cantidad_Precios no existe en BDs de prueba viejas
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    Public Sub Verificaciones()

        'Realizar modificaciones en la Base de Datos
        Dim Cantidad_Iteraciones As Integer = 20
        Dim Contador As Integer = 0
        Dim Version_Anterior As Double = -1.0
        Dim Version_Actual As Double = 0.0

        Do
            Contador += 1
            ' Modificacion_BD runs again only while the version read after a pass is higher than
            ' the one before it. The limit is 20 passes, and the first pass compares against 0.
            ' For example, readings of 1.2, 1.3 and 1.3 stop the loop after the third pass.
            Version_Anterior = Version_Actual
            Try
                Modificacion_BD()
            Catch ex As Exception
                ' An exception in Modificacion_BD ends the loop at once.
                Exit Do
            End Try
            Version_Actual = ObtenerVersionBDActual()
        Loop While Version_Actual > Version_Anterior AndAlso Contador < Cantidad_Iteraciones

    End Sub

    Private Function ObtenerVersionBDActual() As Double

        Try

            ' Returning 0.0 when there is no connection or an error occurs stops the loop in
            ' Verificaciones as soon as the version stops rising.
            If Conexion_Configuracion Is Nothing Then Return 0.0

            If Conexion_Configuracion.State = ConnectionState.Closed Then
                ' A closed connection is opened here and left open.
                Conexion_Configuracion.Open()
            End If

            Using comando As New OleDbCommand("SELECT Version_BD FROM Configuracion", Conexion_Configuracion)
                Dim Resultado = comando.ExecuteScalar()

                If Resultado Is Nothing OrElse Resultado Is DBNull.Value Then Return 0.0

                ' Commas become dots before an invariant parse, so "1,5" and "1.5" both give 1.5.
                ' Text that fails to parse leaves 0.0.
                Dim Valor_Texto_Resultado As String = Resultado.ToString.Replace(",", ".")
                Dim Version As Double = 0.0

                Double.TryParse(Valor_Texto_Resultado, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, Version)

                Return Version

            End Using

        Catch ex As Exception

            Return 0.0

        End Try

    End Function

End Module
