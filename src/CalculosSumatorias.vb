Option Compare Text

Imports System.Data
Imports System.Data.SQLite
' Sustituye a CallaviaCM_Persistencia
Module CalculosSumatorias
    Public Structure ResultadoCalculo
        Public Tipo As TipoCalculo
        Public Valor As Decimal
        Public Fecha As Date
        Public Filtros As Dictionary(Of String, String)
        Public Detalle As DataTable
        Public TiempoEjecucion As TimeSpan
        Public Exitoso As Boolean
        Public MensajeError As String
        Public ConsultasSQL As Integer
    End Structure

    Public Enum TipoCalculo As Integer
        SaldoCreditos = 0
        TotalFactura = 1
        InventarioInsumos = 2
        ArqueoDiario = 3
        EgresosConcepto = 4
        VentasProducto = 5
        MovimientosInventario = 6
    End Enum

    ' Duplica las comillas simples para usar el texto dentro de un literal SQL
    Private Function EscaparTexto(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("'", "''")
    End Function

    ' Calcula el saldo total de créditos en lugar de usar la función Fun_Calcular_Saldo de la librería CallaviaCM_BaseDatos
    Public Function CalcularSaldoCreditos(ByVal estado As String, ByVal cliente As String, ByVal filtroFecha As String, ByVal fechaInicio As Date, ByVal fechaFin As Date) As ResultadoCalculo
        Dim inicioTiempo As Date = DateTime.Now
        Dim resultado As New ResultadoCalculo

        Try
            resultado.Tipo = TipoCalculo.SaldoCreditos
            resultado.Fecha = DateTime.Now
            resultado.Filtros = New Dictionary(Of String, String)
            resultado.Filtros.Add("Estado", estado)
            resultado.Filtros.Add("Cliente", cliente)
            resultado.Filtros.Add("FiltroFecha", filtroFecha)

            ' Calcular el saldo usando una consulta SQL optimizada
            Dim consulta As String = "SELECT SUM(Total) as Total_Credito FROM Ingresos WHERE " & If(estado <> "Todas", "Estado = '" & EscaparTexto(estado) & "'", "1 = 1")

            If cliente <> "" Then
                consulta = consulta & " AND Cliente = '" & EscaparTexto(cliente) & "'"
            End If

            consulta = consulta & filtroFecha

            Instruccion = consulta
            Dim resultadoSumaCreditos = Fun_Cargar_Vector("Registros", 1)

            Dim total_credito As Decimal = 0
            If Not resultadoSumaCreditos Is Nothing AndAlso resultadoSumaCreditos.Length > 0 AndAlso Not IsDBNull(resultadoSumaCreditos(0)) Then
                total_credito = Convert.ToDecimal(resultadoSumaCreditos(0))
            End If

            ' Ahora calculamos los abonos 
            Dim abonos As ResultadoCalculo = CalcularTotalAbonos(estado, cliente, filtroFecha, fechaInicio, fechaFin)

            If abonos.Exitoso Then
                resultado.Valor = total_credito - abonos.Valor
                resultado.Exitoso = True
            Else
                ' Si falla el cálculo de abonos, devolvemos el error
                resultado.Valor = 0
                resultado.Exitoso = False
                resultado.MensajeError = abonos.MensajeError
            End If

        Catch ex As Exception
            resultado.Exitoso = False
            resultado.MensajeError = ex.Message
            resultado.Valor = 0
        End Try

        resultado.TiempoEjecucion = DateTime.Now - inicioTiempo
        Return resultado
    End Function
    ' Calcula el total la suma de los abonos en lugar de usar la función Fun_Calcular_Total_Abonos de la librería CallaviaCM_BaseDatos
    Public Function CalcularTotalAbonos(ByVal estado As String, ByVal cliente As String, ByVal filtroFecha As String, ByVal fechaInicio As Date, ByVal fechaFin As Date) As ResultadoCalculo
        Dim inicioTiempo As Date = DateTime.Now
        Dim resultado As New ResultadoCalculo

        Try
            resultado.Tipo = TipoCalculo.SaldoCreditos
            resultado.Fecha = DateTime.Now

            Dim busquedaAbono As String = ""

            ' Si el estado es "Todas", buscamos los abonos asociados a todas las facturas sin filtrar por estado
            If estado <> "Todas" Then
                Dim ID_Consulta As String = "SELECT ID FROM Ingresos WHERE Estado = '" & EscaparTexto(estado) & "'"

                If cliente <> "" Then
                    ID_Consulta = ID_Consulta & " AND Cliente = '" & EscaparTexto(cliente) & "'"
                End If

                ID_Consulta = ID_Consulta & filtroFecha
                ID_Consulta = ID_Consulta & " GROUP BY ID, Cliente"

                Instruccion = ID_Consulta
                Dim ID_Credito As DataTable = Fun_Consulta_Fecha_Acotada("Registros", fechaInicio, fechaFin)

                Dim total_abonos As Decimal = 0
                For Each fila As DataRow In ID_Credito.Rows
                    ' Consultamos el abono de cada factura
                    busquedaAbono = "SELECT SUM(Total) FROM Creditos WHERE ID = " & fila("ID").ToString() & " AND Estado IN ('Abono', 'Abono-Transferencia')"

                    If cliente <> "" Then
                        busquedaAbono = busquedaAbono & " AND Cliente = '" & EscaparTexto(cliente) & "'"
                    End If

                    Instruccion = busquedaAbono
                    Dim resultadoAbono = Fun_Cargar_Vector("Registros", 1)

                    If Not resultadoAbono Is Nothing AndAlso resultadoAbono.Length > 0 AndAlso Not IsDBNull(resultadoAbono(0)) Then
                        total_abonos = total_abonos + Convert.ToDecimal(resultadoAbono(0))
                    End If
                Next

                ' Asignamos el resultado calculado al objeto resultado
                resultado.Valor = total_abonos

            Else
                ' Si el estado es "Todas", buscamos todos los abonos sin necesidad de unir con la tabla de ingresos
                busquedaAbono = "SELECT SUM(Total) FROM Creditos WHERE Estado IN ('Abono', 'Abono-Transferencia')"

                If cliente <> "" Then
                    busquedaAbono = busquedaAbono & " AND Cliente = '" & EscaparTexto(cliente) & "'"
                End If

                busquedaAbono = busquedaAbono & filtroFecha

                Instruccion = busquedaAbono
                Dim resultadoAbono = Fun_Cargar_Vector("Registros", 1)

                If Not resultadoAbono Is Nothing AndAlso resultadoAbono.Length > 0 Then
                    If IsDBNull(resultadoAbono(0)) Then
                        ' Si el valor devuelto es nulo, configuramos el total de abonos a 0
                        resultado.Valor = 0
                    Else
                        ' Si hay abonos, asignamos el valor encontrado
                        resultado.Valor = Convert.ToDecimal(resultadoAbono(0))
                    End If
                Else
                    ' Si no hay resultados, configuramos el total de abonos a 0
                    resultado.Valor = 0
                End If
            End If

            resultado.Exitoso = True
        Catch ex As Exception
            resultado.Exitoso = False
            resultado.MensajeError = ex.Message
            resultado.Valor = 0
        End Try

        resultado.TiempoEjecucion = DateTime.Now - inicioTiempo
        Return resultado
    End Function
    ' Calcula el total la suma de los abonos en lugar de usar la función Fun_Calcular_Total_Abonos de la librería CallaviaCM_BaseDatos
    Public Function CalcularTotalAbonos_Optimizada(ByVal estado As String, ByVal cliente As String, ByVal filtroFecha As String, ByVal fechaInicio As Date, ByVal fechaFin As Date) As ResultadoCalculo
        Dim inicioTiempo As Date = DateTime.Now
        Dim resultado As New ResultadoCalculo

        Try
            resultado.Tipo = TipoCalculo.SaldoCreditos
            resultado.Fecha = DateTime.Now

            Dim busquedaAbono As String = ""
            Dim contadorConsultas As Integer = 0

            ' Consultar primero los IDs de facturas que cumplen con los criterios
            If estado <> "Todas" Then
                Dim ID_Consulta As String = "SELECT ID FROM Ingresos WHERE Estado = '" & EscaparTexto(estado) & "'"

                If cliente <> "" Then
                    ID_Consulta = ID_Consulta & " AND Cliente = '" & EscaparTexto(cliente) & "'"
                End If

                ID_Consulta = ID_Consulta & filtroFecha
                ID_Consulta = ID_Consulta & " GROUP BY ID, Cliente"

                Instruccion = ID_Consulta
                Dim ID_Credito As DataTable = Fun_Consulta_Fecha_Acotada("Registros", fechaInicio, fechaFin)

                contadorConsultas = contadorConsultas + 1

                ' Crear una lista de IDs para consultar todos los abonos en una sola consulta
                Dim lista_IDs As String = ""
                For Each fila As DataRow In ID_Credito.Rows
                    If lista_IDs <> "" Then
                        lista_IDs = lista_IDs & ","
                    End If

                    lista_IDs = lista_IDs & fila("ID").ToString()
                Next

                ' Realizar una consulta única para todos los abonos en el rango de IDs
                If lista_IDs <> "" Then
                    busquedaAbono = "SELECT SUM(Total) FROM Creditos WHERE Estado IN ('Abono', 'Abono-Transferencia') AND ID IN (" & lista_IDs & ")"

                    Instruccion = busquedaAbono
                    Dim resultadoAbonos = Fun_Cargar_Vector("Registros", 1)

                    contadorConsultas = contadorConsultas + 1

                    If Not resultadoAbonos Is Nothing AndAlso resultadoAbonos.Length > 0 Then
                        If IsDBNull(resultadoAbonos(0)) Then
                            resultado.Valor = 0
                        Else
                            resultado.Valor = Convert.ToDecimal(resultadoAbonos(0))
                        End If
                    Else
                        resultado.Valor = 0
                    End If
                Else
                    resultado.Valor = 0
                End If
            Else
                ' Si el estado es "Todas", buscar todos los abonos sin verificar estado
                busquedaAbono = "SELECT SUM(Total) FROM Creditos WHERE Estado IN ('Abono', 'Abono-Transferencia')"

                If cliente <> "" Then
                    busquedaAbono = busquedaAbono & " AND Cliente = '" & EscaparTexto(cliente) & "'"
                End If

                busquedaAbono = busquedaAbono & filtroFecha

                Instruccion = busquedaAbono
                Dim resultadoAbono = Fun_Cargar_Vector("Registros", 1)
                contadorConsultas = contadorConsultas + 1

                If Not resultadoAbono Is Nothing AndAlso resultadoAbono.Length > 0 Then
                    If IsDBNull(resultadoAbono(0)) Then
                        resultado.Valor = 0
                    Else
                        resultado.Valor = Convert.ToDecimal(resultadoAbono(0))
                    End If
                Else
                    resultado.Valor = 0
                End If
            End If

            resultado.Exitoso = True
            resultado.ConsultasSQL = contadorConsultas

        Catch ex As Exception
            resultado.Exitoso = False
            resultado.MensajeError = ex.Message
            resultado.Valor = 0
            resultado.ConsultasSQL = 0
        End Try

        resultado.TiempoEjecucion = DateTime.Now - inicioTiempo
        Return resultado
    End Function
End Module
