' Moves data between two Firebase realtime databases, reached through the FireSharp clients
' Cuenta_FireBase_Configuracion and Cuenta_FireBase, and the local Access databases and WinForms
' grids. Activations and equipment use the configuration client, which must be connected first by
' Conectar_BD_Online_Configuracion. Advisories, orders and clients use Cuenta_FireBase, which
' Conectar_BD_Online sets up. Writes store a small index node plus a detail node, both keyed by an
' HHmmss consecutive. Reads fetch the index, then fetch each key's detail and turn it into grid
' rows or into SQL left in the shared Instruccion for Fun_Ejecutar_Consulta. Option Compare Text
' makes every string comparison here case-insensitive, including the "Pendientes" key checks and
' the menu text matches.
Option Compare Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports FireSharp.Config
Imports FireSharp.Response
Imports FireSharp.Interfaces
Imports Newtonsoft.Json

Partial Module Funciones


#Region "Conexiones Firebase"


    ''' <summary>
    ''' Builds the configuration client from Conexion_Firebase_Configuracion. If construction
    ''' throws, only a message is shown and Cuenta_FireBase_Configuracion keeps its previous value.
    ''' </summary>
    Public Sub Conectar_BD_Online_Configuracion()
        Try
            Cuenta_FireBase_Configuracion = New FireSharp.FirebaseClient(Conexion_Firebase_Configuracion)
        Catch ex As Exception
            MessageBox.Show("Actualmente se estan presentando problemas de conexion a la base de datos, verifique su conexion a internet")
        End Try
    End Sub
#Region "Activacion"
    ''' <summary>
    ''' Pushes the activation date for the company named in Respuesta(0) to the first day of next
    ''' month. Month 12 rolls to month 1 of the next year, so month 7 becomes month 8 of the same
    ''' year.
    ''' </summary>
    Public Sub Actualizar_Activacion()
        Try
            Dim Nombre As String
            Nombre = Respuesta(0)
            Dim Fecha As Date
            Dim Mes_Siguiente As Integer
            Dim Año_Siguiente As Integer
            If Month(Now) = 12 Then
                Mes_Siguiente = 1
                Año_Siguiente = Year(Now) + 1
            Else
                Mes_Siguiente = Month(Now) + 1
                Año_Siguiente = Year(Now)
            End If
            ' The string is built day-first, and CDate parses it with the current culture, so the
            ' result depends on that culture reading day before month.
            Fecha = CDate("01/" & Mes_Siguiente & "/" & Año_Siguiente)
            Dim Datos = New Cl_Configuracion_Empresa() With {
                .Ce_Fecha = Fecha
            }
            ' Update merges only Ce_Fecha into Activaciones/<name>, leaving any other fields of
            ' that node intact. Any exception, including a missing connection, is silently dropped
            ' by the empty Catch.
            Cuenta_FireBase_Configuracion.Update("Activaciones/" & Nombre, Datos)
            MessageBox.Show("Activacion de fecha realizada correctamente")
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Connects, reads this company's activation date into Limite_Suscripcion, and when it is still
    ''' valid stores it locally and marks Respuesta(5). On failure nothing is changed and no message
    ''' is shown.
    ''' </summary>
    Public Sub Verificar_Activacion()
        Conectar_BD_Online_Configuracion()
        Try
            Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase_Configuracion.Get("Activaciones/" & Nombre_Empresa)
            Dim Respuesta_Configuracion As New Cl_Configuracion_Empresa
            Limite_Suscripcion = Consultar.ResultAs(Of Cl_Configuracion_Empresa).Ce_Fecha
            ' Dias is ceiling((limit + 5 days) − now) in days, so Dias > 5 holds only when the
            ' limit is still ahead of now. A limit 10 days ahead gives 15, which passes; a limit 2
            ' days past gives 3, which fails and leaves Respuesta(5) untouched.
            Dim Dias As Integer = Math.Ceiling(DateAndTime.DateAdd(DateInterval.Day, 5, Limite_Suscripcion).Subtract(Date.Now).TotalDays)
            If Dias > 5 Then
                Instruccion = "UPDATE Configuracion SET Actualizacion = '" & Limite_Suscripcion & "' "
                Fun_Ejecutar_Consulta("Configuracion")
                Respuesta(5) = "Verificacion Valida"
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Set replaces the whole Activaciones/&lt;Nombre&gt; node, unlike the merge in
    ''' Actualizar_Activacion. It relies on Cuenta_FireBase_Configuracion already being connected.
    ''' </summary>
    Public Sub Agregar_Activacion(Nombre As String)
        Dim Consecutivo2 As String = Nombre
        Dim Datos = New Cl_Configuracion_Empresa() With {
           .Ce_Fecha = ""
        }
        Cuenta_FireBase_Configuracion.Set("Activaciones/" & Consecutivo2, Datos)
    End Sub
#End Region
#Region "Equipos"
    ''' <summary>
    ''' Consecutivo is the current time as HHmmss, so 14:05:09 gives "140509". Two calls in the same
    ''' second share a consecutive and are told apart only by Serial.
    ''' </summary>
    Public Sub Agregar_Equipos_Online(Tipo As String, Propietario As String, Marca As String, Serial As String, Fecha As String)
        Dim Consecutivo As String = Format(Now, "HH") & Format(Now, "mm") & Format(Now, "ss")

        Dim Datos = New Cl_Numero_Equipos() With {
            .No_ID_Equipos = Consecutivo
        }
        ' The Pendientes/<company> marker is overwritten on each call and holds only the latest
        ' consecutive. The readers skip the Pendientes key.
        Cuenta_FireBase_Configuracion.Set("Equipos/" & Nombre_Empresa & "/" & "Pendientes" & "/" & Nombre_Empresa, Datos)
        Dim Datos_2 = New Equipo_Online() With {
            .Eq_Fecha = Fecha,
            .Eq_Empresa = Nombre_Empresa,
            .Eq_Tipo = Tipo,
            .Eq_Propietario = Propietario,
            .Eq_Marca = Marca,
            .Eq_Serial = Serial,
            .Eq_Estado = "Sin Verificar"
        }
        ' Detail lives at Equipos/<company>/<HHmmss>/<Serial>. Update merges, so the same serial
        ' within the same second overwrites the earlier fields.
        Cuenta_FireBase_Configuracion.Update("Equipos/" & Nombre_Empresa & "/" & Consecutivo & "/" & Serial, Datos_2)
    End Sub
    Public Sub Cargar_Tabla_Equipos_Online()
        ' Only the top-level keys of this read are used: the consecutives plus "Pendientes". The
        ' values are not read; each key is fetched again below. An absent node deserializes to
        ' Nothing.
        Dim Consultar2 As FireSharp.Response.FirebaseResponse = Cuenta_FireBase_Configuracion.Get("Equipos/" & Nombre_Empresa)
        Dim records2 As Dictionary(Of String, Equipo_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Equipo_Online))(Consultar2.Body.ToString)
        LlenarGrid_Equipos(records2)
    End Sub
    ''' <summary>
    ''' A Nothing dictionary exits without touching the grid. Otherwise each key other than
    ''' "Pendientes" costs one extra Get through Cargar_Equipos_Online.
    ''' </summary>
    Private Sub LlenarGrid_Equipos(records As Dictionary(Of String, Equipo_Online))
        If IsNothing(records) Then
            Dim Total As Integer

            Exit Sub
        Else
            Dim Total As Integer = records.Count

        End If
        For Each record In records
            If record.Key = "Pendientes" Then
                Continue For
            End If
            Cargar_Equipos_Online(record.Key)
        Next
    End Sub
    ''' <summary>
    ''' Reads one consecutive's node, whose children are keyed by serial, and hands it to the grid
    ''' filler.
    ''' </summary>
    Private Sub Cargar_Equipos_Online(ID_Equipo As String)
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase_Configuracion.Get("Equipos/" & Nombre_Empresa & "/" & ID_Equipo)
        Dim records As Dictionary(Of String, Equipo_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Equipo_Online))(Consultar.Body.ToString)
        Agregar_Equipos_Offline(records, ID_Equipo)
    End Sub
    ''' <summary>
    ''' Appends one FrmProgreso.Equipos row per serial, in column order Fecha, Tipo, Marca,
    ''' Propietario, Serial. The grid is appended to, not cleared, so repeated loads add duplicate
    ''' rows.
    ''' </summary>
    Private Sub Agregar_Equipos_Offline(records As Dictionary(Of String, Equipo_Online), ID_Equipo As String)
        If Not IsNothing(records) Then
            For Each record In records
                FrmProgreso.Equipos.Rows.Add(
                    record.Value.Eq_Fecha,
                    record.Value.Eq_Tipo,
                    record.Value.Eq_Marca,
                    record.Value.Eq_Propietario,
                    record.Value.Eq_Serial)
            Next
        End If
        ' Runs even when records is Nothing, so column widths refresh after every fetched key.
        FrmProgreso.Equipos.AutoResizeColumns()

    End Sub
#End Region
#Region "Asesorias"
    ''' <summary>
    ''' Writes the advisory index at Asesorias/&lt;Fecha&gt;/Pendientes/&lt;company&gt; and starts
    ''' the detail node with only the start time. Agregar_Asesorias_Online_2 must later receive the
    ''' same Fecha and Consecutivo to complete that node.
    ''' </summary>
    Public Sub Agregar_Asesorias_Online(Fecha As String, Hora_Inicio As String)
        Dim Consecutivo As String = Format(Now, "HH") & Format(Now, "mm") & Format(Now, "ss")
        Dim Datos = New Cl_Asesorias() With {
            .No_ID_Asesorias = Consecutivo
        }
        Cuenta_FireBase.Set("Asesorias/" & Fecha & "/" & "Pendientes" & "/" & Nombre_Empresa, Datos)
        Dim Datos_2 = New Asesoria_Online() With {
            .As_Hora_Inicio = Hora_Inicio
        }
        Cuenta_FireBase.Update("Asesorias/" & Fecha & "/" & Nombre_Empresa & "/" & Consecutivo, Datos_2)
    End Sub
    ''' <summary>
    ''' Fills the remaining advisory fields at
    ''' Asesorias/&lt;Fecha&gt;/&lt;company&gt;/&lt;Consecutivo&gt;. Update merges into the node
    ''' created by Agregar_Asesorias_Online and rewrites its start time with the value passed here.
    ''' </summary>
    Public Sub Agregar_Asesorias_Online_2(Consecutivo As String, Fecha As String, Hora_Inicio As String, Hora_Final As String, Asesor As String, Version As String, Arqueo As String, Diferencia As String, Inventario As String, Daños As String, Puntaje As String)
        Dim Datos_2 = New Asesoria_Online() With {
            .As_Fecha = Fecha,
            .As_Empresa = Nombre_Empresa,
            .As_Hora_Inicio = Hora_Inicio,
            .As_Hora_Final = Hora_Final,
            .As_Asesor = Asesor,
            .As_Version = Version,
            .As_Puntaje_Arqueo = Arqueo,
            .As_Puntaje_Diferencia = Diferencia,
            .As_Puntaje_Inventario = Inventario,
            .As_Puntaje_Daños = Daños,
            .As_Puntaje = Puntaje
        }
        Cuenta_FireBase.Update("Asesorias/" & Fecha & "/" & Nombre_Empresa & "/" & Consecutivo, Datos_2)
    End Sub

    ''' <summary>
    ''' ID_Asesoria is used as the company-level key under the date, so the dictionary maps each
    ''' consecutive to one advisory.
    ''' </summary>
    Public Sub Cargar_Realizacion_Asesorias_Online(ID_Asesoria As String, Fecha_Asesoria As String)
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get("Asesorias/" & Fecha_Asesoria & "/" & ID_Asesoria)
        Dim records As Dictionary(Of String, Asesoria_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Asesoria_Online))(Consultar.Body.ToString)
        Agregar_Asesorias_Realizada(records, ID_Asesoria)
    End Sub
    ''' <summary>
    ''' Each iteration overwrites the three text boxes, so the last advisory in the deserialized
    ''' order wins. The consecutive placed in Txt_Consecutivo is the key Agregar_Asesorias_Online_2
    ''' needs.
    ''' </summary>
    Private Sub Agregar_Asesorias_Realizada(records As Dictionary(Of String, Asesoria_Online), ID_Asesoria As String)
        If IsNothing(records) Then Exit Sub
        For Each record In records
            FrmProgreso.Txt_Hora_Inicio.Text = record.Value.As_Hora_Inicio
            FrmProgreso.Txt_Hora_Final.Text = record.Value.As_Hora_Final
            FrmProgreso.Txt_Consecutivo.Text = record.Key
        Next
    End Sub

    ''' <summary>
    ''' Reads every company's advisories for one date. Only the company keys are used; each one is
    ''' fetched again below.
    ''' </summary>
    Public Sub Cargar_Tabla_Asesorias_Online(Fecha_Asesoria As String)
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get("Asesorias/" & Fecha_Asesoria)
        Dim records As Dictionary(Of String, Asesoria_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Asesoria_Online))(Consultar.Body.ToString)
        LlenarGrid_Asesorias(records, Fecha_Asesoria)
    End Sub
    ''' <summary>
    ''' Skips the "Pendientes" index key and issues one Get per remaining company. A Nothing
    ''' dictionary exits immediately.
    ''' </summary>
    Private Sub LlenarGrid_Asesorias(records As Dictionary(Of String, Asesoria_Online), Fecha_Asesoria As String)
        If IsNothing(records) Then
            Dim Total As Integer

            Exit Sub
        Else
            Dim Total As Integer = records.Count

        End If
        For Each record In records
            If record.Key = "Pendientes" Then
                Continue For
            End If
            Cargar_Asesorias_Online(record.Key, Fecha_Asesoria)
        Next
    End Sub
    Private Sub Cargar_Asesorias_Online(ID_Asesoria As String, Fecha_Asesoria As String)
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get("Asesorias/" & Fecha_Asesoria & "/" & ID_Asesoria)
        Dim records As Dictionary(Of String, Asesoria_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Asesoria_Online))(Consultar.Body.ToString)
        Agregar_Asesorias_Offline(records, ID_Asesoria)


    End Sub
    ''' <summary>
    ''' Inserts one row per advisory of one company into the local advisory table in the Registros
    ''' database.
    ''' </summary>
    Private Sub Agregar_Asesorias_Offline(records As Dictionary(Of String, Asesoria_Online), ID_Asesoria As String)
        Dim Fecha As String
        Dim Empresa As String
        Dim Asesor As String
        Dim Version As String
        Dim Puntaje_Arqueo As String
        Dim Puntaje_Diferencia As String
        Dim Puntaje_Inventario As String
        Dim Puntaje_Daños As String
        Dim Puntaje As String
        Dim Hora_Inicio As Date
        Dim Hora_Final As Date

        If IsNothing(records) Then Exit Sub
        For Each record In records
            Fecha = record.Value.As_Fecha
            Empresa = record.Value.As_Empresa
            ' The string start and end times are converted implicitly to Date. A value that cannot
            ' be converted throws here, and nothing in this method catches it.
            Hora_Inicio = record.Value.As_Hora_Inicio
            Hora_Final = record.Value.As_Hora_Final
            Puntaje_Arqueo = record.Value.As_Puntaje_Arqueo
            Puntaje_Diferencia = record.Value.As_Puntaje_Diferencia
            Puntaje_Inventario = record.Value.As_Puntaje_Inventario
            Puntaje_Daños = record.Value.As_Puntaje_Daños
            Puntaje = record.Value.As_Puntaje
            Asesor = record.Value.As_Asesor
            Version = record.Value.As_Version

            Instruccion = "INSERT INTO " & "Callavia_Asesorias "
            Instruccion &= "(Fecha, Empresa, Hora_Inicio, Hora_Final, P_Arqueo, P_Diferencia, P_Inventario, P_Daños, Puntaje, Asesor, Version) "
            ' String fields have single quotes doubled before being embedded. The two Date values
            ' are written in their current-culture text form.
            Instruccion &= "VALUES ('" & Replace(Fecha, "'", "''") & "','" & Replace(Empresa, "'", "''") & "','" & Hora_Inicio & "','" & Hora_Final & "','" & Replace(Puntaje_Arqueo, "'", "''") & "','" & Replace(Puntaje_Diferencia, "'", "''") & "','"
            Instruccion &= Replace(Puntaje_Inventario, "'", "''") & "','" & Replace(Puntaje_Daños, "'", "''") & "','" & Replace(Puntaje, "'", "''") & "','" & Replace(Asesor, "'", "''") & "','" & Replace(Version, "'", "''") & "')"
            Fun_Ejecutar_Consulta("Registros")
        Next

    End Sub
#End Region
    ''' <summary>
    ''' Paso is compared with numbers, so the string is converted numerically and "1", "2" or "3"
    ''' select the steps. Any other number does nothing.
    ''' </summary>
    Public Sub Config_Auxiliar(Paso As String)
        If Paso = 1 Then
            Dim Mi_Ruta As String
            ' The backup folder is the parent of Ruta. Each Access file found there is copied over
            ' its counterpart in Ruta, and File.Copy errors propagate to the caller.
            Dim Carpeta As New DirectoryInfo(Ruta)
            Mi_Ruta = Carpeta.Parent.FullName
            Dim Ruta_BD_Config_Respaldo As String = Mi_Ruta & "\Config.accdb"
            Dim Ruta_BD_Datos_Respaldo As String = Mi_Ruta & "\Datos.accdb"
            Dim Ruta_BD_Registros_Respaldo As String = Mi_Ruta & "\Registros.accdb"
            Dim Ruta_BD_Config As String = Ruta & "\Config.accdb"
            Dim Ruta_BD_Datos As String = Ruta & "\Datos.accdb"
            Dim Ruta_BD_Registros As String = Ruta & "\Registros.accdb"

            If File.Exists(Ruta_BD_Config_Respaldo) Then
                File.Copy(Ruta_BD_Config_Respaldo, Ruta_BD_Config, True)

                If File.Exists(Ruta_BD_Config_Respaldo) = False Then
                    Dim MiExcepe As New NullReferenceException("Problema")
                    Throw MiExcepe
                End If
            End If


            If File.Exists(Ruta_BD_Datos_Respaldo) Then
                File.Copy(Ruta_BD_Datos_Respaldo, Ruta_BD_Datos, True)

                If File.Exists(Ruta_BD_Datos_Respaldo) = False Then
                    Dim MiExcepe As New NullReferenceException("Problema")
                    Throw MiExcepe
                End If
            End If

            ' The Registros file is restored only when this PC is not set up as "Caja", so that
            ' station keeps its own records.
            If File.Exists(Ruta_BD_Registros_Respaldo) And Pc_Auxiliar <> "Caja" Then
                File.Copy(Ruta_BD_Registros_Respaldo, Ruta_BD_Registros, True)

                If File.Exists(Ruta_BD_Registros_Respaldo) = False Then
                    Dim MiExcepe As New NullReferenceException("Problema")
                    Throw MiExcepe
                End If
            End If
            ' After restoring, only Help stays enabled among these menus. Cuenta_FireBase is then
            ' connected for the order and client routines.
            Ventana_Principal.HelpMenu.Enabled = True
            Ventana_Principal.GestionToolStripMenuItem.Enabled = False
            Ventana_Principal.IngresosToolStripMenuItem.Enabled = False
            Ventana_Principal.ReferenciasToolStripMenuItem.Enabled = False
            Conectar_BD_Online()

        ElseIf Paso = 2 Then
            ' Clears both table-related tables in the Datos database. The condition keeps only
            ' rows whose Mesa is empty.
            Instruccion = "DELETE * FROM Mesa WHERE Mesa <> '' "
            Fun_Ejecutar_Consulta("Datos")

            Instruccion = "DELETE * FROM Mesas WHERE Mesa <> '' "
            Fun_Ejecutar_Consulta("Datos")
        ElseIf Paso = 3 Then
            Try
                ' Iterating Items as ToolStripMenuItem throws if the strip holds any other item
                ' type. That case lands in the Catch, which shows the update message, and the
                ' visibility changes made before the throw are kept.
                For Each Item As ToolStripMenuItem In Ventana_Principal.MenuStrip.Items
                    ' The texts include the & mnemonic markers, so they match the captions exactly
                    ' as stored apart from case.
                    If Item.Text = "&Finanzas" Or Item.Text = "&Gestion" Or Item.Text = "Ay&uda" Then
                        Item.Visible = True
                    Else
                        Item.Visible = False
                    End If
                    If Item.DropDownItems.Count > 0 Then
                        For Each Sub_Item As ToolStripItem In Item.DropDownItems
                            ' The exact type test leaves separators and other item kinds untouched
                            ' in this loop. Three separators are hidden explicitly afterwards.
                            If Sub_Item.GetType Is GetType(ToolStripMenuItem) Then
                                If Sub_Item.Text = "&Ingresos" Or Sub_Item.Text = "&Creditos-Pagos Multiples" Or Sub_Item.Text = "Arqueo" Or Sub_Item.Text = "Clientes" Or Sub_Item.Text = "Configuracion" Or Sub_Item.Text = "Actualizar Software" Or Sub_Item.Text = "Ayuda Remota" Or Sub_Item.Text = "&Acerca de..." Then
                                    Sub_Item.Visible = True
                                Else
                                    Sub_Item.Visible = False
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("Su software necesita una actualizacion del MenuContext, pongase en contacto con un asesor de Callavia Digital")
            End Try
            Ventana_Principal.GestionToolStripMenuItem.Enabled = True
            Ventana_Principal.IngresosToolStripMenuItem.Enabled = True
            Ventana_Principal.ToolStripSeparator9.Visible = False
            Ventana_Principal.ToolStripSeparator13.Visible = False
            Ventana_Principal.ToolStripSeparator15.Visible = False
        End If
    End Sub
#End Region
#Region "Ordenes"
    ''' <summary>
    ''' Builds the main client from Conexion_Firebase. On failure only a message is shown.
    ''' </summary>
    Public Sub Conectar_BD_Online()
        Try
            Cuenta_FireBase = New FireSharp.FirebaseClient(Conexion_Firebase)
        Catch ex As Exception
            MessageBox.Show("Actualmente se estan presentando problemas de conexion a la base de datos, verifique su conexion a internet")
        End Try
    End Sub
    ''' <summary>
    ''' Publishes the current Mesa.Ordenes grid as one order. An index entry goes to
    ''' &lt;company&gt;/Ordenes/&lt;HHmmss&gt;, and each line goes to
    ''' &lt;company&gt;/&lt;HHmmss&gt;/&lt;ID&gt;.
    ''' </summary>
    Public Sub Agregar_Orden_Online()
        Dim Consecutivo As String = Format(Now, "HH") & Format(Now, "mm") & Format(Now, "ss")
        Dim Producto As String
        Dim Cantidad As String
        Dim Precio As String
        Dim Total As String
        Dim ID As String
        Dim Mesa_Orden As String
        Dim Direccion As String
        Dim Nota As String
        Dim Datos = New Cl_Numero_Ordenes() With {
            .No_ID = Consecutivo
        }
        Cuenta_FireBase.Set(Nombre_Empresa & "/" & "Ordenes" & "/" & Consecutivo, Datos)
        For Each Producto_Orden As DataGridViewRow In Mesa.Ordenes.Rows
            Producto = Producto_Orden.Cells("Producto").Value
            ID = Producto_Orden.Cells("ID").Value
            Cantidad = Producto_Orden.Cells("Cantidad").Value
            Precio = Producto_Orden.Cells("Precio").Value
            Total = Producto_Orden.Cells("Total").Value
            Mesa_Orden = Nombre_Mesa
            ' Modo_App 3 sends no address or note; other modes take them from the Mesa form.
            If Modo_App = 3 Then
                Direccion = Nothing
                Nota = Nothing
            Else
                Direccion = Mesa.Direccion.Text
                Nota = Mesa.Anotaciones.Text
            End If
            Dim Datos_2 = New Ordenes_Online() With {
                .Om_ID = ID,
                .Om_Producto = Producto,
                .Om_Cantidad = Cantidad,
                .Om_Precio = Precio,
                .Om_Total = Total,
                .Om_Mesa = Mesa_Orden,
                .Om_Direccion = Direccion,
                .Om_Nota_Orden = Nota
            }
            ' Set replaces per product ID, so two grid rows with the same ID leave only the later
            ' one online.
            Cuenta_FireBase.Set(Nombre_Empresa & "/" & Consecutivo & "/" & ID, Datos_2)
        Next

    End Sub

    ''' <summary>
    ''' Reads the order index, whose values carry only the HHmmss number.
    ''' </summary>
    Public Sub Cargar_Tabla_Orden_Online()
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get(Nombre_Empresa & "/" & "Ordenes")
        Dim records As Dictionary(Of String, Cl_Numero_Ordenes) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Cl_Numero_Ordenes))(Consultar.Body.ToString)
        LlenarGrid_Tabla_Orden(records)
    End Sub
    ''' <summary>
    ''' With no orders, the user is told and FrmConect is closed through its Cerrar button.
    ''' Otherwise the grid is rebuilt from scratch with Id and Hora columns.
    ''' </summary>
    Private Sub LlenarGrid_Tabla_Orden(records As Dictionary(Of String, Cl_Numero_Ordenes))
        Dim Hora As String
        If IsNothing(records) Then
            MsgBox("No hay ninguna venta por cargar", MsgBoxStyle.Information, Nombre_Empresa)
            FrmConect.Cerrar.PerformClick()
        Else
            FrmConect.Ordenes.Rows.Clear()
            FrmConect.Ordenes.Columns.Clear()
            FrmConect.Ordenes.Columns.Add("Id", "Id")
            FrmConect.Ordenes.Columns.Add("Hora", "Hora")
            For Each record In records
                ' The order number is turned into a display time, so "140509" gives "Hora: 14:05"
                ' with the seconds dropped.
                Hora = "Hora: " & Left(record.Value.No_ID, 2) & ":" & Microsoft.VisualBasic.Right(Left(record.Value.No_ID, 4), 2)
                FrmConect.Ordenes.Rows.Add(record.Value.No_ID, Hora)
            Next
        End If
        FrmConect.Ordenes.AutoResizeColumns()
    End Sub
    ''' <summary>
    ''' Reads one order's lines, keyed by product ID, and imports them into the local Mesa table for
    ''' the current Nombre_Mesa.
    ''' </summary>
    Public Sub Cargar_Orden_Online(Numero_Orden As String)
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get(Nombre_Empresa & "/" & Numero_Orden)
        Dim records As Dictionary(Of String, Ordenes_Online) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Ordenes_Online))(Consultar.Body.ToString)
        LlenarGrid_Orden(records, Numero_Orden)
    End Sub
    Private Sub LlenarGrid_Orden(records As Dictionary(Of String, Ordenes_Online), Numero_Orden As String)
        Dim Producto As String
        Dim Cantidad As String
        Dim Precio As String
        Dim Total As String
        Dim ID As String
        Dim Direccion As String = ""
        Dim Nota_Orden As String = ""
        If IsNothing(records) Then
            MsgBox("No hay ninguna venta por cargar", MsgBoxStyle.Critical, Nombre_Empresa)
            Exit Sub
        End If

        For Each record In records
            Producto = record.Value.Om_Producto
            Cantidad = record.Value.Om_Cantidad
            Precio = record.Value.Om_Precio
            Total = record.Value.Om_Total
            ID = record.Value.Om_ID
            Direccion = record.Value.Om_Direccion
            Nota_Orden = record.Value.Om_Nota_Orden
            Dim ID_Numerico As Decimal
            ' Only IDs that parse as invariant decimals are imported; other lines are skipped. The
            ' parsed value is rewritten with '.' as separator because it is embedded in the SQL
            ' unquoted.
            If Not Decimal.TryParse(ID, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, ID_Numerico) Then
                Continue For
            End If
            ID = ID_Numerico.ToString(Globalization.CultureInfo.InvariantCulture)

            Instruccion = "INSERT INTO " & "Mesa (" & "PRODUCTO, CANTIDAD, PRECIO, TOTAL, ID, Mesa"
            Instruccion &= ")"
            Instruccion &= "VALUES ('" & Replace(Producto, "'", "''") & "','" & Replace(Cantidad, "'", "''") & "','" & Replace(Precio, "'", "''") & "','" & Replace(Total, "'", "''") & "'," & ID & ",'" & Replace(Nombre_Mesa, "'", "''") & "'"
            Instruccion &= ")"
            Fun_Ejecutar_Consulta("Datos")
            ' This runs after each imported line. The first call already removes the order online,
            ' and the remaining lines still come from the dictionary held in memory. If every ID
            ' is skipped, the order stays online.
            Eliminar_Orden_Online(Numero_Orden)
        Next
        ' Address and note come from the last line read, skipped ones included, and are passed
        ' back through the shared Respuesta array.
        Respuesta(1) = Direccion
        Respuesta(2) = Nota_Orden
    End Sub
    ''' <summary>
    ''' Both the line detail and the index entry are removed, so the order vanishes from
    ''' Cargar_Tabla_Orden_Online.
    ''' </summary>
    Private Sub Eliminar_Orden_Online(Numero_Orden As String)


        Cuenta_FireBase.Delete(Nombre_Empresa & "/" & Numero_Orden)

        Cuenta_FireBase.Delete(Nombre_Empresa & "/" & "Ordenes" & "/" & Numero_Orden)

    End Sub
#End Region
#Region "Clientes"
    ''' <summary>
    ''' Stores the client under &lt;company&gt;/Clientes/&lt;HHmmss&gt;/&lt;ID_Cliente&gt; and
    ''' records the HHmmss in the Clientes/Consecutivo index. The index key sits beside the HHmmss
    ''' keys under Clientes.
    ''' </summary>
    Public Sub Agregar_Cliente_Online(ID_Cliente As String, Nombre As String, Telefono As String, Direccion As String, Anexo As String, Correo As String)
        Dim Consecutivo As String = Format(Now, "HH") & Format(Now, "mm") & Format(Now, "ss")

        Dim Datos = New Cl_Numero_Clientes() With {
            .No_ID_Cliente = Consecutivo
        }
        Cuenta_FireBase.Set(Nombre_Empresa & "/" & "Clientes" & "/" & "Consecutivo" & "/" & Consecutivo, Datos)
        Dim Datos_2 = New Cliente_Online() With {
            .Cn_ID = ID_Cliente,
            .Cn_Nombre = Nombre,
            .Cn_Telefono = Telefono,
            .Cn_Direccion = Direccion,
            .Cn_Anexo = Anexo,
            .Cn_Correo = Correo,
            .Cn_Fecha_Nacimiento = ""
        }
        Cuenta_FireBase.Set(Nombre_Empresa & "/" & "Clientes" & "/" & Consecutivo & "/" & ID_Cliente, Datos_2)

    End Sub
    ''' <summary>
    ''' Reads the client index, whose values carry only the consecutive, and passes it to
    ''' LlenarGrid_Tabla_Clientes. An empty node deserializes to Nothing.
    ''' </summary>
    Public Sub Cargar_Tabla_Clientes_Online()
        Dim Consultar As FireSharp.Response.FirebaseResponse = Cuenta_FireBase.Get(Nombre_Empresa & "/" & "Clientes/" & "Consecutivo")
        Dim records As Dictionary(Of String, Cl_Numero_Clientes) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Cl_Numero_Clientes))(Consultar.Body.ToString)
        LlenarGrid_Tabla_Clientes(records)
    End Sub
#End Region
#Region "Ventas Auxiliar a Datos"

#Region "Version Con Online"

#End Region
#End Region

End Module
