' Runs and reports a timing comparison between an optimized and an original balance calculation,
' both supplied by FuncionesRefactorizadas. CompararPerformanceOptimizacion returns a string-keyed
' dictionary, and every method here only reads its keys, to print to the console, show a message
' box, build a text report or save that report to disk. ProbarDisponibilidadFunciones is a smoke
' test that calls the others in turn with fixed sample arguments. Option Compare Text makes
' comparisons such as modulo = "Creditos" case-insensitive, but dictionary key lookups stay
' case-sensitive.
Option Compare Text

Imports System.Text

Module FuncionesPerformance

#Region "Funciones de Prueba de Performance"

    ''' <summary>
    ''' Prueba la performance de la función optimizada vs original
    ''' </summary>
    Public Function ProbarPerformanceOptimizacion(filtroFecha As String, fechaInicio As Date, fechaFin As Date,
                                                 estado As String, cliente As String, saldoCreditos As Decimal,
                                                 Optional mostrarMensaje As Boolean = True) As Dictionary(Of String, Object)

        ' On success the returned dictionary holds Exitoso, Comparacion and Mensaje. On failure it
        ' holds Exitoso, Error and Mensaje, so callers must check Exitoso before reading
        ' Comparacion or Error.
        Dim resultado As New Dictionary(Of String, Object)

        Try
            ' Comparar performance usando la función de FuncionesRefactorizadas
            Dim comparacion = FuncionesRefactorizadas.CompararPerformanceOptimizacion(filtroFecha, fechaInicio, fechaFin, estado, cliente, saldoCreditos)

            ' Mostrar resultados en consola
            Console.WriteLine("=== COMPARACIÓN DE PERFORMANCE ===")
            ' A missing key throws KeyNotFoundException, which the Catch turns into Exitoso =
            ' False. Console lines already written stay written.
            Console.WriteLine($"Función Optimizada - Tiempo: {comparacion("Optimizada_TiempoMs")}ms")
            Console.WriteLine($"Función Original - Tiempo: {comparacion("Original_TiempoMs")}ms")
            Console.WriteLine($"Mejora de Performance: {comparacion("MejoraTiempoPorcentaje")}%")
            Console.WriteLine($"Resultados Coinciden: {comparacion("ResultadosCoinciden")}")
            Console.WriteLine($"Optimización Exitosa: {comparacion("OptimizacionExitosa")}")

            ' Mostrar mensaje al usuario si está habilitado
            If mostrarMensaje Then
                ' MsgBox blocks until the user closes it, so unattended callers pass
                ' mostrarMensaje = False.
                MsgBox("Comparación de Performance:" & vbCrLf &
                      $"Optimizada: {comparacion("Optimizada_TiempoMs")}ms" & vbCrLf &
                      $"Original: {comparacion("Original_TiempoMs")}ms" & vbCrLf &
                      $"Mejora: {comparacion("MejoraTiempoPorcentaje")}%" & vbCrLf &
                      $"Resultados coinciden: {comparacion("ResultadosCoinciden")}",
                      MsgBoxStyle.Information, "Resultados de Optimización")
            End If

            ' These entries are added only after every lookup and display step has succeeded, so
            ' no partial success dictionary is returned.
            resultado.Add("Exitoso", True)
            resultado.Add("Comparacion", comparacion)
            resultado.Add("Mensaje", "Prueba de performance completada exitosamente")

        Catch ex As Exception
            Console.WriteLine($"❌ ERROR EN PRUEBA DE PERFORMANCE: {ex.Message}")
            resultado.Add("Exitoso", False)
            resultado.Add("Error", ex.Message)
            resultado.Add("Mensaje", "Error en prueba de performance")

            If mostrarMensaje Then
                ' The failure dialog also respects mostrarMensaje, so silent runs never block on
                ' it.
                MsgBox($"Error en prueba de performance: {ex.Message}", MsgBoxStyle.Critical, "Error de Performance")
            End If
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Muestra estadísticas detalladas de una optimización en la consola
    ''' </summary>
    Public Sub MostrarEstadisticasOptimizacion(resultado As Dictionary(Of String, Object), Optional titulo As String = "ESTADÍSTICAS DE OPTIMIZACIÓN")

        Try
            Console.WriteLine($"=== {titulo} ===")
            ' These four keys are required. A missing one throws, and the remaining lines,
            ' including the optional ones, are skipped.
            Console.WriteLine($"Tiempo de ejecución: {resultado("TiempoEjecucion")}")
            Console.WriteLine($"Consultas SQL: {resultado("ConsultasSQL")}")
            Console.WriteLine($"Tipo de optimización: {resultado("TipoOptimizacion")}")
            Console.WriteLine($"Versión: {resultado("Version")}")

            ' The optional keys are checked with ContainsKey, so producers may omit them without
            ' triggering the error path.
            If resultado.ContainsKey("MejoraPorcentaje") Then
                Console.WriteLine($"Mejora de rendimiento: {resultado("MejoraPorcentaje")}%")
            End If

            If resultado.ContainsKey("MemoriaUtilizada") Then
                Console.WriteLine($"Memoria utilizada: {resultado("MemoriaUtilizada")} MB")
            End If

            If resultado.ContainsKey("RegistrosProcesados") Then
                Console.WriteLine($"Registros procesados: {resultado("RegistrosProcesados")}")
            End If

        Catch ex As Exception
            Console.WriteLine($"❌ ERROR AL MOSTRAR ESTADÍSTICAS: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Prueba de disponibilidad de funciones de performance
    ''' </summary>
    Public Sub ProbarDisponibilidadFunciones(Optional modulo As String = "Creditos")

        Try
            Console.WriteLine($"🔍 INICIANDO PRUEBA DE DISPONIBILIDAD DE FUNCIONES - {modulo}")

            ' Prueba 1: Verificar que MostrarEstadisticasOptimizacion esté disponible
            Dim resultadoPrueba As New Dictionary(Of String, Object)() From {
                {"TiempoEjecucion", TimeSpan.FromMilliseconds(100)},
                {"ConsultasSQL", 2},
                {"TipoOptimizacion", "Función optimizada"},
                {"Version", "1.0"}
            }

            ' This sample dictionary carries only the required keys, so none of the optional lines
            ' print. The TimeSpan of 100 ms prints as 00:00:00.1000000.
            MostrarEstadisticasOptimizacion(resultadoPrueba, $"PRUEBA DE DISPONIBILIDAD - {modulo}")
            Console.WriteLine("✅ MostrarEstadisticasOptimizacion - DISPONIBLE")

            ' Prueba 2: Verificar que las funciones optimizadas estén disponibles (si aplica)
            If modulo = "Creditos" Then
                ' The return value is ignored. Reaching the next line only shows that the call did
                ' not throw for empty strings, equal dates, "Credito" and a balance of 1000.
                FuncionesRefactorizadas.Calcular_Saldo_Refactorizada("", DateTime.Now, DateTime.Now, "Credito", "", 1000)
                Console.WriteLine("✅ Calcular_Saldo_Refactorizada - DISPONIBLE")

                FuncionesRefactorizadas.CompararPerformanceOptimizacion("", DateTime.Now, DateTime.Now, "Credito", "", 1000)
                Console.WriteLine("✅ CompararPerformanceOptimizacion - DISPONIBLE")
            End If

            ' Prueba 3: Verificar que la función de prueba de performance esté disponible
            Dim resultadoPerformance = ProbarPerformanceOptimizacion("", DateTime.Now, DateTime.Now, "Credito", "", 1000, False)
            ' ProbarPerformanceOptimizacion swallows its own errors, so a failure is rethrown here
            ' to reach the Catch. The Error key exists on exactly this branch.
            If Not CBool(resultadoPerformance("Exitoso")) Then
                Throw New Exception($"{resultadoPerformance("Mensaje")}: {resultadoPerformance("Error")}")
            End If
            Console.WriteLine("✅ ProbarPerformanceOptimizacion - DISPONIBLE")

            ' This line is reached only if every check above finished without an exception.
            Console.WriteLine($"🎉 TODAS LAS FUNCIONES ESTÁN DISPONIBLES CORRECTAMENTE - {modulo}")

        Catch ex As Exception
            ' The first failure stops the remaining checks, and nothing is rethrown to the caller.
            Console.WriteLine($"❌ Error al probar funciones de performance en {modulo}: {ex.Message}")
            Console.WriteLine($"❌ Stack trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Genera reporte de performance con detalles completos
    ''' </summary>
    Public Function GenerarReportePerformance(comparacion As Dictionary(Of String, Object),
                                            Optional modulo As String = "Creditos") As String

        Dim reporte As New StringBuilder()

        ' If a key is missing partway through, the lines already appended are kept and an error
        ' line is added, so a partial report is still returned.
        Try
            reporte.AppendLine($"=== REPORTE DE PERFORMANCE - {modulo} ===")
            ' The timestamp uses a four-digit year and a 24-hour clock.
            reporte.AppendLine($"Fecha: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
            reporte.AppendLine("")

            reporte.AppendLine("RESULTADOS:")
            reporte.AppendLine($"  - Función Optimizada: {comparacion("Optimizada_TiempoMs")}ms")
            reporte.AppendLine($"  - Función Original: {comparacion("Original_TiempoMs")}ms")
            reporte.AppendLine($"  - Mejora de Tiempo: {comparacion("MejoraTiempoPorcentaje")}%")
            reporte.AppendLine("")

            reporte.AppendLine("CONSULTAS SQL:")
            ' The query-count and total keys are not read by the console methods, so this report
            ' needs a fuller dictionary than ProbarPerformanceOptimizacion displays.
            reporte.AppendLine($"  - Optimizada: {comparacion("Optimizada_ConsultasSQL")} consultas")
            reporte.AppendLine($"  - Original: {comparacion("Original_ConsultasSQL")} consultas")
            reporte.AppendLine($"  - Reducción: {comparacion("ReduccionConsultas")} consultas")
            reporte.AppendLine("")

            reporte.AppendLine("VALIDACIÓN:")
            reporte.AppendLine($"  - Resultados Coinciden: {comparacion("ResultadosCoinciden")}")
            reporte.AppendLine($"  - Optimización Exitosa: {comparacion("OptimizacionExitosa")}")
            reporte.AppendLine("")

            reporte.AppendLine("VALORES:")
            reporte.AppendLine($"  - Total Abonos Optimizado: {comparacion("Optimizada_TotalAbonos")}")
            reporte.AppendLine($"  - Total Abonos Original: {comparacion("Original_TotalAbonos")}")

        Catch ex As Exception
            reporte.AppendLine($"❌ ERROR AL GENERAR REPORTE: {ex.Message}")
        End Try

        Return reporte.ToString()
    End Function

    ''' <summary>
    ''' Guarda reporte en archivo
    ''' </summary>
    Public Sub GuardarReportePerformance(comparacion As Dictionary(Of String, Object),
                                        Optional modulo As String = "Creditos",
                                        Optional rutaArchivo As String = "")

        Try
            ' GenerarReportePerformance does not throw for missing keys, so the saved file may
            ' contain a partial report ending in an error line.
            Dim reporte = GenerarReportePerformance(comparacion, modulo)

            If String.IsNullOrEmpty(rutaArchivo) Then
                ' The default path is
                ' StartupPath\Reportes\Performance_<modulo>_<yyyyMMdd_HHmmss>.txt. Two saves for
                ' the same modulo within one second get the same name, and WriteAllText overwrites
                ' the first.
                rutaArchivo = $"{Application.StartupPath}\Reportes\Performance_{modulo}_{DateTime.Now:yyyyMMdd_HHmmss}.txt"
            End If

            ' Crear directorio si no existe
            Dim directorio = System.IO.Path.GetDirectoryName(rutaArchivo)
            If Not System.IO.Directory.Exists(directorio) Then
                ' CreateDirectory also creates any missing parent folders.
                System.IO.Directory.CreateDirectory(directorio)
            End If

            ' Guardar reporte
            System.IO.File.WriteAllText(rutaArchivo, reporte, System.Text.Encoding.UTF8)

            ' This line is reached only after the write has succeeded.
            Console.WriteLine($"📄 Reporte de performance guardado en: {rutaArchivo}")

        Catch ex As Exception
            ' Failures are only logged, and the caller gets no return value or exception to detect
            ' them.
            Console.WriteLine($"❌ ERROR AL GUARDAR REPORTE: {ex.Message}")
        End Try
    End Sub

#End Region

End Module
