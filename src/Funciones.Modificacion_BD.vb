' Upgrades the program's databases step by step, using the schema version stored as text in
' Configuracion. That version is read and parsed first. Each If block whose version test matches
' writes the next version number, applies its table and data changes, and sets Version_BD so the
' next block can match. Every statement is built in the shared Instruccion string and run by
' Fun_Ejecutar_Consulta, whose argument ("Configuracion", "Datos" or "Registros") is paired with
' the connection whose table list is inspected. Steps up to 3.3 chain within one call, but the 3.3
' block and every later block close Conexion_Configuracion and exit, so each later call advances
' at most one of those steps. Option Compare Text makes every string = and Select Case test here
' case-insensitive.
Option Compare Text

Imports System.Data.OleDb
Imports System.Globalization
Imports System.Deployment.Application
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Text.Json
Imports System.Reflection.Emit
Imports System.ComponentModel.DataAnnotations
Imports System.Data.SqlClient
Imports FireSharp
Imports FireSharp.Response
Imports System.Data.SQLite
Imports Org.BouncyCastle.Asn1.Cms
Imports Newtonsoft.Json.Linq
Imports System.Net.Sockets
Imports System.Management

Partial Module Funciones
    Public Sub Modificacion_BD()

        Dim Version_Aplicacion As Integer = 0
        ' Esquema and Renglon are reused by every step below: Esquema holds the table list of
        ' whichever connection was queried last, and Renglon is one row of that list.
        Dim Esquema As DataTable
        Dim Renglon As DataRow
        If ApplicationDeployment.IsNetworkDeployed Then Version_Aplicacion = ApplicationDeployment.CurrentDeployment.CurrentVersion.Revision

        '-----------------------------------------------------------------
        ' Obtenemos la version mas reciente de la base de datos
        '-----------------------------------------------------------------
        Dim Version_BD As Double
        Dim tabla_version As DataTable
        ' The SELECT is placed in the shared Instruccion before the loader is called, the same
        ' pattern every statement below follows; the loader itself receives only a name.
        Instruccion = "SELECT Version_BD FROM Configuracion"
        tabla_version = Fun_Cargar_Datos_Multiples("Configuracion") ' Usamos "Configuracion" como el nombre de la conexión directa a la base de datos

        If tabla_version Is Nothing OrElse tabla_version.Rows.Count = 0 Then
            Version_BD = 0 ' Usar un valor por defecto que indique una versión muy antigua o un error
        Else
            ' Versions are stored as text with a decimal comma, as the UPDATEs below write '2,4',
            ' '3,1' and so on. The comma is turned into a point first: '2,4' becomes "2.4", which
            ' parses invariantly to 2.4. Only the first column of the first row is read.
            Dim valor_version_str As String = tabla_version.Rows(0)(0).ToString().Replace(",", ".")
            ' NumberStyles.Any with the invariant culture is tried first; the current-culture
            ' parse runs only when that one fails.
            If Not Double.TryParse(valor_version_str, NumberStyles.Any, CultureInfo.InvariantCulture, Version_BD) Then
                ' Si falla el parseo, intenta con la cultura actual como fallback
                If Not Double.TryParse(valor_version_str, Version_BD) Then
                    Version_BD = 0 ' Valor por defecto si el formato es inesperado
                End If
            End If
        End If

        '-----------------------------------------------------------------
        ' Abrimos la conexion a la base de datos
        '-----------------------------------------------------------------
        If Conexion_Configuracion.State = ConnectionState.Closed Then Conexion_Configuracion.Open()

        '-----------------------------------------------
        ' Actualizacion N° 2.4  del 2025-03-26
        '-----------------------------------------------
        If Version_BD <= 2.3 Then

            ' Each block writes the new version number before its schema changes. If a later ALTER
            ' or CREATE throws, the stored version already names the new level, so that step is
            ' not tried again on the next call.
            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '2,4'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' -------------------------------------------------------
            ' Obtenemos los nombres de las tablas de la base de datos
            ' -------------------------------------------------------
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ' The restriction array {catalog, schema, table name, "TABLE"} limits the list to user
            ' tables, and column 2 of each row is TABLE_NAME. Each name appears once, so the
            ' matching branch runs at most once and is skipped entirely when the table is absent.
            For Each Renglon In Esquema.Rows

                ' ---------------------------------
                ' Agregamos el campo Visualizar_Inventario
                ' ----------------------------------
                If Renglon.ItemArray(2).ToString = "Configuracion" Then
                    ' WITH COMP stores the text column with Unicode compression. The new column is
                    ' empty in existing rows, so the UPDATE that follows sets it to 'Si' in every
                    ' Configuracion row.
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Visualizar_Inventario TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Configuracion SET "
                    Instruccion += "Visualizar_Inventario =  'Si'"
                    Fun_Ejecutar_Consulta("Datos")
                End If
            Next
            ' Assigning the literal makes the exact = 2.4 test of the next block true, so an old
            ' database continues straight into the following steps in the same call.
            Version_BD = 2.4
        End If

        '-----------------------------------------------
        ' Actualizacion N° 2.5  del 2025-03-26
        '-----------------------------------------------
        If Version_BD = 2.4 Then

            '-------------------------------------
            ' Añadimos la tabla configuracion_inventario
            ' ------------------------------------
            Instruccion = "UPDATE Configuracion SET "
            ' The version text '2,5' goes through the "Configuracion" target, while the new table
            ' is created through "Datos".
            Instruccion += "Version_BD =  '2,5'"
            Fun_Ejecutar_Consulta("Configuracion")

            '-------------------------------------
            ' Creamos la tabla
            ' ------------------------------------
            Instruccion = "CREATE TABLE Configuracion_Inventario "
            ' INT IDENTITY(1,1) gives an auto-numbered ID starting at 1 and stepping by 1; steps
            ' from 3.8 on use the AUTOINCREMENT keyword for the same kind of key. No existence
            ' check is made before this CREATE.
            Instruccion += "(ID INT IDENTITY(1,1) PRIMARY KEY,"
            Instruccion += "Item TEXT(255) WITH COMP,"
            Instruccion += "Insumo TEXT(255) WITH COMP,"
            Instruccion += "Cantidad SMALLINT,"
            Instruccion += "Tipo TEXT(255) WITH COMP)"
            Fun_Ejecutar_Consulta("Datos")

            ' The stored '2,5' read back on a later call parses to the same double as this
            ' literal, which is why the exact = tests of these early steps can match.
            Version_BD = 2.5
        End If

        '-----------------------------------------------
        ' Actualizacion N° 2.6  del 2025-04-16
        '-----------------------------------------------
        If Version_BD = 2.5 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '2,6'"
            Fun_Ejecutar_Consulta("Configuracion")

            '-------------------------------------
            ' Creamos la tabla
            ' ------------------------------------
            Instruccion = "CREATE TABLE Fidelizacion "
            Instruccion += "(ID INT IDENTITY(1,1) PRIMARY KEY,"
            Instruccion += "Fecha DATETIME,"
            Instruccion += "Concepto TEXT(255) WITH COMP,"
            Instruccion += "Cantidad SMALLINT,"
            Instruccion += "Estado TEXT(255) WITH COMP,"
            Instruccion += "ID_Factura INT,"
            Instruccion += "ID_Cliente TEXT(255) WITH COMP)"
            ' Fidelizacion is created in the "Registros" database, which is why the table list
            ' below comes from Conexion_Registros rather than Conexion_Datos.
            Fun_Ejecutar_Consulta("Registros")

            Esquema = Conexion_Registros.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Ingresos" Then
                    ' Ingresos gains ID_Cliente and Nota only when it exists in Registros. No
                    ' default values are written, so old rows keep empty fields.
                    Instruccion = "ALTER TABLE Ingresos ADD COLUMN ID_Cliente TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "ALTER TABLE Ingresos ADD COLUMN Nota TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Registros")
                End If

            Next

            Version_BD = 2.6
        End If

        '-----------------------------------------------
        ' Actualizacion N° 2.7  del 2025-05-31
        '-----------------------------------------------
        If Version_BD = 2.6 Then

            '-------------------------------------
            ' Añadimos la tabla de frecuencia_clientes
            ' ------------------------------------
            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '2,7'"
            Fun_Ejecutar_Consulta("Configuracion")

            '-------------------------------------
            ' Creamos la tabla
            ' ------------------------------------
            Instruccion = "CREATE TABLE Frecuencia_Clientes "
            Instruccion += "(ID INT IDENTITY(1,1) PRIMARY KEY,"
            Instruccion += "Telefono TEXT(255) WITH COMP,"
            Instruccion += "Direccion TEXT(255) WITH COMP,"
            Instruccion += "Nota TEXT(255) WITH COMP,"
            Instruccion += "Frecuencia SMALLINT,"
            Instruccion += "Estado TEXT(255) WITH COMP,"
            Instruccion += "Detalle TEXT(255) WITH COMP)"
            ' Frecuencia_Clientes goes to "Registros"; step 2.9 later looks for it in the
            ' Conexion_Registros table list to add its sale-date columns.
            Fun_Ejecutar_Consulta("Registros")

            ' Mesas lives in the "Datos" database, hence the switch back to Conexion_Datos for
            ' this scan.
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Mesas" Then
                    Instruccion = "ALTER TABLE Mesas ADD COLUMN Modo TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Mesas ADD COLUMN Telefono TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                End If

            Next

            Version_BD = 2.7
        End If

        '-----------------------------------------------
        ' Actualizacion N° 2.8  del 2025-06-07
        '-----------------------------------------------
        If Version_BD = 2.7 Then

            '-------------------------------------
            ' Creamos campos en Configuracion
            ' ------------------------------------
            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '2,8'"
            Fun_Ejecutar_Consulta("Configuracion")

            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Configuracion" Then
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Agrupacion_Ventas TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    ' Both columns are added before the single UPDATE that fills them.
                    ' Extension_Factura is numeric, so its value 1 is written without quotes.
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Extension_Factura SMALLINT "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Configuracion SET "
                    Instruccion += "Agrupacion_Ventas =  'Si',"
                    Instruccion += "Extension_Factura =  1"
                    Fun_Ejecutar_Consulta("Datos")
                End If

            Next

            Version_BD = 2.8
        End If

        '-----------------------------------------------
        ' Actualizacion N° 2.9  del 2025-06-11
        '-----------------------------------------------
        If Version_BD = 2.8 Then

            '-------------------------------------
            ' Creamos campos en Configuracion
            ' ------------------------------------
            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '2,9'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' This step runs two scans: the Registros list for Frecuencia_Clientes, then a fresh
            ' Datos list for Configuracion. Esquema is reassigned in between, so each loop sees
            ' only its own database's tables.
            Esquema = Conexion_Registros.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Frecuencia_Clientes" Then
                    Instruccion = "ALTER TABLE Frecuencia_Clientes ADD COLUMN Ultima_Venta DATETIME "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "ALTER TABLE Frecuencia_Clientes ADD COLUMN Primer_Venta DATETIME "
                    Fun_Ejecutar_Consulta("Registros")
                End If

            Next

            'Creamos los campos en la base de datos Datos 
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Configuracion" Then
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Venta_Predeterminada TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Arqueo_Prioritario TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Configuracion SET "
                    ' The defaults 'Ninguna' and 'No' are written to every Configuracion row, as
                    ' the UPDATE has no WHERE clause.
                    Instruccion += "Venta_Predeterminada =  'Ninguna',"
                    Instruccion += "Arqueo_Prioritario =  'No'"
                    Fun_Ejecutar_Consulta("Datos")
                End If

            Next

            Version_BD = 2.9
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.0  del 2025-06-28
        '-----------------------------------------------
        If Version_BD = 2.9 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,0'"
            Fun_Ejecutar_Consulta("Configuracion")

            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Configuracion" Then
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Venta_Unica TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Configuracion SET "
                    Instruccion += "Venta_Unica =  'No'"
                    Fun_Ejecutar_Consulta("Datos")
                End If

                ' Usuarios receives seventeen permission columns, added one ALTER at a time, and
                ' every one is filled by both UPDATEs below.
                If Renglon.ItemArray(2).ToString = "Usuarios" Then
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Productos TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Daños TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Facturas TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Egresos TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Historial_Facturas TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Historial_Egresos TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Historial_Arqueo TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Ajustes_Inventario TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Ajustes_Ventas TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Ajustes_Arqueo TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Arqueos TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Visualizar_Totales TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Visualizar_Costos TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Egresos_Inventariados TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Visualizar_Arqueo TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Refrigerios TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Modificar_Asignaciones TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    ' The order matters: first every user gets 'No' in all seventeen columns, then
                    ' the second UPDATE overwrites them with 'Si' only in rows whose Rol is
                    ' 'Propietario'. With the two statements swapped, every user would end with
                    ' 'No'.
                    Instruccion = "UPDATE Usuarios SET "
                    Instruccion += "Modificar_Productos =  'No',"
                    Instruccion += "Modificar_Daños =  'No',"
                    Instruccion += "Modificar_Facturas =  'No',"
                    Instruccion += "Modificar_Egresos =  'No',"
                    Instruccion += "Modificar_Arqueos =  'No',"
                    Instruccion += "Historial_Facturas =  'No',"
                    Instruccion += "Historial_Egresos =  'No',"
                    Instruccion += "Historial_Arqueo =  'No',"
                    Instruccion += "Ajustes_Inventario =  'No',"
                    Instruccion += "Ajustes_Ventas =  'No',"
                    Instruccion += "Ajustes_Arqueo =  'No',"
                    Instruccion += "Visualizar_Totales =  'No',"
                    Instruccion += "Visualizar_Costos =  'No',"
                    Instruccion += "Visualizar_Arqueo =  'No',"
                    Instruccion += "Egresos_Inventariados =  'No',"
                    Instruccion += "Modificar_Refrigerios =  'No',"
                    Instruccion += "Modificar_Asignaciones =  'No'"
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Usuarios SET "
                    Instruccion += "Modificar_Productos =  'Si',"
                    Instruccion += "Modificar_Daños =  'Si',"
                    Instruccion += "Modificar_Facturas =  'Si',"
                    Instruccion += "Modificar_Egresos =  'Si',"
                    Instruccion += "Modificar_Arqueos =  'Si',"
                    Instruccion += "Historial_Facturas =  'Si',"
                    Instruccion += "Historial_Egresos =  'Si',"
                    Instruccion += "Historial_Arqueo =  'Si',"
                    Instruccion += "Ajustes_Inventario =  'Si',"
                    Instruccion += "Ajustes_Ventas =  'Si',"
                    Instruccion += "Ajustes_Arqueo =  'Si',"
                    Instruccion += "Visualizar_Totales =  'Si',"
                    Instruccion += "Visualizar_Costos =  'Si',"
                    Instruccion += "Visualizar_Arqueo =  'Si',"
                    Instruccion += "Egresos_Inventariados =  'Si',"
                    Instruccion += "Modificar_Refrigerios =  'Si',"
                    Instruccion += "Modificar_Asignaciones =  'Si'"
                    Instruccion += " WHERE Rol = 'Propietario' "
                    Fun_Ejecutar_Consulta("Datos")
                End If

            Next

            Esquema = Conexion_Registros.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            'Tabla de Notificaciones
            Instruccion = "CREATE TABLE Notificaciones "
            Instruccion += "(ID INT IDENTITY(1,1) PRIMARY KEY,"
            Instruccion += "Fecha DATETIME,"
            Instruccion += "Hora DATETIME,"
            Instruccion += "Usuario TEXT(255) WITH COMP,"
            Instruccion += "Tipo TEXT(255) WITH COMP,"
            Instruccion += "Concepto TEXT(255) WITH COMP,"
            Instruccion += "Detalle TEXT(255) WITH COMP,"
            Instruccion += "Fecha_Realizacion DATETIME,"
            Instruccion += "Cantidad DOUBLE,"
            Instruccion += "Valor MONEY,"
            Instruccion += "Valor_Actualizado MONEY,"
            Instruccion += "Detalle_2 TEXT(255) WITH COMP,"
            Instruccion += "Fecha_Realizacion_2 DATETIME,"
            Instruccion += "Cantidad_2 DOUBLE,"
            Instruccion += "Valor_2 MONEY,"
            Instruccion += "Observacion TEXT(255) WITH COMP)"
            ' Notificaciones is created in "Registros" with no check of the table list, so this
            ' CREATE runs whenever the 3.0 step runs.
            Fun_Ejecutar_Consulta("Registros")

            Version_BD = 3.0
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.1  del 2025-13-30
        '-----------------------------------------------
        If Version_BD = 3.0 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,1'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' The Registros table list is read once and walked twice, once for Arqueo and once for
            ' Movimientos_Inventario. A single list serves both because no Registros table is
            ' created or dropped in between.
            Esquema = Conexion_Registros.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Arqueo" Then
                    Instruccion = "ALTER TABLE Arqueo ADD COLUMN Hora DATETIME "
                    Fun_Ejecutar_Consulta("Registros")
                End If

            Next

            For Each Renglon In Esquema.Rows

                If Renglon.ItemArray(2).ToString = "Movimientos_Inventario" Then
                    Instruccion = "ALTER TABLE Movimientos_Inventario ADD COLUMN Hora DATETIME "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "ALTER TABLE Movimientos_Inventario ADD COLUMN Usuario TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Registros")
                End If

            Next

            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                ' Domicilios is dropped here if present and is always recreated after the loop
                ' with a new column set, so any rows it held are lost. The loop walks the table
                ' list already filled into Esquema, so the DROP does not disturb the iteration.
                If Renglon.ItemArray(2).ToString = "Domicilios" Then
                    Instruccion = "DROP TABLE Domicilios "
                    Fun_Ejecutar_Consulta("Datos")
                End If

                If Renglon.ItemArray(2).ToString = "Principal" Then
                    Instruccion = "ALTER TABLE Principal ADD COLUMN Info SMALLINT "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Principal ADD COLUMN Info_2 SMALLINT "
                    Fun_Ejecutar_Consulta("Datos")
                    ' Every Principal row gets Info 3 and Info_2 0.
                    Instruccion = "UPDATE Principal SET "
                    Instruccion += "Info =  3,"
                    Instruccion += "Info_2 =  0"
                    Fun_Ejecutar_Consulta("Datos")
                End If

                If Renglon.ItemArray(2).ToString = "Configuracion" Then
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Cantidad_Precios SMALLINT "
                    Fun_Ejecutar_Consulta("Datos")

                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Asignacion_Colectiva TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Entrada_Colectiva TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Configuracion SET "
                    Instruccion += "Asignacion_Colectiva =  'No',"
                    Instruccion += "Entrada_Colectiva =  'No',"
                    ' Cantidad_Precios depends on Modo_App: 0 gives 1, and any other value gives
                    ' 3. The comma ending the previous fragment keeps the statement valid in both
                    ' branches.
                    If Modo_App = 0 Then Instruccion += "Cantidad_Precios =  '1'" Else Instruccion += "Cantidad_Precios =  '3'"
                    Fun_Ejecutar_Consulta("Datos")

                End If

            Next

            ' This runs whether or not Domicilios existed before, so after this step the table
            ' always has this layout.
            Instruccion = "CREATE TABLE Domicilios "
            Instruccion += "(ID INT IDENTITY(1,1) PRIMARY KEY,"
            Instruccion += "Fecha DATETIME,"
            Instruccion += "Hora DATETIME,"
            Instruccion += "Usuario TEXT(255) WITH COMP,"
            Instruccion += "Concepto TEXT(255) WITH COMP,"
            Instruccion += "Detalle TEXT(255) WITH COMP,"
            Instruccion += "Valor MONEY,"
            Instruccion += "Nota TEXT(255) WITH COMP,"
            Instruccion += "Tipo_Cliente TEXT(255) WITH COMP,"
            Instruccion += "ID_Cliente TEXT(255) WITH COMP)"
            Fun_Ejecutar_Consulta("Datos")

            Version_BD = 3.1
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.2  del 2025-13-30
        '-----------------------------------------------
        If Version_BD = 3.1 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,2'"
            Fun_Ejecutar_Consulta("Configuracion")

            Instruccion = "SELECT Propina FROM Configuracion "
            ' Rows(0) is taken without a row-count check, so Configuracion must hold at least one
            ' row. Only a Propina equal to 'No' in any letter case, under Option Compare Text,
            ' becomes '0'; other values are left as they are.
            If Fun_Cargar_Variable_Unica("Datos").Rows(0).Item(0).ToString = "No" Then
                Instruccion = "UPDATE Configuracion SET "
                Instruccion += "Propina =  '0'"
                Fun_Ejecutar_Consulta("Datos")
            End If

            Version_BD = 3.2
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.3  del 2025-07-19
        '-----------------------------------------------
        If Version_BD = 3.2 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,3'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' PrimaryKey is the name Access gives a table's primary-key index. Dropping it removes
            ' the uniqueness it enforced on Arqueo, so new rows may repeat former key values. No
            ' existence check is made for the table or the index.
            Instruccion = "DROP INDEX PRIMARYKEY ON Arqueo"
            Fun_Ejecutar_Consulta("Registros")

            Instruccion = "ALTER TABLE Arqueo ADD COLUMN Caja TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Registros")

            Instruccion = "ALTER TABLE Arqueo ADD COLUMN Billetes TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Registros")

            Instruccion = "ALTER TABLE Arqueo ADD COLUMN Detalle TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Registros")

            Version_BD = 3.3
            ' This is the first block that ends the call. After 3.3 the routine closes
            ' Conexion_Configuracion and returns, so step 3.4 and the Verificacion_Inventario
            ' section wait for the next call.
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.4  del 2025-07-25
        '-----------------------------------------------
        If Version_BD = 3.3 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,4'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' These four ALTERs run without a schema check, so Productos and Insumos must already
            ' exist in the "Datos" database.
            Instruccion = "ALTER TABLE Productos ADD COLUMN Estado TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Datos")

            Instruccion = "ALTER TABLE Productos ADD COLUMN Grupo TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Datos")

            Instruccion = "ALTER TABLE Insumos ADD COLUMN Estado TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Datos")

            Instruccion = "ALTER TABLE Insumos ADD COLUMN Grupo TEXT(255) WITH COMP "
            Fun_Ejecutar_Consulta("Datos")

            ' Actualizar productos de venta unica
            Instruccion = "UPDATE Productos SET "
            ' Products that carried the single-sale mark in Id_Proveedor get it moved to the new
            ' Estado column, and their Id_Proveedor is emptied. For example, a row with
            ' Id_Proveedor 'Venta Unica' ends with Estado 'Venta Unica' and Id_Proveedor ''.
            Instruccion += "Estado =  'Venta Unica', "
            Instruccion += "Id_Proveedor =  '' "
            Instruccion += "WHERE Id_Proveedor =  'Venta Unica'"
            Fun_Ejecutar_Consulta("Datos")

            ' This runs after the move above, so the rows just emptied are excluded by <> '' and
            ' already carry the mark. Rows whose Id_Proveedor is NULL are not matched either,
            ' because a comparison with NULL is never true.
            If Modo_App = 2 Then
                Instruccion = "UPDATE Productos SET "
                Instruccion += "Estado =  'Venta Unica' "
                Instruccion += "WHERE Id_Proveedor <>  ''"
                Fun_Ejecutar_Consulta("Datos")
            End If

            Version_BD = 3.4
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.5  del 2025-08-18
        '-----------------------------------------------
        If Version_BD = 3.4 Then

            ' ------------------------------------------------------
            ' Creamos la tabla para manejar los grupos de productos
            ' -------------------------------------------------------
            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,5'"
            Fun_Ejecutar_Consulta("Configuracion")
            ' Grupos_Productos is created through "Datos" with no existence check.
            Instruccion = "CREATE TABLE Grupos_Productos "
            Instruccion += "(ID INT IDENTITY(1,1) PRIMARY KEY,"
            Instruccion += "Grupo TEXT(255) WITH COMP,"
            Instruccion += "Impresora TEXT(255) WITH COMP)"
            Fun_Ejecutar_Consulta("Datos")

            Version_BD = 3.5
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.6  del 2025-08-25
        '-----------------------------------------------
        If Version_BD = 3.5 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,6'"
            Fun_Ejecutar_Consulta("Configuracion")

            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            For Each Renglon In Esquema.Rows

                ' The new Activo column is set to 'Si' for every existing user right after it is
                ' added.
                If Renglon.ItemArray(2).ToString = "Usuarios" Then
                    Instruccion = "ALTER TABLE Usuarios ADD COLUMN Activo TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                    Instruccion = "UPDATE Usuarios SET "
                    Instruccion += "Activo =  'Si'"
                    Fun_Ejecutar_Consulta("Datos")
                End If

            Next

            Version_BD = 3.6
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.7  del 2025-10-20
        '-----------------------------------------------
        If Version_BD = 3.6 Then

            Instruccion = "UPDATE Configuracion SET "
            Instruccion += "Version_BD =  '3,7'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' Actualizar campo Grupo en tabla Insumos si existe
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ' This is True when the table Insumos exists. The column itself is
            ' probed below.
            Dim ExisteTablaInsumos As Boolean = False
            ' Only whether the table exists is recorded, and the loop stops at the first match.
            For Each Renglon In Esquema.Rows
                If Renglon.ItemArray(2).ToString = "Insumos" Then
                    ExisteTablaInsumos = True
                    Exit For
                End If
            Next

            If ExisteTablaInsumos Then
                ' Verificar si la tabla Insumos tiene el campo Grupo
                Try
                    ' The WHERE 1=0 probe touches the Grupo column without returning rows. If the
                    ' statement throws, the Catch treats any error as a missing column and adds
                    ' Grupo. Comando is the shared command object, pointed at Conexion_Datos for
                    ' this probe.
                    Instruccion = "SELECT Grupo FROM Insumos WHERE 1=0"
                    Comando.CommandText = Instruccion
                    Comando.Connection = Conexion_Datos
                    Comando.ExecuteNonQuery()
                Catch ex As Exception
                    ' El campo no existe, crearlo
                    Instruccion = "ALTER TABLE Insumos ADD COLUMN Grupo TEXT(255) WITH COMP "
                    Fun_Ejecutar_Consulta("Datos")
                End Try
            End If

            Version_BD = 3.7
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.8  del 2025-11-10
        '-----------------------------------------------
        If Math.Abs(Version_BD - 3.7) < 0.01 Then

            Instruccion = "UPDATE Configuracion SET Version_BD = '3,8'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' Verificar si la tabla Configuracion_Sistema existe
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            Dim existeConfigSistema As Boolean = False
            For Each Renglon In Esquema.Rows
                If Renglon.ItemArray(2).ToString = "Configuracion_Sistema" Then
                    existeConfigSistema = True
                    Exit For
                End If
            Next

            ' Crear tabla Configuracion_Sistema si no existe
            If Not existeConfigSistema Then
                ' Clave is NOT NULL and UNIQUE, so each key can be stored only once. The five
                ' INSERTs below run only on the branch that has just created the table, which
                ' keeps them from repeating.
                Instruccion = "CREATE TABLE Configuracion_Sistema "
                Instruccion += "(ID AUTOINCREMENT PRIMARY KEY, "
                Instruccion += "Clave TEXT(50) NOT NULL UNIQUE, "
                Instruccion += "Valor TEXT(255), "
                Instruccion += "Tipo TEXT(20), "
                Instruccion += "Descripcion TEXT(255), "
                Instruccion += "Fecha_Actualizacion DATETIME, "
                Instruccion += "Usuario_Actualizacion TEXT(50))"
                Fun_Ejecutar_Consulta("Datos")

                ' Insertar valores iniciales de tema
                ' Si el tenant tiene ID "principal", las funciones web están deshabilitadas por defecto
                Dim funcionesWebHabilitadas As String = "True" ' Por defecto habilitado para la mayoría
                ' Business_Id is compared to "principal" ignoring case, so "Principal" also gives
                ' "False". An empty or Nothing Business_Id keeps the default "True".
                If Not String.IsNullOrEmpty(Business_Id) AndAlso Business_Id.Equals("principal", StringComparison.OrdinalIgnoreCase) Then
                    funcionesWebHabilitadas = "False" ' Deshabilitado para el tenant "principal"
                End If

                ' One timestamp is taken and reused, so all five rows share the same
                ' Fecha_Actualizacion. Inside # delimiters, the yyyy-MM-dd HH:mm:ss form is an
                ' Access SQL date literal whose year-month-day order does not depend on regional
                ' settings.
                Dim ahora As String = Format(Now, "yyyy-MM-dd HH:mm:ss")

                Instruccion = "INSERT INTO Configuracion_Sistema (Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) VALUES "
                ' Every value is inserted as text, and the Tipo column names how it should be
                ' read: 'String', 'Integer' or 'Boolean'.
                Instruccion += "('Tema_Callavia_Actual', 'Azul', 'String', 'Tema de color actual del sistema Callavia', #" & ahora & "#, 'Sistema')"
                Fun_Ejecutar_Consulta("Datos")

                Instruccion = "INSERT INTO Configuracion_Sistema (Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) VALUES "
                ' The three colour components are stored as the texts '0', '120' and '215', each
                ' with Tipo 'Integer'.
                Instruccion += "('Color_Primario_R', '0', 'Integer', 'Componente Red del color primario', #" & ahora & "#, 'Sistema')"
                Fun_Ejecutar_Consulta("Datos")

                Instruccion = "INSERT INTO Configuracion_Sistema (Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) VALUES "
                Instruccion += "('Color_Primario_G', '120', 'Integer', 'Componente Green del color primario', #" & ahora & "#, 'Sistema')"
                Fun_Ejecutar_Consulta("Datos")

                Instruccion = "INSERT INTO Configuracion_Sistema (Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) VALUES "
                Instruccion += "('Color_Primario_B', '215', 'Integer', 'Componente Blue del color primario', #" & ahora & "#, 'Sistema')"
                Fun_Ejecutar_Consulta("Datos")

                Instruccion = "INSERT INTO Configuracion_Sistema (Clave, Valor, Tipo, Descripcion, Fecha_Actualizacion, Usuario_Actualizacion) VALUES "
                ' This is the only value built at run time: the "True" or "False" chosen above is
                ' concatenated between quotes.
                Instruccion += "('FuncionesWebHabilitadas', '" & funcionesWebHabilitadas & "', 'Boolean', 'Indica si el tenant tiene funciones web habilitadas', #" & ahora & "#, 'Sistema')"
                Fun_Ejecutar_Consulta("Datos")
            End If

            Version_BD = 3.8
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 3.9  del 2025-12-09
        '-----------------------------------------------
        If Math.Abs(Version_BD - 3.8) < 0.01 Then

            Instruccion = "UPDATE Configuracion SET Version_BD = '3,9'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' Verificar si las tablas de inventario de alquiler existen
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ' Each of the three CREATEs below is skipped when its table is already listed, so
            ' repeating this step does not try to recreate an existing table.
            Dim existeStockDisponible As Boolean = False
            Dim existeStockAlquilado As Boolean = False
            Dim existeStockMovimientos As Boolean = False

            ' Select Case compares under Option Compare Text, so each flag is set when its table
            ' name appears in any letter case. This loop does not stop early because three names
            ' are sought.
            For Each Renglon In Esquema.Rows
                Select Case Renglon.ItemArray(2).ToString
                    Case "Stock_Disponible" : existeStockDisponible = True
                    Case "Stock_Alquilado" : existeStockAlquilado = True
                    Case "Stock_Movimientos" : existeStockMovimientos = True
                End Select
            Next

            ' Crear tabla Stock_Disponible si no existe
            If Not existeStockDisponible Then
                Instruccion = "CREATE TABLE Stock_Disponible "
                Instruccion += "(ID AUTOINCREMENT PRIMARY KEY, "
                Instruccion += "Codigo TEXT(50) WITH COMP, "
                Instruccion += "Nombre TEXT(255) WITH COMP, "
                Instruccion += "Cantidad_Total DOUBLE, "
                Instruccion += "Disponible DOUBLE, "
                Instruccion += "Costo_Alquiler DOUBLE, "
                Instruccion += "Periodo TEXT(50) WITH COMP, "
                Instruccion += "Activo TEXT(10) WITH COMP)"
                Fun_Ejecutar_Consulta("Datos")
            End If

            ' Crear tabla Stock_Alquilado si no existe
            If Not existeStockAlquilado Then
                Instruccion = "CREATE TABLE Stock_Alquilado "
                Instruccion += "(ID AUTOINCREMENT PRIMARY KEY, "
                Instruccion += "Cliente TEXT(255) WITH COMP, "
                Instruccion += "Articulo TEXT(255) WITH COMP, "
                Instruccion += "Cantidad DOUBLE, "
                Instruccion += "Fecha_Salida DATETIME, "
                Instruccion += "Fecha_Esperada DATETIME, "
                Instruccion += "Fecha_Retorno DATETIME, "
                Instruccion += "Estado TEXT(50) WITH COMP, "
                Instruccion += "Observaciones TEXT(255) WITH COMP, "
                Instruccion += "Usuario TEXT(100) WITH COMP)"
                Fun_Ejecutar_Consulta("Datos")
            End If

            ' Crear tabla Stock_Movimientos si no existe
            If Not existeStockMovimientos Then
                Instruccion = "CREATE TABLE Stock_Movimientos "
                Instruccion += "(ID AUTOINCREMENT PRIMARY KEY, "
                Instruccion += "ID_Prestamo LONG, "
                Instruccion += "Cantidad_Devuelta DOUBLE, "
                Instruccion += "Cantidad_Danada DOUBLE, "
                Instruccion += "Costo_Dano DOUBLE, "
                Instruccion += "Fecha_Devolucion DATETIME, "
                Instruccion += "Observaciones TEXT(255) WITH COMP, "
                Instruccion += "Usuario TEXT(100) WITH COMP)"
                Fun_Ejecutar_Consulta("Datos")
            End If

            ' Agregar campo Modo_Inventario a la tabla Configuracion si no existe
            Try
                ' GetSchema("Columns") takes restrictions in the order catalog, schema, table,
                ' column, so only Configuracion's columns are listed, and they are read through
                ' Conexion_Configuracion. Any exception in this Try, including a failing ALTER or
                ' UPDATE, is swallowed, and the step still ends at 3.9.
                Dim esquemaConfig As DataTable = Conexion_Configuracion.GetSchema("Columns", New String() {Nothing, Nothing, "Configuracion", Nothing})
                Dim tieneModoInventario As Boolean = False
                For Each fila As DataRow In esquemaConfig.Rows
                    If fila("COLUMN_NAME").ToString().Equals("Modo_Inventario", StringComparison.OrdinalIgnoreCase) Then
                        tieneModoInventario = True
                        Exit For
                    End If
                Next

                If Not tieneModoInventario Then
                    ' Crear la columna de forma sencilla y sin secuencias compuestas
                    Instruccion = "ALTER TABLE Configuracion ADD COLUMN Modo_Inventario TEXT(50) WITH COMP"
                    ' The column is added through the "Configuracion" target, the same one whose
                    ' column list was just read, and every row is then set to 'Tradicional'.
                    Fun_Ejecutar_Consulta("Configuracion")

                    ' Establecer valor por defecto
                    Instruccion = "UPDATE Configuracion SET Modo_Inventario = 'Tradicional'"
                    Fun_Ejecutar_Consulta("Configuracion")
                End If
            Catch ex As Exception
                ' Ignorar si la columna ya existe o si la tabla no está disponible
            End Try

            Version_BD = 3.9
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        '-----------------------------------------------
        ' Actualizacion N° 4.0 del 2025-12-11
        ' Separación semántica: Artículos de Alquiler vs Stock
        '-----------------------------------------------
        If Math.Abs(Version_BD - 3.9) < 0.01 Then

            Instruccion = "UPDATE Configuracion SET Version_BD = '4,0'"
            Fun_Ejecutar_Consulta("Configuracion")

            ' Verificar si las nuevas tablas existen
            Esquema = Conexion_Datos.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ' Articulos_Alquiler is created with the same column layout as Stock_Disponible, which
            ' is what allows the column-for-column copy below.
            Dim existeArticulosAlquiler As Boolean = False
            Dim existeStockDisponible As Boolean = False

            For Each Renglon In Esquema.Rows
                Select Case Renglon.ItemArray(2).ToString
                    Case "Articulos_Alquiler" : existeArticulosAlquiler = True
                    Case "Stock_Disponible" : existeStockDisponible = True
                End Select
            Next

            ' Crear tabla Articulos_Alquiler si no existe
            If Not existeArticulosAlquiler Then
                Instruccion = "CREATE TABLE Articulos_Alquiler "
                Instruccion += "(ID AUTOINCREMENT PRIMARY KEY, "
                Instruccion += "Codigo TEXT(50) WITH COMP, "
                Instruccion += "Nombre TEXT(255) WITH COMP, "
                Instruccion += "Cantidad_Total DOUBLE, "
                Instruccion += "Disponible DOUBLE, "
                Instruccion += "Costo_Alquiler DOUBLE, "
                Instruccion += "Periodo TEXT(50) WITH COMP, "
                Instruccion += "Activo TEXT(10) WITH COMP)"
                Fun_Ejecutar_Consulta("Datos")

                ' Si existe la tabla Stock_Disponible antigua, migrar los datos
                If existeStockDisponible Then
                    ' Rows are copied only when Articulos_Alquiler was just created and
                    ' Stock_Disponible exists, and Stock_Disponible itself is left in place. A
                    ' failed copy is swallowed, leaving the new table empty, and the version still
                    ' becomes 4.0.
                    Try
                        ' INSERT ... SELECT copies every row in one statement, column by column in
                        ' the listed order. ID is not in the list, so Articulos_Alquiler numbers
                        ' the copied rows afresh.
                        Instruccion = "INSERT INTO Articulos_Alquiler (Codigo, Nombre, Cantidad_Total, Disponible, Costo_Alquiler, Periodo, Activo) "
                        Instruccion += "SELECT Codigo, Nombre, Cantidad_Total, Disponible, Costo_Alquiler, Periodo, Activo FROM Stock_Disponible"
                        Fun_Ejecutar_Consulta("Datos")
                    Catch ex As Exception
                        ' Si falla, se ignora
                    End Try
                End If
            End If

            Version_BD = 4.0
            Conexion_Configuracion.Close()
            Exit Sub
        End If

        ' Creamos los campos en la tabla verificacion_inventario
        Esquema = Conexion_Registros.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        ' This section is reached only when no version block matched, for example with a database
        ' already at 4.0. When Verificacion_Inventario is found in the Registros list, the routine
        ' returns from inside the loop, so the CREATE below runs only when the table is missing.
        For Each Renglon In Esquema.Rows

            If Renglon.ItemArray(2).ToString = "Verificacion_Inventario" Then

                ' ------------------------------------------------------------------------------
                ' Cambiamos el tipo de dato de Cantidades en la tabla verificacion inventario 
                ' ------------------------------------------------------------------------------
                If Version_Aplicacion <= 437 Then

                    ' The conversion to DOUBLE runs when the deployed revision is 437 or lower,
                    ' and also whenever the app is not network deployed, since Version_Aplicacion
                    ' is then 0. Nothing records that it ran, so it repeats on every such call.
                    Instruccion = "ALTER TABLE Verificacion_Inventario ALTER COLUMN Inventario  DOUBLE "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "ALTER TABLE Verificacion_Inventario ALTER COLUMN Verificacion DOUBLE "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "ALTER TABLE Verificacion_Inventario ALTER COLUMN Ajuste_Entrada DOUBLE "
                    Fun_Ejecutar_Consulta("Registros")
                    Instruccion = "ALTER TABLE Verificacion_Inventario ALTER COLUMN Ajuste_Daño DOUBLE "
                    Fun_Ejecutar_Consulta("Registros")

                End If

                ' After the first match the connection is closed and the routine returns.
                Conexion_Configuracion.Close()
                Exit Sub
            End If

        Next

        'Tabla de Verificacion Inventario
        Instruccion = "CREATE TABLE Verificacion_Inventario "
        ' The new table has no ID or primary key, and its quantity columns are DOUBLE from the
        ' start, the same type the ALTER branch above converts them to.
        Instruccion += "(Insumo TEXT(255) WITH COMP,"
        Instruccion += "Inventario DOUBLE,"
        Instruccion += "Verificacion DOUBLE,"
        Instruccion += "Ajuste_Entrada DOUBLE,"
        Instruccion += "Ajuste_Daño DOUBLE,"
        Instruccion += "Tipo TEXT(255) WITH COMP,"
        Instruccion += "Fecha DATETIME,"
        Instruccion += "Hora DATETIME,"
        Instruccion += "Modo TEXT(255) WITH COMP,"
        Instruccion += "Numero SMALLINT,"
        Instruccion += "Usuario TEXT(255) WITH COMP)"
        Fun_Ejecutar_Consulta("Registros")
        ' Only Conexion_Configuracion is closed here; Conexion_Datos and Conexion_Registros are
        ' left as they were.
        Conexion_Configuracion.Close()

    End Sub

End Module
