' Pulls pending clients and cash counts from the company's Firebase node into the local Access
' tables, deleting each remote node once its rows are inserted; importing cash counts also brings
' in today's sales and credits from a copied auxiliary database. Every database step assembles its
' SQL in the shared Instruccion variable and then calls a Fun_* helper, whose argument picks the
' database, so Instruccion must be set immediately before each call. It also keeps a per-table row
' in Mesas in step with the Mesa form, logs actions to Notificaciones and refills the product
' list. Option Compare Text makes the string comparisons and Select Case matches below
' case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports Callavia.Modelos
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Drawing.Printing
Imports System.Reflection
Imports Newtonsoft.Json
Imports FireSharp.Config
Imports FireSharp.Response
Imports FireSharp.Interfaces

Partial Module Funciones

#Region "General"

#Region "Tablet"

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil; Nothing becomes an empty string.
    ''' </summary>
    Private Function Texto_Sql(Valor As String) As String
        Return If(Valor, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Each dictionary value carries the Firebase key of one pending client, and each key is loaded
    ''' in turn through Cargar_Cliente_Online; a Nothing dictionary only shows a message.
    ''' </summary>
    Private Sub LlenarGrid_Tabla_Clientes(records As Dictionary(Of String, Variables_Online.Cl_Numero_Clientes))

        If IsNothing(records) Then
            MsgBox("No hay ningun cliente por cargar", MsgBoxStyle.Information, Nombre_Empresa)
        Else
            For Each lista As KeyValuePair(Of String, Variables_Online.Cl_Numero_Clientes) In records
                Dim Numero_Orden As String = lista.Value.No_ID_Cliente

                Cargar_Cliente_Online(Numero_Orden)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads Nombre_Empresa/Clientes/ID_Dato, which is expected to hold an object whose children
    ''' are Cliente_Online records, and passes them on for insertion.
    ''' </summary>
    Public Sub Cargar_Cliente_Online(ID_Dato As String)
        Dim Lista_Datos As String

        Dim response As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get(Nombre_Empresa & "/Clientes/" & ID_Dato)
        Lista_Datos = response.Body.ToString()
        ' A missing node comes back as the JSON text null, which Json.NET deserializes to Nothing,
        ' and Agregar_Clientes_Online reports that case.
        Dim records As Dictionary(Of String, Variables_Online.Cliente_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Variables_Online.Cliente_Online))(Lista_Datos)
        Agregar_Clientes_Online(records, ID_Dato)
    End Sub

    ''' <summary>
    ''' Inserts each downloaded client into Clientes in the Datos database, then removes the remote
    ''' copy.
    ''' </summary>
    Public Sub Agregar_Clientes_Online(records As Dictionary(Of String, Variables_Online.Cliente_Online), ID_Dato As String)

        Dim ID, Nombre, Telefono, Direccion, Anexo, Correo As String

        If IsNothing(records) Then
            MsgBox("No hay ninguna venta por cargar", MsgBoxStyle.Critical, Nombre_Empresa)
        Else
            For Each lista As KeyValuePair(Of String, Variables_Online.Cliente_Online) In records
                With lista
                    ID = lista.Value.Cn_ID : Nombre = lista.Value.Cn_Nombre : Telefono = lista.Value.Cn_Telefono : Direccion = lista.Value.Cn_Direccion : Anexo = lista.Value.Cn_Anexo : Correo = lista.Value.Cn_Correo


                    ' Every field goes through Texto_Sql so a quote inside a name or address
                    ' cannot end the literal early.
                    Instruccion = "INSERT INTO Clientes (ID, NOMBRE, TELEFONO, DIRECCION, ANEXO, CORREO"
                    Instruccion = Instruccion & ")"
                    Instruccion = Instruccion & "VALUES ('" & Texto_Sql(ID) & "','" & Texto_Sql(Nombre) & "','" & Texto_Sql(Telefono) & "','" & Texto_Sql(Direccion) & "','" & Texto_Sql(Anexo) & "','" & Texto_Sql(Correo) & "'"
                    Instruccion = Instruccion & ")"
                    Fun_Ejecutar_Consulta("Datos")

                    ' Runs inside the loop, so it repeats once per record, always with the same
                    ' ID_Dato; it removes both the client node and its index entry.
                    Eliminar_Cliente_Online(ID_Dato)

                End With
            Next
        End If

        ' Shown after the loop in every case, including after the message for a Nothing
        ' dictionary.
        MessageBox.Show("Clientes agregados")
    End Sub

    ''' <summary>
    ''' Removes both the data node and its index entry under Clientes/Consecutivo, so the key is not
    ''' listed or loaded again.
    ''' </summary>
    Public Sub Eliminar_Cliente_Online(Numero_Orden As String)

        Cuenta_FireBase.Delete(Nombre_Empresa & "/Clientes/" & Numero_Orden)
        Cuenta_FireBase.Delete(Nombre_Empresa & "/Clientes/Consecutivo/" & Numero_Orden)

    End Sub

    ''' <summary>
    ''' Publishes one cash count to Firebase under a key built from the current time, then stamps
    ''' that key onto the local Arqueo row still marked Provicional.
    ''' </summary>
    Public Sub Agregar_Arqueo_Online(ID_Arqueo As String, Fecha As String, Saldo_Inicial As String, Ingresos As String, Egresos As String, Saldo As String, Diferencia As String, Usuario As String, Hora As String, Caja As String)
        Dim newArqueo As New Variables_Online.Cl_Numero_Arqueos()
        Dim Numero_Orden As String
        Dim fmt As String = "HH"

        ' The key is the time as HHmmss, e.g. 14:05:09 gives 140509, so two counts published in
        ' the same second share a key.
        Numero_Orden = Format(Now, fmt) & Format(Now, "mm") & Format(Now, "ss")

        newArqueo.No_ID_Arqueos = Numero_Orden

        ' The index entry under Arqueos/Consecutivo is what Cargar_Tabla_Arqueos_Online lists when
        ' it looks for pending counts.
        Cuenta_FireBase.Set(Nombre_Empresa & "/Arqueos/" & "Consecutivo" & "/" & Numero_Orden, newArqueo)

        Dim newVariable As New Variables_Online.Arqueo_Online()
        With newVariable
            .Vo_ID = ID_Arqueo : .Vo_Fecha = Fecha : .Vo_Saldo_Inicial = Saldo_Inicial : .Vo_Ingresos = Ingresos : .Vo_Egresos = Egresos : .Vo_Saldo = Saldo : .Vo_Diferencia = Diferencia : .Vo_Usuario = Usuario : .Vo_Hora = Hora : .Vo_Caja = Caja


        End With

        ' The data is written under Arqueos/key/ID_Arqueo, the layout Cargar_Arqueo_Online reads
        ' back as a dictionary keyed by ID_Arqueo.
        Cuenta_FireBase.Set(Nombre_Empresa & "/Arqueos/" & Numero_Orden & "/" & ID_Arqueo, newVariable)

        ' Links the local row to its remote key, which also stops it from matching Provicional
        ' again.
        Instruccion = "UPDATE Arqueo SET "
        Instruccion = Instruccion & "Detalle= '" & Numero_Orden & "' "
        Instruccion = Instruccion & "WHERE Detalle = 'Provicional'"
        Fun_Ejecutar_Consulta("Registros")
    End Sub

    ''' <summary>
    ''' Lists the pending cash-count keys from the index node and hands them to
    ''' LlenarGrid_Tabla_Arqueos.
    ''' </summary>
    Public Sub Cargar_Tabla_Arqueos_Online()
        Dim Lista_Datos As String

        Dim response As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get(Nombre_Empresa & "/Arqueos/Consecutivo")
        Lista_Datos = response.Body.ToString()
        Dim records As Dictionary(Of String, Variables_Online.Cl_Numero_Arqueos) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Variables_Online.Cl_Numero_Arqueos))(Lista_Datos)
        LlenarGrid_Tabla_Arqueos(records)
    End Sub

    ''' <summary>
    ''' With no pending counts it exits without touching the auxiliary database; otherwise it
    ''' imports each count and then the day's sales.
    ''' </summary>
    Public Sub LlenarGrid_Tabla_Arqueos(records As Dictionary(Of String, Variables_Online.Cl_Numero_Arqueos))

        If IsNothing(records) Then
            Exit Sub
        Else
            For Each lista As KeyValuePair(Of String, Variables_Online.Cl_Numero_Arqueos) In records
                Dim Numero_Orden As String = lista.Value.No_ID_Arqueos
                Cargar_Arqueo_Online(Numero_Orden)
            Next
            ' The sales and credits import from the auxiliary database runs once for the whole
            ' batch of imported counts.
            Agregar_Ventas()
        End If

    End Sub

    ''' <summary>
    ''' Loads the records stored under one cash-count key and inserts them locally.
    ''' </summary>
    Public Sub Cargar_Arqueo_Online(ID_Dato As String)
        Dim Lista_Datos As String

        Dim response As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get(Nombre_Empresa & "/Arqueos/" & ID_Dato)
        Lista_Datos = response.Body.ToString()
        Dim records As Dictionary(Of String, Variables_Online.Arqueo_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Variables_Online.Arqueo_Online))(Lista_Datos)
        Agregar_Arqueos_Online(records, ID_Dato)
    End Sub

    ''' <summary>
    ''' The remote Vo_ID is not used; each row gets MAX(ID)+1 from the local Arqueo table instead.
    ''' </summary>
    Public Sub Agregar_Arqueos_Online(records As Dictionary(Of String, Variables_Online.Arqueo_Online), ID_Dato As String)

        Dim ID, Fecha, Saldo_Inicial, Ingresos, Egresos, Saldo, Diferencia, Usuario, Hora, Caja As String

        If Not IsNothing(records) Then
            For Each lista As KeyValuePair(Of String, Variables_Online.Arqueo_Online) In records
                With lista
                    Fecha = lista.Value.Vo_Fecha : Saldo_Inicial = lista.Value.Vo_Saldo_Inicial : Ingresos = lista.Value.Vo_Ingresos : Egresos = lista.Value.Vo_Egresos : Saldo = lista.Value.Vo_Saldo : Diferencia = lista.Value.Vo_Diferencia : Usuario = lista.Value.Vo_Usuario : Hora = lista.Value.Vo_Hora : Caja = lista.Value.Vo_Caja

                    Instruccion = "Select MAX(ID) As ID FROM Arqueo"
                    ' On an empty table MAX returns NULL, which becomes an empty string, Val gives
                    ' 0 and the new ID is 1; with a maximum of 41 the new ID is 42.
                    ID = Val(Fun_Cargar_Variable_Unica("Registros").Rows(0).Item(0).ToString) + 1

                    Instruccion = "INSERT INTO Arqueo (ID, FECHA, SALDO_INICIAL, INGRESOS, EGRESOS, SALDO, DIFERENCIA, USUARIO, HORA, CAJA"
                    Instruccion = Instruccion & ")"
                    Instruccion = Instruccion & "VALUES ('" & ID & "','" & Texto_Sql(Fecha) & "','" & Texto_Sql(Saldo_Inicial) & "','" & Texto_Sql(Ingresos) & "','" & Texto_Sql(Egresos) & "','" & Texto_Sql(Saldo)
                    Instruccion = Instruccion & "','" & Texto_Sql(Diferencia) & "','" & Texto_Sql(Usuario) & "','" & Texto_Sql(Hora) & "','" & Texto_Sql(Caja) & "'"
                    Instruccion = Instruccion & ")"
                    Fun_Ejecutar_Consulta("Registros")

                    ' Runs once per record in the loop, each time deleting the same key's data
                    ' node and index entry.
                    Eliminar_Arqueo_Online(ID_Dato)
                End With
            Next
        End If
        ' Shown even when records is Nothing.
        MessageBox.Show("Arqueo agregado")
    End Sub

    Public Sub Eliminar_Arqueo_Online(Numero_Orden As String)

        Cuenta_FireBase.Delete(Nombre_Empresa & "/Arqueos/" & Numero_Orden)
        Cuenta_FireBase.Delete(Nombre_Empresa & "/Arqueos/" & "Consecutivo/" & Numero_Orden)

    End Sub

    ''' <summary>
    ''' Copies Auxiliar\Registros.accdb into Auxiliar\Reg, overwriting any earlier copy, and opens
    ''' the copy through the ACE OLE DB provider so all reads use the copy rather than the source
    ''' file. It then copies today's Ingresos rows into the Registros database, lowering Insumos
    ''' stock in Datos for each one, and then today's Creditos rows.
    ''' </summary>
    Public Sub Agregar_Ventas()

        Dim Ruta As String
        Ruta = Variables_Generales.Ruta & "Auxiliar\"
        Dim Ruta_Registros As String = Ruta & "Reg\"
        Dim Nombre_Origen As String = Ruta & "Registros.accdb"
        Dim Nombre_Nuevo As String = Ruta_Registros & "\Registros.accdb"

#Region "Modificar Bases de datos Auxliares"
        ' If the source file is missing nothing is copied, and the connection opens whatever copy
        ' is already in Reg.
        If Not System.IO.File.Exists(Nombre_Origen) Then
        Else
            System.IO.File.Copy(Nombre_Origen, Nombre_Nuevo, True)
            If Not System.IO.File.Exists(Nombre_Origen) Then
                Throw New NullReferenceException("Problema")
            End If
        End If
        Conexion_Registros_Auxiliar = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & Nombre_Nuevo & ";" & "Persist Security Info=False;")

        ' A failure to open is only shown in a message; the method carries on.
        Try
            Conexion_Registros_Auxiliar.Open()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
#End Region

        Dim DGV As New DataGridView
        Dim miComando As New OleDbCommand
        Dim Tabla_Auxiliar As New DataTable
        ' Today's short date converted back to a DateTime has a midnight time, so only rows whose
        ' Fecha equals today at midnight match.
        Dim Fecha_Inicio As String = Now.ToShortDateString

        Instruccion = "SELECT * From Ingresos "
        Instruccion = Instruccion & " WHERE  Fecha = @FechaInicio "


        ' Comando is a shared command object; OLE DB binds parameters by position, so the one
        ' placeholder takes the one value added.
        Comando.Connection = Conexion_Registros_Auxiliar

        With Comando
            .CommandText = Instruccion

            .Parameters.AddWithValue("@FechaInicio", Convert.ToDateTime(Fecha_Inicio))

        End With


        Dim adaptador As New OleDbDataAdapter(Comando)
        adaptador.Fill(Tabla_Auxiliar)

        DGV.DataSource = Tabla_Auxiliar

        Dim ID, Fecha, Producto, Cantidad, Precio, Total, Estado, Hora, Usuario, Cliente, Fecha_Pago, ID_Cliente, Nota As String

        ' Every column is read as text and written back as quoted literals.
        For Each fila As DataRow In Tabla_Auxiliar.Rows
            ID = fila("ID").ToString
            Fecha = fila("Fecha").ToString
            Producto = fila("Producto").ToString
            Cantidad = fila("Cantidad").ToString
            Precio = fila("Precio").ToString
            Total = fila("Total").ToString
            Estado = fila("Estado").ToString
            Hora = fila("Hora").ToString
            Usuario = fila("Usuario").ToString
            Cliente = fila("Cliente").ToString
            Fecha_Pago = fila("Fecha_Pago").ToString
            ID_Cliente = fila("ID_Cliente").ToString
            Nota = fila("Nota").ToString

            Instruccion = "INSERT INTO INGRESOS (ID, FECHA, PRODUCTO, CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, ID_Cliente, Usuario"
            ' Fecha_Pago is left out of both the column list and the value list when it is empty,
            ' so no empty text is written into it.
            If Fecha_Pago <> "" Then _
                   Instruccion = Instruccion & ", Fecha_Pago"
            Instruccion = Instruccion & ")"
            Instruccion = Instruccion & " VALUES ('" & Texto_Sql(ID) & "','" & Texto_Sql(Fecha) & "','" & Texto_Sql(Producto) & "','" & Texto_Sql(Cantidad) & "','" & Texto_Sql(Precio) & "','" & Texto_Sql(Total) & "','" & Texto_Sql(Hora) & "', '" & Texto_Sql(Estado) & "','" & Texto_Sql(Cliente) & "','" & Texto_Sql(ID_Cliente) & "','" & Texto_Sql(Usuario) & "'"
            If Fecha_Pago <> "" Then _
                   Instruccion = Instruccion & " ,'" & Texto_Sql(Fecha_Pago) & "'"
            Instruccion = Instruccion & ")"
            Fun_Ejecutar_Consulta("Registros")

            ' Lowers the stock of the supply whose name matches the sold product, e.g. Inventario
            ' 10 with Cantidad 3 leaves 7.
            Instruccion = "UPDATE Insumos SET "
            Instruccion = Instruccion & "Inventario = Inventario - '" & Texto_Sql(Cantidad) & "' "
            Instruccion = Instruccion & "WHERE Insumo = '" & Texto_Sql(Producto) & "' "
            Fun_Ejecutar_Consulta("Datos")


        Next fila

        Instruccion = ""

        Comando.Dispose()
        adaptador.Dispose()
        ' Clearing the table keeps the Creditos query below from appending its rows to the
        ' Ingresos rows already loaded.
        Tabla_Auxiliar.Clear()

        ' Credits run through the same date filter but go only into Creditos, with fewer columns
        ' and no stock change.
        Instruccion = "SELECT * From Creditos "
        Instruccion = Instruccion & " WHERE  Fecha = @FechaInicio "
        Comando.Connection = Conexion_Registros_Auxiliar

        With Comando
            .CommandText = Instruccion

            .Parameters.AddWithValue("@FechaInicio", Convert.ToDateTime(Fecha_Inicio))

        End With

        adaptador = New OleDbDataAdapter(Comando)
        adaptador.Fill(Tabla_Auxiliar)


        For Each fila As DataRow In Tabla_Auxiliar.Rows
            ID = fila("ID").ToString
            Fecha = fila("Fecha").ToString
            Producto = fila("Producto").ToString
            Cantidad = fila("Cantidad").ToString
            Precio = fila("Precio").ToString
            Total = fila("Total").ToString
            Estado = fila("Estado").ToString
            Hora = fila("Hora").ToString
            Usuario = fila("Usuario").ToString
            Cliente = fila("Cliente").ToString
            Fecha_Pago = fila("Fecha_Pago").ToString

            ' Producto is read from the row but this insert has no column for it.
            Instruccion = "INSERT INTO Creditos (ID, FECHA,  CANTIDAD, PRECIO, TOTAL, HORA, Estado, Cliente, Usuario"
            If Fecha_Pago <> "" Then _
                   Instruccion = Instruccion & ", Fecha_Pago"
            Instruccion = Instruccion & ")"
            Instruccion = Instruccion & " VALUES ('" & Texto_Sql(ID) & "','" & Texto_Sql(Fecha) & "','" & Texto_Sql(Cantidad) & "','" & Texto_Sql(Precio) & "','" & Texto_Sql(Total) & "','" & Texto_Sql(Hora) & "', '" & Texto_Sql(Estado) & "','" & Texto_Sql(Cliente) & "','" & Texto_Sql(Usuario) & "'"
            If Fecha_Pago <> "" Then _
                   Instruccion = Instruccion & " ,'" & Texto_Sql(Fecha_Pago) & "'"
            Instruccion = Instruccion & ")"
            Fun_Ejecutar_Consulta("Registros")

        Next fila


        Instruccion = ""

        Comando.Dispose()
        adaptador.Dispose()
        Tabla_Auxiliar.Dispose()
        ' Closes the auxiliary connection so the next call can overwrite the copied file.
        Conexion_Registros_Auxiliar.Close()

    End Sub

    ''' <summary>
    ''' Saves one field of the current table (Nombre_Mesa) to Mesas, choosing the column from the
    ''' name of the control that changed. It inserts a new row if none exists for the table, and
    ''' otherwise updates the existing row.
    ''' </summary>
    Public Sub Actualizar_Mesas(Control As Object)

        Dim Campo, Estados_Sql, Modo, Resp As String
        Dim Cantidad As Integer

        Campo = ""
        Estados_Sql = "" : Modo = "" : Resp = ""

        Instruccion = "SELECT COUNT(Mesa) FROM Mesas WHERE Mesa= '" & Texto_Sql(Nombre_Mesa) & "'"
        ' Fun_Verificar_Consulta returns the count, which decides below between INSERT and UPDATE.
        Cantidad = Fun_Verificar_Consulta("Datos")

        Campo = Control.name
        ' Every control whose name contains Rdb_ is treated as the same radio-button group, and
        ' its Text is stored in Modo.
        If Campo.Length > 3 Then
            If Campo.Contains("Rdb_") Then
                Campo = "Radio Button"
            End If
        End If

        ' Only the names listed here map to a column, so the calling control must carry one of
        ' them; matching ignores case.
        Select Case Campo
            Case "Anotaciones"
                Estados_Sql = "Nota"
                Modo = Control.Text
                Resp = "'"
            Case "Direccion"
                Estados_Sql = "Direccion"
                Modo = Control.Text
                Resp = "'"
            Case "Radio Button"
                Estados_Sql = "Modo"
                Modo = Control.text
                Resp = "'"
            Case "Txt_Telefono"
                Estados_Sql = "Telefono"
                Modo = Control.text
                Resp = "'"
            Case "Domicilio"
                Estados_Sql = "Domicilio"
                Modo = Control.text
                Resp = "'"
        End Select

        ' When no row exists yet, the insert fills only Mesa and the chosen column.
        If Cantidad = 0 Then
            Instruccion = "INSERT INTO Mesas (Mesa, "
            Instruccion = Instruccion & Estados_Sql
            Instruccion = Instruccion & ")"
            Instruccion = Instruccion & " VALUES ('" & Texto_Sql(Nombre_Mesa) & "', "
            Instruccion = Instruccion & Resp & Texto_Sql(Modo) & Resp
            Instruccion = Instruccion & ")"
            Fun_Ejecutar_Consulta("Datos")
        Else
            Instruccion = "UPDATE Mesas SET "
            Instruccion = Instruccion & Estados_Sql
            Instruccion = Instruccion & "="
            Instruccion = Instruccion & Resp & Texto_Sql(Modo) & Resp
            Instruccion = Instruccion & " WHERE Mesa = '" & Texto_Sql(Nombre_Mesa) & "'"
            Fun_Ejecutar_Consulta("Datos")
        End If

    End Sub

    ''' <summary>
    ''' Loads the Mesas row for the current table back into the Mesa form, matching each column by
    ''' name, and checks the radio button named by Modo. Only the first row is read; with no row the
    ''' form is left as it is, and any exception is only shown in a message.
    ''' </summary>
    Public Sub Cargar_Mesas()

        Dim Tabla_Clientes As New DataTable

        Dim modo As String = ""


        Try
            'Informacion del cliente 

            Instruccion = "SELECT * FROM Mesas WHERE Mesa = '" & Texto_Sql(Nombre_Mesa) & "'"

            Tabla_Clientes = Fun_Cargar_Datos_Multiples("Datos")

            'Actualizar Datos
            If Tabla_Clientes.Rows.Count > 0 Then

                For Each columna As DataColumn In Tabla_Clientes.Columns
                    If Not IsDBNull(Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString) Then
                        Select Case columna.ColumnName
                            Case "Tipo_ID_Cliente"
                                Mesa.Cmb_TCliente.Text = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "ID_Cliente"
                                Mesa.Cmb_Dato.Text = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "Cliente"
                                Mesa.Txt_Cliente.Text = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "Direccion"
                                Mesa.Direccion.Text = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "Nota"
                                Mesa.Anotaciones.Text = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "Telefono"
                                Mesa.Txt_Telefono.Text = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "Domicilio"
                                ' Domicilio is stored in a shared variable rather than shown on
                                ' the form.
                                Domicilio = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString
                            Case "Modo"
                                modo = Tabla_Clientes.Rows(0).Item(columna.ColumnName).ToString

                        End Select
                    End If
                Next columna


            End If
            ' The stored Modo text chooses the radio button; an empty or unknown value checks none
            ' of them.
            Select Case modo
                Case "Llevar"
                    Mesa.Rdb_LLevar.Checked = True
                Case "Domicilio"
                    Mesa.Rdb_Domicilio.Checked = True
                Case "Mesa"
                    Mesa.Rdb_Mesa.Checked = True
                Case "Recoger"
                    Mesa.Rdb_Recoger.Checked = True
            End Select

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region

#Region "Administrador"
    ''' <summary>
    ''' Writes one Notificaciones row in Registros stamped with today's date, the current time and
    ''' the signed-in Usuario, with columns that depend on Tipo; an unknown Tipo writes nothing.
    ''' </summary>
    Public Sub Notificacion_Accion(Tipo As String, Concepto As String, Detalle As String, Optional Fecha_Realizacion As String = "", Optional Valor As String = "", Optional Detalle_2 As String = "", Optional Valor_2 As String = "", Optional Observacion As String = Nothing, Optional Cantidad As String = Nothing, Optional Valor_Actualizado As String = Nothing)

        Dim Fecha, Hora As String

        Fecha = Now.ToShortDateString
        Hora = Date.Now.ToShortTimeString

        Select Case Tipo
            Case "Apertura Cajon"

                ' Opening the drawer needs a Concepto, and if it is Otro also a Detalle; only then
                ' is the row written, the drawer opened and the dialog closed through its Cerrar
                ' button.
                If Concepto <> "" AndAlso Not (Concepto = "Otro" And Detalle = "") Then

                    Instruccion = "INSERT INTO Notificaciones (Fecha, Hora, Usuario, Tipo, Concepto "
                    If Concepto = "Otro" Then _
                       Instruccion = Instruccion & ",Detalle"
                    Instruccion = Instruccion & ") "
                    Instruccion = Instruccion & " VALUES ('" & Fecha & "','" & Hora & "','" & Texto_Sql(Usuario) & "','" & Texto_Sql(Tipo) & "','" & Texto_Sql(Concepto) & "' "
                    If Concepto = "Otro" Then _
                       Instruccion = Instruccion & ",'" & Texto_Sql(Detalle) & "'"

                    Instruccion = Instruccion & ") "
                    Fun_Ejecutar_Consulta("Registros")

                    Abrir_Cajon()
                    FrmApertura_Cajon.Cerrar.PerformClick()
                Else
                    MsgBox("Faltan datos por ingresar", MsgBoxStyle.Critical, Nombre_Empresa)
                    FrmApertura_Cajon.Cmb_Tipo.Focus()
                End If

            ' Stores every optional value; any left as Nothing is written as an empty string by
            ' Texto_Sql.
            Case "Arqueo Realizado"

                Instruccion = "INSERT INTO Notificaciones (Fecha, Hora, Usuario, Tipo, Concepto "
                Instruccion = Instruccion & ",Detalle, Valor, Detalle_2, Valor_2, Valor_Actualizado, Cantidad, Fecha_Realizacion)"
                Instruccion = Instruccion & " VALUES ('" & Fecha & "','" & Hora & "','" & Texto_Sql(Usuario) & "','" & Texto_Sql(Tipo) & "','" & Texto_Sql(Concepto) & "' "
                Instruccion = Instruccion & ",'" & Texto_Sql(Detalle) & "','" & Texto_Sql(Valor) & "','" & Texto_Sql(Detalle_2) & "','" & Texto_Sql(Valor_2) & "','" & Texto_Sql(Valor_Actualizado)
                Instruccion = Instruccion & "','" & Texto_Sql(Cantidad) & "','" & Texto_Sql(Fecha_Realizacion)
                Instruccion = Instruccion & "') "
                Fun_Ejecutar_Consulta("Registros")


            ' The caller must fill the shared Respuesta array first: elements 1 to 3 replace
            ' Detalle, Detalle_2 and Fecha_Realizacion, and the Detalle passed in is stored as
            ' Observacion.
            Case "Modificacion Factura"


                Observacion = Detalle
                Detalle = Respuesta(1)
                Detalle_2 = Respuesta(2)
                Fecha_Realizacion = Respuesta(3)

                Instruccion = "INSERT INTO Notificaciones (Fecha, Hora, Usuario, Tipo, Concepto "
                Instruccion = Instruccion & ",Detalle, Detalle_2, Fecha_Realizacion, Observacion)"
                Instruccion = Instruccion & " VALUES ('" & Fecha & "','" & Hora & "','" & Texto_Sql(Usuario) & "','" & Texto_Sql(Tipo) & "','" & Texto_Sql(Concepto) & "' "
                Instruccion = Instruccion & ",'" & Texto_Sql(Detalle) & "','" & Texto_Sql(Detalle_2) & "','" & Texto_Sql(Fecha_Realizacion) & "','" & Texto_Sql(Observacion) & "')"
                Fun_Ejecutar_Consulta("Registros")

                ' Elements 0 to 3 are cleared so the next modification cannot reuse these values.
                Respuesta(0) = Nothing
                Respuesta(1) = Nothing
                Respuesta(2) = Nothing
                Respuesta(3) = Nothing

                FrmApertura_Cajon.Close()
                FrmApertura_Cajon.Dispose()

            ' Stores the order change with its value, quantity and a second detail.
            Case "Modificacion Orden"
                Instruccion = "INSERT INTO Notificaciones (Fecha, Hora, Usuario, Tipo, Concepto "
                Instruccion = Instruccion & ",Detalle, Valor, Cantidad, Detalle_2)"
                Instruccion = Instruccion & " VALUES ('" & Fecha & "','" & Hora & "','" & Texto_Sql(Usuario) & "','" & Texto_Sql(Tipo) & "','" & Texto_Sql(Concepto) & "' "
                Instruccion = Instruccion & ",'" & Texto_Sql(Detalle) & "','" & Texto_Sql(Valor) & "','" & Texto_Sql(Cantidad) & "','" & Texto_Sql(Detalle_2) & "')"
                Fun_Ejecutar_Consulta("Registros")

        End Select

        Respuesta.DefaultIfEmpty()

    End Sub

    ''' <summary>
    ''' Refills the shared Tabla_Sistema with every product name from Datos; clearing first matters
    ''' because Fill adds rows to a table that already has data.
    ''' </summary>
    Public Sub Llenar_Cmb_Productos()
        Tabla_Sistema.Clear()

        Instruccion = "SELECT Producto FROM Productos"
        Adaptador_Sistema = New OleDbDataAdapter(Instruccion, Conexion_Datos)
        Adaptador_Sistema.Fill(Tabla_Sistema)
    End Sub
#End Region

#End Region

End Module
